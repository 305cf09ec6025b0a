''' <summary>
''' Plain data holder for one section change, with no behaviour: the constructor sets nothing. It
''' keeps the date apart from the time, which is text, and it allows an empty service start date.
''' </summary>
Public Class CambiosSeccion
    Public Sub New()

    End Sub
    Public Property Fecha As Date
    Public Property Hora As String
    Public Property Ramal As String
    Public Property Linea As String
    Public Property Legajo As String
    Public Property Seccion As Integer
    Public Property Sentido As Integer
    Public Property Latitud As Double
    Public Property Longitud As Double
    Public Property FechaInicioServicio() As Date?
    Public Property HoraInicioServicio As String
End Class
