''' <summary>
''' Parses a fixed 280-byte record: it reads the version byte, decodes a date from the four bytes at
''' offsets 6 to 9, counts the record in the per-day bucket of the file being read, and builds a
''' RegistroVisualizador86. Both Leer overloads do the same work, one for ArchivoBinario and one for
''' FileDataView, and each uses its own bucket type.
''' </summary>
Class Registro86
    Inherits RegistroSube

    Sub New()
        _Size = 280
    End Sub

    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        ' Every version value is accepted, and the value only ends up in the display record.
        _Version = Read1(byteData, (start + 1))
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False

        Dim fecha As Date
        Dim rf As RegistrosFecha2
        fecha = ReadDate({byteData((start + 6)), byteData((start + 7)), byteData((start + 8)), byteData((start + 9))})
        ' Buckets are keyed by the date part, so two records from the same day at different hours
        ' share one entry whose count becomes 2.
        rf = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault
        If IsNothing(rf) Then
            rf = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(rf)
        End If
        rf.Registros += 1

        _RegistroVisualizador = New RegistroVisualizador86 With {
            .RECORD_VERSION = CStr(_Version),
            .FECHA = fecha
        }

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False

        Dim fecha As Date
        Dim rf As RegistrosFecha
        fecha = ReadDate({byteData((start + 6)), byteData((start + 7)), byteData((start + 8)), byteData((start + 9))})
        rf = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault
        If IsNothing(rf) Then
            rf = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(rf)
        End If
        rf.Registros += 1

        _RegistroVisualizador = New RegistroVisualizador86 With {
            .RECORD_VERSION = CStr(_Version),
            .FECHA = fecha
        }

        Return True
    End Function


End Class
