''' <summary>
''' Parses one type-10 record out of a byte buffer, through two Leer overloads that share the same
''' field layout but feed different targets. Each Leer first calls VerificarVersion, which reads the
''' version from the byte after start and sets the record length: 128, 129 or 133 bytes for versions
''' 1 to 3. Otherwise it fails with a message. The fields are then read in a fixed order past two
''' header bytes and copied into a RegistroVisualizador10 kept in _RegistroVisualizador. The fare is
''' checked against a limit, the record is counted under its calendar day, and it is appended as a
''' detail row while shift and service totals grow. Failures do not throw; they return False with
''' _MessageError filled.
''' </summary>
Friend Class Registro10
    Inherits RegistroSube

    Public Sub New()
        ' _Size reports 0 until VerificarVersion has run for a record.
        _Size = 0
    End Sub

    ''' <summary>
    ''' The version is the byte at start + 1, and it picks the length; for example, a version byte
    ''' of 2 gives _Size 129. Any other value leaves _Size as it was, stores a message with the
    ''' position and version, and returns False so Leer stops before reading any field.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData As Byte(), start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        If _Version = 1 Then
            _Size = 128
        ElseIf _Version = 2 Then
            _Size = 129
        ElseIf _Version = 3 Then
            _Size = 133
        Else
            _MessageError = "El registro 10 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
            Return False
        End If
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData As Byte(), start As Integer) As Boolean
        ' Reading, validation and accounting all sit inside one Try, so an exception raised while
        ' reading bytes or filling the row becomes a False result with a message instead of
        ' propagating.
        Try

            If (Not VerificarVersion(byteData, start)) Then Return False

            ' Steps over the two header bytes; the second one is the version that VerificarVersion
            ' already consumed.
            start += 2

            ' Fields are read in the order they sit in the record, each call getting the same
            ' start variable. Inserting, removing or reordering a read shifts every field after
            ' it.
            Dim LM_ID As Integer = Read2(byteData, start)
            Dim LD_ID As Integer = Read2(byteData, start)
            Dim OPERATOR_ID As Integer = Read4(byteData, start)
            Dim SERVICE_ID As Integer = Read4(byteData, start)
            Dim DEVICE_BRAND As Integer = Read1(byteData, start)
            Dim DEVICE_FUNCTION As DeviceFunction = Read1(byteData, start)
            Dim DEVICE_MODEL As Integer = Read1(byteData, start)
            Dim DEVICE_SERIAL_NUMBER As Integer = Read4(byteData, start)
            Dim DEVICE_SUPPLIER As Integer = Read1(byteData, start)
            Dim DEVICE_TYPE As Integer = Read1(byteData, start)
            Dim INTERNAL_SAM_SERIAL_NUMBER As Long = Read8(byteData, start)
            Dim LIBRARY_VERSION As Integer = Read2(byteData, start)
            Dim LOCATION_ID As Integer = Read4(byteData, start)
            Dim SAM_SERIAL_NUMBER As Integer = Read4(byteData, start)
            Dim TP_ID As Integer = Read4(byteData, start)
            Dim APP_VERSION As Integer = Read2(byteData, start)
            Dim EOD_VERSION As Integer = Read2(byteData, start)
            Dim LINE_VERSION As Integer = Read2(byteData, start)
            Dim ACTIONLIST_VERSION As Integer = Read2(byteData, start)
            Dim DTSN As Integer = Read4(byteData, start)
            Dim FECHA As Date = ReadDate(byteData, start)
            Dim FARE_VALUE As Integer = Read4(byteData, start)
            Dim CHECK_IN As Integer = Read1(byteData, start)
            Dim CHECK_OUT As Integer = Read1(byteData, start)
            Dim MOBILE_DEVICE_HW_ID As Long = Read8(byteData, start)
            Dim VERSION_APP_DISPOSITIVO_MOBILE As Integer = Read4(byteData, start)
            Dim TRIP_TOKEN_ID As Long = Read8(byteData, start)
            Dim TGC As Integer = Read4(byteData, start)
            Dim LIMITE_DISPONIBLE As Integer = Read4(byteData, start)
            Dim PROCESS_STEP As ProcessStep = Read1(byteData, start)

            ' SENTIDO and CheckOut_Time are read only for version 3. For versions 1 and 2 they
            ' keep their default of 0 and are still copied into the visualizer.
            Dim SENTIDO As Integer
            Dim CheckOut_Time As Integer
            If _Version = 3 Then
                SENTIDO = Read1(byteData, start)
                CheckOut_Time = Read2(byteData, start)
            End If

            ' Versions 2 and 3 have one more byte at this point. It is read and discarded.
            If _Version >= 2 Then Read1(byteData, start)

            ' The visualizer copy is stored before the fare check, so a record later skipped for
            ' an invalid fare is still available for display.
            Dim RegistroV As New RegistroVisualizador10
            RegistroV.RECORD_VERSION = _Version
            RegistroV.LM_ID = LM_ID
            RegistroV.LD_ID = LD_ID
            RegistroV.OPERATOR_ID = OPERATOR_ID
            RegistroV.SERVICE_ID = SERVICE_ID
            RegistroV.DEVICE_BRAND = DEVICE_BRAND
            RegistroV.DEVICE_FUNCTION = DEVICE_FUNCTION
            RegistroV.DEVICE_MODEL = DEVICE_MODEL
            RegistroV.DEVICE_SERIAL_NUMBER = DEVICE_SERIAL_NUMBER
            RegistroV.DEVICE_SUPPLIER = DEVICE_SUPPLIER
            RegistroV.DEVICE_TYPE = DEVICE_TYPE
            RegistroV.INTERNAL_SAM_SERIAL_NUMBER = INTERNAL_SAM_SERIAL_NUMBER
            RegistroV.LIBRARY_VERSION = LIBRARY_VERSION
            RegistroV.LOCATION_ID = LOCATION_ID
            RegistroV.SAM_SERIAL_NUMBER = SAM_SERIAL_NUMBER
            RegistroV.TP_ID = TP_ID
            RegistroV.APP_VERSION = APP_VERSION
            RegistroV.EOD_VERSION = EOD_VERSION
            RegistroV.LINE_VERSION = LINE_VERSION
            RegistroV.ACTIONLIST_VERSION = ACTIONLIST_VERSION
            RegistroV.DTSN = DTSN
            RegistroV.FECHA = FECHA
            RegistroV.FARE_VALUE = FARE_VALUE
            RegistroV.CHECK_IN = CHECK_IN
            RegistroV.CHECK_OUT = CHECK_OUT
            RegistroV.MOBILE_DEVICE_HW_ID = MOBILE_DEVICE_HW_ID
            RegistroV.VERSION_APP_DISPOSITIVO_MOBILE = VERSION_APP_DISPOSITIVO_MOBILE
            RegistroV.TRIP_TOKEN_ID = TRIP_TOKEN_ID
            RegistroV.TGC = TGC
            RegistroV.LIMITE_DISPONIBLE = LIMITE_DISPONIBLE
            RegistroV.PROCESS_STEP = PROCESS_STEP
            RegistroV.SENTIDO = SENTIDO
            RegistroV.CheckOut_Time = CheckOut_Time
            _RegistroVisualizador = RegistroV

            Dim Tarifa As Integer = FARE_VALUE
            ' FARE_VALUE is in hundredths while MaximoImporteValido is in whole units, hence the
            ' factor 100. With a maximum of 500, a fare of 50000 passes, but 50001 or any negative
            ' value marks the file as having invalid amounts.
            If Tarifa > (fileData.MaximoImporteValido * 100) OrElse Tarifa < 0 Then
                fileData.TieneImportesInvalidos = True
                ' When invalid amounts are skipped, True is returned so parsing goes on, but the
                ' record stays out of the daily group, the detail table and every total.
                If fileData.SalteaImportesInvalidos Then
                    Return True
                End If
            End If

            'agrupar por fecha
            Dim Rf = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = FECHA.Date).FirstOrDefault
            ' The lookup compares date parts only, so all records of one calendar day share one
            ' RegistrosFecha2. The first record of a new day creates and adds it.
            If IsNothing(Rf) Then
                Rf = New RegistrosFecha2(FECHA.Date)
                fileData.RegistrosPorFecha.Add(Rf)
            End If
            ' If anything below throws, Registros has already grown but RegistrosMonetarios has
            ' not, so the two counts can differ.
            Rf.Registros += 1

            Dim row As DataRow = fileData.TablaVentasDetalle.NewRow
            row("Archivo") = fileData.Archivo
            row("Dispositivo") = fileData.Dispositivo
            row("DTSN") = DTSN
            row("FechaHoraEvento") = FECHA
            row("TipoTransaccion") = 10
            ' Both card columns get the mobile device hardware id.
            row("TarjetaExterno") = MOBILE_DEVICE_HW_ID
            row("TarjetaInterno") = MOBILE_DEVICE_HW_ID
            row("Atributo") = 0
            row("CheckIn") = CHECK_IN
            row("CheckOut") = CHECK_OUT
            row("ReglaTarifa") = DBNull.Value
            row("ReglaTarifaExtendida") = DBNull.Value
            ' The / operator on Integers in Visual Basic yields a Double, so a FARE_VALUE of 1250
            ' is stored as 12.5, not truncated to 12.
            row("TarifaMarcada") = FARE_VALUE / 100
            row("DescuentoIntegracion") = 0
            row("DescuentoTotal") = 0
            row("Tarifa") = Tarifa / 100
            row("Interno") = fileData.Interno
            ' Line and branch come from this record, while Interno, position, section and
            ' direction come from the running state held in fileData.
            row("Linea") = LM_ID
            row("Ramal") = LD_ID
            row("Latitud") = fileData.UltimaLatitud
            row("Longitud") = fileData.UltimaLongitud
            row("Seccion") = fileData.SeccionActual
            row("Sentido") = fileData.SentidoActual
            row("NumeroViaje") = 1
            ' An unset shift or service id is stored as DBNull rather than 0.
            row("IdTurno") = If(fileData.IdTurno.HasValue, fileData.IdTurno.Value, DBNull.Value)
            row("IdServicio") = If(fileData.IdServicio.HasValue, fileData.IdServicio.Value, DBNull.Value)
            row("Duplicado") = False
            ' Only the values are copied into a new row, and row itself stays detached from the
            ' table.
            fileData.TablaVentasDetalle.Rows.Add(row.ItemArray)

            ' Totals keep amounts in hundredths, unlike the row columns divided by 100; two fares
            ' of 1250 raise ImporteTurno by 2500.
            fileData.RegistrosMonetarios += 1
            fileData.BoletosTurno += 1
            fileData.ImporteTurno += Tarifa
            fileData.BoletosServicio += 1
            fileData.ImporteServicio += Tarifa

            Rf.RegistrosMonetarios += 1

            Return True
        Catch ex As Exception
            ' By this point start has moved at least two bytes past the record's first byte, so
            ' the position in the message is not the record start.
            _MessageError = String.Format("Error con lectura de registro 10 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same layout, version check and fare rule as the other overload, but it fills
    ''' TableFileDetailData with its own columns and counters.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData As Byte(), start As Integer) As Boolean
        Try

            If (Not VerificarVersion(byteData, start)) Then Return False

            start += 2

            Dim LM_ID As Integer = Read2(byteData, start)
            Dim LD_ID As Integer = Read2(byteData, start)
            Dim OPERATOR_ID As Integer = Read4(byteData, start)
            Dim SERVICE_ID As Integer = Read4(byteData, start)
            Dim DEVICE_BRAND As Integer = Read1(byteData, start)
            Dim DEVICE_FUNCTION As DeviceFunction = Read1(byteData, start)
            Dim DEVICE_MODEL As Integer = Read1(byteData, start)
            Dim DEVICE_SERIAL_NUMBER As Integer = Read4(byteData, start)
            Dim DEVICE_SUPPLIER As Integer = Read1(byteData, start)
            Dim DEVICE_TYPE As Integer = Read1(byteData, start)
            Dim INTERNAL_SAM_SERIAL_NUMBER As Long = Read8(byteData, start)
            Dim LIBRARY_VERSION As Integer = Read2(byteData, start)
            Dim LOCATION_ID As Integer = Read4(byteData, start)
            Dim SAM_SERIAL_NUMBER As Integer = Read4(byteData, start)
            Dim TP_ID As Integer = Read4(byteData, start)
            Dim APP_VERSION As Integer = Read2(byteData, start)
            Dim EOD_VERSION As Integer = Read2(byteData, start)
            Dim LINE_VERSION As Integer = Read2(byteData, start)
            Dim ACTIONLIST_VERSION As Integer = Read2(byteData, start)
            Dim DTSN As Integer = Read4(byteData, start)
            Dim FECHA As Date = ReadDate(byteData, start)
            Dim FARE_VALUE As Integer = Read4(byteData, start)
            Dim CHECK_IN As Integer = Read1(byteData, start)
            Dim CHECK_OUT As Integer = Read1(byteData, start)
            Dim MOBILE_DEVICE_HW_ID As Long = Read8(byteData, start)
            Dim VERSION_APP_DISPOSITIVO_MOBILE As Integer = Read4(byteData, start)
            Dim TRIP_TOKEN_ID As Long = Read8(byteData, start)
            Dim TGC As Integer = Read4(byteData, start)
            Dim LIMITE_DISPONIBLE As Integer = Read4(byteData, start)
            Dim PROCESS_STEP As ProcessStep = Read1(byteData, start)

            ' Here only version 2 consumes the extra byte. SENTIDO and CheckOut_Time are neither
            ' read nor copied into the visualizer in this overload.
            If _Version = 2 Then Read1(byteData, start)

            Dim RegistroV As New RegistroVisualizador10
            RegistroV.RECORD_VERSION = _Version
            RegistroV.LM_ID = LM_ID
            RegistroV.LD_ID = LD_ID
            RegistroV.OPERATOR_ID = OPERATOR_ID
            RegistroV.SERVICE_ID = SERVICE_ID
            RegistroV.DEVICE_BRAND = DEVICE_BRAND
            RegistroV.DEVICE_FUNCTION = DEVICE_FUNCTION
            RegistroV.DEVICE_MODEL = DEVICE_MODEL
            RegistroV.DEVICE_SERIAL_NUMBER = DEVICE_SERIAL_NUMBER
            RegistroV.DEVICE_SUPPLIER = DEVICE_SUPPLIER
            RegistroV.DEVICE_TYPE = DEVICE_TYPE
            RegistroV.INTERNAL_SAM_SERIAL_NUMBER = INTERNAL_SAM_SERIAL_NUMBER
            RegistroV.LIBRARY_VERSION = LIBRARY_VERSION
            RegistroV.LOCATION_ID = LOCATION_ID
            RegistroV.SAM_SERIAL_NUMBER = SAM_SERIAL_NUMBER
            RegistroV.TP_ID = TP_ID
            RegistroV.APP_VERSION = APP_VERSION
            RegistroV.EOD_VERSION = EOD_VERSION
            RegistroV.LINE_VERSION = LINE_VERSION
            RegistroV.ACTIONLIST_VERSION = ACTIONLIST_VERSION
            RegistroV.DTSN = DTSN
            RegistroV.FECHA = FECHA
            RegistroV.FARE_VALUE = FARE_VALUE
            RegistroV.CHECK_IN = CHECK_IN
            RegistroV.CHECK_OUT = CHECK_OUT
            RegistroV.MOBILE_DEVICE_HW_ID = MOBILE_DEVICE_HW_ID
            RegistroV.VERSION_APP_DISPOSITIVO_MOBILE = VERSION_APP_DISPOSITIVO_MOBILE
            RegistroV.TRIP_TOKEN_ID = TRIP_TOKEN_ID
            RegistroV.TGC = TGC
            RegistroV.LIMITE_DISPONIBLE = LIMITE_DISPONIBLE
            RegistroV.PROCESS_STEP = PROCESS_STEP
            _RegistroVisualizador = RegistroV

            ' ajuste is never changed, so D_IMPORTE_DESCUENTO is always 0.
            Dim ajuste As Integer = 0

            Dim Tarifa As Integer = FARE_VALUE
            ' The limit is ValorImporteInvalido in whole units times 100; with 300 the highest
            ' accepted fare is 30000 hundredths.
            If Tarifa > (fileData.ValorImporteInvalido * 100) OrElse Tarifa < 0 Then
                fileData.tieneImportesInvalidos = True
                ' Skipping returns True before the daily count, the row and the totals, as in the
                ' other overload.
                If fileData.salteaImportesInvalidos Then
                    Return True
                End If
            End If

            'agrupar por fecha
            Dim Rf = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = FECHA.Date).FirstOrDefault
            If IsNothing(Rf) Then
                ' Grouping uses RegistrosFecha here, keyed on the date part in the same way.
                Rf = New RegistrosFecha(FECHA.Date)
                fileData.RegistrosPorFecha.Add(Rf)
            End If
            Rf.Registros += 1

            Dim row As DataRow = fileData.TableFileDetailData.NewRow
            row("C_ARCHIVO") = fileData.Archivo
            row("C_ID") = fileData.IdArchivo
            row("C_INTERNO") = fileData.Interno
            row("C_RAMAL") = fileData.Ramal
            row("C_EMPRESA") = fileData.Empresa
            row("C_LINEA") = fileData.Linea
            ' Date and time are split: the date part alone, and the time as six digits, so
            ' 14:05:09 becomes 140509.
            row("D_FECHA_EVENTO") = FECHA.Date
            row("D_HORA_EVENTO") = FECHA.ToString("HHmmss")
            row("D_NUMERO_EVENTO") = DTSN
            row("D_TIPO_TRANSACCION") = 10
            ' Both the fare and the amount to deduct come from FARE_VALUE, divided by 100 as a
            ' Double, so 1250 becomes 12.5.
            row("D_IMPORTE_TARIFA") = FARE_VALUE / 100
            row("D_TARJETA_INTERNO") = MOBILE_DEVICE_HW_ID
            row("D_TRANSACCION_TARJETA") = DTSN
            row("D_MONTO_DESCONTAR") = FARE_VALUE / 100
            ' LIMITE_DISPONIBLE is also in hundredths; 80000 becomes 800.
            row("D_SALDO") = LIMITE_DISPONIBLE / 100
            row("D_TARJETA_EXTERNO") = MOBILE_DEVICE_HW_ID
            row("D_LINE_CODE") = 0
            row("D_SECTION") = 0
            row("D_QTYTRIP") = 0
            row("D_DUPLICADO") = "N"
            row("D_LIQUIDADO") = "N"
            row("C_KEY") = 0
            row("D_IMPORTE_ORIGINAL") = Tarifa / 100
            row("D_IMPORTE_DESCUENTO") = ajuste / 100
            row("D_APPID") = 624
            row("D_APPID_USER") = 5
            row("C_LEGAJO_REAL") = DBNull.Value
            row("D_SECCION") = fileData.Seccion
            row("D_CHECKIN") = CHECK_IN
            row("D_CHECKOUT") = CHECK_OUT
            row("C_FECHA_BAJADA") = fileData.FechaLectura
            row("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
            row("C_DISPOSITIVO") = fileData.Dispositivo
            row("C_ID_BINARIO") = DBNull.Value
            row("C_LIQUIDADO") = DBNull.Value
            row("C_LEGAJO") = fileData.Legajo
            ' ToShortDateString follows the current culture, so this text column's format depends
            ' on the machine's settings.
            row("D_FECHA_EVENTO_ORIGINAL") = FECHA.ToShortDateString
            row("D_HORA_EVENTO_ORIGINAL") = FECHA.ToString("HHmmss")
            ' An empty or missing section code falls back to 1, and an empty direction code to 0.
            row("C_SECCION") = If(String.IsNullOrEmpty(fileData.Codigo_Seccion), 1, fileData.Codigo_Seccion)
            row("C_SENTIDO") = If(String.IsNullOrEmpty(fileData.Codigo_Sentido), 0, fileData.Codigo_Sentido)
            row("C_LATITUD") = fileData.UltimaLatitud
            row("C_LONGITUD") = fileData.UltimaLongitud
            row("C_NUMERO_VIAJE") = 0

            ' Unlike the other overload, the row itself is added, so it becomes attached to the
            ' table.
            fileData.TableFileDetailData.Rows.Add(row)


            ' Counters and amounts stay in hundredths, so a fare of 1250 adds 1250 to both importe
            ' totals.
            fileData.cantidadRegistrosMonetarios += 1

            fileData.cantidadBoletosTurno += 1
            fileData.importeBoletosTurno += Tarifa
            fileData.cantidadBoletosServicio += 1
            fileData.importeBoletosServicio += Tarifa

            ' Monetarios is raised only after the row was added, so a failure while filling the
            ' row leaves Registros one ahead.
            Rf.Monetarios += 1

            Return True
        Catch ex As Exception
            _MessageError = String.Format("Error con lectura de registro 10 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function


End Class
