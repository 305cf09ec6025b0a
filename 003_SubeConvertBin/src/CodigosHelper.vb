''' <summary>
''' Turns numeric codes into display text through two shared lookups that keep no state. Supplier
''' ids 0 to 13 and 15 to 17 each map to a name, and 1 to 4 all give "Reservado". Id 14 and any
''' other unlisted id fall to "N/S". Section change types 0, 1 and 2 map to how the change was made,
''' and any other value also yields "N/S".
''' </summary>
Public Class CodigosHelper

    Public Shared Function GetDeviceSupplierName(ByVal id As Integer) As String

        Select Case id
            Case 0 : Return "No definido"
            Case 1, 2, 3, 4 : Return "Reservado"
            Case 5 : Return "Integrisys Molinete"
            Case 6 : Return "Parts Molinete"
            Case 7 : Return "Laser_3075"
            Case 8 : Return "Sonda"
            Case 9 : Return "Seac"
            Case 10 : Return "Siemens"
            Case 11 : Return "Indra"
            Case 12 : Return "Ferrovías"
            Case 13 : Return "Monedero"
            Case 15 : Return "Becon"
            Case 16 : Return "Tallion"
            Case 17 : Return "Laser_3080"
            Case Else : Return "N/S"
        End Select

    End Function

    Public Shared Function GetCambioSeccionTypeDes(ByVal type As Integer) As String

        ' Cambio de sección de 1 posición:
        ' 0: por GPS. / 1: por Teclado. / 2: por Tarjeta Operador.
        Select Case type
            Case 0 : Return "Por GPS"
            Case 1 : Return "Por Teclado"
            Case 2 : Return "Por Tarjeta Operador"
            Case Else : Return "N/S"
        End Select

    End Function

End Class
