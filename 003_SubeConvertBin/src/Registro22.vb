''' <summary>
''' Parses record type 22 from a byte buffer in two variants: one fills an ArchivoBinario and the
''' other a FileDataView. Both decode the fields identically but write to different output tables.
''' Each Leer first calls VerificarVersion, which stores the version and rejects anything but 6. It
''' then walks the buffer field by field with start as a shared cursor, builds a
''' RegistroVisualizador22 kept in _RegistroVisualizador, and screens the transaction amount. Unless
''' that amount is out of range and the caller asked to skip such amounts, it appends a detail row,
''' bumps the file's monetary, shift and service totals, and counts the record in a per-day bucket.
''' Failures are reported by returning False with _MessageError filled in, not by throwing.
''' </summary>
Class Registro22
    Inherits RegistroSube

    Sub New()
        ' Sets the base-class field _Size to 146 for this record type.
        _Size = 146
    End Sub

    Protected Overrides Function VerificarVersion(byteData As Byte(), start As Integer) As Boolean
        ' The version byte sits one byte after start; the byte at start itself is not checked
        ' here.
        Dim posicionVersion As Integer = start + 1
        ' _Version is stored even when it is rejected, so the error message below reports the
        ' value actually read.
        _Version = Read1(byteData, posicionVersion)
        ' Only version 6 is accepted; any other value, for example 5 or 7, makes both Leer
        ' overloads return False before any field is decoded.
        If _Version <> 6 Then
            _MessageError = "El registro 22 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
            Return False
        End If
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData As Byte(), start As Integer) As Boolean
        Try
            Dim fechaRegistro As Date
            ' The version check must come first: it sets _Version, which the visualizer copies
            ' below, and it stops parsing of unsupported layouts.
            If Not Me.VerificarVersion(byteData, start) Then
                Return False
            End If
            ' Skips the byte at start and the version byte, so the next read begins at the event
            ' number.
            start += 2

            ' Every read below is handed the same start, so the order of these reads is the byte
            ' layout; reordering, adding or dropping a read shifts every later field.
            Dim dataNumEvento As Int32 = Read4(byteData, start)
            fechaRegistro = ReadDate(byteData, start)
            Dim dataCardIssuerId = Read2(byteData, start)
            ' Card type, purse type and purse index are passed through TipoTarjeta, TipoPurse and
            ' IndexPurse on the raw byte instead of being kept as plain numbers.
            Dim dataCardType = TipoTarjeta(Read1(byteData, start))
            Dim dataCardDesignId = Read1(byteData, start)
            Dim dataCardSerialNumber = Read4(byteData, start)
            Dim dataCardCheckDigit = Read1(byteData, start)
            Dim dataCardInternalSerialNumber = ReadByte7(byteData, start)
            Dim dataSgc = Read4(byteData, start)
            Dim dataCardVersion = Read1(byteData, start)
            Dim dataPurseVersion = Read1(byteData, start)
            Dim dataPurseIssuerId = Read2(byteData, start)
            Dim dataPurseId = Read2(byteData, start)
            Dim dataPurseType = TipoPurse(Read1(byteData, start))
            Dim dataPurseIndex = IndexPurse(Read1(byteData, start))
            Dim dataPurseDate = ReadDate(byteData, start)
            Dim dataPurseBalance = Read4(byteData, start)
            Dim dataPtc = Read2(byteData, start)
            Dim dataLTC = Read2(byteData, start)
            Dim dataCardTransitVersion = Read1(byteData, start)
            Dim dataApplicationVersion = Read1(byteData, start)
            Dim dataApplicationId = Read2(byteData, start)
            Dim dataApplicationIssuerId = Read2(byteData, start)
            Dim dataAppTSN = Read2(byteData, start)
            Dim dataValidationType = Read1(byteData, start)
            Dim dataRuleOrder = Read1(byteData, start)
            Dim dataCheckIn = Read1(byteData, start)
            Dim dataCheckOut = Read1(byteData, start)
            Dim dataFareRule = Read1(byteData, start)
            ' The raw byte is assigned directly to the TarifaExtendida enum type.
            Dim dataExtendedFareRule As RegistroSube.TarifaExtendida = Read1(byteData, start)
            Dim dataOperationCode = Read1(byteData, start)
            ' One byte after the operation code is skipped without being decoded.
            start += 1
            Dim dataFareValue = Read4(byteData, start)
            Dim dataTransactionAmount = Read4(byteData, start)
            Dim dataItgStartTime = ReadDate(byteData, start)
            Dim dataItgRemainingTime = Read1(byteData, start)
            Dim dataIntegrationType = Read1(byteData, start)
            Dim dataItgSourceSection = Read1(byteData, start)
            Dim dataItgCurrentSection = Read1(byteData, start)
            Dim dataItgCounter = Read1(byteData, start)
            Dim dataItgMultiple = Read1(byteData, start)
            Dim dataItgAccumulatedValue = Read4(byteData, start)
            Dim dataItgProvisionalValue = Read4(byteData, start)
            Dim dataItgApplicationId = Read2(byteData, start)
            Dim dataItgApplicationIssuerId = Read2(byteData, start)
            Dim dataItgTsn = Read2(byteData, start)
            Dim dataItgId = Read2(byteData, start)
            ' Skips 38 bytes between the integration id and the discount fields; none of them are
            ' decoded.
            start += 38
            Dim dataDiscount = Read4(byteData, start)
            Dim dataItgDiscount = Read4(byteData, start)

            ' The visualizer holds every decoded field, including ones never written to the table.
            ' It is set before the amount screening, so it exists even for records that are then
            ' skipped.
            Dim registroVisual As New RegistroVisualizador22
            registroVisual.RECORD_VERSION = _Version
            registroVisual.DTSN = dataNumEvento
            registroVisual.FECHA = fechaRegistro
            registroVisual.CARD_ISSUER_ID = dataCardIssuerId
            registroVisual.CARD_TYPE = dataCardType
            registroVisual.CARD_DESIGN_ID = dataCardDesignId
            registroVisual.CARD_SERIAL_NUMBER = dataCardSerialNumber
            registroVisual.CARD_CHECK_DIGIT = dataCardCheckDigit
            registroVisual.CARD_INTERNAL_SERIAL_NUMBER = dataCardInternalSerialNumber
            registroVisual.SGC = dataSgc
            registroVisual.CARD_VERSION = dataCardVersion
            registroVisual.PURSE_VERSION = dataPurseVersion
            registroVisual.PURSE_ISSUER = dataPurseIssuerId
            registroVisual.PURSE_ID = dataPurseId
            registroVisual.PURSE_TYPE = dataPurseType
            registroVisual.PURSE_INDEX = dataPurseIndex
            registroVisual.PURSE_DATE = dataPurseDate
            registroVisual.PURSE_BALANCE = dataPurseBalance
            registroVisual.PTC = dataPtc
            registroVisual.LTC = dataLTC
            registroVisual.CARD_TRANSIT_VERSION = dataCardTransitVersion
            registroVisual.APPLICATION_VERSION = dataApplicationVersion
            registroVisual.APPLICATION_ID = dataApplicationId
            registroVisual.APPLICATION_ISSUER_ID = dataApplicationIssuerId
            registroVisual.APP_TSN = dataAppTSN
            registroVisual.VALIDATION_TYPE = dataValidationType
            registroVisual.RULE_ORDER = dataRuleOrder
            registroVisual.CHECK_IN = dataCheckIn
            registroVisual.CHECK_OUT = dataCheckOut
            registroVisual.FARE_RULE = dataFareRule
            registroVisual.EXTENDED_FARE_RULE = dataExtendedFareRule
            registroVisual.OPERATION_CODE = dataOperationCode
            registroVisual.FARE_VALUE = dataFareValue
            registroVisual.TRANSACTION_AMOUNT = dataTransactionAmount
            registroVisual.ITG_START_TIME = dataItgStartTime
            registroVisual.ITG_REMAINING_TIME = dataItgRemainingTime
            registroVisual.INTEGRATION_TYPE = dataIntegrationType
            registroVisual.ITG_SOURCE_SECTION = dataItgSourceSection
            registroVisual.ITG_CURRENT_SECTION = dataItgCurrentSection
            registroVisual.ITG_COUNTER = dataItgCounter
            registroVisual.ITG_MULTIPLE = dataItgMultiple
            registroVisual.ITG_ACCUMULATED_VALUE = dataItgAccumulatedValue
            registroVisual.ITG_PROVISION_VALUE = dataItgProvisionalValue
            registroVisual.ITG_APPLICATION_ID = dataItgApplicationId
            registroVisual.ITG_APP_ISSUER_ID = dataItgApplicationIssuerId
            registroVisual.ITG_TSN = dataItgTsn
            registroVisual.ITG_ID = dataItgId
            registroVisual.DISCOUNT = dataDiscount
            registroVisual.ITG_DISCOUNT = dataItgDiscount
            _RegistroVisualizador = registroVisual

            'CC-20319
            If dataTransactionAmount > fileData.MaximoImporteValido * 100 OrElse dataTransactionAmount < 0 Then
                ' The flag is set whether or not the record is skipped, so the file reports
                ' invalid amounts either way.
                fileData.TieneImportesInvalidos = True
                If fileData.SalteaImportesInvalidos Then
                    ' Skipping returns True, so the record counts as read successfully, but it
                    ' adds no row and changes no totals or date buckets.
                    Return True
                End If
            End If

            ' NewRow gives a row with the table's columns; it is not part of the table until it is
            ' added below.
            Dim row As DataRow = fileData.TablaVentasDetalle.NewRow

            row("Archivo") = fileData.Archivo
            row("Dispositivo") = fileData.Dispositivo
            row("DTSN") = dataNumEvento
            row("FechaHoraEvento") = fechaRegistro
            row("TipoTransaccion") = 22
            row("TarjetaExterno") = dataCardSerialNumber
            row("TarjetaInterno") = dataCardInternalSerialNumber
            row("Atributo") = dataApplicationId
            row("CheckIn") = dataCheckIn
            row("CheckOut") = dataCheckOut
            row("ReglaTarifa") = dataFareRule
            row("ReglaTarifaExtendida") = dataExtendedFareRule
            ' Money values are divided by 100 to turn cents into units, so 1575 becomes 15.75; the
            ' / operator yields a Double.
            row("TarifaMarcada") = dataFareValue / 100
            row("DescuentoIntegracion") = dataItgDiscount / 100
            row("DescuentoTotal") = dataDiscount / 100
            row("Tarifa") = dataTransactionAmount / 100
            ' Bus, line, branch, position, section and direction come from fileData, not from this
            ' record's bytes.
            row("Interno") = fileData.Interno
            row("Linea") = fileData.Linea
            'CC-21603
            row("Ramal") = fileData.RamalAbierto
            'CC-21603
            row("Latitud") = fileData.UltimaLatitud
            row("Longitud") = fileData.UltimaLongitud
            row("Seccion") = fileData.SeccionActual
            row("Sentido") = fileData.SentidoActual
            ' The trip number is stored one-based: an integration counter of 0 becomes 1.
            row("NumeroViaje") = dataItgCounter + 1
            ' The two-argument If stores DBNull.Value whenever IdTurno or IdServicio is Nothing.
            row("IdTurno") = If(fileData.IdTurno, DBNull.Value)
            row("IdServicio") = If(fileData.IdServicio, DBNull.Value)
            ' Every row added by this parser starts out marked as not duplicated.
            row("Duplicado") = False

            ' Adds a new row built from the values of row, rather than the row object itself.
            fileData.TablaVentasDetalle.Rows.Add(row.ItemArray)

            ' The totals add the raw cent amount, unlike the row, which holds the amount divided
            ' by 100.
            fileData.RegistrosMonetarios += 1
            fileData.BoletosTurno += 1
            fileData.ImporteTurno += dataTransactionAmount
            fileData.BoletosServicio += 1
            fileData.ImporteServicio += dataTransactionAmount

            ' Buckets are keyed by the date part only, so events at 23:59 and at 00:01 the next
            ' day land in different buckets. A bucket is created the first time its date appears.
            Dim registroFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fechaRegistro.Date).FirstOrDefault
            If IsNothing(registroFecha) Then
                registroFecha = New RegistrosFecha2(fechaRegistro.Date)
                fileData.RegistrosPorFecha.Add(registroFecha)
            End If
            registroFecha.Registros += 1
            registroFecha.RegistrosMonetarios += 1
            Return True
        Catch ex As Exception
            ' Any exception ends up here, for example a read past the end of the buffer or a
            ' missing column. By this point start has moved at least past the two header bytes, so
            ' the reported position is not the record's first byte.
            _MessageError = String.Format("Error con lectura de registro 22 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decodes exactly as the ArchivoBinario overload does; it differs in the target table and its
    ''' columns, the fileData members it uses, and the totals it updates.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData As Byte(), start As Integer) As Boolean
        Try
            Dim fechaRegistro As Date
            If Not Me.VerificarVersion(byteData, start) Then
                Return False
            End If
            start += 2

            Dim dataNumEvento As Int32 = Read4(byteData, start)
            fechaRegistro = ReadDate(byteData, start)
            Dim dataCardIssuerId = Read2(byteData, start)
            Dim dataCardType = TipoTarjeta(Read1(byteData, start))
            Dim dataCardDesignId = Read1(byteData, start)
            Dim dataCardSerialNumber = Read4(byteData, start)
            Dim dataCardCheckDigit = Read1(byteData, start)
            Dim dataCardInternalSerialNumber = ReadByte7(byteData, start)
            Dim dataSgc = Read4(byteData, start)
            Dim dataCardVersion = Read1(byteData, start)
            Dim dataPurseVersion = Read1(byteData, start)
            Dim dataPurseIssuerId = Read2(byteData, start)
            Dim dataPurseId = Read2(byteData, start)
            Dim dataPurseType = TipoPurse(Read1(byteData, start))
            Dim dataPurseIndex = IndexPurse(Read1(byteData, start))
            Dim dataPurseDate = ReadDate(byteData, start)
            Dim dataPurseBalance = Read4(byteData, start)
            Dim dataPtc = Read2(byteData, start)
            Dim dataLTC = Read2(byteData, start)
            Dim dataCardTransitVersion = Read1(byteData, start)
            Dim dataApplicationVersion = Read1(byteData, start)
            Dim dataApplicationId = Read2(byteData, start)
            Dim dataApplicationIssuerId = Read2(byteData, start)
            Dim dataAppTSN = Read2(byteData, start)
            Dim dataValidationType = Read1(byteData, start)
            Dim dataRuleOrder = Read1(byteData, start)
            Dim dataCheckIn = Read1(byteData, start)
            Dim dataCheckOut = Read1(byteData, start)
            Dim dataFareRule = Read1(byteData, start)
            Dim dataExtendedFareRule As RegistroSube.TarifaExtendida = Read1(byteData, start)
            Dim dataOperationCode = Read1(byteData, start)
            start += 1
            Dim dataFareValue = Read4(byteData, start)
            Dim dataTransactionAmount = Read4(byteData, start)
            Dim dataItgStartTime = ReadDate(byteData, start)
            Dim dataItgRemainingTime = Read1(byteData, start)
            Dim dataIntegrationType = Read1(byteData, start)
            Dim dataItgSourceSection = Read1(byteData, start)
            Dim dataItgCurrentSection = Read1(byteData, start)
            Dim dataItgCounter = Read1(byteData, start)
            Dim dataItgMultiple = Read1(byteData, start)
            Dim dataItgAccumulatedValue = Read4(byteData, start)
            Dim dataItgProvisionalValue = Read4(byteData, start)
            Dim dataItgApplicationId = Read2(byteData, start)
            Dim dataItgApplicationIssuerId = Read2(byteData, start)
            Dim dataItgTsn = Read2(byteData, start)
            Dim dataItgId = Read2(byteData, start)
            start += 38
            Dim dataDiscount = Read4(byteData, start)
            Dim dataItgDiscount = Read4(byteData, start)

            Dim registroVisual As New RegistroVisualizador22
            registroVisual.RECORD_VERSION = _Version
            registroVisual.DTSN = dataNumEvento
            registroVisual.FECHA = fechaRegistro
            registroVisual.CARD_ISSUER_ID = dataCardIssuerId
            registroVisual.CARD_TYPE = dataCardType
            registroVisual.CARD_DESIGN_ID = dataCardDesignId
            registroVisual.CARD_SERIAL_NUMBER = dataCardSerialNumber
            registroVisual.CARD_CHECK_DIGIT = dataCardCheckDigit
            registroVisual.CARD_INTERNAL_SERIAL_NUMBER = dataCardInternalSerialNumber
            registroVisual.SGC = dataSgc
            registroVisual.CARD_VERSION = dataCardVersion
            registroVisual.PURSE_VERSION = dataPurseVersion
            registroVisual.PURSE_ISSUER = dataPurseIssuerId
            registroVisual.PURSE_ID = dataPurseId
            registroVisual.PURSE_TYPE = dataPurseType
            registroVisual.PURSE_INDEX = dataPurseIndex
            registroVisual.PURSE_DATE = dataPurseDate
            registroVisual.PURSE_BALANCE = dataPurseBalance
            registroVisual.PTC = dataPtc
            registroVisual.LTC = dataLTC
            registroVisual.CARD_TRANSIT_VERSION = dataCardTransitVersion
            registroVisual.APPLICATION_VERSION = dataApplicationVersion
            registroVisual.APPLICATION_ID = dataApplicationId
            registroVisual.APPLICATION_ISSUER_ID = dataApplicationIssuerId
            registroVisual.APP_TSN = dataAppTSN
            registroVisual.VALIDATION_TYPE = dataValidationType
            registroVisual.RULE_ORDER = dataRuleOrder
            registroVisual.CHECK_IN = dataCheckIn
            registroVisual.CHECK_OUT = dataCheckOut
            registroVisual.FARE_RULE = dataFareRule
            registroVisual.EXTENDED_FARE_RULE = dataExtendedFareRule
            registroVisual.OPERATION_CODE = dataOperationCode
            registroVisual.FARE_VALUE = dataFareValue
            registroVisual.TRANSACTION_AMOUNT = dataTransactionAmount
            registroVisual.ITG_START_TIME = dataItgStartTime
            registroVisual.ITG_REMAINING_TIME = dataItgRemainingTime
            registroVisual.INTEGRATION_TYPE = dataIntegrationType
            registroVisual.ITG_SOURCE_SECTION = dataItgSourceSection
            registroVisual.ITG_CURRENT_SECTION = dataItgCurrentSection
            registroVisual.ITG_COUNTER = dataItgCounter
            registroVisual.ITG_MULTIPLE = dataItgMultiple
            registroVisual.ITG_ACCUMULATED_VALUE = dataItgAccumulatedValue
            registroVisual.ITG_PROVISION_VALUE = dataItgProvisionalValue
            registroVisual.ITG_APPLICATION_ID = dataItgApplicationId
            registroVisual.ITG_APP_ISSUER_ID = dataItgApplicationIssuerId
            registroVisual.ITG_TSN = dataItgTsn
            registroVisual.ITG_ID = dataItgId
            registroVisual.DISCOUNT = dataDiscount
            registroVisual.ITG_DISCOUNT = dataItgDiscount
            _RegistroVisualizador = registroVisual

            'CC-20319
            If dataTransactionAmount > fileData.ValorImporteInvalido * 100 OrElse dataTransactionAmount < 0 Then
                fileData.tieneImportesInvalidos = True
                ' When skipping, the method returns True with no row added and no counters or
                ' buckets changed.
                If fileData.salteaImportesInvalidos Then
                    Return True
                End If
            End If

            Dim row As DataRow = fileData.TableFileDetailData.NewRow

            row("C_ARCHIVO") = fileData.Archivo
            row("C_ID") = fileData.IdArchivo
            row("C_INTERNO") = fileData.Interno
            row("C_RAMAL") = fileData.Ramal
            row("C_EMPRESA") = fileData.Empresa
            row("C_LINEA") = fileData.Linea
            ' The date uses ToShortDateString, which follows the current culture, and the time
            ' uses 24-hour HHmmss, so 14:05:09 becomes 140509.
            row("D_FECHA_EVENTO") = fechaRegistro.ToShortDateString
            row("D_HORA_EVENTO") = fechaRegistro.ToString("HHmmss")
            row("D_NUMERO_EVENTO") = dataNumEvento
            row("D_TIPO_TRANSACCION") = 22
            ' Both the tariff column and the amount-to-deduct column get the transaction amount;
            ' the fare value goes to D_IMPORTE_ORIGINAL instead.
            row("D_IMPORTE_TARIFA") = dataTransactionAmount / 100
            row("D_TARJETA_INTERNO") = dataCardInternalSerialNumber
            row("D_TRANSACCION_TARJETA") = dataAppTSN
            row("D_MONTO_DESCONTAR") = dataTransactionAmount / 100
            ' The purse balance is converted from cents, so 12345 is stored as 123.45.
            row("D_SALDO") = dataPurseBalance / 100
            row("D_TARJETA_EXTERNO") = dataCardSerialNumber
            ' Line code, section, trip quantity and C_KEY are fixed at 0 for this record type.
            row("D_LINE_CODE") = 0
            row("D_SECTION") = 0
            row("D_QTYTRIP") = 0
            row("D_DUPLICADO") = "N"
            row("D_LIQUIDADO") = "N"
            row("C_KEY") = 0
            row("D_IMPORTE_ORIGINAL") = dataFareValue / 100
            row("D_IMPORTE_DESCUENTO") = dataDiscount / 100
            row("D_APPID") = dataApplicationId
            row("D_APPID_USER") = dataApplicationIssuerId
            ' Columns with no source in this record or in fileData are set to DBNull.Value.
            row("C_LEGAJO_REAL") = DBNull.Value
            row("D_SECCION") = fileData.Seccion
            row("D_CHECKIN") = dataCheckIn
            row("D_CHECKOUT") = dataCheckOut
            row("C_FECHA_BAJADA") = fileData.FechaLectura
            row("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
            row("C_DISPOSITIVO") = fileData.Dispositivo
            row("C_ID_BINARIO") = DBNull.Value
            row("C_LIQUIDADO") = DBNull.Value
            row("C_LEGAJO") = fileData.Legajo
            ' The original-event date and time columns repeat the event date and time in the same
            ' formats.
            row("D_FECHA_EVENTO_ORIGINAL") = fechaRegistro.ToShortDateString
            row("D_HORA_EVENTO_ORIGINAL") = fechaRegistro.ToString("HHmmss")
            ' An empty or missing section code defaults to 1 and an empty direction code defaults
            ' to 0; otherwise the string from fileData is stored.
            row("C_SECCION") = If(String.IsNullOrEmpty(fileData.Codigo_Seccion), 1, fileData.Codigo_Seccion)
            row("C_SENTIDO") = If(String.IsNullOrEmpty(fileData.Codigo_Sentido), 0, fileData.Codigo_Sentido)
            row("C_LATITUD") = fileData.UltimaLatitud
            row("C_LONGITUD") = fileData.UltimaLongitud
            ' The integration counter is stored as read, without the +1 applied in the
            ' ArchivoBinario overload.
            row("C_NUMERO_VIAJE") = dataItgCounter

            ' Unlike the other overload, the row object itself is added to the table.
            fileData.TableFileDetailData.Rows.Add(row)

            fileData.cantidadRegistrosMonetarios += 1
            fileData.cantidadBoletosTurno += 1
            ' The shift and service totals add the raw cent amount, not the amount divided by 100.
            fileData.importeBoletosTurno += dataTransactionAmount
            fileData.cantidadBoletosServicio += 1
            fileData.importeBoletosServicio += dataTransactionAmount

            ' Per-day bucket keyed by the date part only, created on first use; here the monetary
            ' count field is named Monetarios.
            Dim registroFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fechaRegistro.Date).FirstOrDefault
            If IsNothing(registroFecha) Then
                registroFecha = New RegistrosFecha(fechaRegistro.Date)
                fileData.RegistrosPorFecha.Add(registroFecha)
            End If
            registroFecha.Registros += 1
            registroFecha.Monetarios += 1
            Return True
        Catch ex As Exception
            ' start has already been advanced before any failure, so this position may lie past
            ' the record's first byte.
            _MessageError = String.Format("Error con lectura de registro 22 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function
End Class
