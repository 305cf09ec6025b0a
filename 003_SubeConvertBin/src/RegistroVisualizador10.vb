''' <summary>
''' Display view of one type 10 record. Amounts are kept as read, in cents, not divided by 100 as in
''' the detail tables.
''' </summary>
Public Class RegistroVisualizador10
    Implements IVisualizador

    ''' <summary>
    ''' Fixed at 10, the record type this class represents.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            ' Returned as a literal rather than stored, so every instance reports 10 whatever was
            ' decoded. Code that sorts or filters records through IVisualizador.TIPO depends on
            ' this value.
            Return 10
        End Get
    End Property
    ''' <summary>
    ''' Also a literal with no setter, so the label is the same for every type 10 record and cannot
    ''' be overwritten after the record is built.
    ''' </summary>
    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Uso de transporte ABT"
        End Get
    End Property

    ''' <summary>
    ''' Stored as text, so the numeric version from the decoder is converted when assigned.
    ''' </summary>
    Private _Version As String
    ''' <summary>
    ''' The text passes through untouched, with no parsing or check. Any string assigned, including
    ''' Nothing, comes back as is, and the property reads Nothing until something sets it.
    ''' </summary>
    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Private _LineaId As Integer
    ''' <summary>
    ''' This is a plain backing-field property, like most below. An Integer never assigned reads 0,
    ''' so an unset field looks the same as a record that really carried 0.
    ''' </summary>
    Public Property LM_ID As Integer
        Get
            Return _LineaId
        End Get
        Set(value As Integer)
            _LineaId = value
        End Set
    End Property

    Private _RamalId As Integer
    Public Property LD_ID As Integer
        Get
            Return _RamalId
        End Get
        Set(value As Integer)
            _RamalId = value
        End Set
    End Property

    Private _OperatorId As Integer
    Public Property OPERATOR_ID As Integer
        Get
            Return _OperatorId
        End Get
        Set(value As Integer)
            _OperatorId = value
        End Set
    End Property

    Private _ServiceId As Integer
    Public Property SERVICE_ID As Integer
        Get
            Return _ServiceId
        End Get
        Set(value As Integer)
            _ServiceId = value
        End Set
    End Property

    Private _DeviceBrand As Integer
    Public Property DEVICE_BRAND As Integer
        Get
            Return _DeviceBrand
        End Get
        Set(value As Integer)
            _DeviceBrand = value
        End Set
    End Property

    Private _DeviceFunction As Integer
    Public Property DEVICE_FUNCTION As Integer
        Get
            Return _DeviceFunction
        End Get
        Set(value As Integer)
            _DeviceFunction = value
        End Set
    End Property
    ''' <summary>
    ''' Codes 5 to 9 share the reserved label. Any code outside 1 to 13 shows N/S.
    ''' </summary>
    Public ReadOnly Property DEVICE_FUNCTION_DES As String
        Get
            ' The label is worked out from the backing field on every read, so it always follows
            ' the latest DEVICE_FUNCTION. For example, 1 gives Validador, 11 gives Molinete FFCC
            ' and 12 gives Tótem.
            Select Case _DeviceFunction
                Case 1
                    Return "Validador"
                Case 2
                    Return "Terminal de Autogestión"
                Case 3
                    Return "Terminal de Consulta"
                Case 4
                    Return "POS"
                ' One case line covers the five codes. For example, 7 and 9 both return Reservado,
                ' with nothing to tell them apart in the label.
                Case 5, 6, 7, 8, 9
                    Return "Reservado"
                Case 10
                    Return "Molinete Subte"
                Case 11
                    Return "Molinete FFCC"
                Case 12
                    Return "Tótem"
                Case 13
                    Return "Terminal de Inspección"
                ' This catches 0, negative codes and anything from 14 up, so the getter never
                ' returns Nothing or throws for an unknown code.
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    Private _DeviceModel As Integer
    Public Property DEVICE_MODEL As Integer
        Get
            Return _DeviceModel
        End Get
        Set(value As Integer)
            _DeviceModel = value
        End Set
    End Property

    Private _DeviceSerialNumber As Integer
    Public Property DEVICE_SERIAL_NUMBER As Integer
        Get
            Return _DeviceSerialNumber
        End Get
        Set(value As Integer)
            _DeviceSerialNumber = value
        End Set
    End Property

    Private _DeviceSupplier As Integer
    Public Property DEVICE_SUPPLIER As Integer
        Get
            Return _DeviceSupplier
        End Get
        Set(value As Integer)
            _DeviceSupplier = value
        End Set
    End Property

    Private _DeviceType As Integer
    Public Property DEVICE_TYPE As Integer
        Get
            Return _DeviceType
        End Get
        Set(value As Integer)
            _DeviceType = value
        End Set
    End Property
    ''' <summary>
    ''' Only 2 has a label, and every other device type shows N/S.
    ''' </summary>
    Public ReadOnly Property DEVICE_TYPE_DES As String
        Get
            ' Worked from the current DEVICE_TYPE on each read. For example, a value of 2 gives
            ' Telefono, while 0, 1 or 3 all fall to Case Else.
            Select Case _DeviceType
                Case 2
                    Return "Telefono"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Declared Long, unlike the Integer SAM_SERIAL_NUMBER further down, so it can hold values
    ''' above Integer.MaxValue (2,147,483,647) without overflow when assigned.
    ''' </summary>
    Private _InternalSamSerialNumber As Long
    Public Property INTERNAL_SAM_SERIAL_NUMBER As Long
        Get
            Return _InternalSamSerialNumber
        End Get
        Set(value As Long)
            _InternalSamSerialNumber = value
        End Set
    End Property

    Private _LibraryVersion As Integer
    Public Property LIBRARY_VERSION As Integer
        Get
            Return _LibraryVersion
        End Get
        Set(value As Integer)
            _LibraryVersion = value
        End Set
    End Property

    Private _LocationId As Integer
    Public Property LOCATION_ID As Integer
        Get
            Return _LocationId
        End Get
        Set(value As Integer)
            _LocationId = value
        End Set
    End Property

    Private _SamSerialNumber As Integer
    Public Property SAM_SERIAL_NUMBER As Integer
        Get
            Return _SamSerialNumber
        End Get
        Set(value As Integer)
            _SamSerialNumber = value
        End Set
    End Property

    Private _TpID As Integer
    Public Property TP_ID As Integer
        Get
            Return _TpID
        End Get
        Set(value As Integer)
            _TpID = value
        End Set
    End Property

    Private _AppVersion As Integer
    Public Property APP_VERSION As Integer
        Get
            Return _AppVersion
        End Get
        Set(value As Integer)
            _AppVersion = value
        End Set
    End Property

    Private _EodVersion As Integer
    Public Property EOD_VERSION As Integer
        Get
            Return _EodVersion
        End Get
        Set(value As Integer)
            _EodVersion = value
        End Set
    End Property

    Private _LineVersion As Integer
    Public Property LINE_VERSION As Integer
        Get
            Return _LineVersion
        End Get
        Set(value As Integer)
            _LineVersion = value
        End Set
    End Property

    Private _ActionListVersion As Integer
    Public Property ACTIONLIST_VERSION As Integer
        Get
            Return _ActionListVersion
        End Get
        Set(value As Integer)
            _ActionListVersion = value
        End Set
    End Property

    Private _DTSN As Integer
    ''' <summary>
    ''' This is the fourth member wired to IVisualizador, with TIPO, DESCRIPCION and RECORD_VERSION.
    ''' Code that holds only the interface can still read it, but not the other fields.
    ''' </summary>
    Public Property DTSN As Integer Implements IVisualizador.DTSN
        Get
            Return _DTSN
        End Get
        Set(value As Integer)
            _DTSN = value
        End Set
    End Property

    Private _Fecha As Date
    ''' <summary>
    ''' A Date never assigned keeps the type's default of 1/1/0001 00:00:00. An unfilled record
    ''' therefore shows that value rather than an empty one.
    ''' </summary>
    Public Property FECHA As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the fare in cents as read, so 2550 means 25.50.
    ''' </summary>
    Private _Tarifa As Decimal
    ''' <summary>
    ''' Neither getter nor setter scales the value, so a caller that needs units must divide by 100
    ''' itself. Decimal keeps that division exact: 2550 / 100 is 25.50 with no binary rounding.
    ''' </summary>
    Public Property FARE_VALUE As Decimal
        Get
            Return _Tarifa
        End Get
        Set(value As Decimal)
            _Tarifa = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as the raw Integer with no range or unit check. It is independent of CHECK_OUT and
    ''' CheckOut_Time, so setting one never changes the others.
    ''' </summary>
    Private _CheckIn As Integer
    Public Property CHECK_IN As Integer
        Get
            Return _CheckIn
        End Get
        Set(value As Integer)
            _CheckIn = value
        End Set
    End Property

    Private _CheckOut As Integer
    Public Property CHECK_OUT As Integer
        Get
            Return _CheckOut
        End Get
        Set(value As Integer)
            _CheckOut = value
        End Set
    End Property

    Private _MobileDeviceHwId As Long
    ''' <summary>
    ''' Long, like TRIP_TOKEN_ID, so identifiers wider than 32 bits fit. It is stored exactly as
    ''' assigned.
    ''' </summary>
    Public Property MOBILE_DEVICE_HW_ID As Long
        Get
            Return _MobileDeviceHwId
        End Get
        Set(value As Long)
            _MobileDeviceHwId = value
        End Set
    End Property

    Private _VersionApp As Integer
    ''' <summary>
    ''' A plain Integer backing field, separate from APP_VERSION and LIBRARY_VERSION. Assigning one
    ''' of those leaves this value unchanged.
    ''' </summary>
    Public Property VERSION_APP_DISPOSITIVO_MOBILE As Integer
        Get
            Return _VersionApp
        End Get
        Set(value As Integer)
            _VersionApp = value
        End Set
    End Property

    Private _TripTokenId As Long
    Public Property TRIP_TOKEN_ID As Long
        Get
            Return _TripTokenId
        End Get
        Set(value As Long)
            _TripTokenId = value
        End Set
    End Property

    Private _TGC As Integer
    Public Property TGC As Integer
        Get
            Return _TGC
        End Get
        Set(value As Integer)
            _TGC = value
        End Set
    End Property

    ''' <summary>
    ''' Also in cents as read, so 15000 means 150.00.
    ''' </summary>
    Private _LimiteDisponible As Decimal
    ''' <summary>
    ''' The same no-scaling rule as FARE_VALUE applies. The stored Decimal is the raw cent count,
    ''' and any display in units must divide by 100.
    ''' </summary>
    Public Property LIMITE_DISPONIBLE As Decimal
        Get
            Return _LimiteDisponible
        End Get
        Set(value As Decimal)
            _LimiteDisponible = value
        End Set
    End Property

    Private _ProcessStep As Integer
    Public Property PROCESS_STEP As Integer
        Get
            Return _ProcessStep
        End Get
        Set(value As Integer)
            _ProcessStep = value
        End Set
    End Property
    ''' <summary>
    ''' Only codes 0, 1 and 2 are labelled, and anything else shows N/S.
    ''' </summary>
    Public ReadOnly Property PROCESS_STEP_DES As String
        Get
            ' Worked from the current PROCESS_STEP on every read. For example, 2 gives
            ' Confirmacion Mobile Recibida, and 3 or -1 give N/S.
            Select Case _ProcessStep
                Case 0
                    Return "No Utilizado"
                Case 1
                    Return "Enviado a Mobile"
                Case 2
                    Return "Confirmacion Mobile Recibida"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Set only from version 3 records by the ArchivoBinario reader. Otherwise it stays 0, which
    ''' SENTIDO_DES shows as Ida rather than N/S.
    ''' </summary>
    Private _Sentido As Integer
    Public Property SENTIDO As Integer
        Get
            Return _Sentido
        End Get
        Set(value As Integer)
            _Sentido = value
        End Set
    End Property
    Public ReadOnly Property SENTIDO_DES As String
        Get
            ' Only 1 maps to Vuelta. For example, 2 or -1 give N/S, while 0 gives Ida whether it
            ' was decoded or never set.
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

    ''' <summary>
    ''' Also filled only from version 3 records. Otherwise it stays 0, which cannot be told apart
    ''' from a real 0.
    ''' </summary>
    Private _CheckOutTime As Integer
    ''' <summary>
    ''' This is the only property in the class whose name uses mixed case. Any code that binds or
    ''' looks up columns by property name must use CheckOut_Time exactly. The value is stored with
    ''' no conversion.
    ''' </summary>
    Public Property CheckOut_Time As Integer
        Get
            Return _CheckOutTime
        End Get
        Set(value As Integer)
            _CheckOutTime = value
        End Set
    End Property
End Class
