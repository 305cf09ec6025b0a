Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Import runs of ELREVO.Importador, each against a SQL Server stand-in of its own (stubs/SqlServer)
''' started on a free port of 127.0.0.1 from Datos.xml as the test leaves it, with
''' SUBE_CARPETA_VENTAS set to the test's folder. Unattended runs start the .exe from a copy of its
''' folder whose SERVER is that stand-in; runs with -m show the form in this process (Gui) and read
''' its closing message. Needs an X display (xvfb-run).
''' </summary>
Public Class CorridaImportacionTests
    Implements IDisposable

    Private ReadOnly carpeta As String = Path.Combine(Path.GetTempPath(), "corrida-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly ventas As String = Path.Combine(carpeta, "VENTAS")
    Private ReadOnly pendientes As String = Path.Combine(ventas, "PENDIENTES")
    Private ReadOnly datos As New DataSet
    Private standIn As Process
    Private puerto As Integer
    Private secuencia As Integer = 0

    Public Sub New()
        Directory.CreateDirectory(pendientes)
        datos.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Datos.xml"), XmlReadMode.ReadSchema)
        Parametro("SUBE_CARPETA_VENTAS", ventas)
        ' The example's fares, 150,00 and 200,00, are valid up to 1000.
        Parametro("SUBE_VALOR_IMPORTE_INVALIDO", "1000")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Detener()
        Directory.Delete(carpeta, True)
    End Sub

    Private Sub Parametro(nombre As String, valor As String)
        datos.Tables("RENROVAN000.dbo.PARAMETROS").Select("P_NOMBRE = '" & nombre & "'")(0)("P_VALOR") = valor
    End Sub

    ''' <summary>A row of that file already in a table of SUBE007 before the run.</summary>
    Private Sub Dejar(tabla As String, archivo As String)
        Dim t = datos.Tables("SUBE007.sube." & tabla)
        Dim f = t.NewRow()
        f("Archivo") = archivo
        t.Rows.Add(f)
    End Sub

    ''' <summary>A .bin named as the concentrators name them, each with its own sequence number.</summary>
    Private Function Binario(registros As Byte()(), Optional empresa As Integer = 1, Optional coche As Integer = 42, Optional fecha As String = "20261201", Optional dentro As String = Nothing) As String
        secuencia += 1
        Return Escribir(Path.Combine(If(dentro, pendientes), String.Format("abc_{0:0000}_001_{1:00000}_0000012345_{2:00000}_{3}_083000_01.02.bin", empresa, coche, secuencia, fecha)), registros)
    End Function

    Private Shared Function SinBoletos() As Byte()()
        Return Ejemplo().Where(Function(r) r(0) <> 22).ToArray()
    End Function

    Private Shared Function ConImporteInvalido() As Byte()()
        Dim r = Ejemplo()
        r(4) = R22(Dia.AddHours(8.4), 4, 150000)
        Return r
    End Function

    Private Shared Function Nombres(rutas As IEnumerable(Of String)) As String()
        Return rutas.Select(AddressOf Path.GetFileName).OrderBy(Function(n) n).ToArray()
    End Function

    Private Function Archivos(subcarpeta As String) As String()
        Dim d = Path.Combine(ventas, subcarpeta)
        Return If(Directory.Exists(d), Nombres(Directory.GetFiles(d)), {})
    End Function

    Private Function Direccion() As String
        Return "127.0.0.1," & puerto
    End Function

    ''' <summary>Starts the stand-in with datos, every company's database on it.</summary>
    Private Sub Arrancar()
        Dim oyente As New TcpListener(IPAddress.Loopback, 0)
        oyente.Start()
        puerto = CType(oyente.LocalEndpoint, IPEndPoint).Port
        oyente.Stop()
        For Each e As DataRow In datos.Tables("RENROVAN000.dbo.EMPRESAS").Rows
            e("E_SERVIDOR_BD") = Direccion()
        Next
        datos.WriteXml(Path.Combine(carpeta, "datos.xml"), XmlWriteMode.WriteSchema)
        standIn = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" ""{3}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServerStandIn.exe"),
                                                                          puerto, Path.Combine(carpeta, "datos.xml"), Path.Combine(carpeta, "salida.xml"))) With {
                                .UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.StartsWith("Listening", standIn.StandardOutput.ReadLine())
    End Sub

    Private Sub Detener()
        If standIn IsNot Nothing AndAlso Not standIn.HasExited Then standIn.Kill()
        standIn?.WaitForExit()
    End Sub

    ''' <summary>The committed data: the stand-in stopped and its output file read.</summary>
    Private Function Resultado() As DataSet
        Detener()
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(carpeta, "salida.xml"), XmlReadMode.ReadSchema)
        Return ds
    End Function

    ''' <summary>The Archivo of each row of a table of SUBE007, in order.</summary>
    Private Shared Function Filas(ds As DataSet, tabla As String) As String()
        Return ds.Tables("SUBE007.sube." & tabla).Rows.Cast(Of DataRow).Select(Function(f) CStr(f("Archivo"))).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>Runs ELREVO.Importador.exe unattended to its end; returns its log.</summary>
    Private Function Correr(Optional argumentos As String = "") As String
        Arrancar()
        Dim programa = Path.Combine(carpeta, "programa")
        Directory.CreateDirectory(programa)
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(f, Path.Combine(programa, Path.GetFileName(f)))
        Next
        Dim config = Path.Combine(programa, "ELREVO.Importador.exe.config")
        File.WriteAllText(config, File.ReadAllText(config).Replace("127.0.0.1,14330", Direccion()))
        Using p = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(programa, "ELREVO.Importador.exe") & """ " & argumentos) With {.UseShellExecute = False})
            Assert.True(p.WaitForExit(120000))
        End Using
        Return String.Concat(Directory.GetFiles(Path.Combine(programa, "logs")).Select(AddressOf File.ReadAllText))
    End Function

    ''' <summary>
    ''' Runs the import in this process as -m does, to its end: the form shown, pasos run on it while
    ''' the import goes on, and the closing message kept in Gui.Mensajes.
    ''' </summary>
    Private Sub Mostrando(Optional pasos As Action(Of Form) = Nothing)
        Arrancar()
        ' Until this run sets it, logDB would write to the stand-in of the run before, now stopped.
        NLog.LogManager.Configuration = NLog.LogManager.Configuration.Reload()
        Variable("serverDataBase", Direccion())
        Variable("Mostrar", True)
        Try
            EnUI(Sub()
                     Dim f As New frmPrincipal
                     f.Show()
                     pasos?.Invoke(f)
                     Assert.True(Esperar(Function() f.IsDisposed))
                 End Sub)
        Finally
            Variable("Mostrar", False)
        End Try
    End Sub

    Private Shared Sub Variable(nombre As String, valor As Object)
        GetType(GlobalVars).GetField(nombre, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, valor)
    End Sub

    ''' <summary>
    ''' A RAR 4 archive holding the file stored (method 0x30): marker, archive header, file header
    ''' and the data; each header starts with the low 16 bits of the CRC32 of the rest of it.
    ''' </summary>
    Private Shared Sub EscribirRar(rar As String, archivo As String)
        Dim contenido = File.ReadAllBytes(archivo), nombre = Text.Encoding.ASCII.GetBytes(Path.GetFileName(archivo))
        Dim cabecera As New MemoryStream
        Using c As New BinaryWriter(cabecera)
            c.Write(CByte(&H74)) : c.Write(CUShort(&H8000)) : c.Write(CUShort(32 + nombre.Length))
            c.Write(contenido.Length) : c.Write(contenido.Length) : c.Write(CByte(0)) : c.Write(CUInt(Crc(contenido)))
            c.Write(&H5D810000) : c.Write(CByte(20)) : c.Write(CByte(&H30)) : c.Write(CUShort(nombre.Length)) : c.Write(&H20) : c.Write(nombre)
        End Using
        Using w As New BinaryWriter(File.Create(rar))
            w.Write(New Byte() {&H52, &H61, &H72, &H21, &H1A, 7, 0})
            For Each bloque In {New Byte() {&H73, 0, 0, 13, 0, 0, 0, 0, 0, 0, 0}, cabecera.ToArray()}
                w.Write(CUShort(Crc(bloque) And &HFFFF)) : w.Write(bloque)
            Next
            w.Write(contenido)
        End Using
    End Sub

    Private Shared Function Crc(b As Byte()) As Long
        Dim c As New ICSharpCode.SharpZipLib.Checksum.Crc32
        c.Update(b)
        Return c.Value
    End Function

    <Fact>
    Public Sub ImportaLosValidosYApartaLosDemas()
        Parametro("TIPO_LOG_VENTAS", "D")
        Parametro("SUBE_DETALLE_CERO_VTA", "N")
        Parametro("SUBE_CANTIDAD_BULK", "1")
        ' Company 9's database, SUBE009, does not exist.
        datos.Tables("RENROVAN000.dbo.EMPRESAS").Rows.Add(9, 9, 0, "", "sube", "sube")
        Dejar("VentasTemp", "resto.bin")
        ' Line code 2 is company 8's, attached to company 7.
        Dim validos = {Binario(Ejemplo()), Binario(Ejemplo(), empresa:=2)}
        Dim importado = Binario(Ejemplo())
        Dejar("Ventas", Path.GetFileName(importado))
        ' An older file of its name already in IMPORTADOS gives way to it.
        Dim anterior = Escribir(Path.Combine(ventas, "IMPORTADOS", Path.GetFileName(importado)), SinBoletos())
        File.SetLastWriteTime(anterior, Now.AddHours(-1))
        Dim contenido = File.ReadAllBytes(importado)
        Dim rechazados = {Binario(Ejemplo(), fecha:="20261399"), Binario(Ejemplo().Take(9).ToArray()), Binario(Ejemplo(), empresa:=9),
                          Binario(Ejemplo(), coche:=0), Binario(ConImporteInvalido()), Binario(SinBoletos())}
        Escribir(Path.Combine(pendientes, "otro.bin"), Ejemplo())

        Dim log = Correr()

        Assert.Equal(Nombres(validos.Append(importado)), Archivos("IMPORTADOS"))
        Assert.Equal(contenido, File.ReadAllBytes(anterior))
        Assert.Equal(Nombres(rechazados), Archivos("RECHAZADOS"))
        Assert.Equal({"otro.bin"}, Archivos("PENDIENTES"))
        Dim ds = Resultado()
        ' The earlier import stays once; what the temp tables held was cleared, not exported.
        Assert.Equal(Nombres(validos.Append(importado)), Filas(ds, "Ventas"))
        Assert.Empty(Filas(ds, "VentasTemp"))
        Assert.Contains("No se pudo establecer una conexión con la base de datos", log)
        ' Logged at Debug, the level TIPO_LOG_VENTAS asks for.
        Assert.Contains("Código adiciónal 2 encontrado", log)
        ' One batch per file.
        Assert.Equal(2, Regex.Matches(log, "Inicio importación empresa 7").Count)
        Assert.Contains("Importación finalizada - Se importaron 2 binarios", log)
        Assert.Contains(ds.Tables("RENROVAN000.dbo.LOG").Rows.Cast(Of DataRow), Function(f) CStr(f("Mensaje")).StartsWith("Importación finalizada - Se importaron 2 binarios"))
        Assert.Equal("N", ds.Tables("RENROVAN000.dbo.PARAMETROS").Select("P_NOMBRE = 'SUBE_STATUS_IMPORTACION_VTA'")(0)("P_VALOR"))
    End Sub

    <Fact>
    Public Sub OpcionesLimitanArchivosYLoteYDejanLasTemporales()
        Parametro("SUBE_CANTIDAD_BULK", "1")
        Dejar("VentasTemp", "resto.bin")
        Dim binarios = Enumerable.Range(1, 4).Select(Function(i) Binario(Ejemplo())).ToArray()

        Dim log = Correr("-top 3 -b 2 -ne -nc")

        Assert.Contains("Encontrados 3 binarios en PENDIENTES", log)
        ' -b 2 over the parameter's 1: two batches for three files.
        Assert.Equal(2, Regex.Matches(log, "Inicio importación empresa 7").Count)
        ' -nc keeps what the temp tables held; -ne commits the rows there and leaves the files.
        Dim ds = Resultado()
        Assert.Equal(4, Filas(ds, "VentasTemp").Length)
        Assert.Contains("resto.bin", Filas(ds, "VentasTemp"))
        Assert.Empty(Filas(ds, "Ventas"))
        Assert.Equal(Nombres(binarios), Archivos("PENDIENTES"))
    End Sub

    <Fact>
    Public Sub ParametrosAdmitenLoQueSeApartaYDejanLasTemporales()
        Parametro("SUBE_COCHE_CERO_VTA", "S")
        Parametro("SUBE_IMPORTES_INVALIDOS", "S")
        Parametro("RE_IMPORTA_VENTAS", "S")
        Parametro("SUBE_LIMPIA_TEMPS", "N")
        Parametro("SUBE_EXPORTA_TEMPS", "N")
        Dejar("VentasTemp", "resto.bin")
        ' SUBE_DETALLE_CERO_VTA is S in Datos.xml.
        Dim binarios = {Binario(Ejemplo(), coche:=0), Binario(ConImporteInvalido()), Binario(SinBoletos()), Binario(Ejemplo())}
        Dejar("Ventas", Path.GetFileName(binarios(3)))

        Correr()

        Dim ds = Resultado()
        Assert.Equal(Nombres(binarios.Append("resto.bin")), Filas(ds, "VentasTemp"))
        ' The earlier import of the last file was deleted for the new one.
        Assert.Empty(Filas(ds, "Ventas"))
        Assert.Equal(Nombres(binarios), Archivos("PENDIENTES"))
    End Sub

    <Fact>
    Public Sub BorradoQueFallaNoCopiaOtraVezElArchivo()
        Parametro("RE_IMPORTA_VENTAS", "S")
        Parametro("SUBE_EXPORTA_TEMPS", "N")
        ' Without sube.VentasSecciones, deleting an earlier import fails; the export that needs it
        ' is not run.
        datos.Tables.Remove("SUBE007.sube.VentasSecciones")
        Dim binarios = {Binario(Ejemplo()), Binario(Ejemplo())}
        Dejar("Ventas", Path.GetFileName(binarios(0)))

        Correr()

        ' The file whose earlier import stays is left out, rows and all.
        Dim ds = Resultado()
        Assert.Equal(Nombres({binarios(1)}), Filas(ds, "VentasTemp"))
        Assert.Equal(Nombres({binarios(0)}), Filas(ds, "Ventas"))
    End Sub

    <Fact>
    Public Sub ComprimidosYSubcarpetasPasanAPendientes()
        Dim fuente = Path.Combine(carpeta, "fuente")
        Dim binarios = {Binario(Ejemplo(), dentro:=Path.Combine(fuente, "zip", "dia")), Binario(Ejemplo(), dentro:=Path.Combine(fuente, "unziped")),
                        Binario(Ejemplo(), dentro:=fuente), Binario(Ejemplo(), dentro:=fuente), Binario(Ejemplo(), dentro:=Path.Combine(pendientes, "a", "b"))}
        Dim zip As New FastZip
        zip.CreateZip(Path.Combine(pendientes, "a.zip"), Path.Combine(fuente, "zip"), True, Nothing)
        zip.CreateZip(Path.Combine(pendientes, "b.unziped"), Path.Combine(fuente, "unziped"), False, Nothing)
        Using entrada = File.OpenRead(binarios(2)), salida As New ICSharpCode.SharpZipLib.GZip.GZipOutputStream(File.Create(Path.Combine(pendientes, Path.GetFileName(binarios(2)) & ".gz")))
            entrada.CopyTo(salida)
        End Using
        EscribirRar(Path.Combine(pendientes, "d.rar"), binarios(3))

        Correr()

        Assert.Equal(Nombres(binarios), Archivos("IMPORTADOS"))
        Assert.Equal(Nombres({"a.zip", "b.unziped", binarios(2) & ".gz", "d.rar"}), Archivos("ZIP"))
        Assert.Empty(Directory.GetDirectories(pendientes))
    End Sub

    <Theory>
    <InlineData("CTRLCopiando.txt", "actualmente se están descargando archivos")>
    <InlineData("CTRLDescargando.txt", "actualmente se están descargando archivos")>
    <InlineData("CTRLProcesando.txt", "el importador ya está en ejecución")>
    Public Sub ConArchivoDeControlNoImporta(control As String, motivo As String)
        File.WriteAllText(Path.Combine(pendientes, control), "")
        Dim ruta = Binario(Ejemplo())

        Assert.Contains("No se importan archivos nuevos porque " & motivo, Correr())
        Assert.True(File.Exists(ruta))
        ' The marker is the other process's, so it stays.
        Assert.True(File.Exists(Path.Combine(pendientes, control)))
    End Sub

    <Fact>
    Public Sub SinCarpetaDeVentasTermina()
        Dim falta = Path.Combine(carpeta, "FALTA")
        Parametro("SUBE_CARPETA_VENTAS", falta)

        Assert.Contains("No existe la carpeta de ventas configurada (" & falta & ")", Correr())
    End Sub

    <Fact>
    Public Sub SinEmpresaConectadaDejaLosArchivos()
        ' The only company's database, SUBE009, does not exist.
        Dim empresas = datos.Tables("RENROVAN000.dbo.EMPRESAS")
        empresas.Rows.Clear()
        empresas.Rows.Add(9, 1, 0, "", "sube", "sube")
        Dim ruta = Binario(Ejemplo())

        Assert.Contains("No se encuentran empresas configuradas", Correr())
        Assert.True(File.Exists(ruta))
    End Sub

    <Fact>
    Public Sub ConMostrarMuestraContadoresYHoraDeFinYSiempreVisibleCambiaTopMost()
        Binario(Ejemplo())
        Binario(Ejemplo())
        Dim topMost As New List(Of Boolean), vistos As New List(Of String)

        Mostrando(Sub(f)
                      ' When the end time shows, each label's text if it is shown and made by the form's
                      ' thread: under Mono one made visible from the import thread is never drawn.
                      Dim etiquetas = {"lblTitArchivos", "lblArchivos", "lblTitActual", "lblActual", "lblTitFin"}.Select(Function(n) Control(Of Label)(f, n))
                      AddHandler Control(Of Label)(f, "lblHoraFin").VisibleChanged,
                          Sub(l, e) vistos.AddRange(etiquetas.Append(l).Select(Function(x As Label) If(x.Visible And Not x.InvokeRequired, x.Text, "-")))
                      Dim siempreVisible = CType(CType(Control(Of MenuStrip)(f, "MenuStrip").Items(0), ToolStripMenuItem).DropDownItems(0), ToolStripMenuItem)
                      siempreVisible.PerformClick()
                      topMost.Add(f.TopMost)
                      siempreVisible.PerformClick()
                      topMost.Add(f.TopMost)
                  End Sub)

        Assert.Equal({True, False}, topMost)
        Assert.Equal({"Archivos:", "2", "Actual:", "2", "Hora de fin:"}, vistos.Take(5))
        Assert.Matches("^\d\d:\d\d:\d\d$", vistos(5))
        Assert.Equal({"Importación finalizada - Se importaron 2 binarios"}, Mensajes)
    End Sub

    <Theory>
    <InlineData("VentasSeccionesTemp", False, "N", "Error al intentar insertar datos en empresa RENROVAN007.sube.VentasSeccionesTemp - ")>
    <InlineData("VentasSeccionesTemp", True, "N", "No se pueden limpiar las tablas temporales - Invalid object name")>
    <InlineData("Ventas", True, "S", "Error al intentar borrar los binarios a reimportar - Invalid object name")>
    Public Sub PasoQueFallaDeshaceYTerminaConSuMensaje(tabla As String, sinTabla As Boolean, reimporta As String, mensaje As String)
        ' With a column less, the last bulk copy (sube.VentasSeccionesTemp) fails; without the
        ' table, the cleanup of the temp tables does, or the search for earlier imports of a
        ' reimport.
        Dim t = datos.Tables("SUBE007.sube." & tabla)
        If sinTabla Then datos.Tables.Remove(t) Else t.Columns.RemoveAt(t.Columns.Count - 1)
        Parametro("RE_IMPORTA_VENTAS", reimporta)
        Dejar("VentasTemp", "resto.bin")
        Dim ruta = Binario(Ejemplo())

        Mostrando()

        Assert.StartsWith(mensaje, Assert.Single(Mensajes))
        Assert.True(File.Exists(ruta))
        ' No transaction is left open, and the temp tables are as they were.
        Dim sube As New WINDAZ4.Sube.ConcentradorLogica
        Assert.True(sube.Inicializar(Direccion(), "SUBE007", "sube", "sube", True, 30, False))
        Assert.NotNull(sube.EmpezarTransaccion(IsolationLevel.ReadCommitted))
        Assert.Equal({"resto.bin"}, Filas(Resultado(), "VentasTemp"))
    End Sub

    <Fact>
    Public Sub CancelarCortaLaCorridaEnCurso()
        For i = 1 To 50
            Binario(Ejemplo())
        Next
        Dim estado As Object = Nothing, controlCreado As Boolean

        Mostrando(Sub(f)
                      Assert.True(Esperar(Function() Val(Control(Of Label)(f, "lblActual").Text) >= 1))
                      Dim pam As New WINDAZ4.ParametrosLogica
                      pam.Inicializar(Direccion(), "RENROVAN000", "sube", "sube", True, 30, False)
                      estado = pam.Valor("SUBE_STATUS_IMPORTACION_VTA", "C", Nothing)
                      controlCreado = File.Exists(Path.Combine(pendientes, "CTRLProcesando.txt"))
                      Pulsar(f, "btnCancelar")
                  End Sub)

        Assert.Equal("S", estado)
        Assert.True(controlCreado)
        Assert.Equal({"Importación cancelada por el usuario"}, Mensajes)
        Assert.NotEmpty(Archivos("PENDIENTES"))
        Assert.Empty(Archivos("RECHAZADOS"))
    End Sub

End Class
