''' <summary>
''' Parses version-4 type-12 card transaction records from a byte buffer and, for fare-charging
''' operations, adds them to the sales detail of one of two file models. Each Leer overload first
''' calls VerificarVersion, then reads the fields in a fixed order from the same cursor. It stores
''' them all in a RegistroVisualizador12 and counts the record under its calendar date. It stops
''' there when the operation code is not in codigosOperacionMonetaria, or when an out-of-range
''' amount is set to be skipped. Otherwise it appends a detail row and adds the record to the shift
''' and service totals held by the file object.
''' </summary>
Friend Class Registro12
    Inherits RegistroSube

    ''' <summary>
    ''' Operation codes that count as fare operations. A code absent from this list makes both Leer
    ''' overloads return True after only the per-date count, with no detail row and no totals.
    ''' Duplicates would have no effect, because only membership is tested.
    ''' </summary>
    Private codigosOperacionMonetaria As List(Of Integer) = {0, 1, 100, 101, 102, 204}.ToList

    Public Sub New()
        MyBase.New()

        ' Record length in bytes kept in _Size. The field reads below, plus the 2-byte header and
        ' the 38-byte skip, are laid out against this length.
        _Size = 124
    End Sub

    ''' <summary>
    ''' The version byte sits right after the record's first byte, at start + 1. It is stored in
    ''' _Version, which later fills RECORD_VERSION. Any value other than 4, for example 3, sets an
    ''' error message naming the position and version and makes the caller's Leer return False
    ''' before any field is read.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        If _Version <> 4 Then
            _MessageError = "El registro 12 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads one record at start into the ArchivoBinario model. It returns True both when the
    ''' record is stored and when it is deliberately left out. It returns False only for a bad
    ''' version or an exception, in which case _MessageError holds the reason.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        Try
            Dim fecha As DateTime
            If Not VerificarVersion(byteData, start) Then
                Return False
            End If
            ' Moves past the record's first byte and the version byte. Each following Read call is
            ' given the same start, so the fields come out one after another in the order written
            ' here, and reordering any two reads would shift every later field.
            start += 2
            Dim dtsn As Integer = Read4(byteData, start)
            fecha = Me.ReadDate(byteData, start)
            Dim cardIssuerID As Integer = Me.Read2(byteData, start)
            Dim cardType As String = Me.TipoTarjeta(Me.Read1(byteData, start))
            Dim cardDesignId As Integer = Me.Read1(byteData, start)
            Dim cardSerialNumber As Integer = Me.Read4(byteData, start)
            Dim cardCheckDigit As Integer = Me.Read1(byteData, start)
            Dim cardInternalSerialNumber As String = Me.ReadByte7(byteData, start)
            Dim sgc As Integer = Me.Read4(byteData, start)
            Dim cardVersion As Integer = Me.Read1(byteData, start)
            Dim purseVersion As Integer = Me.Read1(byteData, start)
            Dim purseIssuer As Integer = Me.Read2(byteData, start)
            Dim purseId As Integer = Me.Read2(byteData, start)
            Dim purseType As String = Me.TipoPurse(Me.Read1(byteData, start))
            Dim purseIndex As String = Me.IndexPurse(Me.Read1(byteData, start))
            Dim purseDate As DateTime = Me.ReadDate(byteData, start)
            Dim purseBalance As Integer = Me.Read4(byteData, start)
            Dim ptc As Integer = Me.Read2(byteData, start)
            Dim ltc As Integer = Me.Read2(byteData, start)
            Dim cardTransitVersion As Integer = Me.Read1(byteData, start)
            Dim applicationVersion As Integer = Me.Read1(byteData, start)
            Dim applicationID As Integer = Me.Read2(byteData, start)
            Dim applicationIssuerID As Integer = Me.Read2(byteData, start)
            Dim appTSN As Integer = Me.Read2(byteData, start)
            Dim getOnStatus As EstadosGetOn = Me.Read1(byteData, start)
            Dim checkIn As Integer = Me.Read1(byteData, start)
            Dim checkOut As Integer = Me.Read1(byteData, start)
            Dim fareRule As Integer = Me.Read1(byteData, start)
            Dim extendedFareRule As TarifaExtendida = Me.Read1(byteData, start)
            Dim operationCode1 As Integer = Me.Read1(byteData, start)
            Dim validationType As Integer = Me.Read1(byteData, start)
            Dim partialFareSequence As Integer = Me.Read1(byteData, start)
            Dim fareValue As Integer = Me.Read4(byteData, start)
            Dim discount As Integer = Me.Read4(byteData, start)
            Dim effectiveAmount As Integer = Me.Read4(byteData, start)
            Dim provisionValue As Integer = Me.Read4(byteData, start)
            ' Jumps over 38 bytes that are not read, so that ruleOrder comes from the byte after
            ' that gap. Changing the count shifts RULE_ORDER.
            start += 38
            Dim ruleOrder As Integer = Me.Read1(byteData, start)
            ' The viewer record is built before the operation-code and amount filters. It
            ' therefore holds every field even for records that never reach the detail table.
            _RegistroVisualizador = New RegistroVisualizador12 With {
                .RECORD_VERSION = _Version,
                .DTSN = dtsn,
                .FECHA = fecha,
                .CARD_ISSUER_ID = cardIssuerID,
                .CARD_TYPE = cardType,
                .CARD_DESIGN_ID = cardDesignId,
                .CARD_SERIAL_NUMBER = cardSerialNumber,
                .CARD_CHECK_DIGIT = cardCheckDigit,
                .CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber,
                .SGC = sgc,
                .CARD_VERSION = cardVersion,
                .PURSE_VERSION = purseVersion,
                .PURSE_ISSUER = purseIssuer,
                .PURSE_ID = purseId,
                .PURSE_TYPE = purseType,
                .PURSE_INDEX = purseIndex,
                .PURSE_DATE = purseDate,
                .PURSE_BALANCE = purseBalance,
                .PTC = ptc,
                .LTC = ltc,
                .CARD_TRANSIT_VERSION = cardTransitVersion,
                .APPLICATION_VERSION = applicationVersion,
                .APPLICATION_ID = applicationID,
                .APPLICATION_ISSUER_ID = applicationIssuerID,
                .APP_TSN = appTSN,
                .GET_ON_STATUS = getOnStatus,
                .CHECK_IN = checkIn,
                .CHECK_OUT = checkOut,
                .FARE_RULE = fareRule,
                .EXTENDED_FARE_RULE = extendedFareRule,
                .OPERATION_CODE = operationCode1,
                .VALIDATION_TYPE = validationType,
                .PARTIAL_FARE_SEQUENCE = partialFareSequence,
                .FARE_VALUE = fareValue,
                .DISCOUNT = discount,
                .EFFECTIVE_AMOUNT = effectiveAmount,
                .PROVISION_VALUE = provisionValue,
                .RULE_ORDER = ruleOrder
            }

            ' Finds the per-day bucket by the event's calendar date, ignoring the time. A new
            ' bucket is created and added the first time a date appears, so each date gets at most
            ' one bucket from this code.
            Dim rfecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(rfecha) Then
                rfecha = New RegistrosFecha2(fecha.Date)
                fileData.RegistrosPorFecha.Add(rfecha)
            End If

            ' Every record that passes the version check is counted here, including non-fare ones.
            ' RegistrosMonetarios further down only counts those that get a detail row.
            rfecha.Registros += 1

            'saltea entradas en caso que no sea tarifaria (registros que no se incluyen en el detalle de ventas)
            If Me.codigosOperacionMonetaria.IndexOf(operationCode1) < 0 Then
                Return True
            End If

            ' Amounts are in hundredths, so the configured maximum is scaled by 100. With a
            ' maximum of 500, the limit is 50000, so 50001 or -1 raises TieneImportesInvalidos.
            ' When skipping is off, the out-of-range amount still goes into the row and the
            ' totals.
            If effectiveAmount > fileData.MaximoImporteValido * 100 OrElse effectiveAmount < 0 Then
                fileData.TieneImportesInvalidos = True
                'si esta configurado para saltear importes inválidos, pasa a la siguiente transacción
                If fileData.SalteaImportesInvalidos Then
                    Return True
                End If
            End If
            ' The row is filled from this record plus the file's current context: vehicle, line,
            ' branch, last position, section and direction.
            Dim row As DataRow = fileData.TablaVentasDetalle.NewRow
            row("Archivo") = fileData.Archivo
            row("Dispositivo") = fileData.Dispositivo
            row("DTSN") = dtsn
            row("FechaHoraEvento") = fecha
            row("TipoTransaccion") = 12
            row("TarjetaExterno") = cardSerialNumber
            row("TarjetaInterno") = cardInternalSerialNumber
            row("Atributo") = applicationID
            row("CheckIn") = checkIn
            row("CheckOut") = checkOut
            row("ReglaTarifa") = fareRule
            row("ReglaTarifaExtendida") = extendedFareRule
            ' Integer divided by Integer with / yields a Double in VB. A fareValue of 1250 is
            ' therefore stored as 12.5.
            row("TarifaMarcada") = fareValue / 100
            row("DescuentoIntegracion") = 0
            row("DescuentoTotal") = discount / 100
            row("Tarifa") = effectiveAmount / 100
            row("Interno") = fileData.Interno
            row("Linea") = fileData.Linea
            row("Ramal") = fileData.RamalAbierto
            row("Latitud") = fileData.UltimaLatitud
            row("Longitud") = fileData.UltimaLongitud
            row("Seccion") = fileData.SeccionActual
            row("Sentido") = fileData.SentidoActual
            row("NumeroViaje") = 1
            ' If IdTurno is Nothing, the If operator stores DBNull.Value, so the column holds a
            ' database null rather than failing. The same applies to IdServicio.
            row("IdTurno") = If(fileData.IdTurno, DBNull.Value)
            row("IdServicio") = If(fileData.IdServicio, DBNull.Value)
            row("Duplicado") = False
            ' Adds a new row built from the values in row.ItemArray, rather than attaching row
            ' itself to the table.
            fileData.TablaVentasDetalle.Rows.Add(row.ItemArray)
            ' The shift and service totals accumulate effectiveAmount in hundredths, not divided
            ' by 100 as in the row. An amount of 1250 adds 1250 here but 12.5 to Tarifa.
            With fileData
                .RegistrosMonetarios += 1
                .BoletosTurno += 1
                .ImporteTurno += effectiveAmount
                .BoletosServicio += 1
                .ImporteServicio += effectiveAmount
            End With
            ' Counts only records that produced a detail row, so this figure is at most the
            ' bucket's Registros.
            rfecha.RegistrosMonetarios += 1

            Return True
        Catch e As Exception
            ' start has already been moved by the 2-byte header and by the reads. The position
            ' shown can therefore be past the record's first byte.
            _MessageError = $"Error con lectura de registro 12 en posición {start}: {e.Message}"
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same parsing as the ArchivoBinario overload, but it writes into the FileDataView model. It
    ''' also counts rejected non-fare records and fills a differently named set of detail columns.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        Try
            Dim fecha As DateTime
            If Not VerificarVersion(byteData, start) Then
                Return False
            End If
            start += 2
            Dim dtsn As Integer = Read4(byteData, start)
            fecha = Me.ReadDate(byteData, start)
            Dim cardIssuerID As Integer = Me.Read2(byteData, start)
            Dim cardType As String = Me.TipoTarjeta(Me.Read1(byteData, start))
            Dim cardDesignId As Integer = Me.Read1(byteData, start)
            Dim cardSerialNumber As Integer = Me.Read4(byteData, start)
            Dim cardCheckDigit As Integer = Me.Read1(byteData, start)
            Dim cardInternalSerialNumber As String = Me.ReadByte7(byteData, start)
            Dim sgc As Integer = Me.Read4(byteData, start)
            Dim cardVersion As Integer = Me.Read1(byteData, start)
            Dim purseVersion As Integer = Me.Read1(byteData, start)
            Dim purseIssuer As Integer = Me.Read2(byteData, start)
            Dim purseId As Integer = Me.Read2(byteData, start)
            Dim purseType As String = Me.TipoPurse(Me.Read1(byteData, start))
            Dim purseIndex As String = Me.IndexPurse(Me.Read1(byteData, start))
            Dim purseDate As DateTime = Me.ReadDate(byteData, start)
            Dim purseBalance As Integer = Me.Read4(byteData, start)
            Dim ptc As Integer = Me.Read2(byteData, start)
            Dim ltc As Integer = Me.Read2(byteData, start)
            Dim cardTransitVersion As Integer = Me.Read1(byteData, start)
            Dim applicationVersion As Integer = Me.Read1(byteData, start)
            Dim applicationID As Integer = Me.Read2(byteData, start)
            Dim applicationIssuerID As Integer = Me.Read2(byteData, start)
            Dim appTSN As Integer = Me.Read2(byteData, start)
            Dim getOnStatus As EstadosGetOn = Me.Read1(byteData, start)
            Dim checkIn As Integer = Me.Read1(byteData, start)
            Dim checkOut As Integer = Me.Read1(byteData, start)
            Dim fareRule As Integer = Me.Read1(byteData, start)
            Dim extendedFareRule As TarifaExtendida = Me.Read1(byteData, start)
            Dim operationCode1 As Integer = Me.Read1(byteData, start)
            Dim validationType As Integer = Me.Read1(byteData, start)
            Dim partialFareSequence As Integer = Me.Read1(byteData, start)
            Dim fareValue As Integer = Me.Read4(byteData, start)
            Dim discount As Integer = Me.Read4(byteData, start)
            Dim effectiveAmount As Integer = Me.Read4(byteData, start)
            Dim provisionValue As Integer = Me.Read4(byteData, start)
            start += 38
            Dim ruleOrder As Integer = Me.Read1(byteData, start)
            _RegistroVisualizador = New RegistroVisualizador12 With {
                .RECORD_VERSION = _Version,
                .DTSN = dtsn,
                .FECHA = fecha,
                .CARD_ISSUER_ID = cardIssuerID,
                .CARD_TYPE = cardType,
                .CARD_DESIGN_ID = cardDesignId,
                .CARD_SERIAL_NUMBER = cardSerialNumber,
                .CARD_CHECK_DIGIT = cardCheckDigit,
                .CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber,
                .SGC = sgc,
                .CARD_VERSION = cardVersion,
                .PURSE_VERSION = purseVersion,
                .PURSE_ISSUER = purseIssuer,
                .PURSE_ID = purseId,
                .PURSE_TYPE = purseType,
                .PURSE_INDEX = purseIndex,
                .PURSE_DATE = purseDate,
                .PURSE_BALANCE = purseBalance,
                .PTC = ptc,
                .LTC = ltc,
                .CARD_TRANSIT_VERSION = cardTransitVersion,
                .APPLICATION_VERSION = applicationVersion,
                .APPLICATION_ID = applicationID,
                .APPLICATION_ISSUER_ID = applicationIssuerID,
                .APP_TSN = appTSN,
                .GET_ON_STATUS = getOnStatus,
                .CHECK_IN = checkIn,
                .CHECK_OUT = checkOut,
                .FARE_RULE = fareRule,
                .EXTENDED_FARE_RULE = extendedFareRule,
                .OPERATION_CODE = operationCode1,
                .VALIDATION_TYPE = validationType,
                .PARTIAL_FARE_SEQUENCE = partialFareSequence,
                .FARE_VALUE = fareValue,
                .DISCOUNT = discount,
                .EFFECTIVE_AMOUNT = effectiveAmount,
                .PROVISION_VALUE = provisionValue,
                .RULE_ORDER = ruleOrder
            }

            ' Per-day bucket lookup by calendar date, creating the bucket on first use, here with
            ' the RegistrosFecha type of this model.
            Dim rfecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(rfecha) Then
                rfecha = New RegistrosFecha(fecha.Date)
                fileData.RegistrosPorFecha.Add(rfecha)
            End If

            rfecha.Registros += 1

            'saltea entradas en caso que no sea tarifaria (registros que no se incluyen en el detalle de ventas)
            If Me.codigosOperacionMonetaria.IndexOf(operationCode1) < 0 Then
                ' In this model, non-fare records are counted as rejected before returning True.
                ' The record stays in the per-date Registros count.
                fileData.cantidadRegistrosMonetariosRechazados += 1
                Return True
            End If

            ' Same range check as the other overload, using ValorImporteInvalido times 100. If
            ' skipping is off, the flagged amount is still written to the row and added to the
            ' totals.
            If effectiveAmount > fileData.ValorImporteInvalido * 100 OrElse effectiveAmount < 0 Then
                fileData.tieneImportesInvalidos = True
                'si esta configurado para saltear importes inválidos, pasa a la siguiente transacción
                If fileData.salteaImportesInvalidos Then
                    Return True
                End If
            End If
            Dim row As Data.DataRow = fileData.TableFileDetailData.NewRow
            row("C_ARCHIVO") = fileData.Archivo
            row("C_ID") = fileData.IdArchivo
            row("C_INTERNO") = fileData.Interno
            row("C_RAMAL") = fileData.Ramal
            row("C_EMPRESA") = fileData.Empresa
            row("C_LINEA") = fileData.Linea
            ' The event timestamp is split into a date-only value and a six-digit HHmmss text. For
            ' example, 14:05:09 becomes "140509".
            row("D_FECHA_EVENTO") = fecha.Date
            row("D_HORA_EVENTO") = fecha.ToString("HHmmss")
            row("D_NUMERO_EVENTO") = dtsn
            row("D_TIPO_TRANSACCION") = 12
            row("D_IMPORTE_TARIFA") = effectiveAmount / 100
            row("D_TARJETA_INTERNO") = cardInternalSerialNumber
            row("D_TRANSACCION_TARJETA") = appTSN
            row("D_MONTO_DESCONTAR") = effectiveAmount / 100
            row("D_SALDO") = purseBalance / 100
            row("D_TARJETA_EXTERNO") = cardSerialNumber
            row("D_LINE_CODE") = 0
            row("D_SECTION") = 0
            row("D_QTYTRIP") = 0
            row("D_DUPLICADO") = "N"
            row("D_LIQUIDADO") = "N"
            row("C_KEY") = 0
            row("D_IMPORTE_ORIGINAL") = fareValue / 100
            row("D_IMPORTE_DESCUENTO") = discount / 100
            row("D_APPID") = applicationID
            row("D_APPID_USER") = applicationIssuerID
            row("C_LEGAJO_REAL") = DBNull.Value
            row("D_SECCION") = fileData.Seccion
            row("D_CHECKIN") = checkIn
            row("D_CHECKOUT") = checkOut
            row("C_FECHA_BAJADA") = fileData.FechaLectura
            row("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
            row("C_DISPOSITIVO") = fileData.Dispositivo
            row("C_ID_BINARIO") = DBNull.Value
            row("C_LIQUIDADO") = DBNull.Value

            row("C_LEGAJO") = fileData.Legajo
            ' ToShortDateString uses the current culture's short date pattern, so this column's
            ' text depends on the machine's culture settings.
            row("D_FECHA_EVENTO_ORIGINAL") = fecha.ToShortDateString()
            row("D_HORA_EVENTO_ORIGINAL") = fecha.ToString("HHmmss")
            ' An empty or missing section code falls back to 1, and an empty direction code falls
            ' back to 0 on the next line.
            row("C_SECCION") = If(String.IsNullOrEmpty(fileData.Codigo_Seccion), 1, fileData.Codigo_Seccion)
            row("C_SENTIDO") = If(String.IsNullOrEmpty(fileData.Codigo_Sentido), 0, fileData.Codigo_Sentido)
            row("C_LATITUD") = fileData.UltimaLatitud
            row("C_LONGITUD") = fileData.UltimaLongitud
            row("C_NUMERO_VIAJE") = 0
            ' Unlike the other overload, the row object itself is added to the table.
            fileData.TableFileDetailData.Rows.Add(row)
            With fileData
                .cantidadRegistrosMonetarios += 1
                .cantidadBoletosTurno += 1
                ' The shift and service amounts are kept in hundredths, while D_IMPORTE_TARIFA and
                ' D_MONTO_DESCONTAR hold the value divided by 100.
                .importeBoletosTurno += effectiveAmount
                .cantidadBoletosServicio += 1
                .importeBoletosServicio += effectiveAmount
            End With
            ' Counts only records that got a detail row, after the code and amount filters.
            rfecha.Monetarios += 1

            Return True
        Catch e As Exception
            ' The position reported reflects how far start had moved when the failure happened,
            ' not necessarily the record's first byte.
            _MessageError = $"Error con lectura de registro 12 en posición {start}: {e.Message}"
            Return False
        End Try
    End Function
End Class
