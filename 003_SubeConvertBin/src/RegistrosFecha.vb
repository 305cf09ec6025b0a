''' <summary>
''' Per-date tally of record counts. The constructor stores the given date and starts all five
''' counters at zero, and callers do the incrementing.
''' </summary>
Public Class RegistrosFecha
    Public Sub New(ByVal fecha As Date)
        Registros = 0
        Monetarios = 0
        PowerUp = 0
        Error15 = 0
        Error36 = 0
        Me.Fecha = fecha
    End Sub
    Public Property Fecha As Date
    Public Property Registros As Integer
    Public Property Monetarios As Integer
    Public Property PowerUp As Integer
    Public Property Error15 As Integer
    Public Property Error36 As Integer
End Class
