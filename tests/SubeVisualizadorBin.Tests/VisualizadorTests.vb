Imports SubeVisualizadorBin

''' <summary>
''' Drives the viewer's forms in-process (run under xvfb-run). A WinForms timer answers each modal
''' window (dialogs and MessageBoxes) so nothing blocks.
''' </summary>
Public Class VisualizadorTests

    ''' <summary>frmPrincipal with its drag events and the open picture reachable.</summary>
    Private Class Principal
        Inherits frmPrincipal

        ''' <summary>
        ''' Only runs the drop handler when DragEnter set the effect to Copy, so a path the form
        ''' refuses in DragEnter never reaches OnDragDrop.
        ''' </summary>
        Sub Soltar(ruta As String)
            Dim e As New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {ruta}), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            OnDragEnter(e)
            If e.Effect = DragDropEffects.Copy Then OnDragDrop(e)
        End Sub

        Sub ClickImagenAbrir()
            ' Find with True searches nested containers too; (0) takes the first match and throws
            ' if no control has that name.
            InvokeOnClick(Controls.Find("picAbrir", True)(0), EventArgs.Empty)
        End Sub

        Function Nodos() As TreeNodeCollection
            Return CType(Controls.Find("treeBinario", True)(0), TreeView).Nodes
        End Function

        Sub Pulsar(boton As String)
            CType(Controls.Find(boton, True)(0), Button).PerformClick()
        End Sub
    End Class

    ''' <summary>Hands the next modal window to accion, which must close it.</summary>
    Private Shared Sub AlAbrirse(accion As Action(Of Form))
        Dim t As New Timer With {.Interval = 100}, vueltas = 0
        AddHandler t.Tick, Sub()
                               ' Gives up after 10 s so a window that never opened is not answered in a later test.
                               vueltas += 1
                               If vueltas > 100 Then t.Dispose()
                               ' The timer ticks on the UI thread, so it keeps firing while
                               ' ShowDialog or MessageBox holds the test code in its modal loop;
                               ' the first form that is both Modal and Visible is taken as the one
                               ' to answer.
                               Dim modal = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
                               If modal IsNot Nothing Then
                                   ' Disposed before the action runs so a later tick cannot hand
                                   ' the same still-open window to the action a second time.
                                   t.Dispose()
                                   accion(modal)
                               End If
                           End Sub
        ' Callers must arm this before the call that opens the window, because that call does not
        ' return until the window is closed.
        t.Start()
    End Sub

    ''' <summary>Closes the next MessageBox and gives back its caption and text (Mono keeps the text in msgbox_text).</summary>
    Private Shared Function Mensaje() As String()
        ' The lambda fills this array during the tick, so callers call Mensaje before triggering
        ' the box and read the values after the triggering call returns.
        Dim leido(1) As String
        AlAbrirse(Sub(f)
                      leido(0) = f.Text
                      leido(1) = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                      f.Close()
                  End Sub)
        Return leido
    End Function

    ''' <summary>Types the path into Mono's OpenFileDialog and presses Open.</summary>
    Private Shared Sub ElegirArchivo(ruta As String)
        AlAbrirse(Sub(f)
                      ' The exact type check skips ComboBox subclasses, so the path goes only into
                      ' a plain editable combo.
                      f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = ruta
                      f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                  End Sub)
    End Sub

    Private Shared Function Abierto() As Principal
        Dim f As New Principal
        f.Show()
        ' Each test that uses this starts with the sample already loaded, which later asserts
        ' expect as 10 top-level nodes.
        f.Soltar(BinFile.EscribirEjemplo())
        Return f
    End Function

    Private Shared Function Resaltados(f As Principal) As Integer()
        ' Returns the indexes of top-level nodes painted GreenYellow, the colour the highlight
        ' tests look for.
        Return Enumerable.Range(0, f.Nodos.Count).Where(Function(i) f.Nodos(i).BackColor = Color.GreenYellow).ToArray()
    End Function

    <Fact>
    Sub LineaDeComandos_AbreElBinario()
        ' Started as its users start it; an empty .bin makes the reader's "Error!" box appear.
        Dim vacio = BinFile.Escribir(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "vacio.bin"))
        ' Both paths are quoted so spaces survive, and UseShellExecute False starts mono directly.
        Dim programa = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SubeVisualizadorBin.exe")}"" ""{vacio}""") With {.UseShellExecute = False})
        Try
            Dim visto = False
            ' Polls up to 60 times at 500 ms, about 30 s, listing X windows and looking for one
            ' titled "Error!".
            For i = 1 To 60
                Threading.Thread.Sleep(500)
                Dim xwininfo = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                visto = xwininfo.StandardOutput.ReadToEnd().Contains("""Error!""")
                If visto Then Exit For
            Next
            Assert.True(visto)
        Finally
            ' Kills the viewer if it is still running so its window does not outlive the test.
            If Not programa.HasExited Then programa.Kill()
        End Try
    End Sub

    <Fact>
    Sub AbrirMenuEImagen_MuestranUnNodoPorRegistro()
        Dim f As New Principal
        f.Show()
        ElegirArchivo(BinFile.EscribirEjemplo())
        f.AbrirToolStripMenuItem.PerformClick()
        Assert.Equal(BinFile.NombreEjemplo, f.txtBinario.Text)
        Assert.Equal(10, f.Nodos.Count)
        Assert.StartsWith("REGISTRO 100 (", f.Nodos(0).Text)
        Assert.Equal("22", f.Nodos(4).Name)
        Assert.Contains(f.Nodos(4).Nodes.Cast(Of TreeNode), Function(n) n.Text = "DTSN: 4")

        ' Clearing first means the count of 10 after the picture click proves the second open
        ' refilled the tree.
        f.Nodos.Clear()
        ElegirArchivo(BinFile.EscribirEjemplo())
        f.ClickImagenAbrir()
        Assert.Equal(10, f.Nodos.Count)
        f.Close()
    End Sub

    <Fact>
    Sub Arrastrar_AbreElBin_YAvisaSiNoLoEs()
        Dim f = Abierto()
        Assert.Equal(10, f.Nodos.Count)
        ' Armed before the drop; the non-.bin path must raise the box while the loaded tree stays
        ' as it was.
        Dim aviso = Mensaje()
        f.Soltar(Path.Combine(Path.GetTempPath(), "otro.txt"))
        Assert.Equal("El elemento ingresado no es compatible con la aplicación", aviso(1))
        f.Close()
    End Sub

    <Fact>
    Sub BinarioRechazado_MuestraElErrorDelLector()
        Dim f As New Principal
        f.Show()
        Dim err = Mensaje()
        f.Soltar(BinFile.Escribir(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "vacio.bin")))
        Assert.Equal({"Error!", "El binario está vacío"}, err)
        f.Close()
    End Sub

    <Fact>
    Sub Detalles_MuestraLasCantidadesPorTipo()
        Dim f = Abierto()
        Dim cantidades As String() = Nothing
        AlAbrirse(Sub(d)
                      cantidades = {"100", "203", "22", "175", "220", "99", "10"}.Select(Function(n) d.Controls.Find("txtCantidad" & n, True)(0).Text).ToArray()
                      d.Close()
                  End Sub)
        f.Pulsar("btnDetalles")
        ' The per-type counts 1+1+2+1+4+1+0 add up to 10, the same as the number of nodes in the
        ' tree.
        Assert.Equal({"1", "1", "2", "1", "4", "1", "0"}, cantidades)
        f.Close()
    End Sub

    <Fact>
    Sub LineasYRamales_ListanLosCambios()
        Dim f = Abierto()
        Dim listas As New List(Of String)
        For Each boton In {"btnLineas", "btnRamales"}
            AlAbrirse(Sub(d)
                          ' Records each dialog's caption plus its list items joined by commas,
                          ' one entry per button.
                          listas.Add(d.Text & ": " & String.Join(",", CType(d, frmCodigos).listItems.Items.Cast(Of Object)))
                          d.Close()
                      End Sub)
            f.Pulsar(boton)
        Next
        Assert.Equal({"Líneas: 5", "Ramales: 51"}, listas)
        f.Close()
    End Sub

    <Theory>
    <InlineData("4", New Integer() {4})>
    <InlineData("abc", New Integer() {})>
    Sub BuscarDTSN_ResaltaElRegistroSoloConUnNumero(texto As String, esperados As Integer())
        Dim f = Abierto()
        AlAbrirse(Sub(d)
                      CType(d, frmBusqueda).txtDTSN.Text = texto
                      CType(d, frmBusqueda).btnAceptar.PerformClick()
                  End Sub)
        ' The search dialog was answered before this click; non-numeric text like "abc" must leave
        ' no node highlighted.
        f.BuscarDTSNToolStripMenuItem.PerformClick()
        Assert.Equal(esperados, Resaltados(f))
        f.Close()
    End Sub

    <Fact>
    Sub Resaltar_MarcaTodosLosRegistrosDelTipo()
        Dim f = Abierto()
        f.ToolStripMenuItem18.PerformClick()
        ' Four nodes are marked, the same number Detalles reports for type 220.
        Assert.Equal({2, 3, 7, 8}, Resaltados(f))
        f.Close()
    End Sub

    <Fact>
    Sub SalirYCerrar_CierranElPrograma()
        Dim f As New Principal
        f.Show()
        f.btnSalir.PerformClick()
        ' Closing a form shown with Show disposes it, so IsDisposed shows the button closed the
        ' window.
        Assert.True(f.IsDisposed)
        f = New Principal
        f.Show()
        f.CerrarToolStripMenuItem.PerformClick()
        Assert.True(f.IsDisposed)
    End Sub

End Class
