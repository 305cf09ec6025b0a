''' <summary>
''' Viewer row for a type 246 record. Registro246.Leer sets FECHA and RECORD_VERSION, while TIPO and
''' DESCRIPCION are constants and DTSN is not set there.
''' </summary>
Public Class RegistroVisualizador246
    Implements IVisualizador
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 246
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Inicialización o actualización de la tarjeta"
        End Get
    End Property

    Public Property FECHA As DateTime

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class
