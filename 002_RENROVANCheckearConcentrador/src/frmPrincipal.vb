Imports System.IO
Imports Nini
Imports Renci.SshNet
Imports Renci.SshNet.Common
Imports Renci.SshNet.Sftp
Imports WINDAZ4
Imports SubeConvertBin
Imports System.Threading
Imports Microsoft.Office.Interop

''' <summary>
''' Downloads .BIN files from an SFTP server chosen in a combo, keeps those whose date falls within
''' the picked range, reads each file's ticket count and kilometres, and lists them in a grid that
''' flags suspicious rows and can be exported to Excel. Server entries come from an encrypted
''' RENROVAN.dat, migrated from a plain RENROVAN.ini when needed, and are held in Concentradores.
''' Pressing Traer starts two background threads: tLlenar downloads and parses files through
''' LlenarTabla and AgregarFila, while tUI locks the controls, joins the worker, then sorts, shows
''' the counters and unlocks everything. Because both threads touch controls, every UI access goes
''' through helpers that re-invoke themselves on the UI thread. Downloads are staged in a local
''' Binarios folder that is deleted at the end of every run.
''' </summary>
Public Class frmPrincipal
    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")> _
    Friend Structure Concentrador
        Friend Nombre As String
        Friend Direccion As String
        Friend Usuario As String
        Friend Password As String
        Friend Root As String
        Friend Numero As Int32
    End Structure

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")> _
    Friend Structure Fila
        Friend Nombre As String
        Friend Fecha As DateTime
        Friend Coche As Int32
        Friend Boletos As Int32
        Friend Km As Double
    End Structure

    ''' <summary>
    ''' The order must match the items added to comboTipoFiltro, because GetTipoFiltro casts the
    ''' selected index straight to this enum: index 0 is FECHA_BIN and 1 is FECHA_SUBIDA.
    ''' </summary>
    Friend Enum TipoComparacion
        FECHA_BIN
        FECHA_SUBIDA
    End Enum

    ''' <summary>
    ''' Replaced with a new list on every configuration load; GetConcentrador looks entries up by
    ''' Nombre, so with duplicate names the first match wins.
    ''' </summary>
    Private Concentradores As New List(Of Concentrador)
    ''' <summary>
    ''' Set by btnTraer_Click and joined by tUI, which waits for the download to finish before
    ''' restoring the UI.
    ''' </summary>
    Private ThreadProceso As Thread
    Private ThreadUI As Thread
    ''' <summary>
    ''' The three counters are reset in btnTraer_Click and incremented in tablaBinarios_RowsAdded as
    ''' rows arrive.
    ''' </summary>
    Private totalRojos As Integer = 0
    Private totalAmarillos As Integer = 0
    Private totales As Integer = 0
    ''' <summary>
    ''' Stays Nothing when Excel automation cannot be created, and in that case the export button is
    ''' disabled in Me_Load.
    ''' </summary>
    Private ExcelApp As Excel.ApplicationClass

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Sets the culture of the UI thread only, which governs how dates are shown and parsed
        ' there, for example by ToShortDateString in the export header.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-AR")

        Me.Text += String.Format(" - {0}", Application.ProductVersion)

        comboTipoFiltro.Items.Add("Fecha del binario")
        comboTipoFiltro.Items.Add("Fecha de subida del binario")

        ' Defaults the filter to the binary's own date (FECHA_BIN).
        comboTipoFiltro.SelectedItem = comboTipoFiltro.Items(0)

        ' Both pickers start at midnight today, so with no change only files dated today pass the
        ' range check in LlenarTabla.
        pickerHasta.Value = Today.Date
        pickerDesde.Value = Today.Date
        Try
            ' If Excel cannot be started, export stays disabled for the whole session, and the
            ' tooltip explains why.
            ExcelApp = New Excel.ApplicationClass
        Catch ex As Exception
            SetBtnExportar(False)
            Dim toolTip1 As New ToolTip
            toolTip1.Active = True
            toolTip1.ShowAlways = True
            toolTip1.SetToolTip(btnExportar, "La exportación no está disponible porque no se encuentra instalado el Excel")
        End Try

        ' A False result means the load routine has already shown an error and disabled fetching
        ' and export.
        If Not cargarConfiguracion() Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when neither configuration file exists. Otherwise it decrypts
    ''' RENROVAN.dat, parses it as INI and rebuilds Concentradores and the combo.
    ''' </summary>
    Private Function cargarConfiguracion() As Boolean
        Dim configIniExists As Boolean = File.Exists(Application.StartupPath & "\RENROVAN.ini")
        Dim configDatExists As Boolean = File.Exists(Application.StartupPath & "\RENROVAN.dat")

        If configIniExists OrElse configDatExists Then
            ' A plain .ini with no .dat is encrypted into .dat first, so the read below always
            ' uses the .dat.
            If configIniExists AndAlso Not configDatExists Then
                MigrarConfig()
            End If

            Dim crypto As New EncriptacionLogica
            Dim lector As IO.StreamReader
            ' Decrypts the .dat and hands back a reader over the plain INI text through the lector
            ' argument.
            crypto.EncryptOrDecryptFile(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RENROVAN.dat"), lector, _
                                    crypto.CreateKey("<ENCRYPTION_KEY>"), crypto.CreateIV("<ENCRYPTION_KEY>"), EncriptacionLogica.CryptoAction.ActionDecrypt, False)

            ' The config source must be built before the reader is closed, because it reads from
            ' the reader's stream.
            Dim source As New Nini.Config.IniConfigSource(lector.BaseStream)
            lector.Close()
            ' Section and key lookups ignore case, and AutoSave off means nothing is written back
            ' to the file.
            source.CaseSensitive = False
            source.AutoSave = False

            Dim configTotal As Int32
            Concentradores = New List(Of Concentrador)

            ' GENERALES/CANTIDAD sets how many sections are read. For example, CANTIDAD=2 reads
            ' CONCENTRADOR1 and CONCENTRADOR2. A missing NOMBRE defaults to "Concentrador".
            configTotal = source.Configs.Item("GENERALES").GetInt("CANTIDAD")

            For i As Int32 = 1 To configTotal
                Dim conc As New Concentrador
                conc.Numero = i
                conc.Nombre = source.Configs.Item("CONCENTRADOR" & i).GetString("NOMBRE", "Concentrador")
                conc.Direccion = source.Configs.Item("CONCENTRADOR" & i).GetString("DIRECCION")
                conc.Usuario = source.Configs.Item("CONCENTRADOR" & i).GetString("USUARIO")
                conc.Password = source.Configs.Item("CONCENTRADOR" & i).GetString("PASSWORD")
                conc.Root = source.Configs.Item("CONCENTRADOR" & i).GetString("ROOT")
                Concentradores.Add(conc)
            Next

            ' Clearing the combo first keeps a reload after the configuration dialog from listing
            ' servers twice.
            comboConcentradores.Items.Clear()

            For Each conc As Concentrador In Concentradores
                comboConcentradores.Items.Add(conc.Nombre)
            Next

            comboConcentradores.SelectedIndex = 0
            ' With a single server there is nothing to choose, so the combo is locked.
            comboConcentradores.Enabled = (Concentradores.Count > 1)
            Return True
        Else
            MessageBox.Show("No se encuentra el archivo de configuración" & Environment.NewLine & _
                            "No se cargarán los concentradores", "", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            comboConcentradores.Enabled = False
            btnTraer.Enabled = False
            btnExportar.Enabled = False

            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies the .ini with surrounding whitespace trimmed into a temp file, encrypts that into
    ''' .dat, then deletes both plain-text files.
    ''' </summary>
    Private Sub MigrarConfig()
        Dim crypto As New EncriptacionLogica
        Dim archivo_in As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RENROVAN.ini")
        Dim archivo_temp As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RENROVAN_temp.ini")
        Dim archivo_out As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RENROVAN.dat")
        Dim streamReader As New StreamReader(archivo_in)
        Dim streamWriter As New StreamWriter(archivo_temp)
        streamWriter.Write(streamReader.ReadToEnd.Trim)
        ' The writer is closed before encrypting so that the temp file holds all of its text.
        streamWriter.Close()
        streamReader.Close()

        crypto.EncryptOrDecryptFile(archivo_temp, archivo_out, crypto.CreateKey("<ENCRYPTION_KEY>"), crypto.CreateIV("<ENCRYPTION_KEY>"), EncriptacionLogica.CryptoAction.ActionEncrypt, False)
        File.Delete(archivo_in)
        File.Delete(archivo_temp)
    End Sub

    ''' <summary>
    ''' Entry point of the worker thread. Any error that escapes LlenarTabla is shown and logged
    ''' here, so the thread ends normally and tUI's Join returns.
    ''' </summary>
    Private Sub tLlenar()
        Try
            LlenarTabla()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Logear(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on its own thread. It disables the controls, blocks on Join until the worker ends, then
    ''' removes the placeholder row, sorts, shows the counters and re-enables the controls.
    ''' </summary>
    Private Sub tUI()
        SetBtnTraer(False)

        ' The export button and the server combo may already be disabled (no Excel, a single
        ' server), so their states are saved and restored instead of being forced on.
        Dim exportarState As Boolean = btnExportar.Enabled
        SetBtnExportar(False)
        SetBtnConfiguracion(False)
        SetBtnSalir(False)

        Dim concentradoresState As Boolean = comboConcentradores.Enabled
        SetComboConcentradores(False)
        SetComboTipoFiltro(False)
        SetPickerDesde(False)
        SetPickerHasta(False)

        ThreadProceso.Join()

        ' The placeholder row added in btnTraer_Click stays at index 0 because worker rows are
        ' appended after it, so it is removed before sorting.
        EliminarAvisoTablaBinarios()

        ' Sorts newest first by the date column.
        OrderTable(tablaBinarios.Columns("cFecha"), ComponentModel.ListSortDirection.Descending)

        SetTxtRojo(totalRojos)
        SetTxtAmarillo(totalAmarillos)
        SetTxtTotales(totales)

        SetBtnTraer(True)
        SetBtnConfiguracion(True)
        SetBtnExportar(exportarState)
        SetBtnSalir(True)

        SetComboConcentradores(concentradoresState)
        SetComboTipoFiltro(True)
        SetPickerDesde(True)
        SetPickerHasta(True)

        AutoResizeTablaBinarios()
        SelectTablaBinarios()

        DetenerProgressBar()
    End Sub

    ''' <summary>
    ''' Connects to the selected server, downloads each .BIN whose date lies within the pickers'
    ''' range into Binarios, then builds a grid row from each downloaded file. Every exit path,
    ''' early or not, passes through the Finally that deletes Binarios.
    ''' </summary>
    Private Sub LlenarTabla()
        Dim conc As Concentrador = GetConcentrador()
        Dim concDireccion As String = conc.Direccion
        Dim concUsuario As String = conc.Usuario
        Dim concPassword As String = conc.Password
        ' NUL characters are stripped from the root so the remote path contains none.
        Dim concRoot As String = conc.Root.Replace(Chr(0), "")

        If Not Directory.Exists(IO.Path.Combine(Application.StartupPath, ("Binarios"))) Then
            Directory.CreateDirectory(IO.Path.Combine(Application.StartupPath, ("Binarios")))
        End If
        Dim descargados As New List(Of String)

        Try
            Using client As New SftpClient(concDireccion, concUsuario, concPassword)
                ' The long timeout and keep-alive allow large listings and slow downloads.
                client.OperationTimeout = TimeSpan.FromMinutes(20)
                client.KeepAliveInterval = TimeSpan.FromMinutes(20)
                client.Connect()
                Try
                    For Each remoto As SftpFile In client.ListDirectory(concRoot)

                        Try
                            If remoto.IsRegularFile Then

                                ' The extension check ignores case because the name is upper-cased
                                ' before comparing.
                                If remoto.Name.ToUpper.EndsWith(".BIN") Then
                                    ' File names are underscore-separated. The seventh segment
                                    ' (index 6) holds the date as four year digits, two month
                                    ' digits and two day digits. A name with too few segments
                                    ' throws here and is logged by the per-file Catch, and the
                                    ' loop moves on to the next file.
                                    Dim partes() As String = remoto.Name.Split("_")
                                    Dim fecha As DateTime
                                    If GetTipoFiltro() = TipoComparacion.FECHA_BIN Then
                                        fecha = DateSerial(partes(6).Substring(0, 4), partes(6).Substring(4, 2), partes(6).Substring(6, 2))
                                    Else
                                        ' In upload-date mode the server's modification time is
                                        ' used instead of the name.
                                        fecha = client.GetLastWriteTime(concRoot & "/" & remoto.Name)
                                    End If

                                    ' Round-tripping through ToShortDateString drops the time of
                                    ' day, so a file from any hour of the last day still compares
                                    ' equal to a midnight Hasta value and is kept. Both bounds are
                                    ' inclusive.
                                    If DateTime.Compare(DateTime.Parse(fecha.ToShortDateString), pickerDesde.Value) >= 0 Then
                                        If Not DateTime.Compare(DateTime.Parse(fecha.ToShortDateString), pickerHasta.Value) > 0 Then
                                            Try
                                                Dim pathDest As String = IO.Path.Combine(IO.Path.Combine(Application.StartupPath, "Binarios"), remoto.Name)
                                                Using salida As FileStream = File.OpenWrite(pathDest)
                                                    client.DownloadFile(Path.Combine(concRoot, remoto.Name).Replace("\", "/"), salida)
                                                End Using
                                                ' The timestamp is set after the stream is disposed,
                                                ' since writing would otherwise overwrite it;
                                                ' AgregarFila reads it back in upload-date mode.
                                                File.SetLastWriteTime(pathDest, fecha)
                                                ' Only files that downloaded without error are
                                                ' listed for processing; a failed download is logged
                                                ' and skipped.
                                                descargados.Add(remoto.Name)
                                            Catch ex As Exception
                                                Logear(String.Format("Error al intentar descargar el archivo '{0}'{3}al destino '{1}'{3}{2}{3}{4}", _
                                                                     IO.Path.Combine(concRoot.Replace(Chr(0), ""), remoto.Name).Replace("\", "/"), _
                                                                     IO.Path.Combine(IO.Path.Combine(Application.StartupPath, "Binarios"), remoto.Name), _
                                                                     ex.Message, Environment.NewLine, _
                                                                     ex.StackTrace))

                                            End Try
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Logear(ex.Message)
                        End Try
                    Next
                Catch ex As SftpPathNotFoundException
                    MessageBox.Show("No se encuentra el directorio remoto " & conc.Root & " del concentrador", "SFTP Error", _
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Logear("No se encuentra el directorio remoto " & conc.Root & " del concentrador")
                    Exit Sub
                Catch ex As SshConnectionException
                    MessageBox.Show("Error para ingresar en " & conc.Direccion & Environment.NewLine & _
                                    ex.Message & Environment.NewLine & ex.DisconnectReason, "Error", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Logear("Error para ingresar en " & conc.Direccion & ex.Message & ex.DisconnectReason)
                    Exit Sub
                Catch ex As IOException
                    MessageBox.Show(ex.Message, "Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Logear(ex.Message)
                    Exit Sub
                End Try
                ' A failed disconnect is only logged, so the files already downloaded are still
                ' processed.
                Try
                    client.Disconnect()
                Catch ex As Exception
                    Logear(ex.Message)
                End Try

                ' Rows are built after the connection is closed. Each file is deleted right after
                ' AgregarFila, which must read it from Binarios first.
                For Each archivo As String In descargados
                    AgregarFila(archivo, pickerDesde.Value, pickerHasta.Value, GetTipoFiltro)
                    File.Delete(IO.Path.Combine(IO.Path.Combine(Application.StartupPath, ("Binarios")), archivo))
                Next
            End Using
        Catch ex As Net.Sockets.SocketException
            ' A host-name resolution failure gets a specific message; any other socket error shows
            ' the system text.
            If ex.NativeErrorCode = Net.Sockets.SocketError.HostNotFound Then
                MessageBox.Show("No se encuentra el host " & concDireccion, "Error de red", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(ex.Message, "Error de red", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Exit Sub
        Catch ex As SshAuthenticationException
            MessageBox.Show("Error de autenticación para ingresar en " & conc.Direccion, "SFTP Error", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Catch ex As SshConnectionException
            Dim reason As DisconnectReason = ex.DisconnectReason
            MessageBox.Show("Error para ingresar en " & conc.Direccion & Environment.NewLine & _
                            ex.Message & Environment.NewLine & reason.ToString, "Error", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Catch ex As Net.Sockets.SocketException
            MessageBox.Show(ex.Message, "Error de red", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Logear(ex.Message)
            Exit Sub
        Catch ex As ArgumentException
            ' An ArgumentException from the client setup or connection is reported to the user as
            ' an incorrect user name.
            MessageBox.Show("Error para ingresar al concentrador. Usuario incorrecto", "SFTP Error", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
            ' Runs on every exit, including the Exit Sub paths, so no downloaded binaries remain
            ' on disk between runs.
            My.Computer.FileSystem.DeleteDirectory(Path.Combine(Application.StartupPath, ("Binarios")), FileIO.DeleteDirectoryOption.DeleteAllContents)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a two-element array: index 0 is the monetary record count (tickets) and index 1 is
    ''' the total kilometres. If the file cannot be read, the failure is logged and both values are
    ''' zero.
    ''' </summary>
    Private Function LeerBin(ByVal NombreBin As String) As Double()
        Dim lectorBin As New LectorBinario(False, 10000D, False)

        If lectorBin.LeerArchivo(Path.Combine(Path.Combine(Application.StartupPath, "Binarios"), NombreBin)) Then
            ' KmTotales is converted to Double so both values fit in one array.
            Return New Double() {lectorBin.Archivo.RegistrosMonetarios, CType(lectorBin.Archivo.KmTotales, Double)}
        Else
            Logear(String.Format("No se puede leer el binario {0} - {1}", NombreBin, lectorBin.MessageError))
            ' A two-element array of zeros; such a row matches neither colour rule in RowsAdded.
            Return New Double(1) {}
        End If
    End Function

    ''' <summary>
    ''' Writes a header block (print date, server, date type, range) into rows 1 to 3, column
    ''' headers into row 5 and grid rows from row 6, then shows Excel with the unsaved workbook.
    ''' </summary>
    Private Sub ExportarExcel(ByVal TablaExport As DataGridView)
        If TablaExport.Columns.Count = 0 Or TablaExport.Rows.Count = 0 Then
            MessageBox.Show("La tabla se encuentra vacía", "Exportar", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Depends on ExcelApp having been created in Me_Load; the button that calls this stays
        ' disabled otherwise.
        Dim wb As Excel.Workbook = ExcelApp.Application.Workbooks.Add()
        Dim ws As Excel.Worksheet = CType(wb.Worksheets(1), Excel.Worksheet)

        Dim columnas As Integer = TablaExport.ColumnCount
        ws.Cells(1, 1) = "Fecha de impresión: " & Today.ToShortDateString
        ws.Cells(2, 1) = "Concentrador: " & GetConcentrador.Nombre
        ws.Cells(2, 2) = "Tipo de fecha: " & If(GetTipoFiltro = TipoComparacion.FECHA_BIN, "Fecha de liquidación", "Fecha de subida al concentrador")
        ws.Cells(3, 1) = "Desde: " & pickerDesde.Value.ToShortDateString
        ws.Cells(3, 2) = "Hasta: " & pickerHasta.Value.ToShortDateString

        Dim fila As Integer = 5
        ' Seteo encabezados
        For c As Integer = 0 To columnas - 1
            ws.Cells(fila, c + 1) = TablaExport.Columns.Item(c).HeaderText
        Next
        fila += 1

        Dim filasConFecha As Integer = 0
        ' Seteo filas
        For r As Integer = 0 To TablaExport.RowCount - 1
            For c As Integer = 0 To columnas - 1
                ' The second column holds the date. It is converted to a DateTime so that Excel
                ' stores a date value, not text.
                If c = 1 Then
                    ws.Cells(r + fila, c + 1) = DateTime.Parse(TablaExport.Rows(r).Cells(c).Value)
                    ' This is incremented once per row, because c = 1 occurs once in each row, so
                    ' it ends up equal to the number of rows.
                    filasConFecha += 1
                Else
                    ws.Cells(r + fila, c + 1) = TablaExport.Rows(r).Cells(c).Value
                End If
            Next
        Next
        ' The range covers exactly the date cells. For example, 3 rows gives fila = 6 and the
        ' range "B6:B8".
        Dim rango As Excel.Range = ws.Range("B" & fila & ":B" & (fila + filasConFecha - 1))
        rango.NumberFormat = "DD/MM/YYYY HH:mm"

        ws.Columns.AutoFit()

        ExcelApp.Visible = True
    End Sub

    ''' <summary>
    ''' Builds a Fila from the name and file of a downloaded binary and adds it to the grid. The
    ''' range arguments are not used in the body.
    ''' </summary>
    Private Sub AgregarFila(ByVal NombreBin As String, ByVal FechaDesde As DateTime, ByVal FechaHasta As DateTime, Optional ByVal TipoFecha As TipoComparacion = TipoComparacion.FECHA_BIN)
        Dim f As New Fila
        f.Nombre = NombreBin
        Dim partes() As String = NombreBin.Split("_")
        ' The fourth underscore segment (index 3) is the vehicle number; CInt-style conversion
        ' fails if it is not numeric.
        f.Coche = partes(3)

        If TipoFecha = TipoComparacion.FECHA_BIN Then
            f.Fecha = DateSerial(partes(6).Substring(0, 4), partes(6).Substring(4, 2), partes(6).Substring(6, 2))
            ' The eighth segment (index 7) holds six digits of time. For example, "083015" adds 8
            ' hours, 30 minutes and 15 seconds to the date from the seventh segment.
            f.Fecha = DateAdd(DateInterval.Hour, CInt(partes(7).Substring(0, 2)), f.Fecha)
            f.Fecha = DateAdd(DateInterval.Minute, CInt(partes(7).Substring(2, 2)), f.Fecha)
            f.Fecha = DateAdd(DateInterval.Second, CInt(partes(7).Substring(4, 2)), f.Fecha)
        Else
            ' Reads the modification time that LlenarTabla copied from the server onto the local
            ' file.
            f.Fecha = File.GetLastWriteTime(IO.Path.Combine(IO.Path.Combine(Application.StartupPath, "Binarios"), NombreBin))
        End If

        Try
            Dim resultados As Double() = LeerBin(NombreBin)
            f.Boletos = CInt(resultados(0))
            f.Km = resultados(1)
            AgregarFilaTablaBinarios(f)
        Catch ex As Exception
            MessageBox.Show(String.Format("Error leyendo el archivo {0} - {1}{2}{3}", NombreBin, ex.Message, Environment.NewLine, ex.StackTrace), "Error", _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Logear(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Colours each new row and updates the counters. Zero km with tickets is shown red; km with
    ''' zero tickets is shown yellow. Every row counts toward totales, including the placeholder
    ''' row.
    ''' </summary>
    Private Sub tablaBinarios_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles tablaBinarios.RowsAdded
        Dim r As DataGridViewRow = tablaBinarios.Rows(e.RowIndex)
        If r.Cells("cKm").Value = 0 And r.Cells("cBoletos").Value <> 0 Then
            r.DefaultCellStyle.BackColor = Color.Red
            r.DefaultCellStyle.ForeColor = Color.White
            r.DefaultCellStyle.Font = New Font("Verdana", 7, FontStyle.Bold, GraphicsUnit.Point)
            totalRojos += 1
        ElseIf r.Cells("cKm").Value <> 0 And r.Cells("cBoletos").Value = 0 Then
            r.DefaultCellStyle.BackColor = Color.Yellow
            r.DefaultCellStyle.ForeColor = Color.Black
            r.DefaultCellStyle.Font = New Font("Verdana", 7, FontStyle.Bold, GraphicsUnit.Point)
            totalAmarillos += 1
        End If
        totales += 1
    End Sub

    ''' <summary>
    ''' Resets the grid and counters, adds a placeholder row, then starts the UI thread (which waits
    ''' on the worker) and the worker thread. Both are background threads, so they do not keep the
    ''' process alive on exit.
    ''' </summary>
    Private Sub btnTraer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTraer.Click
        Try
            IniciarProgressBar()

            ClearTablaBinarios()

            totales = 0
            totalAmarillos = 0
            totalRojos = 0
            ' Adding this row raises RowsAdded, so totales is already 1 before any binary is
            ' listed; SetTxtTotales subtracts it back.
            tablaBinarios.Rows.Add("Importando informacion de binarios...")
            AutoResizeTablaBinarios()

            ThreadUI = New Thread(AddressOf tUI)
            ThreadUI.IsBackground = True
            ThreadUI.Start()

            ThreadProceso = New Thread(AddressOf tLlenar)
            ThreadProceso.IsBackground = True
            ThreadProceso.Start()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Logear(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs synchronously on the UI thread. Refresh repaints the disabled buttons and the wait
    ''' cursor before the blocking Excel work starts.
    ''' </summary>
    Private Sub btnExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportar.Click
        btnTraer.Enabled = False
        btnExportar.Enabled = False
        btnSalir.Enabled = False

        Cursor = Cursors.WaitCursor
        Refresh()
        ExportarExcel(tablaBinarios)

        btnTraer.Enabled = True
        btnExportar.Enabled = True
        btnSalir.Enabled = True

        Cursor = Cursors.Default
        Refresh()
    End Sub

    ''' <summary>
    ''' Passes the current list to the configuration dialog; on OK the list and combo are rebuilt
    ''' from the configuration file.
    ''' </summary>
    Private Sub btnConfigurar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfigurar.Click
        Dim config As New frmConfiguracion
        config.configConcentradores = Concentradores
        If config.ShowDialog = Windows.Forms.DialogResult.OK Then
            cargarConfiguracion()
        End If
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Each helper below checks InvokeRequired and, when called from a worker thread, re-invokes
    ''' itself on the control's thread with the same arguments, so the control is only touched on
    ''' its own thread.
    ''' </summary>
    Private Sub ClearTablaBinarios()
        If tablaBinarios.InvokeRequired Then
            tablaBinarios.Invoke(New Action(AddressOf ClearTablaBinarios))
        Else
            tablaBinarios.Rows.Clear()
        End If
    End Sub

    Private Sub AutoResizeTablaBinarios()
        If tablaBinarios.InvokeRequired Then
            tablaBinarios.Invoke(New Action(AddressOf AutoResizeTablaBinarios))
        Else
            tablaBinarios.AutoResizeColumns()
        End If
    End Sub

    Private Sub SelectTablaBinarios()
        If tablaBinarios.InvokeRequired Then
            tablaBinarios.Invoke(New Action(AddressOf SelectTablaBinarios))
        Else
            tablaBinarios.Select()
        End If
    End Sub

    Private Sub AgregarFilaTablaBinarios(ByVal f As Fila)
        If tablaBinarios.InvokeRequired Then
            tablaBinarios.Invoke(New Action(Of Fila)(AddressOf AgregarFilaTablaBinarios), f)
        Else
            ' Mono raises RowsAdded before Rows.Add(values) sets the values, so the row is filled first.
            Dim fila As New DataGridViewRow
            fila.CreateCells(tablaBinarios, f.Nombre, f.Fecha, f.Coche, f.Boletos, f.Km)
            tablaBinarios.Rows.Add(fila)
        End If
    End Sub

    Private Sub EliminarAvisoTablaBinarios()
        If tablaBinarios.InvokeRequired Then
            tablaBinarios.Invoke(New Action(AddressOf EliminarAvisoTablaBinarios))
        Else
            ' Removes the placeholder row, which sits at index 0 until the sort.
            tablaBinarios.Rows.RemoveAt(0)
        End If
    End Sub

    Private Sub SetBtnTraer(ByVal b As Boolean)
        If btnTraer.InvokeRequired Then
            btnTraer.Invoke(New Action(Of Boolean)(AddressOf SetBtnTraer), b)
        Else
            btnTraer.Enabled = b
        End If
    End Sub

    Private Sub SetBtnExportar(ByVal b As Boolean)
        If btnExportar.InvokeRequired Then
            btnExportar.Invoke(New Action(Of Boolean)(AddressOf SetBtnExportar), b)
        Else
            btnExportar.Enabled = b
        End If
    End Sub

    Private Sub SetBtnConfiguracion(ByVal b As Boolean)
        If btnConfigurar.InvokeRequired Then
            btnConfigurar.Invoke(New Action(Of Boolean)(AddressOf SetBtnConfiguracion), b)
        Else
            btnConfigurar.Enabled = b
        End If
    End Sub

    Private Sub SetBtnSalir(ByVal b As Boolean)
        If btnSalir.InvokeRequired Then
            btnSalir.Invoke(New Action(Of Boolean)(AddressOf SetBtnSalir), b)
        Else
            btnSalir.Enabled = b
        End If
    End Sub

    Private Sub SetComboConcentradores(ByVal b As Boolean)
        If comboConcentradores.InvokeRequired Then
            comboConcentradores.Invoke(New Action(Of Boolean)(AddressOf SetComboConcentradores), b)
        Else
            comboConcentradores.Enabled = b
        End If
    End Sub

    Private Sub SetComboTipoFiltro(ByVal b As Boolean)
        If comboTipoFiltro.InvokeRequired Then
            comboTipoFiltro.Invoke(New Action(Of Boolean)(AddressOf SetComboTipoFiltro), b)
        Else
            comboTipoFiltro.Enabled = b
        End If
    End Sub

    Private Sub SetPickerDesde(ByVal b As Boolean)
        If pickerDesde.InvokeRequired Then
            pickerDesde.Invoke(New Action(Of Boolean)(AddressOf SetPickerDesde), b)
        Else
            pickerDesde.Enabled = b
        End If
    End Sub

    Private Sub SetPickerHasta(ByVal b As Boolean)
        If pickerHasta.InvokeRequired Then
            pickerHasta.Invoke(New Action(Of Boolean)(AddressOf SetPickerHasta), b)
        Else
            pickerHasta.Enabled = b
        End If
    End Sub

    Private Sub IniciarProgressBar()
        If ProgressBar.InvokeRequired Then
            ProgressBar.Invoke(New Action(AddressOf IniciarProgressBar))
        Else
            ProgressBar.Style = ProgressBarStyle.Marquee
        End If
    End Sub

    Private Sub DetenerProgressBar()
        If ProgressBar.InvokeRequired Then
            ProgressBar.Invoke(New Action(AddressOf DetenerProgressBar))
        Else
            ProgressBar.Style = ProgressBarStyle.Blocks
        End If
    End Sub

    Private Function GetConcentrador() As Concentrador
        If comboConcentradores.InvokeRequired Then
            Return CType(comboConcentradores.Invoke(New Func(Of Concentrador)(AddressOf GetConcentrador)), Concentrador)
        Else
            ' Looks up the entry whose Nombre equals the selected combo text. With no match, Find
            ' returns a default Concentrador whose fields are Nothing.
            Return Concentradores.Find(Function(c) c.Nombre = comboConcentradores.SelectedItem)
        End If
    End Function

    Private Function GetTipoFiltro() As TipoComparacion
        If comboTipoFiltro.InvokeRequired Then
            Return CType(comboTipoFiltro.Invoke(New Func(Of TipoComparacion)(AddressOf GetTipoFiltro)), TipoComparacion)
        Else
            ' The selected index becomes the enum directly, relying on the item order set in
            ' Me_Load.
            Return comboTipoFiltro.SelectedIndex
        End If
    End Function

    Private Sub OrderTable(ByVal dataGridViewColumn As DataGridViewColumn, ByVal direction As ComponentModel.ListSortDirection)
        If tablaBinarios.InvokeRequired Then
            tablaBinarios.Invoke(New Action(Of DataGridViewColumn, ComponentModel.ListSortDirection)(AddressOf OrderTable), dataGridViewColumn, direction)
        Else
            tablaBinarios.Sort(dataGridViewColumn, direction)
        End If
    End Sub

    Private Sub SetTxtRojo(ByVal t As Int32)
        If txtRojo.InvokeRequired Then
            txtRojo.Invoke(New Action(Of Int32)(AddressOf SetTxtRojo), t)
        Else
            txtRojo.Text = t
        End If
    End Sub

    Private Sub SetTxtAmarillo(ByVal t As Int32)
        If txtAmarillo.InvokeRequired Then
            txtAmarillo.Invoke(New Action(Of Int32)(AddressOf SetTxtAmarillo), t)
        Else
            txtAmarillo.Text = t
        End If
    End Sub

    Private Sub SetTxtTotales(ByVal t As Int32)
        If txtTotales.InvokeRequired Then
            txtTotales.Invoke(New Action(Of Int32)(AddressOf SetTxtTotales), t)
        Else
            ' Subtracts 1 for the placeholder row, which RowsAdded counted but which is not a
            ' binary.
            txtTotales.Text = t - 1
        End If
    End Sub

    ''' <summary>
    ''' Local enum with SSH disconnect reason codes; the connection error handler in LlenarTabla
    ''' converts the library's reason to it so that ToString shows a name, not a number.
    ''' </summary>
    Public Enum DisconnectReason
        SSH_DISCONNECT_RESERVED = 4
        SSH_DISCONNECT_KEY_EXCHANGE_FAILED = 3
        SSH_DISCONNECT_PROTOCOL_VERSION_NOT_SUPPORTED = 8
        SSH_DISCONNECT_AUTH_CANCELLED_BY_USER = 13
        SSH_DISCONNECT_NO_MORE_AUTH_METHODS_AVAILABLE = 14
        SSH_DISCONNECT_PROTOCOL_ERROR = 2
        SSH_DISCONNECT_BY_APPLICATION = 11
        SSH_DISCONNECT_HOST_NOT_ALLOWED_TO_CONNECT = 1
        SSH_DISCONNECT_HOST_KEY_NOT_VERIFIABLE = 9
        SSH_DISCONNECT_CONNECTION_LOST = 10
        SSH_DISCONNECT_MAC_ERROR = 5
        SSH_DISCONNECT_COMPRESSION_ERROR = 6
        SSH_DISCONNECT_SERVICE_NOT_AVAILABLE = 7
        SSH_DISCONNECT_TOO_MANY_CONNECTIONS = 12
        SSH_DISCONNECT_ILLEGAL_USER_NAME = 15
        SSH_DISCONNECT_REASON_NOT_PROVIDED = 0
    End Enum

End Class
