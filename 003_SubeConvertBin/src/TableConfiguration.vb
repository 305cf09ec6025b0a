''' <summary>
''' Builds empty, typed DataTable schemas, one factory per row layout: file-level data, a per-file
''' count summary, per-event detail, transactions, GPS events, sections, rejected files, plus two
''' Private totals layouts. Every call creates a new table, so a caller can add rows or columns
''' without affecting tables handed out earlier. Column order follows the order of the Add calls,
''' which matters to any code that reads by ordinal. No rows, primary keys or constraints are
''' defined, and each column accepts DBNull by default.
''' </summary>
Public NotInheritable Class TableConfiguration

    ''' <summary>
    ''' Builds 64 columns: six identifiers, the device text, two dates, user fields, record
    ''' counters, totals, kilometres and C_DOMINIO, followed by six device blocks. The MK block
    ''' leads with its serial number and C_MK_PROVEEDOR. The VALIDADOR, TECLADO, LECTOGRABADOR, GPS
    ''' and GPRS blocks have no provider column and each ends with its serial, so positional code
    ''' cannot treat all blocks as the same shape.
    ''' </summary>
    Public Shared Function CreateTableFileData() As DataTable
        Dim C_Table = New DataTable()
        ' Type.GetType with a full System type name resolves the core type for the column. Adding
        ' a name that already exists throws DuplicateNameException, so new columns need unique
        ' names.
        C_Table.Columns.Add("C_ARCHIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_ID", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_INTERNO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_RAMAL", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_EMPRESA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LINEA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_DISPOSITIVO", Type.GetType("System.String"))
        ' C_FECHA_BAJADA and C_FECHA_LIQUIDACION are full DateTime columns, whereas event hours in
        ' the other layouts are stored as String.
        C_Table.Columns.Add("C_FECHA_BAJADA", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_FECHA_LIQUIDACION", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_USUARIO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_OPERADOR", Type.GetType("System.String"))
        C_Table.Columns.Add("C_LEGAJO", Type.GetType("System.Int32"))
        ' The counters are Int32 and C_IMPORTETOTAL is Decimal, so amounts keep exact decimal
        ' digits instead of binary floating point.
        C_Table.Columns.Add("C_REGISTROS", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_REGISTROS_MONETARIOS", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_REGISTROS_POWERUP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_REGISTROS_ERROR_15", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_REGISTROS_ERROR_36", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_IMPORTETOTAL", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_CANTIDADBOLETOS", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_ID_BINARIO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_LIQUIDADO", Type.GetType("System.String"))
        ' Both kilometre totals are Decimal, so fractional distances are stored exactly.
        C_Table.Columns.Add("C_KM_TOTALES", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_KM_PRODUCTIVOS", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_DOMINIO", Type.GetType("System.String"))
        ' Serial numbers are Int64, wide enough for a signed 64-bit value such as Read8 returns.
        ' Brand, model and version columns stay Int32.
        C_Table.Columns.Add("C_MK_NUMERO_SERIE", Type.GetType("System.Int64"))
        C_Table.Columns.Add("C_MK_PROVEEDOR", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_MK_MARCA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_MK_MODELO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_MK_VERSION_BOOT", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_MK_VERSION_APP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_MK_VERSION_CONFIG", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_EOD", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VERSION_HOTLIST", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VERSION_LINE", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VALIDADOR_MARCA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VALIDADOR_MODELO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VALIDADOR_VERSION_BOOT", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VALIDADOR_VERSION_APP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VALIDADOR_VERSION_CONFIG", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VALIDADOR_NUMERO_SERIE", Type.GetType("System.Int64"))
        C_Table.Columns.Add("C_TECLADO_MARCA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_TECLADO_MODELO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_TECLADO_VERSION_BOOT", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_TECLADO_VERSION_APP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_TECLADO_VERSION_CONFIG", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_TECLADO_NUMERO_SERIE", Type.GetType("System.Int64"))
        C_Table.Columns.Add("C_LECTOGRABADOR_MARCA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LECTOGRABADOR_MODELO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LECTOGRABADOR_VERSION_BOOT", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LECTOGRABADOR_VERSION_APP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LECTOGRABADOR_VERSION_CONFIG", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LECTOGRABADOR_NUMERO_SERIE", Type.GetType("System.Int64"))
        C_Table.Columns.Add("C_GPS_MARCA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPS_MODELO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPS_VERSION_BOOT", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPS_VERSION_APP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPS_VERSION_CONFIG", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPS_NUMERO_SERIE", Type.GetType("System.Int64"))
        C_Table.Columns.Add("C_GPRS_MARCA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPRS_MODELO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPRS_VERSION_BOOT", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPRS_VERSION_APP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPRS_VERSION_CONFIG", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_GPRS_NUMERO_SERIE", Type.GetType("System.Int64"))
        Return C_Table
    End Function

    ''' <summary>
    ''' Eight columns: one C_FECHA DateTime per file and device, followed by the same five record
    ''' counters, with the same names and types, that CreateTableFileData carries. Rows can
    ''' therefore be copied between the two tables by column name.
    ''' </summary>
    Public Shared Function CreateTableFileResumenData() As DataTable
        Dim C_Table = New DataTable()
        C_Table.Columns.Add("C_ARCHIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_DISPOSITIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_FECHA", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_REGISTROS", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_REGISTROS_MONETARIOS", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_REGISTROS_POWERUP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_REGISTROS_ERROR_15", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_REGISTROS_ERROR_36", Type.GetType("System.Int32"))
        Return C_Table
    End Function

    ''' <summary>
    ''' Builds 43 columns mixing D_ and C_ prefixes. It opens with the same six identifier columns
    ''' as CreateTableFileData, places the per-event D_ fields next, and adds further C_ columns
    ''' after them, so the header-style columns are not all contiguous.
    ''' </summary>
    Public Shared Function CreateTableFileDetailData() As DataTable
        Dim C_Table = New DataTable()
        C_Table.Columns.Add("C_ARCHIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_ID", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_INTERNO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_RAMAL", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_EMPRESA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LINEA", Type.GetType("System.Int32"))
        ' The event date is DateTime but D_HORA_EVENTO is String, so a full Date such as ReadDate
        ' returns has to be split across the two columns. The *_ORIGINAL pair further down uses
        ' the same split.
        C_Table.Columns.Add("D_FECHA_EVENTO", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("D_HORA_EVENTO", Type.GetType("System.String"))
        C_Table.Columns.Add("D_NUMERO_EVENTO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_TIPO_TRANSACCION", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_IMPORTE_TARIFA", Type.GetType("System.Decimal"))
        ' Card identifiers are String columns, so they can hold decimal text such as ReadByte7 and
        ' Read8String return, with no numeric range limit.
        C_Table.Columns.Add("D_TARJETA_INTERNO", Type.GetType("System.String"))
        C_Table.Columns.Add("D_TRANSACCION_TARJETA", Type.GetType("System.Int32"))
        ' D_MONTO_DESCONTAR and D_SALDO are Decimal like D_IMPORTE_TARIFA, so the amount
        ' arithmetic done on these columns stays in exact decimal.
        C_Table.Columns.Add("D_MONTO_DESCONTAR", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("D_SALDO", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("D_TARJETA_EXTERNO", Type.GetType("System.String"))
        C_Table.Columns.Add("D_LINE_CODE", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_SECTION", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_QTYTRIP", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_DUPLICADO", Type.GetType("System.String"))
        C_Table.Columns.Add("D_LIQUIDADO", Type.GetType("System.String"))
        ' C_KEY is an Int32 column without any uniqueness constraint; duplicate values are
        ' accepted by the table.
        C_Table.Columns.Add("C_KEY", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_IMPORTE_ORIGINAL", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("D_IMPORTE_DESCUENTO", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("D_APPID", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_APPID_USER", Type.GetType("System.Int32"))
        ' C_LEGAJO_REAL and the later C_LEGAJO are separate columns, as are D_SECCION and
        ' C_SECCION, so each one has to be filled independently.
        C_Table.Columns.Add("C_LEGAJO_REAL", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_SECCION", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_CHECKIN", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_CHECKOUT", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_FECHA_BAJADA", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_FECHA_LIQUIDACION", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_DISPOSITIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_ID_BINARIO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_LIQUIDADO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_LEGAJO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("D_FECHA_EVENTO_ORIGINAL", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("D_HORA_EVENTO_ORIGINAL", Type.GetType("System.String"))
        C_Table.Columns.Add("C_SECCION", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_SENTIDO", Type.GetType("System.Int32"))
        ' C_LATITUD comes before C_LONGITUD here and in the transaction layout, while the GPS and
        ' section layouts list C_LONGITUD first. Both are Decimal to take ReadLatLon's result.
        C_Table.Columns.Add("C_LATITUD", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_LONGITUD", Type.GetType("System.Decimal"))
        ' C_NUMERO_VIAJE is Int16, so a value outside -32768 to 32767 cannot be stored in it.
        C_Table.Columns.Add("C_NUMERO_VIAJE", Type.GetType("System.Int16"))
        Return C_Table
    End Function

    ''' <summary>
    ''' Builds 17 columns for one transaction per row, with C_TIPO_TRANSACCION and
    ''' C_ERROR_TRANSACCION as Int32 codes, and card identifiers and coordinates typed as in the
    ''' detail layout.
    ''' </summary>
    Public Shared Function CreateTableFileTransactionData() As DataTable
        Dim C_Table = New DataTable()
        C_Table.Columns.Add("C_ARCHIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_DISPOSITIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_FECHA_LIQUIDACION", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_INTERNO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_RAMAL", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_EMPRESA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LINEA", Type.GetType("System.Int32"))
        ' C_FECHA_EVENTO and C_HORA_EVENTO follow the same DateTime-plus-String split as the
        ' detail table.
        C_Table.Columns.Add("C_FECHA_EVENTO", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_HORA_EVENTO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_TIPO_TRANSACCION", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_ERROR_TRANSACCION", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_TARJETA_INTERNO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_TARJETA_EXTERNO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_LATITUD", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_LONGITUD", Type.GetType("System.Decimal"))
        ' C_FECHA_ANTERIOR and C_FECHA_POSTERIOR are String rather than DateTime, so the table
        ' does not check that their text is a date.
        C_Table.Columns.Add("C_FECHA_ANTERIOR", Type.GetType("System.String"))
        C_Table.Columns.Add("C_FECHA_POSTERIOR", Type.GetType("System.String"))
        Return C_Table
    End Function

    ''' <summary>
    ''' Builds 38 columns: identifiers, the event date with a String hour, C_LONGITUD before
    ''' C_LATITUD, distances and speeds, counts and amounts, turn and service start times,
    ''' edit-tracking columns and several Int16 flags at the end.
    ''' </summary>
    Public Shared Function CreateTableFileGpsData() As DataTable
        Dim C_Table = New DataTable()
        C_Table.Columns.Add("C_ARCHIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_INTERNO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_RAMAL", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_EMPRESA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LINEA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_DISPOSITIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_FECHA_EVENTO", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_HORA_EVENTO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_FECHA_BAJADA", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_FECHA_LIQUIDACION", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_TIPO_EVENTO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LONGITUD", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_LATITUD", Type.GetType("System.Decimal"))
        ' C_DISTANCIA_MTS, C_DISTANCIA_KTMS and C_DISTANCIA_KTMS_ORI are Decimal, as are both
        ' speed columns, so fractional values are kept.
        C_Table.Columns.Add("C_DISTANCIA_MTS", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_DISTANCIA_KTMS", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_VELOCIDAD", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_ESTADO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_SECCION", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LEGAJO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_BOLETOS", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_IMPORTE", Type.GetType("System.Decimal"))
        ' C_FECHA_INICIO_TURNO is DateTime with its hour in the String C_HORA_INICIO_TURNO, and
        ' C_TOTAL_MINUTOS_TURNO holds a whole number of minutes.
        C_Table.Columns.Add("C_FECHA_INICIO_TURNO", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_HORA_INICIO_TURNO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_TOTAL_MINUTOS_TURNO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_VELOCIDAD_CALCULADA", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_KEY", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_DISTANCIA_KTMS_ORI", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_USU_MOD", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_FECHA_MOD", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_FECHA_EVENTO_ORIGINAL", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_HORA_EVENTO_ORIGINAL", Type.GetType("System.String"))
        ' C_RECHAZADO_KM, C_ERROR and C_SENTIDO are Int16 here, whereas C_SENTIDO is Int32 in the
        ' detail and section layouts. Values copied into this table must fit the narrower type.
        C_Table.Columns.Add("C_RECHAZADO_KM", Type.GetType("System.Int16"))
        ' Column names are matched as literal strings, so C_INICIO_SEVICIO and
        ' C_HORA_INICIO_SEVICIO must be used with exactly these spellings, which differ from
        ' C_FECHA_INICIO_SERVICIO in the section layout.
        C_Table.Columns.Add("C_INICIO_SEVICIO", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_HORA_INICIO_SEVICIO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_DUPLICADO", Type.GetType("System.String"))
        ' C_PORC_GPS is Decimal, so a fractional percentage is kept.
        C_Table.Columns.Add("C_PORC_GPS", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_ERROR", Type.GetType("System.Int16"))
        C_Table.Columns.Add("C_SENTIDO", Type.GetType("System.Int16"))
        Return C_Table
    End Function

    ''' <summary>
    ''' Builds 16 columns. The identifier block matches the GPS layout, with C_LEGAJO placed before
    ''' the event date, coordinates listed as C_LONGITUD then C_LATITUD, and C_SENTIDO typed Int32.
    ''' </summary>
    Public Shared Function CreateTableFileSeccionData() As DataTable
        Dim C_Table = New DataTable()

        C_Table.Columns.Add("C_ARCHIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_INTERNO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_RAMAL", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_EMPRESA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LINEA", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_DISPOSITIVO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_LEGAJO", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_FECHA_EVENTO", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_HORA_EVENTO", Type.GetType("System.String"))
        C_Table.Columns.Add("C_SECCION", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_LONGITUD", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_LATITUD", Type.GetType("System.Decimal"))
        C_Table.Columns.Add("C_KEY", Type.GetType("System.Int32"))
        C_Table.Columns.Add("C_SENTIDO", Type.GetType("System.Int32"))
        ' Service start is held like the other timestamps: a DateTime date column paired with a
        ' String hour column.
        C_Table.Columns.Add("C_FECHA_INICIO_SERVICIO", Type.GetType("System.DateTime"))
        C_Table.Columns.Add("C_HORA_INICIO_SERVICIO", Type.GetType("System.String"))

        Return C_Table
    End Function

    ''' <summary>
    ''' This method is Private, so only code inside TableConfiguration can obtain these six columns.
    ''' C_KILOMETROS is Decimal like the amount column.
    ''' </summary>
    Private Shared Function CreateTurnoTotalizadora() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("C_FECHA_INICIO_TURNO", Type.GetType("System.DateTime"))
        dt.Columns.Add("C_LINEA", Type.GetType("System.Int32"))
        dt.Columns.Add("C_INTERNO", Type.GetType("System.Int32"))
        dt.Columns.Add("C_BOLETOS", Type.GetType("System.Int32"))
        dt.Columns.Add("C_IMPORTE", Type.GetType("System.Decimal"))
        dt.Columns.Add("C_KILOMETROS", Type.GetType("System.Decimal"))
        Return dt
    End Function

    ''' <summary>
    ''' Same shape as CreateTurnoTotalizadora, but it starts with C_FECHA_INICIO_SERVICIO and has an
    ''' extra C_RAMAL column between C_LINEA and C_INTERNO. Positions after C_LINEA therefore shift
    ''' by one between the two layouts.
    ''' </summary>
    Private Shared Function CreateServicioTotalizadora() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("C_FECHA_INICIO_SERVICIO", Type.GetType("System.DateTime"))
        dt.Columns.Add("C_LINEA", Type.GetType("System.Int32"))
        dt.Columns.Add("C_RAMAL", Type.GetType("System.Int32"))
        dt.Columns.Add("C_INTERNO", Type.GetType("System.Int32"))
        dt.Columns.Add("C_BOLETOS", Type.GetType("System.Int32"))
        dt.Columns.Add("C_IMPORTE", Type.GetType("System.Decimal"))
        dt.Columns.Add("C_KILOMETROS", Type.GetType("System.Decimal"))
        Return dt
    End Function

    ''' <summary>
    ''' Builds 25 columns: the 24 columns that CreateTableFileData starts with, in a different order
    ''' and with the same names and types, plus C_MOTIVO_RECHAZO. Copying rows between the two
    ''' tables by name works, but copying by position does not.
    ''' </summary>
    Public Shared Function CreateTableFileRechazados() As DataTable
        Dim dt As New DataTable

        dt.Columns.Add("C_ARCHIVO", Type.GetType("System.String"))
        dt.Columns.Add("C_ID", Type.GetType("System.Int32"))
        dt.Columns.Add("C_DISPOSITIVO", Type.GetType("System.String"))
        dt.Columns.Add("C_EMPRESA", Type.GetType("System.Int32"))
        dt.Columns.Add("C_FECHA_LIQUIDACION", Type.GetType("System.DateTime"))
        dt.Columns.Add("C_FECHA_BAJADA", Type.GetType("System.DateTime"))
        ' C_MOTIVO_RECHAZO is a String column and the only one here that CreateTableFileData
        ' lacks.
        dt.Columns.Add("C_MOTIVO_RECHAZO", Type.GetType("System.String"))
        dt.Columns.Add("C_INTERNO", Type.GetType("System.Int32"))
        dt.Columns.Add("C_RAMAL", Type.GetType("System.Int32"))
        dt.Columns.Add("C_LINEA", Type.GetType("System.Int32"))
        dt.Columns.Add("C_USUARIO", Type.GetType("System.String"))
        dt.Columns.Add("C_OPERADOR", Type.GetType("System.String"))
        dt.Columns.Add("C_LEGAJO", Type.GetType("System.Int32"))
        dt.Columns.Add("C_REGISTROS", Type.GetType("System.Int32"))
        dt.Columns.Add("C_REGISTROS_MONETARIOS", Type.GetType("System.Int32"))
        dt.Columns.Add("C_REGISTROS_POWERUP", Type.GetType("System.Int32"))
        dt.Columns.Add("C_REGISTROS_ERROR_15", Type.GetType("System.Int32"))
        dt.Columns.Add("C_REGISTROS_ERROR_36", Type.GetType("System.Int32"))
        dt.Columns.Add("C_IMPORTETOTAL", Type.GetType("System.Decimal"))
        dt.Columns.Add("C_CANTIDADBOLETOS", Type.GetType("System.Int32"))
        dt.Columns.Add("C_ID_BINARIO", Type.GetType("System.String"))
        dt.Columns.Add("C_LIQUIDADO", Type.GetType("System.String"))
        dt.Columns.Add("C_KM_TOTALES", Type.GetType("System.Decimal"))
        dt.Columns.Add("C_KM_PRODUCTIVOS", Type.GetType("System.Decimal"))
        dt.Columns.Add("C_DOMINIO", Type.GetType("System.String"))

        Return dt
    End Function

End Class
