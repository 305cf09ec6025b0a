' Stand-in for Microsoft SQL Server: not the real product. A small TDS 7.4 server on 127.0.0.1 that
' answers System.Data.SqlClient (as in Mono 6.8) with just what ELREVO.Importador (004) and the
' WINDAZ4 stand-ins in stubs/WINDAZ4 send. No SQL engine: each stored procedure is a routine.
'
' Build:  dotnet build stubs/SqlServer/SqlServerStandIn.vbproj -c Release
' Start:  mono stubs/SqlServer/bin/Release/net48/SqlServerStandIn.exe <port> <data.xml> [<out.xml>]
'         It prints "Listening on 127.0.0.1:<port>" once it accepts connections.
'         Connection string: Data Source=127.0.0.1,<port>;Initial Catalog=<database>;User ID=any;Password=any
'
' Data: <data.xml> is a DataSet XML with its schema; each table is named database.schema.table
' (stubs/SqlServer/Datos.xml is the one shipped for 004). Tables live in memory; the committed state
' is written to <out.xml> (default: <data.xml> itself) after every commit and after every change
' made outside a transaction. Column types: String = nvarchar(MaxLength), Byte/Int16/Int32/Int64 =
' tinyint/smallint/int/bigint, Boolean = bit, Decimal = decimal(18,6), DateTime = datetime.
'
' What it serves:
' - PRELOGIN without encryption; LOGIN7 from any user and password; the login's database must exist.
' - Transactions (SqlConnection.BeginTransaction, Commit, Rollback): a rollback, or a connection
'   closed with its transaction open, puts back every table of that database as it was at begin.
'   One open transaction per database at a time.
' - SqlBulkCopy into any table (rows appended, each value into the column of its name).
' - SQL text: TRUNCATE TABLE <table>; anything else is an error.
' - Stored procedures (CommandType.StoredProcedure); any other name gets error 2812
'   "Could not find stored procedure '...'":
'   RENROVAN000 (the companies and parameters):
'     dbo.Empresas_Buscar     @Empresa int (NULL = all)   -> rows of dbo.EMPRESAS
'     dbo.Parametros_Valor    @Nombre nvarchar            -> the row of dbo.PARAMETROS (P_NOMBRE, P_VALOR)
'     dbo.Parametros_Llevar   @Nombre, @Valor nvarchar    -> sets (or adds) that parameter's P_VALOR
'     dbo.Log_Insert        @Fecha, @Nivel, @Logger, @Mensaje, @Excepcion, @Archivo, @Empresa
'                             (all nvarchar, any of them may be left out) -> one row of dbo.LOG.
'                             This is what NLog's logDB target sends: a DatabaseTarget with
'                             commandType="StoredProcedure" commandText="dbo.Log_Insert" and
'                             <parameter name="@Fecha" .../> and so on.
'   SUBE<nnn> (each company's sales database):
'     sube.Ventas_Select      @Archivo char(61)  -> the sube.Ventas rows of that file
'     sube.Ventas_Delete      @Archivo char(61)  -> deletes that file's rows from the five sales tables
'     sube.Ventas_Validate                       -> marks duplicate rows of sube.VentasDetalleTemp, one row: Duplicados
'     sube.VentasKm_Validate                     -> the same for sube.VentasKmTemp
'     sube.Ventas_Export                         -> moves the rows of the five sube.*Temp tables into
'                                                   sube.Ventas, VentasDetalle, VentasKm, VentasTransacciones, VentasSecciones
'     sube.Ventas_LimpiarTemporales              -> empties the five sube.*Temp tables

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.WriteLine("Use: SqlServerStandIn.exe <port> <data.xml> [<out.xml>]")
            Environment.Exit(1)
        End If
        Almacen.Cargar(args(1), If(args.Length > 2, args(2), args(1)))
        Dim oyente As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        oyente.Start()
        Console.WriteLine("Listening on 127.0.0.1:{0}", args(0))
        Do
            Dim sesion As New Sesion(oyente.AcceptTcpClient())
            Dim hilo As New Thread(AddressOf sesion.Atender)
            hilo.IsBackground = True
            hilo.Start()
        Loop
    End Sub

End Module
