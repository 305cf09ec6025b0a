''' <summary>
''' Number of records read per record type, for the types frmDetalles shows. Other types are not
''' counted.
''' </summary>
Public Class Cantidades

    ''' <summary>
    ''' Each counter starts at 0. Sumar adds to it, and the public setters can overwrite it.
    ''' </summary>
    Public Property Cantidad10 As Integer
    Public Property Cantidad12 As Integer
    Public Property Cantidad19 As Integer
    Public Property Cantidad22 As Integer
    Public Property Cantidad33 As Integer
    Public Property Cantidad34 As Integer
    Public Property Cantidad89 As Integer
    Public Property Cantidad99 As Integer
    Public Property Cantidad100 As Integer
    Public Property Cantidad161 As Integer
    Public Property Cantidad175 As Integer
    Public Property Cantidad203 As Integer
    Public Property Cantidad206 As Integer
    Public Property Cantidad211 As Integer
    Public Property Cantidad213 As Integer
    Public Property Cantidad220 As Integer

    ''' <summary>
    ''' Adds cantidad to the one counter whose number matches tipo, so Sumar(100, 3) followed by
    ''' Sumar(100, 2) leaves Cantidad100 at 5. A tipo with no Case, such as 51, changes nothing, and
    ''' a negative cantidad lowers the count. Each call stands alone, so the order in which types
    ''' arrive does not affect the totals.
    ''' </summary>
    Public Sub Sumar(ByVal tipo As Integer, ByVal cantidad As Integer)
        Select Case tipo
            Case 10 : Cantidad10 += cantidad
            Case 12 : Cantidad12 += cantidad
            Case 19 : Cantidad19 += cantidad
            Case 22 : Cantidad22 += cantidad
            Case 33 : Cantidad33 += cantidad
            Case 34 : Cantidad34 += cantidad
            Case 89 : Cantidad89 += cantidad
            Case 99 : Cantidad99 += cantidad
            Case 100 : Cantidad100 += cantidad
            Case 161 : Cantidad161 += cantidad
            Case 175 : Cantidad175 += cantidad
            Case 203 : Cantidad203 += cantidad
            Case 206 : Cantidad206 += cantidad
            Case 211 : Cantidad211 += cantidad
            Case 213 : Cantidad213 += cantidad
            Case 220 : Cantidad220 += cantidad
        End Select
    End Sub

End Class
