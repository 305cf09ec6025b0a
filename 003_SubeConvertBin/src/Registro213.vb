''' <summary>
''' Información de Configuración de Dispositivos
''' </summary>
Friend Class Registro213
    Inherits RegistroSube

    ''' <summary>
    ''' _Size stays 0 until VerificarVersion sets it from the version byte.
    ''' </summary>
    Sub New()
        _Size = 0
    End Sub

    ''' <summary>
    ''' Reads the version from the byte after the record's first byte without moving start and sets
    ''' the record size: 24, 26, 27 or 45 bytes for versions 1 to 4. Any other version fails with a
    ''' message naming the record's position and the version read.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)

        Select Case _Version
            Case 1 '22
                _Size = 24
            Case 2 '24
                _Size = 26
            Case 3 '25
                _Size = 27
            Case 4 '43
                _Size = 45
            Case Else
                _MessageError = "El registro 213 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
                Return False
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Fills one device slot of an ArchivoBinario: the version decides the layout and which fields
    ''' exist, and the function byte then decides which slot receives them. With no Try here, an
    ''' index past the end of byteData raises to the caller rather than returning False with a
    ''' message.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then
            Return False
        End If

        Dim registro_number As String
        Dim registro_function As Integer
        ' Nullable so fields absent from a version stay Nothing: brand is read only in versions 3
        ' and 4, so versions 1 and 2 pass Nothing to Marca and MARCA.
        Dim registro_supplier, registro_brand, registro_model As Integer?
        Dim registro_bootVersion, registro_appVersion, registro_configVersion As Integer

        ' DTSN and date precede the version-specific fields in every version, so they are read the
        ' same way for all four.
        start += 2
        Dim registro_DTSN As Integer = Read4(byteData, start)
        Dim registro_fecha As DateTime = ReadDate(byteData, start)

        ' Versions 1 to 3 index single bytes at fixed offsets from the record's first byte, 10
        ' bytes before start here; building those arrays does not move start. Version 1 has a
        ' 4-byte serial number, which ends the version fields at +21.
        If _Version < 4 Then start -= 10
        ' Version 1 has no brand byte: function sits at +14 and supplier at +15, followed by boot,
        ' app and configuration versions as 2-byte pairs.
        If _Version = 1 Then
            registro_number = ReadDWORD({byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13)})
            registro_function = ReadBYTE({byteData(start + 14)})
            registro_supplier = ReadBYTE({byteData(start + 15)})
            registro_bootVersion = ReadWORD({byteData(start + 16), byteData(start + 17)})
            registro_appVersion = ReadWORD({byteData(start + 18), byteData(start + 19)})
            registro_configVersion = ReadWORD({byteData(start + 20), byteData(start + 21)})
        ElseIf _Version = 2 Then
            ' Version 2 widens the serial number to 8 bytes at +10..+17, moving every later field
            ' 4 bytes on: function goes from +14 to +18 and configuration ends at +25, so offsets
            ' 0..25 span 26 bytes, matching _Size.
            registro_number = ReadByte8({byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13), byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17)})
            registro_function = ReadBYTE({byteData(start + 18)})
            registro_supplier = ReadBYTE({byteData(start + 19)})
            registro_bootVersion = ReadWORD({byteData(start + 20), byteData(start + 21)})
            registro_appVersion = ReadWORD({byteData(start + 22), byteData(start + 23)})
            registro_configVersion = ReadWORD({byteData(start + 24), byteData(start + 25)})
        ElseIf _Version = 3 Then
            ' Version 3 is version 2 with a brand byte inserted at +20, pushing the three version
            ' pairs one byte on so configuration ends at +26; offsets 0..26 span 27 bytes,
            ' matching _Size.
            registro_number = ReadByte8({byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13), byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17)})
            registro_function = ReadBYTE({byteData(start + 18)})
            registro_supplier = ReadBYTE({byteData(start + 19)})
            registro_brand = ReadBYTE({byteData(start + 20)})
            registro_bootVersion = ReadWORD({byteData(start + 21), byteData(start + 22)})
            registro_appVersion = ReadWORD({byteData(start + 23), byteData(start + 24)})
            registro_configVersion = ReadWORD({byteData(start + 25), byteData(start + 26)})
        ElseIf _Version = 4 Then
            ' Version 4 skips the rewind and reads on from start field by field, so the order of
            ' these calls is the layout; like version 3 it also reads a brand.
            registro_number = Read8String(byteData, start)
            registro_function = Read1(byteData, start)
            registro_supplier = Read1(byteData, start)
            registro_brand = Read1(byteData, start)
            registro_bootVersion = Read2(byteData, start)
            registro_appVersion = Read20(byteData, start)
            registro_configVersion = Read2(byteData, start)
        End If

        ' The function byte picks the device slot; a later record with the same function
        ' overwrites that slot, so the last one read wins.
        Select Case registro_function
            Case FuncionDispositivoExterno.Teclado
                fileData.Teclado.NumeroSerie = registro_number
                fileData.Teclado.Proveedor = registro_supplier
                fileData.Teclado.Marca = registro_brand
                fileData.Teclado.Modelo = registro_model
                fileData.Teclado.VersionBoot = registro_bootVersion
                fileData.Teclado.VersionApp = registro_appVersion
                fileData.Teclado.VersionConfig = registro_configVersion
            Case FuncionDispositivoExterno.LectorGrabador
                fileData.LectoGrabador.NumeroSerie = registro_number
                fileData.LectoGrabador.Proveedor = registro_supplier
                fileData.LectoGrabador.Marca = registro_brand
                fileData.LectoGrabador.Modelo = registro_model
                fileData.LectoGrabador.VersionBoot = registro_bootVersion
                fileData.LectoGrabador.VersionApp = registro_appVersion
                fileData.LectoGrabador.VersionConfig = registro_configVersion
            ' Wi-Fi records land in this empty case and change no slot, as do function values not
            ' listed; both are still counted per day and shown below.
            Case FuncionDispositivoExterno.Modulo_WiFi
            Case FuncionDispositivoExterno.Modulo_GPS
                fileData.Gps.NumeroSerie = registro_number
                fileData.Gps.Proveedor = registro_supplier
                fileData.Gps.Marca = registro_brand
                fileData.Gps.Modelo = registro_model
                fileData.Gps.VersionBoot = registro_bootVersion
                fileData.Gps.VersionApp = registro_appVersion
                fileData.Gps.VersionConfig = registro_configVersion
            Case FuncionDispositivoExterno.Modulo_GSM_GPRS
                fileData.Gprs.NumeroSerie = registro_number
                fileData.Gprs.Proveedor = registro_supplier
                fileData.Gprs.Marca = registro_brand
                fileData.Gprs.Modelo = registro_model
                fileData.Gprs.VersionBoot = registro_bootVersion
                fileData.Gprs.VersionApp = registro_appVersion
                fileData.Gprs.VersionConfig = registro_configVersion
            Case FuncionDispositivoExterno.Mounting_Kit
                fileData.MountingKit.NumeroSerie = registro_number
                fileData.MountingKit.Proveedor = registro_supplier
                fileData.MountingKit.Marca = registro_brand
                fileData.MountingKit.Modelo = registro_model
                fileData.MountingKit.VersionBoot = registro_bootVersion
                fileData.MountingKit.VersionApp = registro_appVersion
                fileData.MountingKit.VersionConfig = registro_configVersion
        End Select

        ' Counts records per calendar day: the time is dropped before matching, so two records
        ' from the same day share one entry, and a day seen for the first time gets a new entry
        ' before the increment.
        Dim currDateData As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x As RegistrosFecha2) x.Fecha = registro_fecha.Date).FirstOrDefault
        If IsNothing(currDateData) Then
            currDateData = New RegistrosFecha2(registro_fecha.Date)
            fileData.RegistrosPorFecha.Add(currDateData)
        End If
        currDateData.Registros += 1

        ' Receives every decoded field, including those the function byte stored in no slot, so
        ' Wi-Fi and unlisted devices still appear here.
        _RegistroVisualizador = New RegistroVisualizador213 With {
            .RECORD_VERSION = _Version,
            .DTSN = registro_DTSN,
            .FECHA = registro_fecha,
            .DEVICE_SERIAL_NUMBER = registro_number,
            .DEVICE_FUNCTION = registro_function,
            .DEVICE_SUPLIER = registro_supplier,
            .MARCA = registro_brand,
            .MODELO = registro_model,
            .BOOT_VERSION = registro_bootVersion,
            .APP_VERSION = registro_appVersion,
            .CONFIGURATION_VERSION = registro_configVersion
        }

        Return True
    End Function

    ''' <summary>
    ''' Same decoding as the ArchivoBinario overload, byte for byte; only the destinations differ,
    ''' with FileDataView holding each device as flat fields named by device prefix and day entries
    ''' as RegistrosFecha. A layout change has to be made in both overloads.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then
            Return False
        End If

        Dim registro_number As String
        Dim registro_function As Integer
        Dim registro_supplier, registro_brand, registro_model As Integer?
        Dim registro_bootVersion, registro_appVersion, registro_configVersion As Integer

        start += 2
        Dim registro_DTSN As Integer = Read4(byteData, start)
        Dim registro_fecha As DateTime = ReadDate(byteData, start)

        ' Versions 1 to 3 use fixed byte offsets from the record's first byte, as in the other
        ' overload. A short buffer throws, since there is no Try.
        If _Version < 4 Then start -= 10
        ' Offsets match the other overload: version 1 has a 4-byte serial number, so function sits
        ' at +14.
        If _Version = 1 Then
            registro_number = ReadDWORD({byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13)})
            registro_function = ReadBYTE({byteData(start + 14)})
            registro_supplier = ReadBYTE({byteData(start + 15)})
            registro_bootVersion = ReadWORD({byteData(start + 16), byteData(start + 17)})
            registro_appVersion = ReadWORD({byteData(start + 18), byteData(start + 19)})
            registro_configVersion = ReadWORD({byteData(start + 20), byteData(start + 21)})
        ElseIf _Version = 2 Then
            ' The 8-byte serial number at +10..+17 puts version 2's later fields 4 bytes further
            ' on than in version 1.
            registro_number = ReadByte8({byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13), byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17)})
            registro_function = ReadBYTE({byteData(start + 18)})
            registro_supplier = ReadBYTE({byteData(start + 19)})
            registro_bootVersion = ReadWORD({byteData(start + 20), byteData(start + 21)})
            registro_appVersion = ReadWORD({byteData(start + 22), byteData(start + 23)})
            registro_configVersion = ReadWORD({byteData(start + 24), byteData(start + 25)})
        ElseIf _Version = 3 Then
            ' The brand byte at +20 makes version 3's version pairs end at +26 instead of +25.
            registro_number = ReadByte8({byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13), byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17)})
            registro_function = ReadBYTE({byteData(start + 18)})
            registro_supplier = ReadBYTE({byteData(start + 19)})
            registro_brand = ReadBYTE({byteData(start + 20)})
            registro_bootVersion = ReadWORD({byteData(start + 21), byteData(start + 22)})
            registro_appVersion = ReadWORD({byteData(start + 23), byteData(start + 24)})
            registro_configVersion = ReadWORD({byteData(start + 25), byteData(start + 26)})
        ElseIf _Version = 4 Then
            ' Version 4 reads on from start without the rewind, as in the other overload.
            registro_number = Read8String(byteData, start)
            registro_function = Read1(byteData, start)
            registro_supplier = Read1(byteData, start)
            registro_brand = Read1(byteData, start)
            registro_bootVersion = Read2(byteData, start)
            registro_appVersion = Read20(byteData, start)
            registro_configVersion = Read2(byteData, start)
        End If

        ' As in the other overload, the last record per function wins, and Wi-Fi or unlisted
        ' functions set nothing.
        Select Case registro_function
            Case FuncionDispositivoExterno.Teclado
                fileData.tecladoNumeroSerie = registro_number
                fileData.tecladoProveedor = registro_supplier
                fileData.tecladoMarca = registro_brand
                fileData.tecladoModelo = registro_model
                fileData.tecladoBootVersion = registro_bootVersion
                fileData.tecladoAppVersion = registro_appVersion
                fileData.tecladoConfigurationVersion = registro_configVersion
            Case FuncionDispositivoExterno.LectorGrabador
                fileData.lectoGrabadorNumeroSerie = registro_number
                fileData.lectoGrabadorProveedor = registro_supplier
                fileData.lectoGrabadorMarca = registro_brand
                fileData.lectoGrabadorModelo = registro_model
                fileData.lectoGrabadorBootVersion = registro_bootVersion
                fileData.lectoGrabadorAppVersion = registro_appVersion
                fileData.lectoGrabadorConfigurationVersion = registro_configVersion
            Case FuncionDispositivoExterno.Modulo_WiFi
            Case FuncionDispositivoExterno.Modulo_GPS
                fileData.gpsNumeroSerie = registro_number
                fileData.gpsProveedor = registro_supplier
                fileData.gpsMarca = registro_brand
                fileData.gpsModelo = registro_model
                fileData.gpsBootVersion = registro_bootVersion
                fileData.gpsAppVersion = registro_appVersion
                fileData.gpsConfigurationVersion = registro_configVersion
            Case FuncionDispositivoExterno.Modulo_GSM_GPRS
                fileData.gprsNumeroSerie = registro_number
                fileData.gprsProveedor = registro_supplier
                fileData.gprsMarca = registro_brand
                fileData.gprsModelo = registro_model
                fileData.gprsBootVersion = registro_bootVersion
                fileData.gprsAppVersion = registro_appVersion
                fileData.gprsConfigurationVersion = registro_configVersion
            Case FuncionDispositivoExterno.Mounting_Kit
                fileData.mountingKitNumeroSerie = registro_number
                fileData.mountingKitProveedor = registro_supplier
                fileData.mountingKitMarca = registro_brand
                fileData.mountingKitModelo = registro_model
                fileData.mountingKitBootVersion = registro_bootVersion
                fileData.mountingKitAppVersion = registro_appVersion
                fileData.mountingKitConfigurationVersion = registro_configVersion
        End Select

        ' Same per-day counting as the other overload, with RegistrosFecha entries.
        Dim currDateData As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x As RegistrosFecha) x.Fecha = registro_fecha.Date).FirstOrDefault
        If IsNothing(currDateData) Then
            currDateData = New RegistrosFecha(registro_fecha.Date)
            fileData.RegistrosPorFecha.Add(currDateData)
        End If
        currDateData.Registros += 1

        _RegistroVisualizador = New RegistroVisualizador213 With {
            .RECORD_VERSION = _Version,
            .DTSN = registro_DTSN,
            .FECHA = registro_fecha,
            .DEVICE_SERIAL_NUMBER = registro_number,
            .DEVICE_FUNCTION = registro_function,
            .DEVICE_SUPLIER = registro_supplier,
            .MARCA = registro_brand,
            .MODELO = registro_model,
            .BOOT_VERSION = registro_bootVersion,
            .APP_VERSION = registro_appVersion,
            .CONFIGURATION_VERSION = registro_configVersion
        }

        Return True
    End Function

End Class
