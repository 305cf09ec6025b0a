' Runs one import of sales binary files from a configured folder into per-company databases. When
' the form's handle exists, a background UI thread starts a worker thread, waits for it to end,
' then finalizes and closes the form. The worker connects to the main database, reads global
' parameters that set the log level, the validation switches and the batch size, and claims
' PENDIENTES with a CTRLProcesando.txt marker. It then unpacks archives, flattens subfolders,
' loads the companies and reads the matching binaries in batches. Each binary is rejected, moved
' as already imported, or handed to its company, and after every batch each company imports what
' it holds. MessageError and cantidadImportados are shared by the worker and the finalizing
' thread, and every label change goes through Invoke-based setters.
Imports NLog
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Zip
Imports WINDAZ4

Public Class frmPrincipal

#Region "Definiciones"

    Private Log As Logger = LogManager.GetCurrentClassLogger
    ''' <summary>
    ''' Worker that runs tImportar. tUi starts and joins it, and btnCancelar_Click polls its state
    ''' and may abort it.
    ''' </summary>
    Private threadImportar As Thread
    ''' <summary>
    ''' Created once the handle exists, so the worker's Invoke calls have a window to marshal to,
    ''' even when the form stays hidden.
    ''' </summary>
    Private threadUI As Thread
    ''' <summary>
    ''' Last error text of the run, read by Finalizar to choose between the error box and the
    ''' success box. LeerArchivos receives it ByRef and passes it to Leer2, which clears it for each
    ''' file, so after the loop it holds the message of the last file read if that file was
    ''' rejected.
    ''' </summary>
    Private MessageError As String = String.Empty
    ''' <summary>
    ''' oEmp lists companies and supplies the main connection. oPam reads and writes global
    ''' parameters. oPamEmp reads parameters through oEmp's connection.
    ''' </summary>
    Private oEmp As New EmpresaLogica, oPam As New ParametrosLogica, oPamEmp As New ParametrosLogica

    Private reimportaBinarios As Boolean = False
    Private importaArchivosConCocheCero As Boolean = False
    Private importaArchivoSinDetalle As Boolean = True
    ''' <summary>
    ''' Threshold handed to the binary reader together with salteaImportesInvalidos; only a positive
    ''' SUBE_VALOR_IMPORTE_INVALIDO replaces it.
    ''' </summary>
    Private valorImporteInvalido As Decimal = 100
    Private importaImportesInvalidos As Boolean = False
    Private salteaImportesInvalidos As Boolean = False
    ''' <summary>
    ''' Number of binaries read before each company import pass; TamañoBulk or SUBE_CANTIDAD_BULK
    ''' can replace it.
    ''' </summary>
    Private cantidadArchivosBulk As Integer = 100

    ''' <summary>
    ''' The four paths stay empty until tImportar finds the sales folder. Finalizar still receives
    ''' pathPendientes, but only uses it when archivoControlPropio is True.
    ''' </summary>
    Private pathImportar As String = String.Empty
    Private pathPendientes As String = String.Empty
    Private pathImportados As String = String.Empty
    Private pathRechazados As String = String.Empty
    ''' <summary>
    ''' Accumulated after every batch from each company's CantidadImportados, and shown by
    ''' Finalizar.
    ''' </summary>
    Private cantidadImportados As Integer = 0
    ''' <summary>
    ''' True once no other process's marker was found, so the marker in PENDIENTES is this run's
    ''' and Finalizar deletes it.
    ''' </summary>
    Private archivoControlPropio As Boolean = False
    ''' <summary>
    ''' Companies whose SUBE database accepted a connection, each holding its codes and the files
    ''' accepted for it until its next import pass.
    ''' </summary>
    Private listaEmpresas As New List(Of DatosEmpresa)
    Private listaCodigosLaboratorio As New List(Of Integer)

