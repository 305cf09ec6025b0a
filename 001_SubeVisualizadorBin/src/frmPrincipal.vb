' Lets the user open a .bin file from the command line, a drag-and-drop or an Open dialog, and
' shows its records in a tree. LeerBinario reads the file with LectorBinario and adds one root
' node per record, with one child per property. It counts records by TIPO and rebuilds the
' Details, Lines and Branches dialogs that the buttons open. The menu handlers and the DTSN search
' work only on the node texts and names that LeerBinario writes, so changing those formats breaks
' them.
Imports SubeConvertBin
Imports System.Globalization
Imports System.Reflection
Imports System.IO

Public Class frmPrincipal

    ''' <summary>
    ''' Holds the per-type counts of the last file read; LeerBinario replaces it on every load.
    ''' </summary>
    Dim frmDet As frmDetalles
    ''' <summary>
    ''' Both are built from the last file's CambiosLinea and CambiosRamal and replaced on every
    ''' load.
    ''' </summary>
    Dim frmLineas, frmRamales As frmCodigos

    Protected Sub frmPrincipal_Load() Handles MyBase.Load
        ' The culture is set before any file is read, so values shown through ToString use a comma
        ' as the decimal separator and a dot for grouping.
        System.Windows.Forms.Application.CurrentCulture = New CultureInfo("es-AR", True)
        System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberDecimalSeparator = ","
        System.Windows.Forms.Application.CurrentCulture.NumberFormat.NumberGroupSeparator = "."
        Me.lblVersion.Text = "Ver.: " & System.Windows.Forms.Application.ProductVersion

        ' Element 0 is the program path, so a file passed on the command line is element 1; it is
        ' opened only if its name ends in lowercase ".bin" and the file exists.
        Dim arguments() As String = System.Environment.GetCommandLineArgs
        If arguments.Length > 1 AndAlso arguments(1).EndsWith(".bin") Then
            If System.IO.File.Exists(arguments(1)) Then
                LeerBinario(arguments(1))
            End If
        End If
    End Sub

    Protected Sub LeerBinario(binario As String)
        Me.txtBinario.Text = System.IO.Path.GetFileName(binario)
        Me.treeBinario.Nodes.Clear()
        Dim reader As New LectorBinario(False, 792281625142643375935439503.35D, False)

        Dim cant As New Cantidades

        ' A failed read only shows the message; the tree and all three dialogs are still built
        ' from reader.Visualizador and reader.Archivo.
        If Not reader.LeerArchivo(binario) Then
            System.Windows.Forms.MessageBox.Show(reader.MessageError, "Error!",
                                                 MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End If

        For Each traza In reader.Visualizador
            If traza IsNot Nothing Then
                Dim nodo As New System.Windows.Forms.TreeNode(String.Format("REGISTRO {0} ({1})", traza.TIPO, traza.DESCRIPCION))
                ' The node Name is set to the record type so that ToolStripMenuItem_Click can
                ' highlight every record of one type by matching the menu text.
                nodo.Name = traza.TIPO
                ' Each public property except TIPO and DESCRIPCION becomes a child node "Name:
                ' value", with Nothing shown as empty; the DTSN search parses this exact format.
                For Each prop In traza.GetType.GetProperties
                    Select Case prop.Name
                        Case "TIPO", "DESCRIPCION"
                        Case Else
                            Dim value = prop.GetValue(traza)
                            nodo.Nodes.Add(New System.Windows.Forms.TreeNode(prop.Name & ": " & If(value, String.Empty).ToString))
                    End Select
                Next
                Me.treeBinario.Nodes.Add(nodo)
                cant.Sumar(traza.TIPO, 1)
            Else
                ' A missing record still takes a row but gets no children, no Name and no count.
                Me.treeBinario.Nodes.Add("REGISTRO")
            End If
        Next

        ' The three dialogs are rebuilt for every file, and their buttons are enabled only here.
        ' The click handlers therefore never see Nothing. The previous file's dialogs are disposed.
        If Me.frmDet IsNot Nothing Then Me.frmDet.Dispose()
        If Me.frmLineas IsNot Nothing Then Me.frmLineas.Dispose()
        If Me.frmRamales IsNot Nothing Then Me.frmRamales.Dispose()
        Me.frmDet = New frmDetalles(cant)
        Me.btnDetalles.Enabled = True

        Me.frmLineas = New frmCodigos("Líneas", reader.Archivo.CambiosLinea)
        Me.btnLineas.Enabled = True

        Me.frmRamales = New frmCodigos("Ramales", reader.Archivo.CambiosRamal)
        Me.btnRamales.Enabled = True

    End Sub

    Private Sub frmPrincipal_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) _
                                      Handles Me.DragDrop
        ' Only the first dropped file is used, and its extension is compared case-sensitively, so
        ' ".BIN" is rejected.
        Dim sPath As String = CType(e.Data.GetData(System.Windows.Forms.DataFormats.FileDrop), String()).First()
        If System.IO.Path.GetExtension(sPath) = ".bin" Then
            LeerBinario(sPath)
        Else
            System.Windows.Forms.MessageBox.Show("El elemento ingresado no es compatible con la aplicación", "",
                                                 MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub frmPrincipal_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) _
                                       Handles Me.DragEnter
        ' Unless a file drop is present, Effect stays None and DragDrop is never raised.
        If e.Data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Shared Sub TreeView_OnNodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles treeBinario.NodeMouseClick
        ' A click on the plus/minus glyph already expands or collapses the node, so toggling it
        ' here too would undo that click; any other click on a node toggles it.
        If e.Node.TreeView.HitTest(e.Location).Location <> Windows.Forms.TreeViewHitTestLocations.PlusMinus Then
            e.Node.Toggle()
        End If
    End Sub

    Private Sub treeBinario_MouseMove(sender As Object, e As MouseEventArgs) Handles treeBinario.MouseMove
        Dim nodo = treeBinario.GetNodeAt(e.Location)
        If nodo IsNot Nothing Then
            ' Only root nodes, the records, get the hand cursor; property rows keep the default
            ' cursor.
            If nodo.Parent Is Nothing Then
                Me.Cursor = Cursors.Hand
            Else
                Me.Cursor = Cursors.Default
            End If
        Else
            Me.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub treeBinario_MouseLeave(sender As Object, e As EventArgs) Handles treeBinario.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub AbrirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AbrirToolStripMenuItem.Click, picAbrir.Click
        Dim ofdBin As New System.Windows.Forms.OpenFileDialog
        With ofdBin
            .AutoUpgradeEnabled = True
            .DefaultExt = "*.bin"
            .Filter = "Binarios|*.bin"
            .Multiselect = False
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                LeerBinario(.FileName)
            End If
        End With
    End Sub

    Private Sub BuscarDTSNToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BuscarDTSNToolStripMenuItem.Click
        Dim frmFind As New frmBusqueda
        Dim nodoFind As System.Windows.Forms.TreeNode = Nothing
        If frmFind.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim valor = frmFind.DTSN
            If valor IsNot Nothing Then
                ' Every record with a DTSN child is painted green when it matches and reset when
                ' it does not. Records without a DTSN child keep their old colour, and nodoFind
                ' ends as the last match.
                For Each nodo As System.Windows.Forms.TreeNode In Me.treeBinario.Nodes
                    For Each subnode As System.Windows.Forms.TreeNode In nodo.Nodes
                        If subnode.Text.StartsWith("DTSN") Then
                            ' The value is parsed from the text after the first colon: "DTSN: 42"
                            ' gives " 42", and Long.Parse accepts the leading space, giving 42. An
                            ' empty value makes Long.Parse throw.
                            Dim dtsnNodo = Long.Parse(subnode.Text.Substring(subnode.Text.IndexOf(":") + 1))
                            If dtsnNodo = frmFind.DTSN Then
                                nodoFind = nodo
                                nodo.BackColor = Color.GreenYellow
                            Else
                                nodo.BackColor = Color.Transparent
                            End If
                        End If
                    Next
                Next

                If nodoFind IsNot Nothing Then
                    nodoFind.EnsureVisible()
                End If
            End If
        End If
        frmFind.Dispose()
    End Sub

    Private Sub ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click, ToolStripMenuItem3.Click,
        ToolStripMenuItem4.Click, ToolStripMenuItem5.Click, ToolStripMenuItem6.Click, ToolStripMenuItem7.Click, ToolStripMenuItem8.Click,
        ToolStripMenuItem9.Click, ToolStripMenuItem10.Click, ToolStripMenuItem11.Click, ToolStripMenuItem12.Click, ToolStripMenuItem13.Click, ToolStripMenuItem14.Click,
        ToolStripMenuItem15.Click, ToolStripMenuItem16.Click, ToolStripMenuItem17.Click, ToolStripMenuItem18.Click, ToolStripMenuItem19.Click, ToolStripMenuItem20.Click

        Dim menu = CType(sender, ToolStripMenuItem)
        For Each nodo As System.Windows.Forms.TreeNode In Me.treeBinario.Nodes
            ' A record is highlighted only when its TIPO equals the clicked item's text exactly,
            ' and every other record is reset to transparent.
            If nodo.Name = menu.Text Then
                nodo.BackColor = Color.GreenYellow
            Else
                nodo.BackColor = Color.Transparent
            End If
        Next

    End Sub

    Private Sub btnDetalles_Click(sender As Object, e As EventArgs) Handles btnDetalles.Click
        ' ShowDialog does not dispose the form when it closes, so the same dialog can be reopened
        ' until the next file replaces it.
        frmDet.ShowDialog()
    End Sub

    Private Sub btnLineas_Click(sender As Object, e As EventArgs) Handles btnLineas.Click
        frmLineas.ShowDialog()
    End Sub

    Private Sub btnRamales_Click(sender As Object, e As EventArgs) Handles btnRamales.Click
        frmRamales.ShowDialog()
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click, CerrarToolStripMenuItem.Click
        Me.Close()
    End Sub

End Class
