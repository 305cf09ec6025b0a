''' <summary>
''' Display record for type 86 with a fixed code and description. Registro86 fills only
''' RECORD_VERSION and FECHA, so DTSN stays at zero.
''' </summary>
Public Class RegistroVisualizador86
    Implements IVisualizador

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 86
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Actualización del SAM"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class
