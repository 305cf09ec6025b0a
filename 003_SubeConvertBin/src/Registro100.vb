''' <summary>
''' Parses record type 100, the header record of a binary file, which its visualizer labels as the
''' start of the binary. The version byte at start+1 is checked first and only 4 to 6 are accepted,
''' then the fields are read in a fixed order from start+2. Each of the two Leer overloads copies
''' header data into its target file object: device, EOD, hotlist and line versions, and validator
''' details when the device function is Validador. Each also increments the per-day record counter
''' for the record's date and fills a RegistroVisualizador100 with every field for display.
''' VerificarVersion must run before any field is read, since it sets _Version and _Size, and
''' problems are reported by returning False with _MessageError set rather than by throwing.
''' </summary>
Class Registro100
Inherits RegistroSube


    Public Sub New()
        MyBase.new()

        ' The size stays 0 until VerificarVersion accepts a version, so a freshly built instance
        ' reports no length until a record has been checked.
        MyBase._Size = 0
    End Sub

    ''' <summary>
    ''' Reads the version byte that follows the one-byte register type, stores it in _Version and,
    ''' only when it is accepted, sets the fixed record size; both Leer overloads call this first
    ''' and stop if it returns False.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        Me._Version = Read1(byteData, start + 1)

        ' Accepted range is inclusive 4 to 6: a version of 5 passes, while 3 or 7 fills the error
        ' message with the position and the version read and returns False without touching _Size.
        If Me._Version < 4 OrElse Me._Version > 6 Then
            Me._MessageError = "El registro 100 en la posición " & start & " leído tiene una versión no soportada (" & Me._Version & ")"
            Return False
        End If

        ' Every supported version (4, 5 and 6) is given the same size of 102, so the layout read
        ' in Leer does not vary with the version.
        Me._Size = 102

        Return True
    End Function

    ''' <summary>
    ''' Lee el contenido de un registro 100 y lo asigna al objeto file
    ''' </summary>
    ''' <param name="byteData">Binario</param>
    ''' <param name="start"> Posición en donde se encuentra el registro 100</param>
    ''' <returns>Verdadero si se pudo leer sin problemas. Caso contrario devuelve falso.</returns>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        ' Every failure inside, including out-of-range reads on a short byte array or a bad file
        ' name split, is turned into a False result with a message instead of propagating to the
        ' caller.
        Try
            'Controla version del registro
            If Not VerificarVersion(byteData, start) Then Return False

            'Lo saltea por que ya lo leyó en el metodo VerificarVersion
            'REGISTER TYPE = 1 byte
            'RECORD VERSION = 1 byte
            start += 2

            'Obtiene cada uno de los datos 
            Dim systemId As Integer = Read2(byteData, start)
            ' All of the reads share the start variable and run in record field order; inserting,
            ' removing or reordering one shifts the value every later variable receives, so this
            ' sequence must follow the record layout exactly and match the other overload.
            Dim fecha As DateTime = ReadDate(byteData, start)
            Dim fileLayoutId As Integer = Read2(byteData, start)
            Dim fileSequenceNumber As Integer = Read2(byteData, start)
            Dim EOD As Integer = Read2(byteData, start)
            Dim locationId As Integer = Read4(byteData, start)
            Dim deviceFunction As Integer = Read1(byteData, start)
            Dim modelHw As Integer = Read1(byteData, start)
            Dim deviceSerialNumber As Integer = Read4(byteData, start)
            Dim internalSamSerialNumber As Long = Read8(byteData, start)
            Dim samSerialNumber As Integer = Read4(byteData, start)
            Dim cipherCode As Integer = Read1(byteData, start)
            Dim deviceSupplier As Integer = Read1(byteData, start)
            Dim tspId As Integer = Read2(byteData, start)
            Dim syndicate As Integer = Read2(byteData, start)
            Dim city As Integer = Read1(byteData, start)
            Dim indexKey As Integer = Read1(byteData, start)
            Dim crcBoot As Integer = Read2(byteData, start)
            Dim crcOs As Integer = Read2(byteData, start)
            Dim libraryVersion As Integer = Read2(byteData, start)
            Dim bootVersion As Integer = Read2(byteData, start)
            Dim osVersion As Integer = Read2(byteData, start)
            Dim appVersion As Integer = Read2(byteData, start)
            Dim wlanVersion As Integer = Read16(byteData, start)
            Dim samFwInformation As Integer = Read20(byteData, start)
            Dim datCertificate As Integer = Read2(byteData, start)
            Dim hotListVersion As Integer = Read2(byteData, start)
            Dim rechargeVersion As Integer = Read2(byteData, start)
            Dim lineVersion As Integer = Read2(byteData, start)
            Dim idKeyVersion As Integer = Read2(byteData, start)

            'Datos de cabecera
            fileData.Dispositivo = deviceSerialNumber
            ' A negative device serial is treated as unusable, and the device number is taken from
            ' the fifth underscore-separated part of the file name instead: for a name such as
            ' "A_B_C_D_12345_E.bin" the part at index 4 is "12345". A name with fewer than five
            ' parts throws and ends in the Catch below.
            If Decimal.Parse(fileData.Dispositivo) < 0 Then
                fileData.Dispositivo = CLng(fileData.Archivo.Split("_"c)(4))
            End If
            ' EOD, hotlist version and line version are copied to the file object on every call,
            ' so if several type 100 records appear, the last one read wins.
            fileData.EOD = EOD
            fileData.VersionHotList = hotListVersion
            fileData.VersionLine = lineVersion

            'Obtiene la versiones del primer registro
            If deviceFunction = RegistroSube.DeviceFunction.Validador Then
                ' Validator details are filled only for records whose device function equals the
                ' Validador code; for other device kinds the Validador object is left untouched.
                ' The supplier code is stored both as supplier and as brand, and the library
                ' version is kept as the configuration version.
                fileData.Validador.NumeroSerie = deviceSerialNumber
                fileData.Validador.Proveedor = deviceSupplier
                fileData.Validador.Marca = deviceSupplier
                fileData.Validador.Modelo = modelHw
                fileData.Validador.VersionBoot = bootVersion
                fileData.Validador.VersionApp = appVersion
                fileData.Validador.VersionConfig = libraryVersion
            End If

            ' se agrega el registro contabilizar dia
            Dim registrosDeFecha = (From p In fileData.RegistrosPorFecha Where p.Fecha = fecha.Date).FirstOrDefault()

            ' Records are grouped per calendar day using fecha.Date, so a record at 08:00 and
            ' another at 21:30 on the same day share one RegistrosFecha2 entry; the entry is
            ' created and added only when no entry for that day exists yet.
            If (IsNothing(registrosDeFecha)) Then
                registrosDeFecha = New RegistrosFecha2(fecha.Date)
                fileData.RegistrosPorFecha.Add(registrosDeFecha)
            End If

            ' Counts this record toward its day, so the first record of a day leaves Registros at
            ' 1 and a second one raises it to 2.
            registrosDeFecha.Registros += 1

            Me._RegistroVisualizador = New RegistroVisualizador100
            Me._RegistroVisualizador.RECORD_VERSION = Me._Version
            Me._RegistroVisualizador.FECHA = fecha

            'Almacena el resultado
            Dim visualizador As RegistroVisualizador100 = New RegistroVisualizador100
            ' The visualizer receives every parsed field, including those not copied to fileData
            ' (system id, location, SAM data, CRCs and the other versions), so it is the only
            ' place where the full record remains available after Leer.
            visualizador.RECORD_VERSION = Me._Version
            visualizador.FECHA = fecha
            visualizador.SYSTEM_ID = systemId
            visualizador.FILE_LAYOUT_ID = fileLayoutId
            visualizador.FILE_SEQUENCE_NUMBER = fileSequenceNumber
            visualizador.EOD = EOD
            visualizador.LOCATION_ID = locationId
            visualizador.DEVICE_FUNCTION = deviceFunction
            visualizador.MODEL_HW = modelHw
            visualizador.DEVICE_SERIAL_NUMBER = deviceSerialNumber
            visualizador.INTERNAL_SAM_SERIAL_NUMBER = internalSamSerialNumber
            visualizador.SAM_SERIAL_NUMBER = samSerialNumber
            visualizador.CIPHER_CODE = cipherCode
            visualizador.DEVICE_SUPPLIER = deviceSupplier
            visualizador.TSP_ID = tspId
            visualizador.SYNDICATE = syndicate
            visualizador.CITY = city
            visualizador.INDEX_KEY = indexKey
            visualizador.CRC_BOOT = crcBoot
            visualizador.CRC_OS = crcOs
            visualizador.LIBRARY_VERSION = libraryVersion
            visualizador.BOOT_VERSION = bootVersion
            visualizador.OS_VERSION = osVersion
            visualizador.APP_VERSION = appVersion
            visualizador.WLAN_VERSION = wlanVersion
            visualizador.SAM_FW_INFORMATION = samFwInformation
            visualizador.DATA_CERTIFICATE = datCertificate
            visualizador.HOTLIST_VERSION = hotListVersion
            visualizador.RECHARGE_VERSION = rechargeVersion
            visualizador.LINE_VERSION = lineVersion
            visualizador.ID_KEY_VERSION = idKeyVersion

            ' Leaves the complete visualizer as the result of this record, replacing the partial
            ' one built just above.
            Me._RegistroVisualizador = visualizador

            Return True
        Catch ex As Exception
            ' The message includes the value of start at the time of failure and the exception
            ' text; the caller gets False and must read _MessageError to learn what went wrong.
            Me._MessageError = String.Format("Error con lectura de registro 100 en posición {0}: {1}", start, ex.Message)

            Return False
        End Try
    End Function


