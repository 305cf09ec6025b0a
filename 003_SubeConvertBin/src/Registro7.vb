''' <summary>
''' Decodes the type 7 record, which carries a fare value and whose length depends on its version,
''' into either the ArchivoBinario model or the FileDataView model. Both Leer overloads check the
''' version first, which also fixes _Size. They then read the fields in layout order through one
''' shared position and fill a RegistroVisualizador7. After that they validate the fare, count the
''' record for its calendar date, append one detail row and add the fare to the running shift and
''' service totals. An exception during any of this is turned into _MessageError and a False result.
''' </summary>
Friend Class Registro7
    Inherits RegistroSube

    Public Sub New()
        MyBase.New()
        ' Stays 0 until VerificarVersion sees a supported version, since the record length differs
        ' between versions.
        _Size = 0
    End Sub

    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        ' The version byte follows the first byte: 2 sets _Size to 612. A 3 leaves _Size
        ' unchanged, records an error naming the position and version, and returns False.
        _Version = Read1(byteData, start + 1)
        Select Case _Version
            Case 1
                _Size = 608
            Case 2
                _Size = 612
            Case Else
                _MessageError = "El registro 7 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Fills ArchivoBinario: besides the visualizer it writes a row into TablaVentasDetalle and
    ''' updates the shift and service counters; a False result leaves the reason in _MessageError.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        'Registro 7
        Try
            ' All fields below are read through the single start variable, so their order must
            ' match the record layout; moving or dropping a read shifts every later field.
            Dim fecha As Date

            'Leer version
            If Not VerificarVersion(byteData, start) Then
                ' Unsupported versions stop here, before any field is read, with the message
                ' already set by VerificarVersion.
                Return False
            End If

            'Mover el índice a la fecha
            start += 2

            'Obtener DTSN
            Dim DTSN As Integer = Read4(byteData, start)

            'Obtener timestamp
            fecha = ReadDate(byteData, start)

            'Obtener LM_ID
            Dim LM_ID As Integer = Read2(byteData, start)

            'Obtener LD_ID
            Dim LD_ID As Integer = Read2(byteData, start)

            'Obtener LOGICAL_OPERATOR_ID
            Dim OPERATOR_ID As Integer = Read4(byteData, start)

            'Obtener LOGICAL_SERVICE_ID
            Dim SERVICE_ID As Integer = Read4(byteData, start)

            'Obtener DEVICE_BRAND
            Dim DEVICE_BRAND As Integer = Read1(byteData, start)

            'Obtener DEVICE_FUNCTION
            Dim DEVICE_FUNCTION As DeviceFunction = Read1(byteData, start)

            'Obtener DEVICE_MODEL
            Dim DEVICE_MODEL As Integer = Read1(byteData, start)

            'Obtener DEVICE_SERIAL_NUMBER
            Dim DEVICE_SERIAL_NUMBER As Integer = Read4(byteData, start)

            'Obtener DEVICE_SUPPLIER
            Dim DEVICE_SUPPLIER As Integer = Read1(byteData, start)

            'Obtener DEVICE_TYPE
            Dim DEVICE_TYPE As Integer = Read1(byteData, start)

            'Obtener LIBRARY_VERSION
            Dim LIBRARY_VERSION As Integer = Read2(byteData, start)

            'Obtener LOCATION_ID
            Dim LOCATION_ID As Integer = Read4(byteData, start)

            'Obtener TP_ID
            Dim TP_ID As Integer = Read4(byteData, start)

            'Obtener APP_VERSION
            Dim APP_VERSION As Integer = Read2(byteData, start)

            'Obtener EOD_VERSION
            Dim EOD_VERSION As Integer = Read2(byteData, start)

            'Obtener LINE_VERSION
            Dim LINE_VERSION As Integer = Read2(byteData, start)

            'Obtener ACTIONLIST_VERSION
            Dim ACTIONLIST_VERSION As Integer = Read2(byteData, start)

            'Obtener LATITUDE
            Dim LATITUDE As Decimal = ReadLatLon(byteData, start)

            'Obtener LONGITUDE
            Dim LONGITUDE As Decimal = ReadLatLon(byteData, start)

            'Obtener FARE_VALUE
            Dim FARE_VALUE As Integer = Read4(byteData, start)

            'Obtener CHECK_IN
            Dim CHECK_IN As Integer = Read1(byteData, start)

            'Obtener CHECK_OUT
            Dim CHECK_OUT As Integer = Read1(byteData, start)

            'Obtener SENTIDO
            Dim SENTIDO As Integer = Read1(byteData, start)

            ' Two-byte value after SENTIDO; it reaches the visualizer but not the detail row.
            Dim CheckOut_Time As Integer = Read2(byteData, start)

            ' Version 2 records carry one extra byte here, read and discarded so the reserved
            ' block and CRC are taken from the right place.
            If _Version = 2 Then
                Read1(byteData, start)
            End If

            'Leer Reserved for Future Use
            start += 512

            'Obtener CRC
            Read1(byteData, start)

            ' The visualizer receives every decoded field except latitude and longitude, which go
            ' only into the detail row.
            Dim visualizador As New RegistroVisualizador7
            visualizador.RECORD_VERSION = _Version
            visualizador.DTSN = DTSN
            visualizador.FECHA = fecha
            visualizador.LM_ID = LM_ID
            visualizador.LD_ID = LD_ID
            visualizador.OPERATOR_ID = OPERATOR_ID
            visualizador.SERVICE_ID = SERVICE_ID
            visualizador.DEVICE_BRAND = DEVICE_BRAND
            visualizador.DEVICE_FUNCTION = DEVICE_FUNCTION
            visualizador.DEVICE_MODEL = DEVICE_MODEL
            visualizador.DEVICE_SERIAL_NUMBER = DEVICE_SERIAL_NUMBER
            visualizador.DEVICE_SUPPLIER = DEVICE_SUPPLIER
            visualizador.DEVICE_TYPE = DEVICE_TYPE
            visualizador.LIBRARY_VERSION = LIBRARY_VERSION
            visualizador.LOCATION_ID = LOCATION_ID
            visualizador.TP_ID = TP_ID
            visualizador.APP_VERSION = APP_VERSION
            visualizador.EOD_VERSION = EOD_VERSION
            visualizador.LINE_VERSION = LINE_VERSION
            visualizador.ACTIONLIST_VERSION = ACTIONLIST_VERSION
            visualizador.FARE_VALUE = FARE_VALUE
            visualizador.CHECK_IN = CHECK_IN
            visualizador.CHECK_OUT = CHECK_OUT
            visualizador.SENTIDO = SENTIDO
            visualizador.CheckOut_Time = CheckOut_Time
            ' Assigned before the fare check, so a record skipped for its amount still shows in
            ' the visualizer.
            _RegistroVisualizador = visualizador

            ' Amounts stay in hundredths here and are divided by 100 only when written to the row.
            Dim Boleto As Integer = FARE_VALUE

            ' MaximoImporteValido is in whole units, hence the * 100: with a maximum of 500, a
            ' FARE_VALUE of 60000 exceeds 50000 and, like any negative value, flags the file.
            If Boleto > (fileData.MaximoImporteValido * 100) OrElse Boleto < 0 Then
                fileData.TieneImportesInvalidos = True
                ' Skipping returns True before the date count, the row and the totals, so the
                ' record leaves no trace in the data; without skipping it is kept in full.
                If fileData.SalteaImportesInvalidos Then
                    Return True
                End If
            End If

            ' Entries are matched by calendar date, ignoring the time; the first record of a new
            ' day creates and appends its entry.
            Dim fechaRegistro = (From t As RegistrosFecha2 In fileData.RegistrosPorFecha Where t.Fecha = fecha.Date).FirstOrDefault

            If IsNothing(fechaRegistro) Then
                fechaRegistro = New RegistrosFecha2(fecha.Date)
                fileData.RegistrosPorFecha.Add(fechaRegistro)
            End If

            ' Raised here for the day; RegistrosMonetarios on the same entry is raised only at the
            ' end, once the row has been added.
            fechaRegistro.Registros += 1

            Dim row As DataRow

            ' NewRow gives a detached row with the table's columns; a column name below that
            ' TablaVentasDetalle lacks throws and ends the read through the Catch.
            row = fileData.TablaVentasDetalle.NewRow

            row("Archivo") = fileData.Archivo
            row("Dispositivo") = fileData.Dispositivo
            row("DTSN") = DTSN
            row("FechaHoraEvento") = fecha
            row("TipoTransaccion") = 7
            ' The device serial number fills both card columns.
            row("TarjetaExterno") = DEVICE_SERIAL_NUMBER
            row("TarjetaInterno") = DEVICE_SERIAL_NUMBER
            row("Atributo") = 0
            row("CheckIn") = CHECK_IN
            row("CheckOut") = CHECK_OUT
            ' The fare rule columns have no source in this record and are stored as database
            ' nulls.
            row("ReglaTarifa") = DBNull.Value
            row("ReglaTarifaExtendida") = DBNull.Value
            ' Values are in hundredths: a FARE_VALUE of 1250 is written as 12.5.
            row("TarifaMarcada") = FARE_VALUE / 100
            row("DescuentoIntegracion") = 0
            row("DescuentoTotal") = 0
            row("Tarifa") = Boleto / 100
            row("Interno") = fileData.Interno
            row("Linea") = LM_ID
            row("Ramal") = LD_ID

            row("Latitud") = LATITUDE
            row("Longitud") = LONGITUDE

            ' Section and direction come from the file's current state, not from the SENTIDO read
            ' above.
            row("Seccion") = fileData.SeccionActual
            row("Sentido") = fileData.SentidoActual
            row("NumeroViaje") = 1

            ' The two-argument If yields IdTurno unless it is Nothing, in which case the column
            ' gets DBNull.
            row("IdTurno") = If(fileData.IdTurno, DBNull.Value)
            row("IdServicio") = If(fileData.IdServicio, DBNull.Value)

            row("Duplicado") = False

            ' Adding the ItemArray creates a new row from the values, leaving row itself detached.
            fileData.TablaVentasDetalle.Rows.Add(row.ItemArray)

            ' Each kept record adds one ticket and its amount, still in hundredths, to both the
            ' shift and the service totals.
            fileData.RegistrosMonetarios += 1
            fileData.BoletosTurno += 1
            fileData.ImporteTurno += Boleto
            fileData.BoletosServicio += 1
            fileData.ImporteServicio += Boleto

            fechaRegistro.RegistrosMonetarios += 1

            Return True
        Catch ex As Exception
            ' Any failure inside the read, such as an index past the end of byteData, is reported
            ' with the value start holds at that moment and turned into False.
            _MessageError = String.Format("Error con lectura de registro 7 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills FileDataView with the same decoding and fare check, but writes a row into
    ''' TableFileDetailData with its own columns and counters, and reads the coordinates only to
    ''' move past them.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        'Registro 7
        Try
            Dim fecha As Date

            'Leer version
            If Not VerificarVersion(byteData, start) Then
                Return False
            End If

            'Mover el índice a la fecha
            start += 2

            'Obtener DTSN
            Dim DTSN As Integer = Read4(byteData, start)

            'Obtener timestamp
            fecha = ReadDate(byteData, start)

            'Obtener LM_ID
            Dim LM_ID As Integer = Read2(byteData, start)

            'Obtener LD_ID
            Dim LD_ID As Integer = Read2(byteData, start)

            'Obtener LOGICAL_OPERATOR_ID
            Dim OPERATOR_ID As Integer = Read4(byteData, start)

            'Obtener LOGICAL_SERVICE_ID
            Dim SERVICE_ID As Integer = Read4(byteData, start)

            'Obtener DEVICE_BRAND
            Dim DEVICE_BRAND As Integer = Read1(byteData, start)

            'Obtener DEVICE_FUNCTION
            Dim DEVICE_FUNCTION As RegistroSube.DeviceFunction = Read1(byteData, start)

            'Obtener DEVICE_MODEL
            Dim DEVICE_MODEL As Integer = Read1(byteData, start)

            'Obtener DEVICE_SERIAL_NUMBER
            Dim DEVICE_SERIAL_NUMBER As Integer = Read4(byteData, start)

            'Obtener DEVICE_SUPPLIER
            Dim DEVICE_SUPPLIER As Integer = Read1(byteData, start)

            'Obtener DEVICE_TYPE
            Dim DEVICE_TYPE As Integer = Read1(byteData, start)

            'Obtener LIBRARY_VERSION
            Dim LIBRARY_VERSION As Integer = Read2(byteData, start)

            'Obtener LOCATION_ID
            Dim LOCATION_ID As Integer = Read4(byteData, start)

            'Obtener TP_ID
            Dim TP_ID As Integer = Read4(byteData, start)

            'Obtener APP_VERSION
            Dim APP_VERSION As Integer = Read2(byteData, start)

            'Obtener EOD_VERSION
            Dim EOD_VERSION As Integer = Read2(byteData, start)

            'Obtener LINE_VERSION
            Dim LINE_VERSION As Integer = Read2(byteData, start)

            'Obtener ACTIONLIST_VERSION
            Dim ACTIONLIST_VERSION As Integer = Read2(byteData, start)

            'Obtener LATITUDE
            ReadLatLon(byteData, start)

            'Obtener LONGITUDE
            ReadLatLon(byteData, start)

            'Obtener FARE_VALUE
            Dim FARE_VALUE As Integer = Read4(byteData, start)

            'Obtener CHECK_IN
            Dim CHECK_IN As Integer = Read1(byteData, start)

            'Obtener CHECK_OUT
            Dim CHECK_OUT As Integer = Read1(byteData, start)

            'Obtener SENTIDO
            Dim SENTIDO As Integer = Read1(byteData, start)

            ' Latitude and longitude were read above only to advance past them, so this row later
            ' takes the file's last known position instead.
            Dim CheckOut_Time As Integer = Read2(byteData, start)

            If _Version = 2 Then
                Read1(byteData, start)
            End If
            'Leer Reserved for Future Use
            start += 512

            'Obtener CRC
            Read1(byteData, start)

            Dim visualizador As New RegistroVisualizador7
            visualizador.RECORD_VERSION = _Version
            visualizador.DTSN = DTSN
            visualizador.FECHA = fecha
            visualizador.LM_ID = LM_ID
            visualizador.LD_ID = LD_ID
            visualizador.OPERATOR_ID = OPERATOR_ID
            visualizador.SERVICE_ID = SERVICE_ID
            visualizador.DEVICE_BRAND = DEVICE_BRAND
            visualizador.DEVICE_FUNCTION = DEVICE_FUNCTION
            visualizador.DEVICE_MODEL = DEVICE_MODEL
            visualizador.DEVICE_SERIAL_NUMBER = DEVICE_SERIAL_NUMBER
            visualizador.DEVICE_SUPPLIER = DEVICE_SUPPLIER
            visualizador.DEVICE_TYPE = DEVICE_TYPE
            visualizador.LIBRARY_VERSION = LIBRARY_VERSION
            visualizador.LOCATION_ID = LOCATION_ID
            visualizador.TP_ID = TP_ID
            visualizador.APP_VERSION = APP_VERSION
            visualizador.EOD_VERSION = EOD_VERSION
            visualizador.LINE_VERSION = LINE_VERSION
            visualizador.ACTIONLIST_VERSION = ACTIONLIST_VERSION
            visualizador.FARE_VALUE = FARE_VALUE
            visualizador.CHECK_IN = CHECK_IN
            visualizador.CHECK_OUT = CHECK_OUT
            visualizador.SENTIDO = SENTIDO
            visualizador.CheckOut_Time = CheckOut_Time
            _RegistroVisualizador = visualizador

            ' Never changes from 0, so D_IMPORTE_DESCUENTO is written as 0.
            Dim importe As Integer = 0
            Dim boleto = FARE_VALUE

            ' Same rule as the other overload, with the limit from ValorImporteInvalido in whole
            ' units: with 300, a boleto above 30000 or below 0 flags the file.
            If boleto > (fileData.ValorImporteInvalido * 100) OrElse boleto < 0 Then
                fileData.tieneImportesInvalidos = True
                ' When skipping, the record returns True with no date count, row or totals.
                If fileData.salteaImportesInvalidos Then
                    Return True
                End If
            End If

            Dim fechaRegistro = (From t As RegistrosFecha In fileData.RegistrosPorFecha Where t.Fecha = fecha.Date).FirstOrDefault

            If IsNothing(fechaRegistro) Then
                fechaRegistro = New RegistrosFecha(fecha.Date)
                fileData.RegistrosPorFecha.Add(fechaRegistro)
            End If

            fechaRegistro.Registros += 1

            Dim row As DataRow

            ' Column names must exist in TableFileDetailData; a missing one throws and ends the
            ' read through the Catch.
            row = fileData.TableFileDetailData.NewRow

            row("C_ARCHIVO") = fileData.Archivo
            row("C_ID") = fileData.IdArchivo
            row("C_INTERNO") = fileData.Interno
            row("C_RAMAL") = fileData.Ramal
            row("C_EMPRESA") = fileData.Empresa
            row("C_LINEA") = fileData.Linea
            ' The event is split into date and time: 14:05:09 becomes the date part plus the text
            ' 140509.
            row("D_FECHA_EVENTO") = fecha.Date
            row("D_HORA_EVENTO") = fecha.ToString("HHmmss")
            ' DTSN fills both the event number and the card transaction number.
            row("D_NUMERO_EVENTO") = DTSN
            row("D_TIPO_TRANSACCION") = 7
            row("D_IMPORTE_TARIFA") = boleto / 100
            row("D_TARJETA_INTERNO") = DEVICE_SERIAL_NUMBER
            row("D_TRANSACCION_TARJETA") = DTSN
            row("D_MONTO_DESCONTAR") = boleto / 100
            row("D_SALDO") = 0
            row("D_TARJETA_EXTERNO") = DEVICE_SERIAL_NUMBER
            row("D_LINE_CODE") = 0
            row("D_SECTION") = 0
            row("D_QTYTRIP") = 0
            ' Flags are stored as the letter N rather than booleans.
            row("D_DUPLICADO") = "N"
            row("D_LIQUIDADO") = "N"
            row("C_KEY") = 0
            row("D_IMPORTE_ORIGINAL") = FARE_VALUE / 100
            row("D_IMPORTE_DESCUENTO") = importe / 100
            row("D_APPID") = &H270
            row("D_APPID_USER") = &H5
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
            ' The original date is written as short date text in the current culture, while the
            ' time again uses HHmmss.
            row("D_FECHA_EVENTO_ORIGINAL") = fecha.ToShortDateString()
            row("D_HORA_EVENTO_ORIGINAL") = fecha.ToString("HHmmss")
            ' An empty or missing section code becomes 1 and a missing direction code becomes 0.
            row("C_SECCION") = If(String.IsNullOrEmpty(fileData.Codigo_Seccion), 1, fileData.Codigo_Seccion)
            row("C_SENTIDO") = If(String.IsNullOrEmpty(fileData.Codigo_Sentido), 0, fileData.Codigo_Sentido)
            row("C_LATITUD") = fileData.UltimaLatitud
            row("C_LONGITUD") = fileData.UltimaLongitud
            row("C_NUMERO_VIAJE") = 0

            ' Unlike the other overload, the row object itself is added to the table.
            fileData.TableFileDetailData.Rows.Add(row)

            ' Same totals as the ArchivoBinario overload under other names; amounts are added in
            ' hundredths.
            fileData.cantidadRegistrosMonetarios += 1
            fileData.cantidadBoletosTurno += 1
            fileData.importeBoletosTurno += boleto
            fileData.cantidadBoletosServicio += 1
            fileData.importeBoletosServicio += boleto

            fechaRegistro.Monetarios += 1

            Return True
        Catch ex As Exception
            _MessageError = String.Format("Error con lectura de registro 7 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function
End Class
