''' <summary>
''' Version 2 of the type 14 display object. It adds the device, location and version data plus
''' direction and check-out time. TIPO and DESCRIPCION are inherited, so both versions report 14.
''' </summary>
Public Class RegistroVisualizador14_V2
    Inherits RegistroVisualizador14

    ''' <summary>
    ''' These fields exist only in the V2 class; the base class keeps its own fields Private, so
    ''' this class reaches them only through inherited properties such as DTSN and OPERATION_CODE.
    ''' </summary>
    Private _LineaId As Integer
    Private _RamalId As Integer
    Private _OperatorId As Integer
    Private _ServiceId As Integer
    ''' <summary>
    ''' Device brand, function, model, serial number and supplier are held as plain integers with no
    ''' description properties in this class, unlike DEVICE_FUNCTION_DES in the type 7 object.
    ''' </summary>
    Private _DeviceBrand As Integer
    Private _DeviceFunction As Integer
    Private _DeviceModel As Integer
    Private _DeviceSerialNumber As Integer
    Private _DeviceSupplier As Integer
    Private _LibraryVersion As Integer
    Private _LocationId As Integer
    ''' <summary>
    ''' Backs TP_ID; the field name and property name differ, so search by either when tracing it.
    ''' </summary>
    Private _TspId As Integer
    Private _AppVersion As Integer
    Private _EodVersion As Integer
    Private _LineVersion As Integer
    Private _ActionListVersion As Integer
    ''' <summary>
    ''' Read by SENTIDO_DES; the setter accepts any Integer, so values other than 0 and 1 are
    ''' possible and get labelled there.
    ''' </summary>
    Private _Sentido As Integer
    ''' <summary>
    ''' Kept as a raw Integer and not converted to a Date like the inherited FECHA.
    ''' </summary>
    Private _CheckOutTime As Integer

    ''' <summary>
    ''' Every property added here starts at 0 until its setter is called. A version 1 record never
    ''' fills them.
    ''' </summary>
    Public Property LM_ID As Integer
        Get
            Return _LineaId
        End Get
        Set(value As Integer)
            ' Plain assignment; nothing here ties LM_ID to LD_ID or checks that the pair is
            ' consistent.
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
            _DeviceFunction = value
        End Set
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
            ' Integer, unlike the inherited CARD_INTERNAL_SERIAL_NUMBER, which is a String.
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
            Return _TspId
        End Get
        Set(value As Integer)
            _TspId = value
        End Set
    End Property

    Public Property APP_VERSION As Integer
        Get
            Return _AppVersion
        End Get
        Set(value As Integer)
            ' APP_VERSION, EOD_VERSION, LINE_VERSION and ACTIONLIST_VERSION are independent
            ' integers and none is compared with RECORD_VERSION.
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

    ''' <summary>
    ''' Declared as Sentido here and SENTIDO in the type 7 class; VB treats these as the same name,
    ''' but code that matches property names case-sensitively sees two different names.
    ''' </summary>
    Public Property Sentido As Integer
        Get
            Return _Sentido
        End Get
        Set(value As Integer)
            _Sentido = value
        End Set
    End Property

    ''' <summary>
    ''' Same mapping as the type 7 object. An unset direction is 0 and shows "Ida", not "N/S".
    ''' </summary>
    Public ReadOnly Property SENTIDO_DES As String
        Get
            ' For example 1 gives "Vuelta" and 2 gives "N/S".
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
            ' Stored as given, with no check against the inherited CHECK_OUT.
            _CheckOutTime = value
        End Set
    End Property
End Class
