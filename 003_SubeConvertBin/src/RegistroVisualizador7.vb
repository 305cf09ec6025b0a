''' <summary>
''' Display object for a type 7 record, a transport use paid by QR. It only stores what it is given:
''' no setter validates, converts or scales, so units and ranges are whatever the reader assigns.
''' </summary>
Public Class RegistroVisualizador7

    Implements IVisualizador

    ''' <summary>
    ''' Holds the text set through RECORD_VERSION; it is Nothing until assigned and has no effect on
    ''' TIPO or on any label.
    ''' </summary>
    Private _Version As String
    Private _DTSN As Integer
    Private _Fecha As Date
    ''' <summary>
    ''' The identifier and device fields below repeat those of RegistroVisualizador14_V2, but this
    ''' class does not inherit from it, so a change to one class is not seen in the other.
    ''' </summary>
    Private _LineaId As Integer
    Private _RamalId As Integer
    Private _OperatorId As Integer
    Private _ServiceId As Integer
    Private _DeviceBrand As Integer
    Private _DeviceFunction As Integer
    Private _DeviceModel As Integer
    Private _DeviceSerialNumber As Integer
    Private _DeviceSupplier As Integer
    ''' <summary>
    ''' Only this class carries a device type; DEVICE_TYPE_DES reads it.
    ''' </summary>
    Private _DeviceType As Integer
    Private _LibraryVersion As Integer
    Private _LocationId As Integer
    Private _TpID As Integer
    Private _AppVersion As Integer
    Private _EodVersion As Integer
    Private _LineVersion As Integer
    Private _ActionListVersion As Integer
    ''' <summary>
    ''' Latitude, longitude and fare use Decimal, which keeps exactly the digits assigned; no
    ''' rounding or scaling happens in this class.
    ''' </summary>
    Private _Latitud As Decimal
    Private _Longitud As Decimal
    Private _Tarifa As Decimal
    Private _CheckIn As Integer
    Private _CheckOut As Integer
    Private _Sentido As Integer
    ''' <summary>
    ''' Raw Integer; unlike FECHA it is not a Date.
    ''' </summary>
    Private _CheckOutTime As Integer
    ''' <summary>
    ''' The only String field besides _Version.
    ''' </summary>
    Private _QrPayload As String

    ''' <summary>
    ''' Fixed at 7 for every instance, whatever RECORD_VERSION holds.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 7
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            ' Constant text; like TIPO it does not depend on any field.
            Return "Uso de transporte con QR"
        End Get
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            ' Any string, including Nothing, is stored.
            _Version = value
        End Set
    End Property

    Public Property DTSN As Integer Implements IVisualizador.DTSN
        Get
            ' DTSN is part of IVisualizador, so callers holding only the interface can read it
            ' along with TIPO, DESCRIPCION and RECORD_VERSION.
            Return _DTSN
        End Get
        Set(value As Integer)
            _DTSN = value
        End Set
    End Property

    Public Property FECHA As Date
        Get
            ' FECHA is not an interface member; reading it requires the concrete type.
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property LM_ID As Integer
        Get
            Return _LineaId
        End Get
        Set(value As Integer)
            ' Stored as given; no lookup validates the identifier.
            _LineaId = value
        End Set
    End Property

    Public Property LD_ID As Integer
        Get
            Return _RamalId
        End Get
        Set(value As Integer)
            _RamalId = value
        End Set
    End Property

    Public Property OPERATOR_ID As Integer
        Get
            Return _OperatorId
        End Get
        Set(value As Integer)
            _OperatorId = value
        End Set
    End Property

    Public Property SERVICE_ID As Integer
        Get
            Return _ServiceId
        End Get
        Set(value As Integer)
            _ServiceId = value
        End Set
    End Property

    Public Property DEVICE_BRAND As Integer
        Get
            Return _DeviceBrand
        End Get
        Set(value As Integer)
            _DeviceBrand = value
        End Set
    End Property

    Public Property DEVICE_FUNCTION As Integer
        Get
            Return _DeviceFunction
        End Get
        Set(value As Integer)
            ' Any Integer is accepted; an unrecognised code only shows up as "N/S" through
            ' DEVICE_FUNCTION_DES.
            _DeviceFunction = value
        End Set
    End Property

    ''' <summary>
    ''' Maps DEVICE_FUNCTION to a Spanish label. Codes 5 through 9 all read "Reservado", and 0 (the
    ''' value when never set), negatives and anything above 13 give "N/S".
    ''' </summary>
    Public ReadOnly Property DEVICE_FUNCTION_DES As String
        Get
            ' Example: _DeviceFunction = 7 matches Case 5 To 9 and returns "Reservado"; 12 returns
            ' "Tótem"; 14 falls to Case Else.
            Select Case _DeviceFunction
                Case 1
                    Return "Validador"
                Case 2
                    Return "Terminal de Autogestión"
                Case 3
                    Return "Terminal de Consulta"
                Case 4
                    Return "POS"
                ' The range is inclusive at both ends, so 5 and 9 also read "Reservado".
                Case 5 To 9
                    Return "Reservado"
                Case 10
                    Return "Molinete Subte"
                Case 11
                    Return "Molinete FFCC"
                Case 12
                    Return "Tótem"
                Case 13
                    Return "Terminal de Inspección"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    Public Property DEVICE_MODEL As Integer
        Get
            Return _DeviceModel
        End Get
        Set(value As Integer)
            _DeviceModel = value
        End Set
    End Property

    Public Property DEVICE_SERIAL_NUMBER As Integer
        Get
            Return _DeviceSerialNumber
        End Get
        Set(value As Integer)
            _DeviceSerialNumber = value
        End Set
    End Property

    Public Property DEVICE_SUPPLIER As Integer
        Get
            Return _DeviceSupplier
        End Get
        Set(value As Integer)
            _DeviceSupplier = value
        End Set
    End Property

    Public Property DEVICE_TYPE As Integer
        Get
            Return _DeviceType
        End Get
        Set(value As Integer)
            ' No check that the value is one DEVICE_TYPE_DES knows.
            _DeviceType = value
        End Set
    End Property

    ''' <summary>
    ''' Only code 2 has a label. Every other device type, including an unset 0, shows "N/S".
    ''' </summary>
    Public ReadOnly Property DEVICE_TYPE_DES As String
        Get
            Select Case _DeviceType
                ' Example: DEVICE_TYPE = 2 gives "Telefono"; 1 or 3 give "N/S".
                Case 2
                    Return "Telefono"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    Public Property LIBRARY_VERSION As Integer
        Get
            Return _LibraryVersion
        End Get
        Set(value As Integer)
            _LibraryVersion = value
        End Set
    End Property

    Public Property LOCATION_ID As Integer
        Get
            Return _LocationId
        End Get
        Set(value As Integer)
            _LocationId = value
        End Set
    End Property

    Public Property TP_ID As Integer
        Get
            Return _TpID
        End Get
        Set(value As Integer)
            ' Backed by _TpID; the V2 type 14 class backs its TP_ID with a differently named
            ' field.
            _TpID = value
        End Set
    End Property

    Public Property APP_VERSION As Integer
        Get
            Return _AppVersion
        End Get
        Set(value As Integer)
            _AppVersion = value
        End Set
    End Property

    Public Property EOD_VERSION As Integer
        Get
            Return _EodVersion
        End Get
        Set(value As Integer)
            _EodVersion = value
        End Set
    End Property

    Public Property LINE_VERSION As Integer
        Get
            Return _LineVersion
        End Get
        Set(value As Integer)
            _LineVersion = value
        End Set
    End Property

    Public Property ACTIONLIST_VERSION As Integer
        Get
            Return _ActionListVersion
        End Get
        Set(value As Integer)
            _ActionListVersion = value
        End Set
    End Property

    Public Property LATITUDE As Decimal
        Get
            Return _Latitud
        End Get
        Set(value As Decimal)
            ' No range check, so values outside the usual coordinate ranges are stored unchanged.
            _Latitud = value
        End Set
    End Property

    Public Property LONGITUDE As Decimal
        Get
            Return _Longitud
        End Get
        Set(value As Decimal)
            _Longitud = value
        End Set
    End Property

    Public Property FARE_VALUE As Decimal
        Get
            Return _Tarifa
        End Get
        Set(value As Decimal)
            ' Stored as assigned; this class does not divide by 100 or apply any other unit.
            _Tarifa = value
        End Set
    End Property

    Public Property CHECK_IN As Integer
        Get
            Return _CheckIn
        End Get
        Set(value As Integer)
            ' Raw integer with no conversion and no check against CHECK_OUT.
            _CheckIn = value
        End Set
    End Property

    Public Property CHECK_OUT As Integer
        Get
            Return _CheckOut
        End Get
        Set(value As Integer)
            _CheckOut = value
        End Set
    End Property

    Public Property SENTIDO As Integer
        Get
            Return _Sentido
        End Get
        Set(value As Integer)
            ' Read by SENTIDO_DES; the setter accepts any Integer.
            _Sentido = value
        End Set
    End Property

    ''' <summary>
    ''' An unset _Sentido is 0, so it reads "Ida" rather than "N/S". Only values other than 0 and 1
    ''' reach "N/S".
    ''' </summary>
    Public ReadOnly Property SENTIDO_DES As String
        Get
            ' Example: SENTIDO = 1 gives "Vuelta"; SENTIDO = 3 gives "N/S".
            Select Case _Sentido
                Case 0
                    Return "Ida"
                Case 1
                    Return "Vuelta"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    Public Property CheckOut_Time As Integer
        Get
            Return _CheckOutTime
        End Get
        Set(value As Integer)
            ' Stored without comparing it to CHECK_OUT or FECHA.
            _CheckOutTime = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until assigned, unlike the numeric fields, which start at 0.
    ''' </summary>
    Public Property QR_Payload As String
        Get
            Return _QrPayload
        End Get
        Set(value As String)
            ' Kept as the exact text assigned; nothing here parses it or checks its length.
            _QrPayload = value
        End Set
    End Property

End Class
