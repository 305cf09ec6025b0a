''' <summary>
''' Holds the display data for a type 8 record: constant TIPO and DESCRIPCION from the IVisualizador
''' contract, plus settable date, version and DTSN kept in private fields.
''' </summary>
Public Class RegistroVisualizador8
    Implements IVisualizador

    Private _Fecha As Date
    Private _Version As String
    Private _DTSN As Integer

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            ' Constant 8 for every instance; only the three settable properties vary.
            Return 8
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Uso en Transporte ABT Sin Confirmar (BUS)"
        End Get
    End Property

    ''' <summary>
    ''' FECHA carries no Implements clause, so it is reachable only through this class type, not
    ''' through IVisualizador.
    ''' </summary>
    Public Property FECHA As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN As Integer Implements IVisualizador.DTSN
        Get
            Return _DTSN
        End Get
        Set(value As Integer)
            _DTSN = value
        End Set
    End Property

End Class
