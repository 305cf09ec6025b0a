Imports System.Data.SqlClient

''' <summary>
''' Run against the SQL Server stand-in (stubs/SqlServer) started with stubs/SqlServer/Datos.xml on
''' 127.0.0.1, at the port in SQLSTANDIN_PORT (14330 when unset).
''' </summary>
Public Class SqlStandInTests

    Private Shared ReadOnly Servidor As String = "127.0.0.1," & If(Environment.GetEnvironmentVariable("SQLSTANDIN_PORT"), "14330")

    ''' <summary>
    ''' Company 7's sales database, connected as DatosEmpresa does: VentasLogica on the connection
    ''' its ConcentradorLogica opened.
    ''' </summary>
    Private Shared Function Conectar() As VentasLogica
        Dim sube As New WINDAZ4.Sube.ConcentradorLogica
        Assert.True(sube.Inicializar(Servidor, "SUBE007", "sube", "sube", True, 30, False), sube.MessageError)
        Dim ventas As New VentasLogica
        ventas.InicializarC(sube.Conexion)
        Return ventas
    End Function

    ''' <summary>
    ''' Importar2's steps for BinFile's example in one transaction: clean the temp tables, delete a
    ''' previous import of the file, bulk-copy the read file into sube.VentasTemp, validate and
    ''' export. Returns the file name.
    ''' </summary>
    Private Shared Function Importar(ventas As VentasLogica, confirmar As Boolean) As String
        Dim ruta = EscribirEjemplo()
        Dim lector As New SubeConvertBin.LectorBinario(False, 1000)
        Assert.True(lector.LeerCabecera(ruta), lector.MessageError)
        lector.Archivo.Empresa = 7
        Assert.True(lector.LeerArchivo(ruta), lector.MessageError)

        Dim transaccion = ventas.EmpezarTransaccion(IsolationLevel.ReadCommitted)
        Assert.True(ventas.Ventas_LimpiarTemporales(transaccion), ventas.MessageError)
        Assert.True(ventas.Ventas_Delete(NombreEjemplo, transaccion), ventas.MessageError)
        Using bulk As New SqlBulkCopy(ventas.Conexion, SqlBulkCopyOptions.Default, transaccion)
            bulk.DestinationTableName = "sube.VentasTemp"
            bulk.WriteToServer(lector.Archivo.TablaVentas)
        End Using
        Assert.Equal(0, CInt(ventas.Ventas_Validate(transaccion).Rows(0)("Duplicados")))
        Assert.True(ventas.Ventas_Export(transaccion), ventas.MessageError)
        If confirmar Then ventas.ConfirmarTransaccion(transaccion) Else ventas.CancelarTransaccion(transaccion)
        Assert.Equal("", ventas.MessageError)
        Return lector.Archivo.Archivo
    End Function

    <Fact>
    Public Sub ConfirmarDejaLasFilasCopiadas()
        Dim ventas = Conectar()
        Dim archivo = Importar(ventas, True)

        Dim filas = ventas.Ventas_Select(archivo).Rows
        Assert.Equal(1, filas.Count)
        Assert.Equal(42, filas(0)("Interno"))
        Assert.Equal(7S, filas(0)("Empresa"))
        Assert.True(ventas.Ventas_Delete(archivo), ventas.MessageError)
    End Sub

    <Fact>
    Public Sub CancelarNoDejaNinguna()
        Dim ventas = Conectar()
        Dim archivo = Importar(ventas, False)

        Assert.Equal(0, ventas.Ventas_Select(archivo).Rows.Count)
    End Sub

End Class
