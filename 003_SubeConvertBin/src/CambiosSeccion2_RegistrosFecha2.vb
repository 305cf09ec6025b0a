' Two plain data holders with no logic. One holds a single record of integer, date and code
' fields, decimal coordinates and three optional values. The other holds per-date counts.
Option Strict On
Option Explicit On


Public Class CambiosSeccion2
    Public Property DTSN As Integer
    Public Property Fecha As DateTime
    Public Property Ramal As Short
    Public Property Linea As Short
    Public Property Legajo As Integer
    Public Property Seccion As Short
    Public Property Sentido As Byte
    Public Property Latitud As Decimal
    Public Property Longitud As Decimal
    ''' <summary>
    ''' These three properties are nullable, so unlike the others they can stay Nothing when no
    ''' value is known.
    ''' </summary>
    Public Property InicioServicio As System.Nullable(Of DateTime)
    Public Property IdTurno As System.Nullable(Of Byte)
    Public Property IdServicio As System.Nullable(Of Byte)
End Class


Public Class RegistrosFecha2

    ''' <summary>
    ''' This is the only constructor, so every instance has its date; the count properties start at
    ''' zero.
    ''' </summary>
    Public Sub New(ByVal fecha As Date)
        Me.Fecha = fecha
    End Sub
    Public Property Fecha As Date
    Public Property Registros As Integer
    ''' <summary>
    ''' These counts are Short, so they hold at most 32767.
    ''' </summary>
    Public Property RegistrosMonetarios As Short
    Public Property RegistrosPowerUp As Short
    Public Property RegistrosError15 As Short
    Public Property RegistrosError36 As Short
End Class
