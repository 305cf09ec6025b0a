''' <summary>
''' Parses one record of type 14, in version 1 or 2 layout, from a byte buffer, and records it as a
''' fare transaction in one of two targets, ArchivoBinario or FileDataView. Each Leer overload first
''' calls VerificarVersion, which sets _Version and _Size or leaves an error message. It then reads
''' the fields in order with start as a shared cursor and stores a viewer object in
''' _RegistroVisualizador. Finally it counts the record under its calendar date, checks the fare
''' range, and, unless the record is skipped, adds a detail row and updates the target's running
''' totals.
''' </summary>
Friend Class Registro14
    Inherits RegistroSube

    Public Sub New()
        ' The size stays 0 until VerificarVersion has read a supported version.
        _Size = 0
    End Sub

    ''' <summary>
    ''' Sets the byte length for each layout: 106 for version 1 and 147 for version 2. The 41 extra
    ''' bytes are the 38-byte device block plus Sentido (1) and CheckoutTime (2). On any other
    ''' version it sets _MessageError and returns False, and _Size keeps its earlier value.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        ' The version byte sits just after the first header byte. Passing start + 1 as an
        ' expression leaves the caller's cursor where it was.
        _Version = Read1(byteData, start + 1)
        If _Version = 1 Then
            _Size = 106
        ElseIf _Version = 2 Then
            _Size = 147
        Else
            _MessageError = "El registro 14 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
            Return False
        End If
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        ' Version checking must come first, because the field layout read below depends on
        ' _Version.
        If Not VerificarVersion(byteData, start) Then Return False
        ' Skips the two header bytes, the first one and the version byte, so the cursor lands on
        ' DTSN.
        start += 2
        Dim DTSN As Integer = Read4(byteData, start)
        Dim fechaEvento As Date = ReadDate(byteData, start)
        Dim lineaId As Integer
        Dim ramalId As Integer
        Dim operadorId As Integer
        Dim servicioId As Integer
        Dim deviceBrand As Integer
        Dim deviceFunction As Integer
        Dim deviceModel As Integer
        Dim deviceSerialNumber As Integer
        Dim deviceSupplier As Integer
        Dim libraryVersion As Integer
        Dim locationId As Integer
        Dim tpId As Integer
        Dim appVersion As Integer
        Dim eodVersion As Integer
        Dim lineVersion As Integer
        Dim actionListVersion As Integer
        ' These 16 reads total 38 bytes: 2+2+4+4+1+1+1+4+1+2+4+4+2+2+2+2. For version 1 they are
        ' skipped and the variables keep their zero defaults.
        If _Version = 2 Then
            lineaId = Read2(byteData, start) 'LM_ID
            ramalId = Read2(byteData, start) 'LD_ID
            operadorId = Read4(byteData, start)     'OPERATOR_ID
            servicioId = Read4(byteData, start)     'SERVICE_ID
            deviceBrand = Read1(byteData, start)    'DEVICE_BRAND
            deviceFunction = Read1(byteData, start) 'DEVICE_FUNCTION
            deviceModel = Read1(byteData, start)    'DEVICE_MODEL
            deviceSerialNumber = Read4(byteData, start)    'DEVICE_SERIAL_NUMBER
            deviceSupplier = Read1(byteData, start) 'DEVICE_SUPPLIER
            libraryVersion = Read2(byteData, start) 'LIBRARY_VERSION
            locationId = Read4(byteData, start)    'LOCATION_ID
            tpId = Read4(byteData, start)          'TP_ID
            appVersion = Read2(byteData, start)    'APP_VERSION
            eodVersion = Read2(byteData, start)    'EOD_VERSION
            lineVersion = Read2(byteData, start)   'LINE_VERSION
            actionListVersion = Read2(byteData, start)  'ACTIONLIST_VERSION
        End If
        ' From here on, both versions share the same card and fare layout, and it starts wherever
        ' the cursor now points.
        Dim cardIssuerId As Integer = Read2(byteData, start)
        Dim brand As String = ReadText16(byteData, start)
        Dim appType As String = ReadText10(byteData, start)
        Dim cardInternalSerialNumber As String = ReadByte7(byteData, start)
        Dim checkIn As Integer = Read1(byteData, start)
        Dim checkOut As Integer = Read1(byteData, start)
        Dim operationCode As Integer = Read1(byteData, start)
        Dim fareValue As Integer = Read4(byteData, start)
        Dim transactionToken As Long = Read16(byteData, start)
        Dim panHash As String = ReadText32(byteData, start)
        Dim cardBin As Integer = Read4(byteData, start)
        Dim last4Pan As Integer = Read2(byteData, start)
        Dim sentido As Integer
        Dim checkOutTime As Integer
        ' The direction and checkout-time fields come after the card data and exist only in
        ' version 2.
        If _Version = 2 Then
            sentido = Read1(byteData, start)    'Sentido
            checkOutTime = Read2(byteData, start)   'CheckoutTime
        End If
        ' Version 1 gets the smaller viewer type. Every other value here is 2, because
        ' VerificarVersion has already rejected anything else.
        If _Version = 1 Then
            Dim oRegistroVisualizador14 As New RegistroVisualizador14
            oRegistroVisualizador14.RECORD_VERSION = _Version
            oRegistroVisualizador14.DTSN = DTSN
            oRegistroVisualizador14.FECHA = fechaEvento
            oRegistroVisualizador14.CARD_ISSUER_ID = cardIssuerId
            oRegistroVisualizador14.BRAND = brand
            oRegistroVisualizador14.APP_TYPE = appType
            oRegistroVisualizador14.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
            oRegistroVisualizador14.CHECK_IN = checkIn
            oRegistroVisualizador14.CHECK_OUT = checkOut
            oRegistroVisualizador14.OPERATION_CODE = operationCode
            oRegistroVisualizador14.FARE_VALUE = fareValue
            oRegistroVisualizador14.TRANSACTION_TOKEN = transactionToken
            oRegistroVisualizador14.PAN_HASH = panHash
            oRegistroVisualizador14.CARD_BIN = cardBin
            oRegistroVisualizador14.LAST_4_PAN = last4Pan
            _RegistroVisualizador = oRegistroVisualizador14
        Else 'la version 2 de este registro es la que está en SUBE modo visualizador 1.1
            Dim oRegistro14_V2 As New RegistroVisualizador14_V2
            oRegistro14_V2.RECORD_VERSION = _Version
            oRegistro14_V2.DTSN = DTSN
            oRegistro14_V2.FECHA = fechaEvento
            oRegistro14_V2.CARD_ISSUER_ID = cardIssuerId
            oRegistro14_V2.BRAND = brand
            oRegistro14_V2.APP_TYPE = appType
            oRegistro14_V2.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
            oRegistro14_V2.CHECK_IN = checkIn
            oRegistro14_V2.CHECK_OUT = checkOut
            oRegistro14_V2.OPERATION_CODE = operationCode
            oRegistro14_V2.FARE_VALUE = fareValue
            oRegistro14_V2.TRANSACTION_TOKEN = transactionToken
            oRegistro14_V2.PAN_HASH = panHash
            oRegistro14_V2.CARD_BIN = cardBin
            oRegistro14_V2.LAST_4_PAN = last4Pan
            oRegistro14_V2.LM_ID = lineaId
            oRegistro14_V2.LD_ID = ramalId
            oRegistro14_V2.OPERATOR_ID = operadorId
            oRegistro14_V2.SERVICE_ID = servicioId
            oRegistro14_V2.DEVICE_BRAND = deviceBrand
            oRegistro14_V2.DEVICE_FUNCTION = deviceFunction
            oRegistro14_V2.DEVICE_MODEL = deviceModel
            oRegistro14_V2.DEVICE_SERIAL_NUMBER = deviceSerialNumber
            oRegistro14_V2.DEVICE_SUPPLIER = deviceSupplier
            oRegistro14_V2.LIBRARY_VERSION = libraryVersion
            oRegistro14_V2.LOCATION_ID = locationId
            oRegistro14_V2.TP_ID = tpId
            oRegistro14_V2.APP_VERSION = appVersion
            oRegistro14_V2.EOD_VERSION = eodVersion
            oRegistro14_V2.LINE_VERSION = lineVersion
            oRegistro14_V2.ACTIONLIST_VERSION = actionListVersion
            oRegistro14_V2.Sentido = sentido
            oRegistro14_V2.CheckOut_Time = checkOutTime
            _RegistroVisualizador = oRegistro14_V2
        End If

        ' Finds the tally for the event's calendar date, ignoring the time of day. If there is
        ' none, it creates and registers one, so each date appears once as long as every record
        ' goes through this method.
        Dim oRegistrosPorFecha As RegistrosFecha2 = ( _
            From r As RegistrosFecha2 In fileData.RegistrosPorFecha _
            Where r.Fecha = fechaEvento.Date).FirstOrDefault

        If IsNothing(oRegistrosPorFecha) Then
            oRegistrosPorFecha = New RegistrosFecha2(fechaEvento.Date)
            fileData.RegistrosPorFecha.Add(oRegistrosPorFecha)
        End If

        ' The date tally is counted before the fare check, so records skipped for an invalid fare
        ' still count here but not under RegistrosMonetarios.
        oRegistrosPorFecha.Registros += 1

        ' fareValue is in hundredths, while the maximum is in whole units, hence the * 100. For
        ' example, a maximum of 500 gives a limit of 50000, so a fare of 60000 or of -1 is
        ' flagged.
        If fareValue > (fileData.MaximoImporteValido * 100) OrElse fareValue < 0 Then
            fileData.TieneImportesInvalidos = True
            ' Returns True rather than False, so a skipped fare counts as a successfully read
            ' record. No row is added and no totals change.
            If fileData.SalteaImportesInvalidos Then Return True
        End If

        ' The columns are filled from the parsed record and from the file's current state: route,
        ' location, section and shift.
        Dim nRowC As DataRow = fileData.TablaVentasDetalle.NewRow
        nRowC("Archivo") = fileData.Archivo
        nRowC("Dispositivo") = fileData.Dispositivo
        nRowC("DTSN") = DTSN
        nRowC("FechaHoraEvento") = fechaEvento
        nRowC("TipoTransaccion") = 14
        nRowC("TarjetaExterno") = cardBin
        nRowC("TarjetaInterno") = last4Pan
        nRowC("Atributo") = 0
        nRowC("CheckIn") = checkIn
        nRowC("CheckOut") = checkOut
        nRowC("ReglaTarifa") = DBNull.Value
        nRowC("ReglaTarifaExtendida") = DBNull.Value
        ' Dividing by 100 turns hundredths into units, giving a Double. For example, 1250 becomes
        ' 12.5.
        nRowC("TarifaMarcada") = fareValue / 100
        nRowC("DescuentoIntegracion") = 0
        nRowC("DescuentoTotal") = 0
        nRowC("Tarifa") = fareValue / 100
        nRowC("Interno") = fileData.Interno
        nRowC("Linea") = fileData.Linea
        nRowC("Ramal") = fileData.RamalAbierto
        nRowC("Latitud") = fileData.UltimaLatitud
        nRowC("Longitud") = fileData.UltimaLongitud
        nRowC("Seccion") = fileData.SeccionActual
        nRowC("Sentido") = fileData.SentidoActual
        nRowC("NumeroViaje") = 1
        ' A missing shift or service id is stored as a database null, not as Nothing.
        nRowC("IdTurno") = If(fileData.IdTurno Is Nothing, DBNull.Value, fileData.IdTurno)
        nRowC("IdServicio") = If(fileData.IdServicio Is Nothing, DBNull.Value, fileData.IdServicio)
        nRowC("Duplicado") = False
        ' The row's values are added as a new row of the table, and nRowC itself is not attached.
        fileData.TablaVentasDetalle.Rows.Add(nRowC.ItemArray)
        fileData.RegistrosMonetarios += 1
        fileData.BoletosTurno += 1
        ' The turn and service amounts add the raw fareValue in hundredths, unlike the table
        ' columns, which hold fareValue / 100.
        fileData.ImporteTurno += fareValue
        fileData.BoletosServicio += 1
        fileData.ImporteServicio += fareValue
        oRegistrosPorFecha.RegistrosMonetarios += 1
        Return True
    End Function

    ''' <summary>
    ''' Same parsing as the ArchivoBinario overload, but it always builds the version 1 viewer
    ''' object and writes a different column set into TableFileDetailData.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        start += 2
        Dim dTSN As Integer = Read4(byteData, start)
        Dim fechaEvento As Date = ReadDate(byteData, start)
        ' Version 2's device block (38 bytes) sits between the date and the card data.
        If _Version = 2 Then start += 38
        Dim cardIssuerId As Integer = Read2(byteData, start)
        Dim brand As String = ReadText16(byteData, start)
        Dim appType As String = ReadText10(byteData, start)
        Dim cardInternalSerialNumber As String = ReadByte7(byteData, start)
        Dim checkIn As Integer = Read1(byteData, start)
        Dim checkOut As Integer = Read1(byteData, start)
        Dim operationCode As Integer = Read1(byteData, start)
        Dim fareValue As Integer = Read4(byteData, start)
        Dim transactionToken As Long = Read16(byteData, start)
        Dim panHash As String = ReadText32(byteData, start)
        Dim cardBin As Integer = Read4(byteData, start)
        ' The version 2 trailing fields, direction and checkout time, are not read in this
        ' overload.
        Dim last4Pan As Integer = Read2(byteData, start)

        Dim oRegistroVisualizador14 As New RegistroVisualizador14
        oRegistroVisualizador14.RECORD_VERSION = _Version
        oRegistroVisualizador14.DTSN = dTSN
        oRegistroVisualizador14.FECHA = fechaEvento
        oRegistroVisualizador14.CARD_ISSUER_ID = cardIssuerId
        oRegistroVisualizador14.BRAND = brand
        oRegistroVisualizador14.APP_TYPE = appType
        oRegistroVisualizador14.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
        oRegistroVisualizador14.CHECK_IN = checkIn
        oRegistroVisualizador14.CHECK_OUT = checkOut
        oRegistroVisualizador14.OPERATION_CODE = operationCode
        oRegistroVisualizador14.FARE_VALUE = fareValue
        oRegistroVisualizador14.TRANSACTION_TOKEN = transactionToken
        oRegistroVisualizador14.PAN_HASH = panHash
        oRegistroVisualizador14.CARD_BIN = cardBin
        oRegistroVisualizador14.LAST_4_PAN = last4Pan
        _RegistroVisualizador = oRegistroVisualizador14

        ' Per-date tally as in the other overload, using RegistrosFecha and counting the monetary
        ' field Monetarios.
        Dim oRegistrosPorFecha As RegistrosFecha = ( _
            From r As RegistrosFecha In fileData.RegistrosPorFecha _
            Where r.Fecha = fechaEvento.Date).FirstOrDefault

        If IsNothing(oRegistrosPorFecha) Then
            oRegistrosPorFecha = New RegistrosFecha(fechaEvento.Date)
            fileData.RegistrosPorFecha.Add(oRegistrosPorFecha)
        End If

        oRegistrosPorFecha.Registros += 1

        ' The same check in hundredths, against ValorImporteInvalido. A skipped record returns
        ' True after being counted in Registros only.
        If fareValue > (fileData.ValorImporteInvalido * 100) OrElse fareValue < 0 Then
            fileData.tieneImportesInvalidos = True
            If fileData.salteaImportesInvalidos Then Return True
        End If

        Dim nRowC As DataRow = fileData.TableFileDetailData.NewRow
        nRowC("C_ARCHIVO") = fileData.Archivo
        nRowC("C_ID") = fileData.IdArchivo
        nRowC("C_INTERNO") = fileData.Interno
        nRowC("C_RAMAL") = fileData.Ramal
        nRowC("C_EMPRESA") = fileData.Empresa
        nRowC("C_LINEA") = fileData.Linea
        nRowC("D_FECHA_EVENTO") = fechaEvento.Date
        ' Time of day as six digits with a 24-hour clock; for example, 14:05:09 becomes "140509".
        ' D_HORA_EVENTO_ORIGINAL below uses the same format.
        nRowC("D_HORA_EVENTO") = fechaEvento.ToString("HHmmss")
        nRowC("D_NUMERO_EVENTO") = dTSN
        nRowC("D_TIPO_TRANSACCION") = 14
        nRowC("D_IMPORTE_TARIFA") = fareValue / 100
        ' This overload stores the card's internal serial string, while the other stores cardBin
        ' and last4Pan.
        nRowC("D_TARJETA_INTERNO") = cardInternalSerialNumber
        nRowC("D_TRANSACCION_TARJETA") = 0
        nRowC("D_MONTO_DESCONTAR") = fareValue / 100
        nRowC("D_SALDO") = 0
        nRowC("D_TARJETA_EXTERNO") = 0
        nRowC("D_LINE_CODE") = 0
        nRowC("D_SECTION") = 0
        nRowC("D_QTYTRIP") = 0
        nRowC("D_DUPLICADO") = "N"
        nRowC("D_LIQUIDADO") = "N"
        nRowC("C_KEY") = 0
        nRowC("D_IMPORTE_ORIGINAL") = fareValue / 100
        nRowC("D_IMPORTE_DESCUENTO") = 0
        nRowC("D_APPID") = 624
        nRowC("D_APPID_USER") = DBNull.Value
        nRowC("C_LEGAJO_REAL") = DBNull.Value
        nRowC("D_SECCION") = fileData.Seccion
        nRowC("D_CHECKIN") = checkIn
        nRowC("D_CHECKOUT") = checkOut
        nRowC("C_FECHA_BAJADA") = fileData.FechaLectura
        nRowC("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
        nRowC("C_DISPOSITIVO") = fileData.Dispositivo
        nRowC("C_ID_BINARIO") = DBNull.Value
        nRowC("C_LIQUIDADO") = DBNull.Value
        nRowC("C_LEGAJO") = fileData.Legajo
        ' Written as a short date string, so its format follows the current culture, unlike
        ' D_FECHA_EVENTO, which stores the Date value.
        nRowC("D_FECHA_EVENTO_ORIGINAL") = fechaEvento.ToShortDateString
        nRowC("D_HORA_EVENTO_ORIGINAL") = fechaEvento.ToString("HHmmss")
        ' An empty or missing section code defaults to 1 and an empty direction code to 0.
        ' Otherwise the code string is stored as given.
        nRowC("C_SECCION") = If(String.IsNullOrEmpty(fileData.Codigo_Seccion), 1, fileData.Codigo_Seccion)
        nRowC("C_SENTIDO") = If(String.IsNullOrEmpty(fileData.Codigo_Sentido), 0, fileData.Codigo_Sentido)
        nRowC("C_LATITUD") = fileData.UltimaLatitud
        nRowC("C_LONGITUD") = fileData.UltimaLongitud
        nRowC("C_NUMERO_VIAJE") = 0
        ' Unlike the other overload, the built row itself is added here.
        fileData.TableFileDetailData.Rows.Add(nRowC)
        fileData.cantidadRegistrosMonetarios += 1
        fileData.cantidadBoletosTurno += 1
        ' The running amounts again add fareValue in hundredths, while the row columns hold
        ' fareValue / 100.
        fileData.importeBoletosTurno += fareValue
        fileData.cantidadBoletosServicio += 1
        fileData.importeBoletosServicio += fareValue
        oRegistrosPorFecha.Monetarios += 1
        Return True
    End Function
End Class
