' Prepares the process before the main form opens. If another instance is already running it stops
' at once; otherwise it sets normal priority, installs an Argentine Spanish number format and can
' turn on visual styles. ChangeLogLevel lets command-line switches raise or lower the NLog
' threshold for every logger.
Imports NLog
Imports WINDAZ4

Module Funciones

    Private Log As Logger = LogManager.GetCurrentClassLogger()

    ' FUNCIONES EXTERNAS ============================================================================
    Friend Sub InicializarApp(ByVal ProcName As String, ByVal VisualStyles As Boolean)
        ' When the named process is reported as already open, a box is shown only in Mostrar mode,
        ' the event is logged as fatal and the app quits with exit code 0.
        If Renrovan.ProcesoAbierto(ProcName) Then
            If GlobalVars.Mostrar Then
                MessageBox.Show("El proceso ya se esta ejecutando", "Importador de ventas", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            Log.Fatal("El proceso ya se esta ejecutando")
            Environment.Exit(0)
        End If

        'Prioridad de proceso
        System.Diagnostics.Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.Normal

        'FORMATO DECIMAL PERSONALIZADO PARA LAS APLICACIONES===========================================
        Dim customCulture As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("es-AR", True)
        customCulture.NumberFormat.NumberDecimalSeparator = ","
        customCulture.NumberFormat.NumberGroupSeparator = "."
        ' Numbers are now written and read with a comma before the decimals and dots between
        ' thousands, so 2.5 appears as 2,5.
        Application.CurrentCulture = customCulture

        If VisualStyles Then
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
        End If
    End Sub

    Friend Sub ChangeLogLevel(ByVal level As LogLevel)
        LogManager.GlobalThreshold = level
    End Sub

End Module
