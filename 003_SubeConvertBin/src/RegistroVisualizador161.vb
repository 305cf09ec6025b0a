''' <summary>
''' Holds the decoded values of one 161 record for display: Registro161 fills a new instance per
''' record and stores it in _RegistroVisualizador. TIPO always returns 161 and DESCRIPCION a fixed
''' text. Only TIPO, DESCRIPCION, RECORD_VERSION and DTSN are marked as IVisualizador members, so
''' FECHA, the two card serial numbers and OPERATOR_ID are reached only through this concrete type.
''' Every setter stores its value unchecked, so a zero OPERATOR_ID is kept exactly as read.
''' </summary>
Public Class RegistroVisualizador161
    Implements IVisualizador

    Private _Version As String
    Private _DTSN As Integer
    Private _Fecha As Date
    Private _CardSerialNumber As Integer
    Private _CardInternalSerialNumber As String
    Private _OperatorId As Integer

    Public ReadOnly Property TIPO() As Short Implements IVisualizador.TIPO
        Get
            Return 161
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Uso de tarjeta de operador"
        End Get
    End Property

    Public Property RECORD_VERSION() As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(ByVal value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN() As Integer Implements IVisualizador.DTSN
        Get
            Return _DTSN
        End Get
        Set(ByVal value As Integer)
            _DTSN = value
        End Set
    End Property

    Public Property FECHA() As Date
        Get
            Return _Fecha
        End Get
        Set(ByVal value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property CARD_SERIAL_NUMBER() As Integer
        Get
            Return _CardSerialNumber
        End Get
        Set(ByVal value As Integer)
            _CardSerialNumber = value
        End Set
    End Property

    Public Property CARD_INTERNAL_SERIAL_NUMBER() As String
        Get
            Return _CardInternalSerialNumber
        End Get
        Set(ByVal value As String)
            _CardInternalSerialNumber = value
        End Set
    End Property

    Public Property OPERATOR_ID() As Integer
        Get
            Return _OperatorId
        End Get
        Set(ByVal value As Integer)
            _OperatorId = value
        End Set
    End Property

End Class
