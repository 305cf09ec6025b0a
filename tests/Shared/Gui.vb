Imports System.Reflection
Imports System.Threading

''' <summary>
''' Drives the program's forms in this process (run under xvfb-run). Each test body runs on a new
''' UI thread with a timer that closes every MessageBox, from any thread, keeping its text in
''' Mensajes (Mono keeps it in msgbox_text), and hands each awaited dialog to its steps.
''' </summary>
Module Gui
    Friend ReadOnly Mensajes As New List(Of String)
    Private ReadOnly Pendientes As New List(Of KeyValuePair(Of Type, Action(Of Form)))
    Private ReadOnly Vistos As New HashSet(Of Form)

    Sub EnUI(cuerpo As Action)
        Dim fallo As Exception = Nothing
        Mensajes.Clear() : Pendientes.Clear()
        Dim t As New Thread(Sub()
                                Dim timer As New Windows.Forms.Timer With {.Interval = 50}
                                AddHandler timer.Tick, AddressOf Revisar
                                timer.Start()
                                Try
                                    cuerpo()
                                Catch ex As Exception
                                    fallo = ex
                                Finally
                                    timer.Dispose()
                                    For Each f In Formularios()
                                        f.Dispose()
                                    Next
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("A window stayed open")
        If fallo IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(fallo).Throw()
    End Sub

    ''' <summary>
    ''' Runs pasos on the next shown T, from inside its modal loop, each on a later tick than the one
    ''' before ended and only while T is still shown, so a dialog that closes early skips the rest.
    ''' </summary>
    Sub AlAbrir(Of T As Form)(ParamArray pasos As Action(Of T)())
        Pendientes.Add(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f)
                                                                                pasos(0)(CType(f, T))
                                                                                If pasos.Length > 1 Then AlAbrir(pasos.Skip(1).ToArray)
                                                                            End Sub))
    End Sub

    Private Function Formularios() As Form()
        Do
            Try
                Return Application.OpenForms.Cast(Of Form).ToArray
            Catch ex As InvalidOperationException
                ' Changed by another thread while copying: try again.
            End Try
        Loop
    End Function

    ' Steps run through BeginInvoke: Mono fires no Tick while a Tick handler runs.
    Private Sub Revisar(sender As Object, e As EventArgs)
        For Each f In Formularios()
            If f.GetType.Name = "MessageBoxForm" AndAlso f.IsHandleCreated AndAlso Vistos.Add(f) Then
                SyncLock Mensajes
                    Mensajes.Add(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                End SyncLock
                f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
            End If
            For Each p In Pendientes.ToArray
                If p.Key Is f.GetType AndAlso f.Visible Then
                    Pendientes.Remove(p)
                    Dim formulario = f, pasos = p.Value
                    f.BeginInvoke(New MethodInvoker(Sub() pasos(formulario)))
                End If
            Next
        Next
    End Sub

    Function Esperar(condicion As Func(Of Boolean)) As Boolean
        Dim hasta = Now.AddSeconds(60)
        While Not condicion() AndAlso Now < hasta
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return condicion()
    End Function

    Function Control(Of T As Control)(f As Form, nombre As String) As T
        Return CType(f.Controls.Find(nombre, True)(0), T)
    End Function

    Sub Pulsar(f As Form, boton As String)
        Control(Of Button)(f, boton).PerformClick()
    End Sub

    Sub Teclear(f As Form, caja As String, texto As String)
        Control(Of TextBox)(f, caja).Text = texto
    End Sub
End Module
