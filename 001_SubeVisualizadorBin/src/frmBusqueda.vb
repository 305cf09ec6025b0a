Public Class frmBusqueda

    ''' <summary>
    ''' The number typed, or Nothing when the box is empty or not a whole number.
    ''' </summary>
    Public ReadOnly Property DTSN As Long?
        Get
            Dim valor As Long
            If Long.TryParse(txtDTSN.Text, valor) Then Return valor
            Return Nothing
        End Get
    End Property

End Class
