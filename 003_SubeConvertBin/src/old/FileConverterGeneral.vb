' Recomputes a file view's footer totals by summing three columns of its detail rows, and returns
' the same view it was given.
Namespace old
Friend Module FileConverterGeneral

    Public Function LoadFooter(ByVal fileData As FileDataView) As FileDataView
        fileData.TotalSaldo = 0
        fileData.TotalMontoDescontar = 0
        fileData.TotalImporte = 0
        If fileData.TableFileDetailData.Rows.Count > 0 Then
            ' Columns 5, 8 and 9 add into TotalImporte, TotalMontoDescontar and TotalSaldo.
            ' Because totals are reset first, rows holding 10 and 15 in column 5 give 25 on every
            ' call.
            For x As Integer = 0 To fileData.TableFileDetailData.Rows.Count - 1
                fileData.TotalImporte += fileData.TableFileDetailData.Rows(x)(5)
                fileData.TotalMontoDescontar += fileData.TableFileDetailData.Rows(x)(8)
                fileData.TotalSaldo += fileData.TableFileDetailData.Rows(x)(9)
            Next
        End If
        Return fileData
    End Function

End Module
End Namespace