#End Region

    ''' <summary>
    ''' Starting here rather than in Load or Shown means the run begins as soon as Invoke is
    ''' possible, whether or not the form is ever shown.
    ''' </summary>
    Private Sub frmPrincipal_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        threadUI = New Thread(AddressOf tUi)
        threadUI.IsBackground = True
        threadUI.Start()
    End Sub

    ''' <summary>
    ''' Mostrar only decides visibility; the import runs either way, and ShowMessagebox also checks
    ''' it, so hidden runs show no dialogs.
    ''' </summary>
    Private Sub frmPrincipal_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Mostrar Then
            Me.Show()
            Me.Visible = True
            lblVersion.Text = String.Format("Ver.: {0}", Application.ProductVersion)
        Else
            Me.Hide()
            Me.Visible = False
        End If
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' The abort is sent once the worker waits on this form (WaitSleepJoin, inside Invoke), which
        ' it does at its next Set call while this click runs. Sent while it reads, the abort lands
        ' in catch blocks (SubeConvertBin, System.Data, SqlClient) that, under Mono, swallow it, and
        ' the run went on. tUi's Join then returns and Finalizar still runs. The abort comes
        ' before the message, which the run (Leer2) would otherwise clear.
        Do While threadImportar IsNot Nothing AndAlso threadImportar.ThreadState = ThreadState.Background
            Thread.Sleep(1)
        Loop
        If threadImportar IsNot Nothing AndAlso threadImportar.ThreadState.HasFlag(ThreadState.WaitSleepJoin) Then
            threadImportar.Abort()
            MessageError = "Importación cancelada por el usuario"
            Log.Warn("Importación cancelada por el usuario")
        End If
    End Sub

    ''' <summary>
    ''' Toggles TopMost from the menu check state.
    ''' </summary>
    Private Sub SiempreVisibleToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles lblSiempreVisible.Click
        SiempreVisible(lblSiempreVisible.Checked)
    End Sub

    ''' <summary>
    ''' Owns the run's lifetime. Join returns whether tImportar finished, exited early on an error
    ''' or was aborted, so Finalizar and Salir run once the worker has ended by any of those paths.
    ''' </summary>
    Private Sub tUi()
        threadImportar = New Thread(AddressOf tImportar)
        threadImportar.IsBackground = True
        threadImportar.Start()

        threadImportar.Join()

        Finalizar()
        Salir()
    End Sub

    ''' <summary>
    ''' The order matters: the connection comes first, then the parameters, then the folder. The
    ''' marker must be checked and created before any file in PENDIENTES is touched, and the
    ''' companies must exist before binaries can be matched. Every early Exit Sub leaves its reason
    ''' in MessageError for Finalizar.
    ''' </summary>
    Private Sub tImportar()
        Inicializar()
        Log.Info("Conectandose al servidor: {0}", serverDataBase)
        SetAccion(String.Format("Conectandose al servidor: {0}", serverDataBase))
        ' A failed connection ends the run before any folder work, and archivoControlPropio stays
        ' False, so Finalizar deletes no marker.
        If Not oEmp.Inicializar(serverDataBase, nameDataBase, userDataBase, passwordDataBase, True, 30, False) Then
            MessageError = String.Format("No se pudo conectar al servidor: {0} | {1}", serverDataBase, oEmp.MessageError)
            Log.Error(MessageError)
            SetAccion(MessageError)
            Exit Sub
        End If

        Log.Debug("Leyendo parámetros")
        SetAccion("Leyendo parámetros")
        ' Global parameters come from RENROVAN000 on the same server. oPamEmp reuses oEmp's connection.
        oPam.Inicializar(serverDataBase, nameDataBase, userDataBase, passwordDataBase, True, 30, False)
        oPamEmp.InicializarC(oEmp.Conexion)

        Try
            ' Valor's result is upper-cased, so a lower-case value also matches; any other value
            ' leaves the log level unchanged. For N or I, a threshold of Debug (below Info) is
            ' raised to Info.
            Select Case oPam.Valor("TIPO_LOG_VENTAS", "C", Nothing).ToString.ToUpper
                Case "N", "I"
                    If NLog.LogManager.GlobalThreshold < LogLevel.Info Then Funciones.ChangeLogLevel(LogLevel.Info)
                Case "D"
                    If NLog.LogManager.GlobalThreshold <> LogLevel.Info Then Funciones.ChangeLogLevel(LogLevel.Debug)
                Case "T"
                    If NLog.LogManager.GlobalThreshold <> LogLevel.Info Then Funciones.ChangeLogLevel(LogLevel.Trace)
            End Select

        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro TIPO_LOG_VENTAS. Se utilizará el valor por defecto (N)")
        End Try

        Try
            ' A True already set elsewhere stays True; otherwise the flag becomes True only when
            ' the parameter is N. Example: the flag is False and the parameter is S, so the flag
            ' stays False.
            NoLimpiarTemp = If(NoLimpiarTemp = False, If(oPam.Valor("SUBE_LIMPIA_TEMPS", "C", Nothing) = "N", True, False), True)
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro SUBE_LIMPIA_TEMPS. Se utilizará el valor por defecto (S)")
        End Try

        Try
            ' Same rule as NoLimpiarTemp: a True already set is kept, and otherwise only a value
            ' of N sets it.
            NoExportar = If(NoExportar = False, If(oPam.Valor("SUBE_EXPORTA_TEMPS", "C", Nothing) = "N", True, False), True)
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro SUBE_EXPORTA_TEMPS. Se utilizará el valor por defecto (S)")
        End Try

        Try
            ' Only a value equal to S allows reimporting. A True here makes Leer2 skip the
            ' existing-sale check and is passed to each company's Importar2.
            reimportaBinarios = oPam.Valor("RE_IMPORTA_VENTAS", "C", Nothing) = "S"
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro RE_IMPORTA_VENTAS. Se utilizará el valor por defecto (N)")
        End Try

        Try
            importaArchivosConCocheCero = oPam.Valor("SUBE_COCHE_CERO_VTA", "C", Nothing) = "S"
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro SUBE_COCHE_CERO_VTA. Se utilizará el valor por defecto (N)")
        End Try

        Try
            ' A non-numeric value is caught and keeps 100; a zero or negative value parses but is
            ' ignored, so 100 also stays.
            Dim v As Decimal = Decimal.Parse(oPam.Valor("SUBE_VALOR_IMPORTE_INVALIDO", "N", Nothing))
            If v > 0 Then valorImporteInvalido = v
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro SUBE_VALOR_IMPORTE_INVALIDO. Se utilizará el valor por defecto (100)")
        End Try

        Try
            importaImportesInvalidos = oPam.Valor("SUBE_IMPORTES_INVALIDOS", "C", Nothing) = "S"
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro SUBE_IMPORTES_INVALIDOS. Se utilizará el valor por defecto (N)")
        End Try

        Try
            ' Passed to the reader's constructor with valorImporteInvalido, so it shapes how
            ' amounts are read rather than acting as a later check.
            salteaImportesInvalidos = oPam.Valor("SUBE_SALTEA_IMPORTES_INVALIDOS", "C", Nothing) = "S"
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro SUBE_SALTEA_IMPORTES_INVALIDOS. Se utilizará el valor por defecto (N)")
        End Try

        Try
            ' Any value other than N, including an empty one, lets files without detail rows
            ' through; a failed read keeps the True default.
            importaArchivoSinDetalle = oPam.Valor("SUBE_DETALLE_CERO_VTA", "C", Nothing) <> "N"
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro SUBE_DETALLE_CERO_VTA. Se utilizará el valor por defecto (N)")
        End Try

        ' A value given through TamañoBulk takes precedence: with TamañoBulk = 50 the batch size
        ' is 50 and SUBE_CANTIDAD_BULK is never read.
        If TamañoBulk.HasValue Then
            Log.Debug("Se usa el tamaño de bulk por parámetro")
            If TamañoBulk.Value > 0 Then cantidadArchivosBulk = TamañoBulk.Value
        Else
            Try
                ' A parameter value of 0 or less is replaced by 100, and a size of 0 or less given by
                ' TamañoBulk keeps 100.
                cantidadArchivosBulk = Integer.Parse(oPam.Valor("SUBE_CANTIDAD_BULK", "N", Nothing))
                If cantidadArchivosBulk <= 0 Then cantidadArchivosBulk = 100
            Catch ex As Exception
                Log.Debug(ex, "No se pudo leer el parámetro SUBE_CANTIDAD_BULK. Se utilizará el valor por defecto (100)")
            End Try
        End If

        ' Directory.Exists returns False for an empty or missing path, so a failed lookup also
        ' lands in the error branch. oPam.MessageError then tells a lookup error apart from a
        ' folder that does not exist.
        pathImportar = oPam.Valor("SUBE_CARPETA_VENTAS", "C", Nothing)
        If Not IO.Directory.Exists(pathImportar) Then
            If String.IsNullOrEmpty(oPam.MessageError) Then
                MessageError = String.Format("No existe la carpeta de ventas configurada ({0})", pathImportar)
            Else
                MessageError = String.Format("Error buscando el parámetro de carpeta de ventas - {0}", oPam.MessageError)
            End If
            Log.Error(MessageError)
            SetAccion(MessageError)
            Exit Sub
        Else
            SetDir(pathImportar)
        End If

        ' The subfolders are only combined here, not created; later moves and the marker depend on
        ' them existing.
        pathPendientes = IO.Path.Combine(pathImportar, "PENDIENTES")
        pathImportados = IO.Path.Combine(pathImportar, "IMPORTADOS")
        pathRechazados = IO.Path.Combine(pathImportar, "RECHAZADOS")

        Try
            ' Read through oPamEmp, so it comes from the company connection rather than the global
            ' parameter source.
            CorreFixDuplicadosLiquidados = oPamEmp.Valor("ELREVO_CORRE_FIX_DUPLICADOS_LIQUIDADOS", "L", Nothing)
        Catch ex As Exception
            Log.Debug(ex, "No se pudo leer el parámetro ELREVO_CORRE_FIX_DUPLICADOS_LIQUIDADOS. Se utilizará el valor por defecto (False)")
        End Try

        ' Any marker found stops the run before files are touched, and archivoControlPropio stays
        ' False so this run's Finalizar leaves the other process's marker alone.
        If RevisarArchivoControl(pathPendientes, MessageError) Then
            Log.Fatal(MessageError)
            Exit Sub
        End If
        ' Set before the marker is created so that Finalizar also cleans up when creation fails
        ' partway.
        archivoControlPropio = True

        ' The delete runs first and clears a leftover marker of this program; OrElse skips
        ' creation if the delete fails, and the run stops in either failure.
        If Not BorrarArchivoControlImportacion(pathPendientes, MessageError) OrElse Not CrearArchivoControlImportacion(pathPendientes, MessageError) Then
            Log.Fatal(MessageError)
            Exit Sub
        End If

        ' Unpacking comes before flattening, because extracted archives can contain folders that
        ' MoverArchivosEnCarpeta then empties into PENDIENTES. Both return values are ignored, so
        ' their failures only reach the log.
        DescomprimirArchivos(pathPendientes, IO.Path.Combine(pathImportar, "ZIP"))
        MoverArchivosEnCarpeta(pathPendientes)

        If Not CargarEmpresas(MessageError) Then Exit Sub
        ' Must follow oEmp.Inicializar, since it copies oEmp's connection string into the database
        ' log target.
        ConfigurarBaseLog()
        ' The Boolean result is not used; failures surface only through MessageError.
        LeerArchivos(MessageError)
    End Sub

    ''' <summary>
    ''' Records the start time, blanks every label shown during the run and starts the marquee.
    ''' </summary>
    Private Sub Inicializar()
        SetHoraInicio(Now.ToString("HH:mm:ss"))
        SetAccion(String.Empty)
        SetActual(String.Empty)
        SetDir(String.Empty)
        SetHoraFin(String.Empty)
        SetArchivos(String.Empty)

        StartProgress()
    End Sub

    ''' <summary>
    ''' Runs on threadUI after the worker ends. The 100 ms pause when visible lets the end-time
    ''' labels paint before the marker cleanup and the dialog.
    ''' </summary>
    Private Sub Finalizar()
        SetHoraFin(Now.ToString("HH:mm:ss"))
        SetTitFinVisible(True)
        SetHoraFinVisible(True)
        If Mostrar Then Thread.Sleep(100)

        ' Deletes the marker only when this run created or owns it, never one left by a concurrent
        ' download or import.
        If archivoControlPropio Then BorrarArchivoControlImportacion(pathPendientes, MessageError)

        Log.Info("Importación finalizada - Se importaron {0} binarios{1}", cantidadImportados, Environment.NewLine)

        FinishProgress()

        If Mostrar Then
            WindowsApi.FlashWindow(Process.GetCurrentProcess.MainWindowHandle, True, True, 1)
            ' Any non-empty MessageError, including a single rejected file's message left by
            ' Leer2, shows the error box instead of the count.
            If MessageError.Length > 0 Then
                ShowMessagebox(MessageError, "SUBE - Importador de Ventas", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Else
                ShowMessagebox(String.Format("Importación finalizada - Se importaron {0} binarios", cantidadImportados), "SUBE - Importador de Ventas", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds listaEmpresas in two passes over the same table. The first pass opens one SUBE
    ''' database per owning company. The second pass attaches each row's E_LINEA_SUBE as an extra
    ''' code to the company named by its E_LINEA_SUBE_DB. Returns False only when the list cannot be
    ''' read or no company connected.
    ''' </summary>
    Private Function CargarEmpresas(ByRef msg As String) As Boolean
        Log.Debug("Obteniendo lista de empresas")
        SetAccion("Obteniendo lista de empresas")
        Dim dt As DataTable = oEmp.Buscar("", Nothing)
        If dt Is Nothing Then
            Log.Fatal("Error al obtener lista de empresas - {0}", oEmp.MessageError)
            msg = String.Format("Error al obtener lista de empresas - {0}", oEmp.MessageError)
            Return False
        Else
            For Each orEmp As DataRow In dt.Rows
                ' A row owns a database when E_LINEA_SUBE_DB is 0 or equals its own E_EMPRESA;
                ' rows pointing at another company are handled only in the second pass.
                If Integer.Parse(orEmp("E_LINEA_SUBE_DB")) = 0 OrElse Integer.Parse(orEmp("E_LINEA_SUBE_DB")) = Integer.Parse(orEmp("E_EMPRESA")) Then
                    If orEmp("E_LINEA_SUBE") <> 0 Then
                        Dim e As Integer = orEmp("E_EMPRESA"), l As Integer = orEmp("E_LINEA_SUBE"), server As String = orEmp("E_SERVIDOR_BD"), user As String = orEmp("E_USUARIO_BD"), pass As String = orEmp("E_PASSWORD_BD")
                        ' Example: E_EMPRESA 7 with E_LINEA_SUBE_DB 0 opens SUBE007, and E_EMPRESA
                        ' 12 with E_LINEA_SUBE_DB 12 opens SUBE012.
                        Dim dataBase As String = String.Format("SUBE{0}", If(orEmp("E_LINEA_SUBE_DB") <> 0, Integer.Parse(orEmp("E_LINEA_SUBE_DB")).ToString("D3"), e.ToString("D3")))

                        Dim oNegSub As New Sube.ConcentradorLogica
                        ' A failed connection is logged and written to msg, but the loop goes on.
                        ' The message stays in msg even when other companies connect and the
                        ' function returns True.
                        If Not oNegSub.Inicializar(server, dataBase, user, pass, True, 30, False) Then
                            Log.Error("No se pudo establecer una conexión con la base de datos [{0}] - {1}", server, oNegSub.MessageError)
                            msg = String.Format("No se pudo establecer una conexión con la base de datos [{0}] - {1}", server, oNegSub.MessageError)
                        Else
                            Log.Info("Empresa encontrada {0} ({1})", e, server)
                            listaEmpresas.Add(New DatosEmpresa(e, l, oNegSub))
                        End If
                    End If
                End If
            Next

            For Each orEmp As DataRow In dt.Rows
                ' An owning row with E_LINEA_SUBE_DB equal to itself also passes here, so its own
                ' E_LINEA_SUBE is added again as a code.
                If Integer.Parse(orEmp("E_LINEA_SUBE_DB")) <> 0 Then
                    Dim codE As Integer = Integer.Parse(orEmp("E_LINEA_SUBE_DB"))
                    Dim codL As Integer = Integer.Parse(orEmp("E_LINEA_SUBE"))

                    Dim empresa As DatosEmpresa = listaEmpresas.FirstOrDefault(Function(x) x.Empresa = codE)
                    If Not IsNothing(empresa) Then
                        Log.Debug("Código adiciónal {0} encontrado para empresa {1}", codL, empresa)
                        empresa.AgregarCodigo(codL)
                    Else
                        ' Reached when the referenced company is not in the list, either because
                        ' no such owner exists or because its connection failed.
                        Log.Warn("La empresa {0} tiene una configuración incorrecta", orEmp("E_EMPRESA"))
                    End If
                End If

            Next
            ' With no connected company there is nowhere to import into, so the run stops here.
            If listaEmpresas.Count = 0 Then
                Log.Fatal("No se encuentran empresas configuradas")
                msg = "No se encuentran empresas configuradas"
                Return False
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Lists the matching binaries in PENDIENTES, then repeats until the list is empty: read one
    ''' batch with Leer2, and then let each company import what it holds. The status flag is raised
    ''' before listing and lowered after the loop.
    ''' </summary>
    Private Function LeerArchivos(ByRef msg As String) As Boolean
        Log.Debug("Iniciando lectura de archivos")
        SetAccion("Iniciando lectura de archivos")

        ' Writes S to SUBE_STATUS_IMPORTACION_VTA; ConfigurarFin writes N after the loop.
        ConfigurarInicio()
        Dim listaArchivos As New List(Of String)
        Try
            Log.Debug("Obteniendo lista de binarios a importar")
            SetAccion("Obteniendo lista de binarios a importar")
            listaArchivos = Directory.GetFiles(pathPendientes, "*.bin").ToList
            ' The path is lowered because the pattern is case-sensitive. It needs a backslash or
            ' slash, three word characters, then groups of 4, 3, 5, 10, 5, 8 and 6 digits joined by
            ' underscores, then two digits, a dot, two digits and .bin. Files that do not match
            ' stay in PENDIENTES untouched.
            Dim rgx As Regex = New Regex("^.*[\\/]\w{3}_\d{4}_\d{3}_\d{5}_\d{10}_\d{5}_\d{8}_\d{6}_\d{2}\.\d{2}\.bin$")
            listaArchivos = listaArchivos.Where(Function(f) rgx.IsMatch(f.ToLower())).ToList
            ' LimiteArchivos caps the run: with 250 matching files and a limit of 100, only the
            ' first 100 are kept.
            If LimiteArchivos.HasValue Then listaArchivos = listaArchivos.GetRange(0, Math.Min(LimiteArchivos.Value, listaArchivos.Count))
        Catch ex As Exception
            Log.Fatal(ex, "Error al intentar obtener la lista de binarios a importar desde {0}", pathPendientes)
            msg = String.Format("Error al intentar obtener la lista de binarios a importar desde {0}{1}{2}", pathPendientes, Environment.NewLine, ex.Message)
            Return False
        End Try

        Log.Info("Encontrados {0} binarios en PENDIENTES", listaArchivos.Count)
        SetArchivos(listaArchivos.Count)
        SetTitArchivosVisible(True)
        SetArchivosVisible(True)
        SetActual("0")
        SetTitActualVisible(True)
        SetActualVisible(True)

        ' Example: 250 files with a batch size of 100 are read as 100, 100 and 50. After each
        ' batch every company runs Importar2, so accepted files are imported batch by batch.
        While listaArchivos.Count > 0
            Dim cantidad As Integer = Math.Min(cantidadArchivosBulk, listaArchivos.Count)
            Dim bulk As List(Of String) = listaArchivos.GetRange(0, cantidad)
            For Each binario In bulk
                ' Tags log lines with the current file name through NLog's mapped diagnostics
                ' context; the tag is cleared after the file.
                NLog.MappedDiagnosticsContext.Set("archivo", Path.GetFileName(binario))
                If Not Leer2(binario, msg) Then Return False
                NLog.MappedDiagnosticsContext.Set("archivo", String.Empty)
            Next
            listaArchivos.RemoveRange(0, cantidad)
            For Each eDB As DatosEmpresa In listaEmpresas
                NLog.MappedDiagnosticsContext.Set("empresa", eDB.Empresa)
                ' Me is passed so the company can report progress. On failure the company's error
                ' replaces msg and Exit While ends the companies and batches still to run.
                If Not eDB.Importar2(pathPendientes, pathImportados, reimportaBinarios, Me) Then
                    msg = eDB.MessageError
                    Exit While
                End If
                ' Added after each successful pass, so the total grows batch by batch.
                cantidadImportados += eDB.CantidadImportados
                NLog.MappedDiagnosticsContext.Set("empresa", 0)
            Next
        End While

        ConfigurarFin()

        Log.Debug("Finalizando importar archivos")
        SetAccion("Finalizando importar archivos")

        Return True
    End Function

    ''' <summary>
    ''' Parses the whole file with UnificadoFileConverter before any check. It then validates
    ''' interno, company, existence, distances, amounts and tickets in that order. Every outcome
    ''' returns True; rejected files go to RECHAZADOS and already imported ones to IMPORTADOS.
    ''' </summary>
    Private Function Leer(binario As String, ByRef msg As String) As Boolean
        msg = String.Empty
        Dim nombre As String = Path.GetFileName(binario)
        Log.Trace("Leyendo binario {0}", nombre)
        SetAccion(String.Format("Leyendo binario {0}", nombre))
        Try

            Dim convertidor As New SubeConvertBin.UnificadoFileConverter()
            Log.Trace("    Parseando archivo")

            Dim DatosArchivo As SubeConvertBin.FileDataView = convertidor.ReadFile(binario, salteaImportesInvalidos, valorImporteInvalido, False)


            If DatosArchivo Is Nothing Then
                Log.Error("No se importa el binario {0} - {1}", nombre, convertidor.MessageError)
                msg = String.Format("No se importa el binario {0} - {1}", nombre, convertidor.MessageError)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Dim ok As Boolean = True

            Log.Trace("    Validando interno")
            'Validar Interno
            If DatosArchivo.Interno <> 0 Then
                Dim internoTexto As String = CType(DatosArchivo.Interno, String)
                Dim internoNumero As Integer = 0
                If Not Integer.TryParse(internoTexto, internoNumero) Then ok = False
            Else
                ok = False
            End If

            ' A zero interno is accepted only when SUBE_COCHE_CERO_VTA is S.
            If DatosArchivo.Interno = 0 Then
                If importaArchivosConCocheCero = True Then
                    ok = True
                End If
            End If

            If Not ok Then
                Log.Error("No se importa el binario {0} por interno inválido", DatosArchivo.Archivo)
                msg = String.Format("No se importa el binario {0} por interno inválido", DatosArchivo.Archivo)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Log.Trace("    Validando empresa")
            'Validar Empresa
            Dim empresa As DatosEmpresa = listaEmpresas.FirstOrDefault(Function(x) x.TieneCodigo(DatosArchivo.Empresa))
            If IsNothing(empresa) Then
                Log.Error("No se importa el binario {0} por empresa inválida", DatosArchivo.Archivo)
                msg = String.Format("No se importa el binario {0} por empresa inválida", DatosArchivo.Archivo)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Log.Trace("    Validando existencia")
            'Validar Existencia
            If Not reimportaBinarios Then
                ' Looks the file name up through the company's oNeg and moves duplicates to
                ' IMPORTADOS rather than RECHAZADOS.
                If empresa.oNeg.Traer(nombre, Nothing).Rows.Count > 0 Then
                    Log.Warn("No se importa el binario {0} por estar importado", nombre)
                    msg = String.Format("No se importa el binario {0} por estar importado", nombre)
                    MoverArchivo(binario, pathImportados)
                    Return True
                End If
            End If

            Log.Trace("    Validando distancias")
            'Validar distancias negativas
            If DatosArchivo.tieneDistanciasInvalidas Then
                Log.Error("No se importa el binario {0} por kilómetros negativos", nombre)
                msg = String.Format("No se importa el binario {0} por kilómetros negativos", nombre)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Log.Trace("    Validando importes")
            'Validar Importes
            If Not importaImportesInvalidos AndAlso DatosArchivo.tieneImportesInvalidos Then
                Log.Error("No se importa el binario {0} por tener al menos un importe inválido", nombre)
                msg = String.Format("No se importa el binario {0} por tener al menos un importe inválido", nombre)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Log.Trace("    Validando boletos")
            If DatosArchivo.TableFileData.Rows.Count = 0 AndAlso Not importaArchivoSinDetalle Then
                Log.Error("No se importa el binario {0} por no tener boletos", nombre)
                msg = String.Format("No se importa el binario {0} por no tener boletos", nombre)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            empresa.AgregarArchivo(DatosArchivo)

            Return True

        Catch ex As Exception
            Log.Error(ex, "Error al leer el archivo {0}", nombre)
            msg = String.Format("Error al leer el archivo {0}{1}{2}{1}{3}", nombre, Environment.NewLine, ex.Message, ex.StackTrace)
            MoverArchivo(binario, pathRechazados)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Reads only the header first, so the company can be matched before the full parse. Every
    ''' outcome, exceptions included, returns True, so one bad file never stops the batch. A
    ''' rejected file is moved and its reason left in msg, and an accepted file is handed to its
    ''' company.
    ''' </summary>
    Private Function Leer2(binario As String, ByRef msg As String) As Boolean
        msg = String.Empty
        Dim nombre As String = Path.GetFileName(binario)
        Log.Trace("Leyendo binario {0}", nombre)
        SetAccion(String.Format("Leyendo binario {0}", nombre))
        ' The counter lives only in the label: its text is read back, parsed and increased. This
        ' depends on LeerArchivos having set it to 0 before the first file.
        SetActual(Integer.Parse(GetActual()) + 1)
        Try
            Dim lector As New SubeConvertBin.LectorBinario(salteaImportesInvalidos, valorImporteInvalido, False)

            Log.Trace("    Parseando archivo")
            If Not lector.LeerCabecera(binario) Then
                Log.Error("No se importa el binario {0} - {1}", nombre, lector.MessageError)
                msg = String.Format("No se importa el binario {0} - {1}", nombre, lector.MessageError)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Log.Trace("    Validando empresa")
            'Validar Empresa
            Dim empresa As DatosEmpresa = listaEmpresas.FirstOrDefault(Function(x) x.TieneCodigo(lector.Archivo.IdEmpresa))
            If IsNothing(empresa) Then
                Log.Error("No se importa el binario {0} por empresa inválida", lector.Archivo.Archivo)
                msg = String.Format("No se importa el binario {0} por empresa inválida", lector.Archivo.Archivo)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            ' The file's owner is recorded as the matched company; this differs from IdEmpresa
            ' when the file carries an extra code.
            lector.Archivo.Empresa = empresa.Empresa
            ' The full read happens only after a company has been found, so files of unknown
            ' companies are never fully parsed.
            If Not lector.LeerArchivo(binario) Then
                Log.Error("No se importa el binario {0} - {1}", nombre, lector.MessageError)
                msg = String.Format("No se importa el binario {0} - {1}", nombre, lector.MessageError)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Dim ok As Boolean = True

            Log.Trace("    Validando interno")
            'Validar Interno
            If lector.Archivo.Interno <> 0 Then
                Dim internoTexto As String = CType(lector.Archivo.Interno, String)
                Dim internoNumero As Integer = 0
                If Not Integer.TryParse(internoTexto, internoNumero) Then ok = False
            Else
                ok = False
            End If

            ' Example: interno 0 with SUBE_COCHE_CERO_VTA = S ends with ok True; with any other
            ' value the file goes to RECHAZADOS.
            If lector.Archivo.Interno = 0 Then
                If importaArchivosConCocheCero = True Then
                    ok = True
                End If
            End If

            If Not ok Then
                Log.Error("No se importa el binario {0} por interno inválido", lector.Archivo.Archivo)
                msg = String.Format("No se importa el binario {0} por interno inválido", lector.Archivo.Archivo)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Log.Trace("    Validando existencia")
            'Validar Existencia
            If Not reimportaBinarios Then
                If empresa.LogicaVentas.Ventas_Select(nombre, Nothing).Rows.Count > 0 Then
                    Log.Warn("No se importa el binario {0} por estar importado", nombre)
                    msg = String.Format("No se importa el binario {0} por estar importado", nombre)
                    MoverArchivo(binario, pathImportados)
                    Return True
                End If
            End If

            Log.Trace("    Validando distancias")
            'Validar distancias negativas
            If lector.Archivo.TieneDistanciasInvalidas Then
                Log.Error("No se importa el binario {0} por kilómetros negativos", nombre)
                msg = String.Format("No se importa el binario {0} por kilómetros negativos", nombre)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Log.Trace("    Validando importes")
            'Validar Importes
            If Not importaImportesInvalidos AndAlso lector.Archivo.TieneImportesInvalidos Then
                Log.Error("No se importa el binario {0} por tener al menos un importe inválido", nombre)
                msg = String.Format("No se importa el binario {0} por tener al menos un importe inválido", nombre)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            Log.Trace("    Validando boletos")
            ' A file with no detail rows is rejected only when SUBE_DETALLE_CERO_VTA is N.
            If lector.Archivo.TablaVentasDetalle.Rows.Count = 0 AndAlso Not importaArchivoSinDetalle Then
                Log.Error("No se importa el binario {0} por no tener boletos", nombre)
                msg = String.Format("No se importa el binario {0} por no tener boletos", nombre)
                MoverArchivo(binario, pathRechazados)
                Return True
            End If

            ' The file stays in PENDIENTES and in the company's list until the company's next
            ' Importar2 pass after this batch.
            empresa.AgregarArchivo(lector.Archivo)

            Return True

        Catch ex As Exception
            Log.Error(ex, "Error al leer el archivo {0}", nombre)
            ' The message carries the stack trace, and the file still goes to RECHAZADOS so that
            ' it is not retried on the next run.
            msg = String.Format("Error al leer el archivo {0}{1}{2}{1}{3}", nombre, Environment.NewLine, ex.Message, ex.StackTrace)
            MoverArchivo(binario, pathRechazados)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Checks three marker files in a fixed order and stops at the first one found. True means
    ''' another process is using the folder; CTRLCopiando.txt and CTRLDescargando.txt give the same
    ''' message.
    ''' </summary>
    Private Function RevisarArchivoControl(carpeta As String, ByRef msg As String) As Boolean
        Log.Debug("Revisando archivo de control de copiado")
        SetAccion("Revisando archivo de control de copiado")
        If File.Exists(Path.Combine(carpeta, "CTRLCopiando.txt")) Then
            msg = "No se importan archivos nuevos porque actualmente se están descargando archivos"
            Return True
        Else
            Log.Trace("No se encontró archvivo de control de copiado")
            Log.Debug("Revisando archivo de control de descarga")
            SetAccion("Revisando archivo de control de descarga")
            If File.Exists(Path.Combine(carpeta, "CTRLDescargando.txt")) Then
                msg = "No se importan archivos nuevos porque actualmente se están descargando archivos"
                Return True
            Else
                Log.Trace("No se encontró archvivo de control de descarga")
                Log.Debug("Revisando archivo de control de importación")
                SetAccion("Revisando archivo de control de importación")
                If File.Exists(Path.Combine(carpeta, "CTRLProcesando.txt")) Then
                    msg = "No se importan archivos nuevos porque el importador ya está en ejecución"
                    Return True
                Else
                    Log.Trace("No se encontró archvivo de control de importación")
                End If
            End If
        End If
        Return False
    End Function

    Private Function CrearArchivoControlImportacion(carpeta As String, ByRef msg As String) As Boolean
        Log.Debug("Creando archivo de control de importación")
        SetAccion("Creando archivo de control de importación")
        Try
            ' Close releases the handle at once so the later File.Delete in Finalizar can remove
            ' the file.
            File.Create(Path.Combine(carpeta, "CTRLProcesando.txt")).Close()
        Catch ex As Exception
            msg = String.Format("Error creando archivo de control de importación - {0}", ex.Message)
            Return False
        End Try
        Log.Trace("Creado archivo de control de importación")
        SetAccion("Creado archivo de control de importación")
        Return True
    End Function

    Private Function BorrarArchivoControlImportacion(carpeta As String, ByRef msg As String) As Boolean
        Log.Debug("Borrando Archivo de Control de Importación")
        SetAccion("Borrando Archivo de Control de Importación")
        Try
            ' File.Delete does not throw for a missing file, so on a folder without a marker this
            ' call succeeds.
            File.Delete(Path.Combine(carpeta, "CTRLProcesando.txt"))
        Catch ex As Exception
            msg = String.Format("Borrando Archivo de Control de Importación - {0}", ex.Message)
            Return False
        End Try
        Log.Trace("Borrado Archivo de Control de Importación")
        SetAccion("Borrado Archivo de Control de Importación")
        Return True
    End Function

    ''' <summary>
    ''' Extracts every archive in PENDIENTES into PENDIENTES and moves each archive to the ZIP
    ''' folder only after its own extraction succeeds. ZIP and GZ failures are logged, and the
    ''' archive is left in place. A RAR that fails to unpack ends the whole pass and returns False,
    ''' leaving later archives untouched.
    ''' </summary>
    Private Function DescomprimirArchivos(pendientes As String, destino As String) As Boolean
        Log.Debug("Inicio descomprimir archivos")
        SetAccion("Inicio descomprimir archivos")
        Dim comprimidos() As String = {}
        Try
            Log.Trace("Obteniendo lista de archivos a descomprimir")
            ' All four patterns are gathered into one array, so archives are handled grouped by
            ' pattern: all .zip files first, then .unziped, .rar and .gz.
            comprimidos = {"*.zip", "*.unziped", "*.rar", "*.gz"}.SelectMany(Function(f) Directory.GetFiles(pendientes, f)).ToArray
        Catch ex As Exception
            Log.Error(ex, "Error al intentar obtener la lista de archivos comprimidos de {0}", pendientes)
            Return False
        End Try

        For Each comf In comprimidos

            ' Files ending in .unziped are opened as ZIP archives; the extension test uses the
            ' lower-cased name, so case does not matter.
            If comf.ToLower.EndsWith(".zip") OrElse comf.ToLower.EndsWith(".unziped") Then
                Log.Debug("Descomprimiendo Archivo ZIP - {0}", Path.GetFileName(comf))
                SetAccion(String.Format("Descomprimiendo Archivo ZIP - {0}", Path.GetFileName(comf)))
                Try
                    ExtraerZip(comf, pendientes)
                    MoverArchivo(comf, destino)
                Catch ex As Exception
                    Log.Error(ex, "Error al descomprimir archivo {0}", comf)
                End Try
            End If

            If comf.ToLower.EndsWith(".rar") Then
                Log.Debug("Descomprimiendo Archivo RAR - {0}", Path.GetFileName(comf))
                SetAccion(String.Format("Descomprimiendo Archivo RAR - {0}", Path.GetFileName(comf)))
                Try
                    Dim rar As New RARNET.Decompressor(comf)
                    Try
                        If Not rar.UnPackAll(pendientes) Then
                            Log.Error("Ocurrió un error al intentar descomprimir el archivo {0}", comf)
                            Return False
                        End If
                    Catch ex As Exception
                        Log.Error(ex, "Ocurrió un error al intentar descomprimir el archivo {0}", comf)
                        Return False
                    End Try
                    MoverArchivo(comf, destino)
                Catch ex As Exception
                    Log.Error(ex, "Error al descomprimir archivo {0} - {1}", comf)
                End Try
            End If

            If comf.ToLower.EndsWith(".gz") Then
                Log.Debug("Descomprimiendo Archivo GZ - {0}", Path.GetFileName(comf))
                SetAccion(String.Format("Descomprimiendo Archivo GZ - {0}", Path.GetFileName(comf)))
                Try
                    Using gzinput As New ICSharpCode.SharpZipLib.GZip.GZipInputStream(File.OpenRead(comf))
                        ' The output name drops only the last extension, so a file named
                        ' ventas.bin.gz becomes ventas.bin in PENDIENTES.
                        Using outfile As FileStream = File.Create(Path.Combine(pendientes, Path.GetFileNameWithoutExtension(comf)))
                            ICSharpCode.SharpZipLib.Core.StreamUtils.Copy(gzinput, outfile, New Byte(4095) {})
                        End Using
                    End Using
                    MoverArchivo(comf, destino)
                Catch ex As Exception
                    Log.Error(ex, "Error al descomprimir archivo {0}", comf)
                End Try
            End If
        Next
        Log.Debug("Fin descomprimir archivos")
        SetAccion("Fin descomprimir archivos")
        Return True
    End Function

    ''' <summary>
    ''' Writes each entry under carpeta. Every target path is resolved and must start with the full
    ''' destination path, so an entry whose name climbs out through .. is skipped with a warning.
    ''' </summary>
    Private Sub ExtraerZip(archivo As String, carpeta As String)
        Dim baseCompleta As String = Path.GetFullPath(carpeta)
        ' The trailing separator keeps the prefix test from accepting a sibling folder. Without
        ' it, a base of C:\v\PENDIENTES would also match C:\v\PENDIENTES2\x.bin.
        If Not baseCompleta.EndsWith(Path.DirectorySeparatorChar.ToString()) Then baseCompleta &= Path.DirectorySeparatorChar
        Dim zf As New ZipFile(archivo)
        Try
            For Each entrada As ZipEntry In zf
                ' Entry names use forward slashes, so they are converted before combining.
                ' GetFullPath then resolves any .. parts before the prefix test.
                Dim destinoEntrada As String = Path.GetFullPath(Path.Combine(baseCompleta, entrada.Name.Replace("/"c, Path.DirectorySeparatorChar)))
                If Not destinoEntrada.StartsWith(baseCompleta, StringComparison.OrdinalIgnoreCase) Then
                    Log.Warn("Se omite la entrada {0} del archivo {1} por estar fuera de la carpeta de destino", entrada.Name, archivo)
                    Continue For
                End If
                ' Folders extracted here are emptied into PENDIENTES later by
                ' MoverArchivosEnCarpeta.
                If entrada.IsDirectory Then
                    Directory.CreateDirectory(destinoEntrada)
                    Continue For
                End If
                ' Entries that are neither folders nor regular files are skipped.
                If Not entrada.IsFile Then Continue For
                Directory.CreateDirectory(Path.GetDirectoryName(destinoEntrada))
                Using entradaStream As Stream = zf.GetInputStream(entrada)
                    Using salida As FileStream = File.Create(destinoEntrada)
                        ICSharpCode.SharpZipLib.Core.StreamUtils.Copy(entradaStream, salida, New Byte(4095) {})
                    End Using
                End Using
            Next
        Finally
            ' Closing in Finally releases the archive even when an entry fails, so it can still be
            ' moved or retried.
            zf.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Flattens PENDIENTES one level down. Every file at any depth under each direct subfolder is
    ''' moved into pathBase, and then the subfolder is deleted recursively. A listing error leaves
    ''' an empty array, so that folder is only deleted.
    ''' </summary>
    Private Function MoverArchivosEnCarpeta(pathBase As String) As Boolean
        Log.Debug("Iniciando mover archivos en carpeta")
        SetAccion("Iniciando mover archivos en carpeta")
        Dim carpetas() As String = {}
        Try
            carpetas = Directory.GetDirectories(pathBase, "*")
        Catch ex As Exception
            Log.Error(ex, "Error buscando carpetas interiores a {0}", pathBase)
            Return False
        End Try
        For Each carpeta In carpetas
            Log.Debug("Revisando subdirectorios de {0} en busca de archivos para mover", carpeta)
            Dim archivos() As String = {}
            Try
                archivos = Directory.GetFiles(carpeta, "*.*", SearchOption.AllDirectories)
            Catch ex As Exception
                Log.Error(ex, "Error buscando archivos en carpetas interiores a {0}", carpeta)
            End Try
            For Each archivo In archivos
                MoverArchivo(archivo, pathBase)
            Next
            Try
                Directory.Delete(carpeta, True)
            Catch ex As Exception
                Log.Error(ex, "Error borrando directorio {0}", carpeta)
            End Try
        Next
        Log.Debug("Finalizando mover archivos en carpeta")
        SetAccion("Finalizando mover archivos en carpeta")
        Return True
    End Function

    Private Function ParseFecha(fechaHora As String) As DateTime
        ' Expects exactly 14 digits laid out as year, month, day, hour, minute and second in
        ' invariant culture; any other shape throws FormatException.
        Return DateTime.ParseExact(fechaHora, "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A failed write is only logged; the import goes on either way.
    ''' </summary>
    Private Sub ConfigurarInicio()
        Log.Trace("Levantando bandera de importación")
        If Not oPam.Llevar("SUBE_STATUS_IMPORTACION_VTA", "S") Then
            Log.Error("No se pudo grabar el inicio en la base de datos - {0}", oPam.MessageError)
        End If
    End Sub

    Private Sub ConfigurarFin()
        Log.Trace("Bajando bandera de importación")
        If Not oPam.Llevar("SUBE_STATUS_IMPORTACION_VTA", "N") Then
            Log.Error("No se pudo grabar el fin en la base de datos - {0}", oPam.MessageError)
        End If
    End Sub

#Region "UI Thread Safe"

    ''' <summary>
    ''' Each setter re-invokes itself on the UI thread when called from a worker. Invoke is
    ''' synchronous, so the worker waits until the label is updated. The Visible setters invoke on
    ''' the form: under Mono a hidden label has no handle, so its own InvokeRequired is False.
    ''' </summary>
    Private Sub SetDir(s As String)
        If lblDir.InvokeRequired Then
            lblDir.Invoke(New Action(Of String)(AddressOf SetDir), s)
        Else
            lblDir.Text = s
        End If
    End Sub

    Private Sub SetHoraInicio(s As String)
        If lblHoraInicio.InvokeRequired Then
            lblHoraInicio.Invoke(New Action(Of String)(AddressOf SetHoraInicio), s)
        Else
            lblHoraInicio.Text = s
        End If
    End Sub

    Private Sub SetHoraFin(s As String)
        If lblHoraFin.InvokeRequired Then
            lblHoraFin.Invoke(New Action(Of String)(AddressOf SetHoraFin), s)
        Else
            lblHoraFin.Text = s
        End If
    End Sub

    Private Sub SetHoraFinVisible(b As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SetHoraFinVisible), b)
        Else
            lblHoraFin.Visible = b
        End If
    End Sub

    Private Sub SetTitFinVisible(b As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SetTitFinVisible), b)
        Else
            lblTitFin.Visible = b
        End If
    End Sub

    Private Sub SetArchivos(s As String)
        If lblArchivos.InvokeRequired Then
            lblArchivos.Invoke(New Action(Of String)(AddressOf SetArchivos), s)
        Else
            lblArchivos.Text = s
        End If
    End Sub

    Private Sub SetArchivosVisible(b As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SetArchivosVisible), b)
        Else
            lblArchivos.Visible = b
        End If
    End Sub

    Private Sub SetTitArchivosVisible(b As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SetTitArchivosVisible), b)
        Else
            lblTitArchivos.Visible = b
        End If
    End Sub

    Private Sub SetActual(s As String)
        If lblActual.InvokeRequired Then
            lblActual.Invoke(New Action(Of String)(AddressOf SetActual), s)
        Else
            lblActual.Text = s
        End If
    End Sub

    Private Function GetActual() As String
        If lblActual.InvokeRequired Then
            ' Invoke returns Object, which is converted to String here; the caller parses it as an
            ' Integer.
            Return lblActual.Invoke(New Func(Of String)(AddressOf GetActual))
        Else
            Return lblActual.Text
        End If
    End Function

    Private Sub SetActualVisible(b As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SetActualVisible), b)
        Else
            lblActual.Visible = b
        End If
    End Sub

    Private Sub SetTitActualVisible(b As Boolean)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of Boolean)(AddressOf SetTitActualVisible), b)
        Else
            lblTitActual.Visible = b
        End If
    End Sub

    Public Sub SetAccion(s As String)
        If lblAccion.InvokeRequired Then
            lblAccion.Invoke(New Action(Of String)(AddressOf SetAccion), s)
        Else
            lblAccion.Text = s
        End If
    End Sub

    Private Sub StartProgress()
        If ProgressBar.InvokeRequired Then
            ProgressBar.Invoke(New Action(AddressOf StartProgress))
        Else
            ' Marquee mode shows activity without a known total; Leer2 reports progress through
            ' the file counter.
            ProgressBar.Style = ProgressBarStyle.Marquee
            ProgressBar.MarqueeAnimationSpeed = 10
        End If
    End Sub

    Private Sub FinishProgress()
        If ProgressBar.InvokeRequired Then
            ProgressBar.Invoke(New Action(AddressOf FinishProgress))
        Else
            ' The animation stops before the value is set to 100, and the style switches to
            ' Continuous so the bar shows as full.
            ProgressBar.MarqueeAnimationSpeed = 0
            ProgressBar.Value = 100
            ProgressBar.Style = ProgressBarStyle.Continuous
        End If
    End Sub

    Private Sub ShowMessagebox(msg As String, Optional title As String = "", Optional btn As MessageBoxButtons = MessageBoxButtons.OK, Optional ico As MessageBoxIcon = MessageBoxIcon.Information)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String, String, MessageBoxButtons, MessageBoxIcon)(AddressOf ShowMessagebox), msg, title, btn, ico)
        Else
            ' Mostrar is checked again here, so hidden runs never block on a dialog.
            If Mostrar Then MessageBox.Show(Me, msg, title, btn, ico)
        End If
    End Sub

    Private Sub Salir()
        If Me.InvokeRequired Then
            Me.Invoke(New Action(AddressOf Salir))
        Else
            ' tUi calls this last, so closing the form ends the application's view once the worker
            ' and Finalizar are done.
            Me.Close()
        End If
    End Sub

    Private Sub SiempreVisible(b As Object)
        If Me.InvokeRequired Then
            ' b arrives as Object, and the Action(Of Boolean) delegate converts it when
            ' re-invoking on the UI thread.
            Me.Invoke(New Action(Of Boolean)(AddressOf SiempreVisible), b)
        Else
            Me.TopMost = b
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Points the NLog target named logDB at oEmp's connection string, so database logging follows
    ''' the server chosen for this run. It expects a DatabaseTarget with that name in the
    ''' configuration, and it must run after oEmp has connected.
    ''' </summary>
    Protected Sub ConfigurarBaseLog()
        DirectCast(LogManager.Configuration.FindTargetByName("logDB"), NLog.Targets.DatabaseTarget).ConnectionString = oEmp.Conexion.ConnectionString
    End Sub

End Class
