''' <summary>
''' Holds the decoded values of one 19 record for display, filled by Registro19 and kept in its
''' _RegistroVisualizador. TIPO always returns 19 and DESCRIPCION a fixed text. TIPO, DESCRIPCION,
''' RECORD_VERSION and DTSN are the IVisualizador members, while FECHA and both card serial numbers
''' are reachable only through this type. It carries no operator field, and each setter stores its
''' value without checks.
''' </summary>
Public Class RegistroVisualizador19
    Implements IVisualizador

    Private _Version As String
    Private _DTSN As Integer
    Private _Fecha As Date
    Private _CardSerialNumber As Integer
    Private _CardInternalSerialNumber As String

    Public ReadOnly Property TIPO() As Short Implements IVisualizador.TIPO
        Get
            Return 19
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Consulta de saldo de tarjeta"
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

End Class
