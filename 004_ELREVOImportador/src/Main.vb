' Reads the command-line switches one by one, stores their effect in GlobalVars or the NLog
' threshold, then initializes the app and runs the main form. Help and unknown switches end the
' process before initialization. Their text goes to a message box only when -m came earlier on the
' line. Otherwise it goes to the parent's console, or to a new console when attaching fails.
Imports System.IO
Imports System.Reflection

Module Main

    Private Log As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()

    ''' <summary>
    ''' A Windows Forms process starts without a console. AttachConsole(-1) borrows the console of
    ''' the parent process, and AllocConsole creates a fresh one when there is no parent console to
    ''' attach to.
    ''' </summary>
    <Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Function AllocConsole() As Boolean
    End Function

    <Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Private Function AttachConsole(pid As Integer) As Boolean
    End Function

    <STAThread>
    Public Sub ProcessArgumentsAndRun()


        ' Index 0 holds the executable path, so the loop starts at 1.
        Dim Parametros() As String = Environment.GetCommandLineArgs()

        For i As Integer = 1 To Parametros.Count - 1

            ' Slashes become dashes and case is ignored, so "/M", "-m" and "-MOSTRAR" all select
            ' the same switch.
            Select Case Parametros(i).Replace("/", "-").ToLower
                Case "-m", "-mostrar"
                    GlobalVars.Mostrar = True
                Case "-h", "-help", "-?"
                    ' Order matters here: "-m -h" shows a message box, while "-h -m" prints to the
                    ' console, because -h exits before -m is read.
                    If GlobalVars.Mostrar Then
                        MessageBox.Show(
                            String.Format("Uso de la aplicación: ELREVO.Importador.exe [opciones] {0}" & _
                                        "-m,  -mostrar    Inicia la aplicación en modo gráfico{0}" & _
                                        "-d,  -debug      Inicia la aplicación en modo debug para que aumente el detalle del log{0}" & _
                                        "-t,  -trace      Inicia la aplicación en modo trace para que aumente el detalle del log{0}" & _
                                        "-ne, -no-export  No realiza las tareas de bulk (Validate, Export){0}" & _
                                        "-nc, -no-clean   No limpia las tablas TEMP antes de iniciar cada importación{0}" & _
                                        "-top" & vbTab & "x" & vbTab & vbTab & vbTab & "Solo importa los primeros x binarios{0}" & _
                                        "-h, -help        Muestra esta ayuda", Environment.NewLine),
                                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Question)
                    Else
                        If Not AttachConsole(-1) Then
                            AllocConsole()
                        End If

                        Console.WriteLine("Uso de la aplicación: ELREVO.Importador.exe [opciones]")
                        Console.WriteLine("-m,  -mostrar    Inicia la aplicación en modo gráfico")
                        Console.WriteLine("-d,  -debug      Inicia la aplicación en modo debug para que aumente el detalle del log")
                        Console.WriteLine("-t,  -trace      Inicia la aplicación en modo trace para que aumente el detalle del log")
                        Console.WriteLine("-ne, -no-export  No realiza las tareas de bulk (Validate, Export)")
                        Console.WriteLine("-nc, -no-clean   No limpia las tablas TEMP antes de iniciar cada importación")
                        Console.WriteLine("-top" & vbTab & "x" & vbTab & vbTab & vbTab & "Solo importa los primeros x binarios")
                        Console.WriteLine("-h, -help        Muestra esta ayuda")
                    End If

                    Environment.Exit(0)
                Case "-d", "-debug"
                    ' A later log switch overwrites an earlier one, so "-t -d" ends at Debug
                    ' level.
                    ChangeLogLevel(NLog.LogLevel.Debug)
                    Log.Debug("Cambiado a modo de log debug")
                Case "-t", "-trace"
                    ChangeLogLevel(NLog.LogLevel.Trace)
                    Log.Trace("Cambiado a modo de log Trace")
                Case "-ne", "-no-export"
                    GlobalVars.NoExportar = True
                Case "-nc", "-no-clean"
                    GlobalVars.NoLimpiarTemp = True
                Case "-l", "-top", "-limite"
                    ' "-top 10" sets 10 and skips the value; without a whole number the limit
                    ' stays unset and the next word is parsed as an option.
                    If i + 1 < Parametros.Length AndAlso Integer.TryParse(Parametros(i + 1), Nothing) Then
                        GlobalVars.LimiteArchivos = Int32.Parse(Parametros(i + 1))
                        i += 1
                    End If
                ' Follows the same rule as -top: "-b 500" sets TamañoBulk to 500 and skips the
                ' value. A missing or non-numeric value leaves TamañoBulk as Nothing.
                Case "-b", "-bulk"
                    If i + 1 < Parametros.Length AndAlso Integer.TryParse(Parametros(i + 1), Nothing) Then
                        GlobalVars.TamañoBulk = Int32.Parse(Parametros(i + 1))
                        i += 1
                    End If
                Case Else
                    If GlobalVars.Mostrar Then
                        MessageBox.Show("Parametros incorrectos " & String.Join(" ", Parametros), Application.ProductName,
                                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ElseIf AttachConsole(-1) Then
                        Console.WriteLine("Parametros incorrectos")
                    Else
                        ' A freshly allocated console closes when the process ends, so ReadLine
                        ' holds the window open until Enter is pressed.
                        AllocConsole()

                        Console.WriteLine("Parametros incorrectos")

                        Console.ReadLine()
                    End If

                    ' The whole argument line is logged before exiting with code 0, so neither the
                    ' single-instance check nor the culture setup runs.
                    Log.Fatal("Parámetros incorrectos: {0}", String.Join(" ", Parametros))
                    Environment.Exit(0)
            End Select
        Next

        ' Runs only after every switch has been read, so the duplicate-instance message already
        ' knows whether Mostrar is set.
        InicializarApp(ProcName:="ELREVO.Importador", VisualStyles:=True)

        Log.Info("Iniciando importación de binarios. Versión {0}", Assembly.GetExecutingAssembly().GetName().Version)
        ' Reports the file version of SubeConvertBin.dll from the startup folder. The entry is
        ' written only at Debug or Trace level.
        Log.Debug("Version dll {0}", FileVersionInfo.GetVersionInfo(Path.Combine(Application.StartupPath, "SubeConvertBin.dll")).FileVersion)

        ' Application.Run blocks on the message loop until the main form closes, and then the
        ' process ends.
        Application.Run(New frmPrincipal)
    End Sub

End Module