#Region "Metodos vieja estructura FileDataView"
    ''' <summary>
    ''' Same parsing as the ArchivoBinario overload, but it writes into the FileDataView structure:
    ''' it also stores the file sequence number as IdArchivo, keeps the device as a padded string
    ''' and counts days with RegistrosFecha instead of RegistrosFecha2.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        Try
            'Controla version del registro
            If Not VerificarVersion(byteData, start) Then Return False

            'Lo saltea por que ya lo leyó en el metodo VerificarVersion
            'REGISTER TYPE = 1 byte
            'RECORD VERSION = 1 byte
            start += 2

            'Obtiene cada uno de los datos 
            Dim systemId As Integer = Read2(byteData, start)
            ' These reads must keep the same order and widths as the ArchivoBinario overload so
            ' both structures decode the same bytes into the same values.
            Dim fecha As DateTime = ReadDate(byteData, start)
            Dim fileLayoutId As Integer = Read2(byteData, start)
            Dim fileSequenceNumber As Integer = Read2(byteData, start)
            Dim EOD As Integer = Read2(byteData, start)
            Dim locationId As Integer = Read4(byteData, start)
            Dim deviceFunction As Integer = Read1(byteData, start)
            Dim modelHw As Integer = Read1(byteData, start)
            Dim deviceSerialNumber As Integer = Read4(byteData, start)
            Dim internalSamSerialNumber As Long = Read8(byteData, start)
            Dim samSerialNumber As Integer = Read4(byteData, start)
            Dim cipherCode As Integer = Read1(byteData, start)
            Dim deviceSupplier As Integer = Read1(byteData, start)
            Dim tspId As Integer = Read2(byteData, start)
            Dim syndicate As Integer = Read2(byteData, start)
            Dim city As Integer = Read1(byteData, start)
            Dim indexKey As Integer = Read1(byteData, start)
            Dim crcBoot As Integer = Read2(byteData, start)
            Dim crcOs As Integer = Read2(byteData, start)
            Dim libraryVersion As Integer = Read2(byteData, start)
            Dim bootVersion As Integer = Read2(byteData, start)
            Dim osVersion As Integer = Read2(byteData, start)
            Dim appVersion As Integer = Read2(byteData, start)
            Dim wlanVersion As Integer = Read16(byteData, start)
            Dim samFwInformation As Integer = Read20(byteData, start)
            Dim datCertificate As Integer = Read2(byteData, start)
            Dim hotListVersion As Integer = Read2(byteData, start)
            Dim rechargeVersion As Integer = Read2(byteData, start)
            Dim lineVersion As Integer = Read2(byteData, start)
            Dim idKeyVersion As Integer = Read2(byteData, start)

            'Datos de cabecera
            fileData.IdArchivo = fileSequenceNumber
            ' The "D10" format pads the serial to ten digits, so 42 becomes "0000000042"; a
            ' negative serial such as -5 becomes "-0000000005", which parses back as a negative
            ' number and triggers the file name fallback below.
            fileData.Dispositivo = deviceSerialNumber.ToString("D10")
            If Decimal.Parse(fileData.Dispositivo) < 0 Then
                ' The fallback keeps the fifth underscore-separated part of the file name as text,
                ' without the numeric conversion used in the other overload.
                fileData.Dispositivo = fileData.Archivo.Split("_"c)(4)
            End If
            fileData.numeroEOD = EOD
            fileData.versionHotList = hotListVersion
            fileData.versionLine = lineVersion

            'Obtiene la versiones del primer registro
            If deviceFunction = RegistroSube.DeviceFunction.Validador Then
                ' Validator fields are set only when the device function is Validador, with the
                ' same mapping as the other overload: supplier code is used twice, and the library
                ' version is stored as the configuration version.
                fileData.validadorNumeroSerie = deviceSerialNumber
                fileData.validadorProveedor = deviceSupplier
                fileData.validadorMarca = deviceSupplier
                fileData.validadorModelo = modelHw
                fileData.validadorBootVersion = bootVersion
                fileData.validadorAppVersion = appVersion
                fileData.validadorConfigurationVersion = libraryVersion
            End If


            ' se agrega el registro contabilizar dia
            Dim registrosDeFecha = (From p In fileData.RegistrosPorFecha Where p.Fecha = fecha.Date).FirstOrDefault()

            If (IsNothing(registrosDeFecha)) Then
                ' A new day entry is created only when none matches fecha.Date, so repeated
                ' records of one day increase a single counter rather than adding duplicates.
                registrosDeFecha = New RegistrosFecha(fecha.Date)
                fileData.RegistrosPorFecha.Add(registrosDeFecha)
            End If
            registrosDeFecha.Registros += 1


            Me._RegistroVisualizador = New RegistroVisualizador100
            Me._RegistroVisualizador.RECORD_VERSION = Me._Version
            Me._RegistroVisualizador.FECHA = fecha

            'Almacena el resultado
            Dim visualizador As RegistroVisualizador100 = New RegistroVisualizador100
            ' Each parsed value is copied into the display object; the INTERNAL_SAM_SERIAL_NUMBER,
            ' WLAN_VERSION and SAM_FW_INFORMATION properties are strings, so these numbers are
            ' converted to text on assignment.
            visualizador.RECORD_VERSION = Me._Version
            visualizador.FECHA = fecha
            visualizador.SYSTEM_ID = systemId
            visualizador.FILE_LAYOUT_ID = fileLayoutId
            visualizador.FILE_SEQUENCE_NUMBER = fileSequenceNumber
            visualizador.EOD = EOD
            visualizador.LOCATION_ID = locationId
            visualizador.DEVICE_FUNCTION = deviceFunction
            visualizador.MODEL_HW = modelHw
            visualizador.DEVICE_SERIAL_NUMBER = deviceSerialNumber
            visualizador.INTERNAL_SAM_SERIAL_NUMBER = internalSamSerialNumber
            visualizador.SAM_SERIAL_NUMBER = samSerialNumber
            visualizador.CIPHER_CODE = cipherCode
            visualizador.DEVICE_SUPPLIER = deviceSupplier
            visualizador.TSP_ID = tspId
            visualizador.SYNDICATE = syndicate
            visualizador.CITY = city
            visualizador.INDEX_KEY = indexKey
            visualizador.CRC_BOOT = crcBoot
            visualizador.CRC_OS = crcOs
            visualizador.LIBRARY_VERSION = libraryVersion
            visualizador.BOOT_VERSION = bootVersion
            visualizador.OS_VERSION = osVersion
            visualizador.APP_VERSION = appVersion
            visualizador.WLAN_VERSION = wlanVersion
            visualizador.SAM_FW_INFORMATION = samFwInformation
            visualizador.DATA_CERTIFICATE = datCertificate
            visualizador.HOTLIST_VERSION = hotListVersion
            visualizador.RECHARGE_VERSION = rechargeVersion
            visualizador.LINE_VERSION = lineVersion
            visualizador.ID_KEY_VERSION = idKeyVersion

            ' The full visualizer becomes this record's result, as in the ArchivoBinario overload.
            Me._RegistroVisualizador = visualizador

            Return True
        Catch ex As Exception
            Me._MessageError = String.Format("Error con lectura de registro 100 en posición {0}: {1}", start, ex.Message)

            Return False
        End Try
    End Function

