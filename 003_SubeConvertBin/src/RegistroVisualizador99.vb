''' <summary>
''' Display record for type 99 with a fixed code and description, plus the version and date.
''' </summary>
Public Class RegistroVisualizador99
    Implements IVisualizador

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 99
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Comunicación (fin)"
        End Get
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property FECHA As Date

    ''' <summary>
    ''' DTSN is fixed at -1 and writes are discarded, so this record never reports a sequence
    ''' number.
    ''' </summary>
    Public Property DTSN As Integer Implements IVisualizador.DTSN
        Get
            Return -1
        End Get
        Set(value As Integer)
            'nada
        End Set
    End Property
End Class
