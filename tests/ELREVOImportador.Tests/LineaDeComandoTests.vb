Imports System.Threading

' The program checks for another copy of itself, so no two tests may run it at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs ELREVO.Importador.exe with mono from a copy of its folder, so each test reads its own log.
''' Needs an X display (xvfb-run) and xwininfo to see the message boxes.
''' </summary>
Public Class LineaDeComandoTests
    Implements IDisposable

    ''' <summary>
    ''' A port where nothing listens: no database is reachable there.
    ''' </summary>
    Private Const SinBase As String = "127.0.0.1,1"
    Private ReadOnly carpeta As String = Path.Combine(Path.GetTempPath(), "elrevo-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(carpeta)
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(f, Path.Combine(carpeta, Path.GetFileName(f)))
        Next
        ' SERVER in the copied .exe.config.
        Dim config = Path.Combine(carpeta, "ELREVO.Importador.exe.config")
        File.WriteAllText(config, File.ReadAllText(config).Replace("127.0.0.1,14330", SinBase))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(carpeta, True)
    End Sub

    Private Function Iniciar(argumentos As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(carpeta, "ELREVO.Importador.exe") & """ " & argumentos) With {
                             .UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

    ''' <summary>
    ''' Runs the program to its end; returns its exit code and what it printed.
    ''' </summary>
    Private Function Ejecutar(argumentos As String) As Tuple(Of Integer, String)
        Using p = Iniciar(argumentos)
            Dim salida = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(120000))
            Return Tuple.Create(p.ExitCode, salida)
        End Using
    End Function

    Private Function Log() As String
        Return String.Concat(Directory.GetFiles(Path.Combine(carpeta, "logs")).Select(AddressOf File.ReadAllText))
    End Function

    ''' <summary>
    ''' Waits for a message box: a window with this title while an OK button is on the screen.
    ''' </summary>
    Private Shared Function EsperarMensaje(titulo As String, segundos As Integer) As Boolean
        For i = 1 To segundos * 2
            Using x = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                Dim ventanas = x.StandardOutput.ReadToEnd()
                If ventanas.Contains("""" & titulo & """:") AndAlso ventanas.Contains("""OK"":") Then Return True
            End Using
            Thread.Sleep(500)
        Next
        Return False
    End Function

    ''' <summary>
    ''' Stops a program left waiting on a message box.
    ''' </summary>
    Private Shared Sub Terminar(p As Process)
        If Not p.HasExited Then p.Kill()
        p.WaitForExit()
    End Sub

    <Fact>
    Public Sub AyudaSeImprimeYSaleConCero()
        Dim r = Ejecutar("-h")

        Assert.Equal(0, r.Item1)
        Assert.Contains("ELREVO.Importador.exe [opciones]", r.Item2)
        Assert.Contains("-h, -help        Muestra esta ayuda", r.Item2)
    End Sub

    <Fact>
    Public Sub AyudaDespuesDeMostrarVaAUnMessageBox()
        Using p = Iniciar("-m -h")
            Try
                Assert.True(EsperarMensaje("ELREVO.Importador", 30))
            Finally
                Terminar(p)
            End Try
            Assert.DoesNotContain("Muestra esta ayuda", p.StandardOutput.ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub OpcionDesconocidaSeInformaSeRegistraYSaleConCero()
        Dim r = Ejecutar("-x")

        Assert.Equal(0, r.Item1)
        Assert.Contains("Parametros incorrectos", r.Item2)
        Assert.Contains("Parámetros incorrectos: ", Log())
    End Sub

    <Fact>
    Public Sub DebugYTraceBajanElNivelDelLog()
        ' Each option logs the level it sets.
        Ejecutar("-d -x")
        Assert.Contains("DEBUG ELREVO.Importador.Main   Cambiado a modo de log debug", Log())

        Ejecutar("-t -x")
        Assert.Contains("TRACE ELREVO.Importador.Main   Cambiado a modo de log Trace", Log())
    End Sub

    <Fact>
    Public Sub OpcionesConNumeroLoTomanYSinNumeroNo()
        ' Every option and both numbers are taken, so -h is reached.
        Dim r = Ejecutar("-ne -nc -top 5 -b 7 -h")
        Assert.Contains("Muestra esta ayuda", r.Item2)
        Assert.DoesNotContain("Parametros incorrectos", r.Item2)

        ' A value that is not a number is read as the next option.
        Assert.Contains("Parametros incorrectos", Ejecutar("-top diez").Item2)
    End Sub

    <Fact>
    Public Sub SegundaInstanciaSaleYLoRegistra()
        Using primera = Iniciar("-m -h")
            Try
                Assert.True(EsperarMensaje("ELREVO.Importador", 30))
                Assert.Equal(0, Ejecutar("").Item1)
            Finally
                Terminar(primera)
            End Try
        End Using

        Assert.Contains("El proceso ya se esta ejecutando", Log())
        Assert.DoesNotContain("Conectandose al servidor", Log())
    End Sub

    <Fact>
    Public Sub SinBaseLaCorridaTerminaRegistrandolo()
        Assert.Equal(0, Ejecutar("").Item1)

        Assert.Contains("No se pudo conectar al servidor: " & SinBase, Log())
    End Sub

    <Fact>
    Public Sub SinBaseConMostrarLoMuestra()
        Using p = Iniciar("-m")
            Try
                Assert.True(EsperarMensaje("SUBE - Importador de Ventas", 90))
            Finally
                Terminar(p)
            End Try
        End Using

        Assert.Contains("No se pudo conectar al servidor: " & SinBase, Log())
    End Sub

End Class
