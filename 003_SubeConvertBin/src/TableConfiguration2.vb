' Builds the empty DataTable schemas for converted sales data: one summary table and four detail
' tables, for unit usage, kilometres, rejected transactions and section changes. Every public
' method starts from CreateBaseTable, so all five tables share the es-AR locale. Each method then
' adds typed columns in a fixed order and returns the table with no rows, keys or constraints.
' Nothing is cached, so each call returns a new, separate table.
Imports System.Globalization

''' <summary>
''' All members are Shared, so the class is used without an instance and carries no state between
''' calls.
''' </summary>
Public NotInheritable Class TableConfiguration2

    ''' <summary>
    ''' Sets only the name and locale, and each caller adds the columns. The locale governs
    ''' culture-sensitive string comparison, sorting and filtering inside the table, such as Select
    ''' and DataView sort expressions.
    ''' </summary>
    Private Shared Function CreateBaseTable(ByVal nombre As String) As DataTable
        Dim table As New DataTable(nombre)
        table.Locale = New CultureInfo("es-AR")
        Return table
    End Function

    ''' <summary>
    ''' Summary table of 69 columns: 27 general fields, then 42 component fields. Columns take
    ''' indexes in the order they are added, so inserting one shifts every later index and breaks
    ''' any code that reads rows by position.
    ''' </summary>
    Public Shared Function CreateTableVentas() As DataTable

        Dim table As DataTable = CreateBaseTable("Ventas")
        ' ESTADO 2

        table.Columns.Add("Archivo", GetType(String))
        table.Columns.Add("Integrador", GetType(String))
        ' Int16 columns accept only -32768 to 32767, and a larger value fails when stored in the
        ' row instead of being truncated.
        table.Columns.Add("IdEmpresa", GetType(Int16))
        table.Columns.Add("IdConcentrador", GetType(Int16))
        table.Columns.Add("Interno", GetType(Int32))
        table.Columns.Add("Dispositivo", GetType(Int64))
        table.Columns.Add("Secuencia", GetType(Int32))
        table.Columns.Add("FechaHoraLiquidacion", GetType(DateTime))
        table.Columns.Add("VersionApp", GetType(String))
        table.Columns.Add("Empresa", GetType(Int16))
        table.Columns.Add("Linea", GetType(Int16))
        table.Columns.Add("FechaHoraBajada", GetType(DateTime))
        table.Columns.Add("Legajo", GetType(Int32))
        table.Columns.Add("LegajoOriginal", GetType(Int32))
        table.Columns.Add("ImporteTotal", GetType(Decimal)) ' Se suma todos los importes.
        table.Columns.Add("Boletos", GetType(Int16))
        ' Registros is Int32, but the four counters after it are Int16, while RegistrosFecha holds
        ' all of them as Integer. For example, a Monetarios count of 40000 fits the class but
        ' cannot be stored in RegistrosMonetarios.
        table.Columns.Add("Registros", GetType(Int32))
        table.Columns.Add("RegistrosMonetarios", GetType(Int16))
        table.Columns.Add("RegistrosPowerUp", GetType(Int16))
        table.Columns.Add("RegistrosError15", GetType(Int16))
        table.Columns.Add("RegistrosError36", GetType(Int16))
        table.Columns.Add("KmTotales", GetType(Decimal))
        table.Columns.Add("KmProductivos", GetType(Decimal))
        table.Columns.Add("Dominio", GetType(String))
        table.Columns.Add("EOD", GetType(Int16))
        table.Columns.Add("VersionHotList", GetType(Int16))
        table.Columns.Add("VersionLine", GetType(Int16))

        '2021-03: agrego componentes.
        table.Columns.Add("MkNumeroSerie", GetType(Int64))
        table.Columns.Add("MkProveedor", GetType(Int16))
        table.Columns.Add("MkMarca", GetType(Int16))
        table.Columns.Add("MkModelo", GetType(Int16))
        table.Columns.Add("MkVersionBoot", GetType(Int16))
        table.Columns.Add("MkVersionApp", GetType(Int16))
        table.Columns.Add("MkVersionConfig", GetType(Int16))
        table.Columns.Add("ValidadorNumeroSerie", GetType(Int64))
        table.Columns.Add("ValidadorProveedor", GetType(Int16))
        table.Columns.Add("ValidadorMarca", GetType(Int16))
        table.Columns.Add("ValidadorModelo", GetType(Int16))
        table.Columns.Add("ValidadorVersionBoot", GetType(Int16))
        table.Columns.Add("ValidadorVersionApp", GetType(Int16))
        table.Columns.Add("ValidadorVersionConfig", GetType(Int16))
        table.Columns.Add("TecladoNumeroSerie", GetType(Int64))
        table.Columns.Add("TecladoProveedor", GetType(Int16))
        table.Columns.Add("TecladoMarca", GetType(Int16))
        table.Columns.Add("TecladoModelo", GetType(Int16))
        table.Columns.Add("TecladoVersionBoot", GetType(Int16))
        table.Columns.Add("TecladoVersionApp", GetType(Int16))
        table.Columns.Add("TecladoVersionConfig", GetType(Int16))
        table.Columns.Add("LectoGrabadorNumeroSerie", GetType(Int64))
        table.Columns.Add("LectoGrabadorProveedor", GetType(Int16))
        table.Columns.Add("LectoGrabadorMarca", GetType(Int16))
        table.Columns.Add("LectoGrabadorModelo", GetType(Int16))
        table.Columns.Add("LectoGrabadorVersionBoot", GetType(Int16))
        table.Columns.Add("LectoGrabadorVersionApp", GetType(Int16))
        table.Columns.Add("LectoGrabadorVersionConfig", GetType(Int16))
        table.Columns.Add("GpsNumeroSerie", GetType(Int64))
        table.Columns.Add("GpsProveedor", GetType(Int16))
        table.Columns.Add("GpsMarca", GetType(Int16))
        table.Columns.Add("GpsModelo", GetType(Int16))
        table.Columns.Add("GpsVersionBoot", GetType(Int16))
        table.Columns.Add("GpsVersionApp", GetType(Int16))
        table.Columns.Add("GpsVersionConfig", GetType(Int16))
        table.Columns.Add("GprsNumeroSerie", GetType(Int64))
        table.Columns.Add("GprsProveedor", GetType(Int16))
        table.Columns.Add("GprsMarca", GetType(Int16))
        table.Columns.Add("GprsModelo", GetType(Int16))
        table.Columns.Add("GprsVersionBoot", GetType(Int16))
        table.Columns.Add("GprsVersionApp", GetType(Int16))
        table.Columns.Add("GprsVersionConfig", GetType(Int16))

        Return table
    End Function

    ''' <summary>
    ''' Shares the Archivo, Dispositivo, Interno and Linea names with Ventas. No relation or key is
    ''' defined, so linking rows between the tables is left to the code that fills and reads them.
    ''' </summary>
    Public Shared Function CreateTableVentasDetalle() As DataTable

        ' Estado 3: Detalle de Utilización de la Unidad.
        Dim table As DataTable = CreateBaseTable("VentasDetalle")

        table.Columns.Add("Archivo", GetType(String))
        table.Columns.Add("Dispositivo", GetType(Int64))
        table.Columns.Add("DTSN", GetType(Int32))
        table.Columns.Add("FechaHoraEvento", GetType(DateTime))
        ' Byte columns hold only 0 to 255, so transaction type, check-in, check-out and fare rule
        ' codes must stay in that range.
        table.Columns.Add("TipoTransaccion", GetType(Byte))
        table.Columns.Add("TarjetaExterno", GetType(Int64))
        table.Columns.Add("TarjetaInterno", GetType(Int64))
        table.Columns.Add("Atributo", GetType(Int16))
        table.Columns.Add("CheckIn", GetType(Byte))
        table.Columns.Add("CheckOut", GetType(Byte))
        table.Columns.Add("ReglaTarifa", GetType(Byte))
        table.Columns.Add("ReglaTarifaExtendida", GetType(Byte))
        ' The four amount columns are separate Decimal values, and no Expression derives Tarifa
        ' from the others, so the code filling the row supplies each one.
        table.Columns.Add("TarifaMarcada", GetType(Decimal))
        table.Columns.Add("DescuentoIntegracion", GetType(Decimal))
        table.Columns.Add("DescuentoTotal", GetType(Decimal))
        table.Columns.Add("Tarifa", GetType(Decimal))
        table.Columns.Add("Interno", GetType(Int32))
        table.Columns.Add("Linea", GetType(Int16))
        table.Columns.Add("Ramal", GetType(Int16))
        table.Columns.Add("Latitud", GetType(Decimal))
        table.Columns.Add("Longitud", GetType(Decimal))
        table.Columns.Add("Seccion", GetType(Int16))
        table.Columns.Add("Sentido", GetType(Byte))
        table.Columns.Add("NumeroViaje", GetType(Byte))
        table.Columns.Add("IdTurno", GetType(Byte))
        table.Columns.Add("IdServicio", GetType(Byte))
        ' No unique constraint exists on any column, so a repeated event is still accepted as a
        ' new row, and only this flag tells it apart.
        table.Columns.Add("Duplicado", GetType(Boolean))


        Return table
    End Function

    ''' <summary>
    ''' Unlike the other detail tables, this one carries turn and service start times with their
    ''' lengths in minutes, plus ticket and amount columns.
    ''' </summary>
    Public Shared Function CreateTableVentasKm() As DataTable

        ' Estado 4: Km Recorridos de la Unidad.
        Dim table As DataTable = CreateBaseTable("VentasKm")

        table.Columns.Add("Archivo", GetType(String))
        table.Columns.Add("DTSN", GetType(Int32))
        table.Columns.Add("FechaHoraEvento", GetType(DateTime))
        table.Columns.Add("Linea", GetType(Int16)) ' * Manuf Hasta aca + 4
        table.Columns.Add("TipoEvento", GetType(Byte))
        table.Columns.Add("Sentido", GetType(Byte))
        table.Columns.Add("Interno", GetType(Int32))
        table.Columns.Add("Latitud", GetType(Decimal))
        table.Columns.Add("Longitud", GetType(Decimal))
        table.Columns.Add("Velocidad", GetType(Decimal))
        ' Distance is kept both in metres (Int32) and in kilometres (Decimal), and the table does
        ' not link them. Keeping a pair such as 1500 and 1.5 consistent is up to the code that
        ' fills the row.
        table.Columns.Add("DistanciaMetros", GetType(Int32))
        table.Columns.Add("DistanciaKmts", GetType(Decimal))
        table.Columns.Add("Estado", GetType(Int16))
        table.Columns.Add("NivelSeñal", GetType(Byte))
        table.Columns.Add("Ramal", GetType(Int16)) ' * Manuf Hasta aca + 6
        table.Columns.Add("Seccion", GetType(Int16))
        table.Columns.Add("FechaHoraInicioTurno", GetType(DateTime))
        table.Columns.Add("MinutosTurno", GetType(Int32))
        table.Columns.Add("IdTurno", GetType(Byte))
        table.Columns.Add("FechaHoraInicioServicio", GetType(DateTime))
        table.Columns.Add("MinutosServicio", GetType(Int32))
        table.Columns.Add("IdServicio", GetType(Byte))
        table.Columns.Add("Boletos", GetType(Int16))
        table.Columns.Add("Importe", GetType(Decimal))
        table.Columns.Add("Duplicado", GetType(Boolean))
        table.Columns.Add("KmRechazados", GetType(Boolean))
        table.Columns.Add("Error", GetType(Byte)) ' * Manuf

        Return table
    End Function

    ''' <summary>
    ''' Smallest table, nine columns: card identifiers, a Byte rejection code and the position, with
    ''' no line, branch or unit number.
    ''' </summary>
    Public Shared Function CreateTableVentasTransacciones() As DataTable

        ' Estado 5: Transacciones rechazadas por la unidad.
        Dim table As DataTable = CreateBaseTable("VentasTransacciones")

        table.Columns.Add("Archivo", GetType(String))
        table.Columns.Add("DTSN", GetType(Int32))
        table.Columns.Add("FechaHoraEvento", GetType(DateTime))
        table.Columns.Add("TipoTransaccion", GetType(Byte))
        table.Columns.Add("TarjetaExterno", GetType(Int64))
        table.Columns.Add("TarjetaInterno", GetType(Int64))
        table.Columns.Add("CodigoRechazo", GetType(Byte))
        table.Columns.Add("Latitud", GetType(Decimal))
        table.Columns.Add("Longitud", GetType(Decimal))

        Return table
    End Function

    ''' <summary>
    ''' Typed counterpart of CambiosSeccion: its separate date and text time become one DateTime per
    ''' event and per service start. Linea and Ramal, which are strings there, must parse as Int16
    ''' to be stored here.
    ''' </summary>
    Public Shared Function CreateTableVentasSecciones() As DataTable

        ' Estado 6: Cambios de Sección.
        Dim table As DataTable = CreateBaseTable("VentasSecciones")

        table.Columns.Add("Archivo", GetType(String))
        table.Columns.Add("DTSN", GetType(Int32))
        table.Columns.Add("FechaHoraEvento", GetType(DateTime))
        table.Columns.Add("Linea", GetType(Int16)) ' * Manuf Hasta aca + 4
        table.Columns.Add("Ramal", GetType(Int16))
        table.Columns.Add("Latitud", GetType(Decimal))
        table.Columns.Add("Longitud", GetType(Decimal))
        table.Columns.Add("Seccion", GetType(Int16)) ' * Manuf Hasta aca + 8
        table.Columns.Add("Sentido", GetType(Byte))
        ' AllowDBNull keeps its default of True, so a missing service start, which CambiosSeccion
        ' allows through its nullable date, can be stored as DBNull.
        table.Columns.Add("FechaHoraInicioServicio", GetType(DateTime))
        table.Columns.Add("IdTurno", GetType(Byte))
        table.Columns.Add("IdServicio", GetType(Byte))

        Return table
    End Function

End Class
