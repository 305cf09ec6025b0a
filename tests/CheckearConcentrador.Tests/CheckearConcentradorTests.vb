Imports RENROVAN.CheckearConcentrador

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The concentrator checker's jobs through its own forms. Run with MONO_IOMAP=all under xvfb-run,
''' with the xunit.console.exe copied beside this dll (the .vbproj does it), so that the program's
''' folder (Application.StartupPath) is this one. Traer and Exportar need .ci/sftp-setup.sh: user
''' renrovan, password renrovan on 127.0.0.1:22, and the folder /srv/renrovan/bin that these tests fill.
''' </summary>
Public Class CheckearConcentradorTests
    Implements IDisposable

    ''' <summary>
    ''' Remote folder that every concentrator in the written .ini points at; the constructor empties
    ''' it so each test lists only the .bin files it uploads itself.
    ''' </summary>
    Private Const Remota As String = "/srv/renrovan/bin"
    ''' <summary>
    ''' The program reads its configuration from its own folder, which the constructor checks is
    ''' this test folder, so these paths are the files it actually opens.
    ''' </summary>
    Private ReadOnly Ini As String = Path.Combine(Application.StartupPath, "RENROVAN.ini")
    Private ReadOnly Dat As String = Path.Combine(Application.StartupPath, "RENROVAN.dat")
    ''' <summary>
    ''' Code page 28591 maps every byte to one character, so the encrypted RENROVAN.dat can be read
    ''' as text without failing, and DoesNotContain sees every byte.
    ''' </summary>
    Private ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this runs before every test and leaves no .ini,
    ''' no .dat and no remote .bin behind.
    ''' </summary>
    Sub New()
        ' BaseDirectory ends with a slash and StartupPath does not; if they differed, the program
        ' would look for RENROVAN.ini somewhere else and every test would see no configuration.
        Assert.Equal(Application.StartupPath, AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c))
        ' File.Delete does not throw for a missing file, so leftovers of an earlier or interrupted
        ' run are cleared the same way as after a test.
        Dispose()
        If Directory.Exists(Remota) Then Array.ForEach(Directory.GetFiles(Remota), AddressOf File.Delete)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Ini)
        File.Delete(Dat)
    End Sub

    ''' <summary>RENROVAN.ini with one concentrator per name, all at 127.0.0.1 as user renrovan.</summary>
    Private Sub EscribirIni(nombres As String(), Optional password As String = "renrovan", Optional root As String = Remota)
        ' CANTIDAD tells how many CONCENTRADORn sections follow.
        Dim lineas As New List(Of String) From {"[GENERALES]", "CANTIDAD=" & nombres.Length}
        ' Sections are numbered from 1 while the array starts at 0: {"Norte", "Sur"} gives
        ' [CONCENTRADOR1] NOMBRE=Norte and [CONCENTRADOR2] NOMBRE=Sur.
        For i = 1 To nombres.Length
            lineas.AddRange({"[CONCENTRADOR" & i & "]", "NOMBRE=" & nombres(i - 1), "DIRECCION=127.0.0.1", "USUARIO=renrovan", "PASSWORD=" & password, "ROOT=" & root})
        Next
        File.WriteAllLines(Ini, lineas)
    End Sub

    ''' <summary>A .bin in the SFTP folder named with its bus and date, as the concentrator names them.</summary>
    Private Function Subir(coche As Integer, fecha As Date, registros As Byte()()) As String
        ' Bus number padded to five digits and the date as yyyyMMdd_HHmmss: bus 11 on 1 Dec 2026
        ' at 8:30 gives abc_0001_001_00011_0000012345_00001_20261201_083000_01.02.bin.
        Return BinFile.Escribir(Path.Combine(Remota, String.Format("abc_0001_001_{0:00000}_0000012345_00001_{1:yyyyMMdd_HHmmss}_01.02.bin", coche, fecha)), registros)
    End Function

    Private Function Abrir() As frmPrincipal
        Dim f As New frmPrincipal
        ' Show rather than ShowDialog, so the test goes on driving the open form.
        f.Show()
        Return f
    End Function

    Private Function Concentradores(f As Form) As String()
        ' Cast throws if any item is not a String.
        Return Control(Of ComboBox)(f, "comboConcentradores").Items.Cast(Of String).ToArray
    End Function

    Private Sub Traer(f As Form, desde As Date, hasta As Date)
        Control(Of DateTimePicker)(f, "pickerDesde").Value = desde
        Control(Of DateTimePicker)(f, "pickerHasta").Value = hasta
        Pulsar(f, "btnTraer")
        ' The bar returning to Blocks style marks the end of the fetch; the assert fails if that
        ' never happens.
        Assert.True(Esperar(Function() Control(Of ProgressBar)(f, "ProgressBar").Style = ProgressBarStyle.Blocks))
    End Sub

    <Fact>
    Sub SinConfiguracionAvisaYNoDejaTraerNiExportar()
        EnUI(Sub()
                 Dim f = Abrir()
                 ' With no .ini or .dat, the form shows exactly this one message on opening.
                 Assert.Equal({"No se encuentra el archivo de configuración" & Environment.NewLine & "No se cargarán los concentradores"}, Mensajes)
                 Assert.False(Control(Of Button)(f, "btnTraer").Enabled)
                 Assert.False(Control(Of Button)(f, "btnExportar").Enabled)
             End Sub)
    End Sub

    <Fact>
    Sub ElIniSeMigraCifradoYLlenaLaLista()
        EscribirIni({"Norte", "Sur"})
        EnUI(Sub()
                 Dim f = Abrir()
                 ' On opening, the plain .ini is consumed and its content is kept only in
                 ' RENROVAN.dat, with no concentrator name readable there.
                 Assert.False(File.Exists(Ini))
                 Assert.DoesNotContain("Norte", File.ReadAllText(Dat, Latin1))
                 Assert.Equal({"Norte", "Sur"}, Concentradores(f))
                 Assert.True(Control(Of ComboBox)(f, "comboConcentradores").Enabled)
                 Assert.Empty(Mensajes)
             End Sub)
    End Sub

    ' Each button is pressed in its own step, while the dialog runs its own loop: a button that
    ' closed the dialog would leave the next steps undone.
    <Fact>
    Sub ConfiguracionAgregaUnConcentrador()
        EscribirIni({"Norte"})
        EnUI(Sub()
                 Dim f = Abrir()
                 AlAbrir(Of frmConfiguracion)(Sub(c) Pulsar(c, "btnAgregar"),
                                              Sub(c) Pulsar(c, "btnLimpiar"),
                                              Sub(c) Pulsar(c, "btnAgregar"),
                                              Sub(c)
                                                  Teclear(c, "txtNombre", "Oeste")
                                                  Teclear(c, "txtUsuario", "renrovan")
                                                  Teclear(c, "txtContraseña", "renrovan")
                                                  Teclear(c, "txtIp", "127.0.0.1")
                                                  Teclear(c, "txtRoot", Remota)
                                                  Pulsar(c, "btnConfirmar")
                                              End Sub)
                 Pulsar(f, "btnConfigurar")
                 Assert.Empty(Mensajes)
                 Assert.Equal({"Norte", "Oeste"}, Concentradores(f))
                 ' The added concentrator is saved to RENROVAN.dat, still not as plain text.
                 Assert.DoesNotContain("Oeste", File.ReadAllText(Dat, Latin1))
             End Sub)
    End Sub

    <Fact>
    Sub ConfiguracionEditaSoloConUsuarioYContraseña()
        EscribirIni({"Norte"})
        EnUI(Sub()
                 Dim f = Abrir()
                 AlAbrir(Of frmConfiguracion)(Sub(c)
                                                  Control(Of ComboBox)(c, "ddlConcentrador").SelectedIndex = 0
                                                  Teclear(c, "txtUsuario", "renrovan")
                                                  ' A wrong password refuses editing with "Datos
                                                  ' incorrectos"; the second step retries with the
                                                  ' right one before renaming.
                                                  Teclear(c, "txtContraseña", "mala")
                                                  Pulsar(c, "btnEditar")
                                              End Sub,
                                              Sub(c)
                                                  Teclear(c, "txtContraseña", "renrovan")
                                                  Pulsar(c, "btnEditar")
                                              End Sub,
                                              Sub(c)
                                                  Teclear(c, "txtNombre", "Norte Nuevo")
                                                  Pulsar(c, "btnConfirmar")
                                              End Sub)
                 Pulsar(f, "btnConfigurar")
                 Assert.Equal({"Datos incorrectos"}, Mensajes)
                 Assert.Equal({"Norte Nuevo"}, Concentradores(f))
             End Sub)
    End Sub

    <Fact>
    Sub TraerListaLosBinariosDelRangoPorFechaDelNombre()
        EscribirIni({"Local"})
        Dim sinKm = BinFile.Ejemplo()
        ' Only records whose first byte is 220 are changed, and the expected row for bus 22 shows
        ' 0 km.
        For Each r In sinKm.Where(Function(x) x(0) = 220)
            BinFile.Poner(r, 38, 0, 4)
        Next
        Subir(11, #12/1/2026 8:30:00 AM#, BinFile.Ejemplo())
        Subir(22, #12/1/2026 10:00:00 AM#, sinKm)
        ' Removing the records whose first byte is 22 leaves bus 33 with 0 tickets.
        Subir(33, #12/2/2026 9:00:00 AM#, BinFile.Ejemplo().Where(Function(x) x(0) <> 22).ToArray)
        ' Buses 44 (30 Nov) and 55 (3 Dec) fall outside the 1–2 Dec range and must not be listed.
        Subir(44, #11/30/2026 9:00:00 AM#, BinFile.Ejemplo())
        Subir(55, #12/3/2026 9:00:00 AM#, BinFile.Ejemplo())
        EnUI(Sub()
                 Dim f = Abrir()
                 Traer(f, #12/1/2026#, #12/2/2026#)
                 Dim filas = Control(Of DataGridView)(f, "tablaBinarios").Rows.Cast(Of DataGridViewRow)
                 ' Rows come newest first by the date in the file name (33, then 22 at 10:00, then
                 ' 11 at 8:30). es-AR writes 12.34 as 12,34. A row with no back color set gives
                 ' the name "0"; no tickets gives Yellow and no km gives Red.
                 Assert.Equal({"33 0 12,34 Yellow", "22 2 0 Red", "11 2 12,34 0"},
                              filas.Select(Function(r) String.Format(New Globalization.CultureInfo("es-AR"), "{0} {1} {2} {3}",
                                  r.Cells("cCoche").Value, r.Cells("cBoletos").Value, r.Cells("cKm").Value, r.DefaultCellStyle.BackColor.Name)))
                 ' One red row, one yellow row and three rows in all.
                 Assert.Equal({"1", "1", "3"}, {"txtRojo", "txtAmarillo", "txtTotales"}.Select(Function(t) Control(Of TextBox)(f, t).Text))
                 Assert.Empty(Mensajes)
             End Sub)
    End Sub

    <Fact>
    Sub TraerPorFechaDeSubida()
        EscribirIni({"Local"})
        ' The name says 15 Nov but the server file is dated 1 Dec; bus 22 is the reverse, so only
        ' bus 11 matches when filtering by upload date.
        File.SetLastWriteTime(Subir(11, #11/15/2026 8:30:00 AM#, BinFile.Ejemplo()), #12/1/2026 12:00:00 PM#)
        File.SetLastWriteTime(Subir(22, #12/1/2026 8:30:00 AM#, BinFile.Ejemplo()), #11/20/2026 12:00:00 PM#)
        EnUI(Sub()
                 Dim f = Abrir()
                 ' Index 1 of the filter type switches from the date in the name to the file's
                 ' write time, which is also what cFecha then shows.
                 Control(Of ComboBox)(f, "comboTipoFiltro").SelectedIndex = 1
                 Traer(f, #12/1/2026#, #12/1/2026#)
                 Dim fila = Assert.Single(Control(Of DataGridView)(f, "tablaBinarios").Rows.Cast(Of DataGridViewRow))
                 Assert.Equal(11, fila.Cells("cCoche").Value)
                 Assert.Equal(#12/1/2026 12:00:00 PM#, fila.Cells("cFecha").Value)
             End Sub)
    End Sub

    <Fact>
    Sub TraerConContraseñaIncorrectaAvisa()
        EscribirIni({"Local"}, password:="mala")
        EnUI(Sub()
                 Traer(Abrir(), #12/1/2026#, #12/1/2026#)
                 ' A single message that names the address of the concentrator that refused the
                 ' login.
                 Assert.Equal({"Error de autenticación para ingresar en 127.0.0.1"}, Mensajes)
             End Sub)
    End Sub

    <Fact>
    Sub TraerSinLaCarpetaRemotaAvisa()
        EscribirIni({"Local"}, root:="/srv/renrovan/no-existe")
        EnUI(Sub()
                 Traer(Abrir(), #12/1/2026#, #12/1/2026#)
                 ' The message repeats the ROOT path taken from the .ini.
                 Assert.Equal({"No se encuentra el directorio remoto /srv/renrovan/no-existe del concentrador"}, Mensajes)
             End Sub)
    End Sub

    <Fact>
    Sub ExportarEscribeLasFilasEnExcel()
        EscribirIni({"Local"})
        Dim nombre = Path.GetFileName(Subir(11, #12/1/2026 8:30:00 AM#, BinFile.Ejemplo()))
        ' The export is read back from this tab-separated file; it is deleted first so that lines
        ' from an earlier run cannot pass the checks.
        Dim hoja = Path.Combine(Path.GetTempPath, "Excel_Libro1_Hoja1.txt")
        File.Delete(hoja)
        EnUI(Sub()
                 Dim f = Abrir()
                 Traer(f, #12/1/2026#, #12/1/2026#)
                 Pulsar(f, "btnExportar")
                 Dim lineas = File.ReadAllLines(hoja)
                 Assert.Equal("Concentrador: Local", lineas(1).Split(vbTab)(0))
                 ' The column headers are on the fifth line, after the concentrator line on the
                 ' second.
                 Assert.Equal("Binario" & vbTab & "Fecha" & vbTab & "Coche" & vbTab & "Boletos" & vbTab & "Kilometros", lineas(4))
                 ' The Fecha column, index 1, is left out; the rest matches the uploaded file, bus
                 ' 11, 2 tickets and 12,34 km.
                 Assert.Equal({nombre, "11", "2", "12,34"}, lineas(5).Split(vbTab).Where(Function(c, i) i <> 1))
             End Sub)
    End Sub

    <Fact>
    Sub ExportarConLaTablaVaciaAvisa()
        EscribirIni({"Local"})
        EnUI(Sub()
                 ' Export pressed before any fetch, so the grid has no rows.
                 Pulsar(Abrir(), "btnExportar")
                 Assert.Equal({"La tabla se encuentra vacía"}, Mensajes)
             End Sub)
    End Sub

    <Fact>
    Sub SalirCierra()
        EscribirIni({"Local"})
        EnUI(Sub()
                 Dim f = Abrir()
                 Pulsar(f, "btnSalir")
                 ' btnSalir closes the main form, and a closed form that was shown with Show is
                 ' disposed.
                 Assert.True(f.IsDisposed)
             End Sub)
    End Sub
End Class