#End Region

End Class

''' <summary>
''' Holds the decoded fields of one type 100 record for display through IVisualizador, with fixed
''' TIPO and DESCRIPCION and description lookups for the device function and supplier codes.
''' </summary>
Public Class RegistroVisualizador100
Implements IVisualizador

    ''' <summary>
    ''' The version, internal SAM serial, WLAN version and SAM firmware fields are kept as strings,
    ''' while the other record fields stay integers.
    ''' </summary>
    Private _Version As String
    Private _SystemID As Integer
    Private _Fecha As DateTime
    Private _FileLayoutID As Integer
    Private _FileSequenceNumber As Integer
    Private _EOD As Integer
    Private _LocationID As Integer
    Private _DeviceFunction As Integer
    Private _ModelHW As Integer
    Private _DeviceSerialNumber As Integer
    Private _InternalSAMSerialNumber As String
    Private _SamSerialNumber As Integer
    Private _CipherCode As Integer
    Private _DeviceSupplier As Integer
    Private _TSP_ID As Integer
    Private _Syndicate As Integer
    Private _City As Integer
    Private _IndexKey As Integer
    Private _CrcBoot As Integer
    Private _CrcOS As Integer
    Private _LibraryVersion As Integer
    Private _BootVersion As Integer
    Private _OSVersion As Integer
    Private _AppVersion As Integer
    Private _WlanVersion As String
    Private _SamFwInformation As String
    Private _DatCertificate As Integer
    Private _HotListVersion As Integer
    Private _RechargeVersion As Integer
    Private _LineVersion As Integer
    Private _IdKeyVersion As Integer

    ''' <summary>
    ''' Always 100, the record type this visualizer describes, whatever values were assigned.
    ''' </summary>
    Public ReadOnly Property TIPO() As Short Implements IVisualizador.TIPO
        Get
            Return 100
        End Get
    End Property

    ''' <summary>
    ''' Fixed text describing the record, shown alongside the type.
    ''' </summary>
    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Inicio del binario"
        End Get
    End Property

    Public Property RECORD_VERSION() As String Implements IVisualizador.RECORD_VERSION
        Get
            Return Me._Version
        End Get
        Set(ByVal value As String)
            Me._Version = value
        End Set
    End Property

    Public Property SYSTEM_ID() As Integer
        Get
            Return Me._SystemID
        End Get
        Set(ByVal value As Integer)
            Me._SystemID = value
        End Set
    End Property

    Public Property FECHA() As Date
        Get
            Return Me._Fecha
        End Get
        Set(ByVal value As Date)
            Me._Fecha = value
        End Set
    End Property

    Public Property FILE_LAYOUT_ID() As Integer
        Get
            Return Me._FileLayoutID
        End Get
        Set(ByVal value As Integer)
            Me._FileLayoutID = value
        End Set
    End Property

    Public Property FILE_SEQUENCE_NUMBER() As Integer
        Get
            Return Me._FileSequenceNumber
        End Get
        Set(ByVal value As Integer)
            Me._FileSequenceNumber = value
        End Set
    End Property

    Public Property EOD() As Integer
        Get
            Return Me._EOD
        End Get
        Set(ByVal value As Integer)
            Me._EOD = value
        End Set
    End Property

    Public Property LOCATION_ID() As Integer
        Get
            Return Me._LocationID
        End Get
        Set(ByVal value As Integer)
            Me._LocationID = value
        End Set
    End Property

    Public Property DEVICE_FUNCTION() As Integer
        Get
            Return Me._DeviceFunction
        End Get
        Set(ByVal value As Integer)
            Me._DeviceFunction = value
        End Set
    End Property

    ''' <summary>
    ''' Turns the device function code into a readable name, computed on every read from the stored
    ''' code, so it follows any later change to DEVICE_FUNCTION.
    ''' </summary>
    Public ReadOnly Property DEVICE_FUNCTION_DES() As String
        Get
            Select Case Me._DeviceFunction
                Case 1
                    Return "Valiador"
                Case 2
                    Return "Terminal de Autogestión"
                Case 3
                    Return "Terminal de Consulta"
                Case 4
                    Return "POS"
                ' Codes 5 through 9 share one label, so for example 7 returns "Reservado".
                Case 5 To 9
                    Return "Reservado"
                Case 10
                    Return "Molinete Subte"
                Case 11
                    Return "Molinete FFCC"
                Case 12
                    Return "Totem"
                Case 13
                    Return "Terminal de Inspección (TMI)"
                Case 14
                    Return "Vending"
                Case 15
                    Return "Taxi"
                Case 16
                    Return "Autoventa ADIF"
                Case 17
                    Return "Micropago"
                Case 18
                    Return "SAM Virtual"
                Case 19
                    Return "Consola SUBE/GPS"
                Case 20
                    Return "Totem Etapa II"
                Case 21
                    Return "Mobile"
                ' Any code not listed, such as 0, a negative value or 22 and above, returns "N/S".
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    Public Property MODEL_HW() As Integer
        Get
            Return Me._ModelHW
        End Get
        Set(ByVal value As Integer)
            Me._ModelHW = value
        End Set
    End Property

    Public Property DEVICE_SERIAL_NUMBER() As Integer
        Get
            Return Me._DeviceSerialNumber
        End Get
        Set(ByVal value As Integer)
            Me._DeviceSerialNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Receives a 64-bit number from Leer and keeps it as text.
    ''' </summary>
    Public Property INTERNAL_SAM_SERIAL_NUMBER() As String
        Get
            Return Me._InternalSAMSerialNumber
        End Get
        Set(ByVal value As String)
            Me._InternalSAMSerialNumber = value
        End Set
    End Property

    Public Property SAM_SERIAL_NUMBER() As Integer
        Get
            Return Me._SamSerialNumber
        End Get
        Set(ByVal value As Integer)
            Me._SamSerialNumber = value
        End Set
    End Property

    Public Property CIPHER_CODE() As Integer
        Get
            Return Me._CipherCode
        End Get
        Set(ByVal value As Integer)
            Me._CipherCode = value
        End Set
    End Property

    Public Property DEVICE_SUPPLIER() As Integer
        Get
            Return Me._DeviceSupplier
        End Get
        Set(ByVal value As Integer)
            Me._DeviceSupplier = value
        End Set
    End Property

    ''' <summary>
    ''' The supplier name comes from CodigosHelper for the stored supplier code and is looked up on
    ''' every read.
    ''' </summary>
    Public ReadOnly Property DEVICE_SUPPLIER_DES() As String
        Get
            Return CodigosHelper.GetDeviceSupplierName(Me._DeviceSupplier)
        End Get
    End Property

    Public Property TSP_ID() As Integer
        Get
            Return Me._TSP_ID
        End Get
        Set(ByVal value As Integer)
            Me._TSP_ID = value
        End Set
    End Property

    Public Property SYNDICATE() As Integer
        Get
            Return Me._Syndicate
        End Get
        Set(ByVal value As Integer)
            Me._Syndicate = value
        End Set
    End Property

    Public Property CITY() As Integer
        Get
            Return Me._City
        End Get
        Set(ByVal value As Integer)
            Me._City = value
        End Set
    End Property

    Public Property INDEX_KEY() As Integer
        Get
            Return Me._IndexKey
        End Get
        Set(ByVal value As Integer)
            Me._IndexKey = value
        End Set
    End Property

    Public Property CRC_BOOT() As Integer
        Get
            Return Me._CrcBoot
        End Get
        Set(ByVal value As Integer)
            Me._CrcBoot = value
        End Set
    End Property

    Public Property CRC_OS() As Integer
        Get
            Return Me._CrcOS
        End Get
        Set(ByVal value As Integer)
            Me._CrcOS = value
        End Set
    End Property

    Public Property LIBRARY_VERSION() As Integer
        Get
            Return Me._LibraryVersion
        End Get
        Set(ByVal value As Integer)
            Me._LibraryVersion = value
        End Set
    End Property

    Public Property BOOT_VERSION() As Integer
        Get
            Return Me._BootVersion
        End Get
        Set(ByVal value As Integer)
            Me._BootVersion = value
        End Set
    End Property

    Public Property OS_VERSION() As Integer
        Get
            Return Me._OSVersion
        End Get
        Set(ByVal value As Integer)
            Me._OSVersion = value
        End Set
    End Property

    Public Property APP_VERSION() As Integer
        Get
            Return Me._AppVersion
        End Get
        Set(ByVal value As Integer)
            Me._AppVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Leer assigns an integer here, so the stored text is that number's string form.
    ''' </summary>
    Public Property WLAN_VERSION() As String
        Get
            Return Me._WlanVersion
        End Get
        Set(ByVal value As String)
            Me._WlanVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Filled from an integer in Leer, so it holds the decimal text of that value.
    ''' </summary>
    Public Property SAM_FW_INFORMATION() As String
        Get
            Return Me._SamFwInformation
        End Get
        Set(ByVal value As String)
            Me._SamFwInformation = value
        End Set
    End Property

    Public Property DATA_CERTIFICATE() As Integer
        Get
            Return Me._DatCertificate
        End Get
        Set(ByVal value As Integer)
            Me._DatCertificate = value
        End Set
    End Property

    Public Property HOTLIST_VERSION() As Integer
        Get
            Return Me._HotListVersion
        End Get
        Set(ByVal value As Integer)
            Me._HotListVersion = value
        End Set
    End Property

    Public Property RECHARGE_VERSION() As Integer
        Get
            Return Me._RechargeVersion
        End Get
        Set(ByVal value As Integer)
            Me._RechargeVersion = value
        End Set
    End Property

    Public Property LINE_VERSION() As Integer
        Get
            Return Me._LineVersion
        End Get
        Set(ByVal value As Integer)
            Me._LineVersion = value
        End Set
    End Property

    Public Property ID_KEY_VERSION() As Integer
        Get
            Return Me._IdKeyVersion
        End Get
        Set(ByVal value As Integer)
            Me._IdKeyVersion = value
        End Set
    End Property

    ''' <summary>
    ''' This record has no DTSN: the getter always returns -1 and the setter discards any value, so
    ''' setting DTSN has no effect.
    ''' </summary>
    Public Property DTSN() As Integer Implements IVisualizador.DTSN
        Get
            Return -1
        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
End Class
