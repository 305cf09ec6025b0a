''' <summary>
''' Holds the decoded fields of a type 213 record for display through IVisualizador, with TIPO fixed
''' at 213 and a fixed description. Each property is a plain get and set over its own backing field,
''' with no validation or conversion, so whatever the parser assigns is returned unchanged.
''' </summary>
Public Class RegistroVisualizador213
    Implements IVisualizador

    ''' <summary>
    ''' The version is kept as text, not as a number.
    ''' </summary>
    Private _Version As String
    Private _DTSN As Int32
    Private _Fecha As Date
    Private _DeviceSerialNumber As String
    Private _DeviceFunction As Int32
    ''' <summary>
    ''' Supplier, brand and model are nullable, so they can stay unset; the other numeric fields
    ''' default to 0.
    ''' </summary>
    Private _DeviceSupplier As Int32?
    Private _Marca As Int32?
    Private _Modelo As Int32?
    Private _BootVersion As Int32
    Private _AppVersion As Int32
    Private _ConfigurationVersion As Int32



    ''' <summary>
    ''' Returns 213 on every call, whatever data the object holds.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 213
        End Get
    End Property
    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Configuración de dispositivos externos"
        End Get
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN As Int32 Implements IVisualizador.DTSN
        Get
            Return _DTSN
        End Get
        Set(value As Int32)
            _DTSN = value
        End Set
    End Property

    ''' <summary>
    ''' FECHA is not declared with Implements, so code that works only through IVisualizador cannot
    ''' read it.
    ''' </summary>
    Public Property FECHA As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property DEVICE_SERIAL_NUMBER As String
        Get
            Return _DeviceSerialNumber
        End Get
        Set(value As String)
            _DeviceSerialNumber = value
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

    ''' <summary>
    ''' The property name is spelled DEVICE_SUPLIER, while the backing field is _DeviceSupplier;
    ''' callers must use the property's spelling.
    ''' </summary>
    Public Property DEVICE_SUPLIER As Integer?
        Get
            Return _DeviceSupplier
        End Get
        Set(value As Integer?)
            _DeviceSupplier = value
        End Set
    End Property

    Public Property MARCA As Integer?
        Get
            Return _Marca
        End Get
        Set(value As Integer?)
            _Marca = value
        End Set
    End Property

    Public Property MODELO As Integer?
        Get
            Return _Modelo
        End Get
        Set(value As Integer?)
            _Modelo = value
        End Set
    End Property

    Public Property BOOT_VERSION As Integer
        Get
            Return _BootVersion
        End Get
        Set(value As Integer)
            _BootVersion = value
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

    Public Property CONFIGURATION_VERSION As Integer
        Get
            Return _ConfigurationVersion
        End Get
        Set(value As Integer)
            _ConfigurationVersion = value
        End Set
    End Property
End Class
