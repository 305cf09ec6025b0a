' Windows Forms dialog for adding or editing concentrator entries (name, user, password, address,
' root), which it persists to an encrypted INI file in the application folder. The caller fills
' configConcentradores before the form loads, and the drop-down is built from that list. Picking
' an entry and passing the user/password check opens the detail panel for editing; btnAgregar
' instead prepares a blank entry. The esNuevo flag, set by those two paths, tells GuardarConfig
' whether to create a new INI section or overwrite an existing one.
Imports WINDAZ4
Imports System.IO
Imports Nini.Config
Imports System.Text

Public Class frmConfiguracion

    ''' <summary>
    ''' Must be assigned by the caller before the form is shown, since Load iterates it directly.
    ''' </summary>
    Friend configConcentradores As List(Of frmPrincipal.Concentrador)
    Private concentradorActual As New frmPrincipal.Concentrador
    ''' <summary>
    ''' True after btnAgregar, False after a successful btnEditar; GuardarConfig reads it to pick
    ''' add versus update.
    ''' </summary>
    Private esNuevo As Boolean = False

    Private Sub frmConfiguracion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Each item is a DictionaryEntry whose Key is the Numero and whose Value is the Nombre.
        Me.ddlConcentrador.ValueMember = "Key"
        Me.ddlConcentrador.DisplayMember = "Value"

        Me.ddlConcentrador.Items.Clear()
        For Each con As frmPrincipal.Concentrador In configConcentradores
            Me.ddlConcentrador.Items.Add(New DictionaryEntry(con.Numero, con.Nombre))
        Next

    End Sub

    Private Sub btnCerrar_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ddlConcentrador_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlConcentrador.SelectedIndexChanged

        ' The lookup is by name, so if two entries share a Nombre, Find returns the first one.
        concentradorActual = configConcentradores.Find(Function(x) x.Nombre = ddlConcentrador.SelectedItem.Value)

        Me.txtNombre.Text = concentradorActual.Nombre
        Me.txtNombre.Enabled = False
        Me.txtUsuario.Text = String.Empty
        Me.txtContraseña.Text = String.Empty
        Me.pnlConfigGeneral.Visible = True
        btnAgregar.Enabled = False

        Me.txtUsuario.Focus()

    End Sub

    Private Sub btnEditar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEditar.Click

        ' Editing unlocks only when the typed user and password equal the stored ones for the
        ' selected entry.
        If Me.txtUsuario.Text = concentradorActual.Usuario AndAlso Me.txtContraseña.Text = concentradorActual.Password Then
            ddlConcentrador.Enabled = False
            Me.pnlConfigDetalle.Visible = True

            Me.txtIp.Text = concentradorActual.Direccion
            Me.txtRoot.Text = concentradorActual.Root

            Me.txtNombre.Enabled = True

            Me.AcceptButton = btnConfirmar

            esNuevo = False
        Else
            MessageBox.Show("Datos incorrectos", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' Setting None keeps the dialog open after the click, whatever the outcome.
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub

    Private Sub btnConfirmar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConfirmar.Click
        concentradorActual.Nombre = Me.txtNombre.Text
        concentradorActual.Usuario = Me.txtUsuario.Text
        concentradorActual.Password = Me.txtContraseña.Text
        concentradorActual.Direccion = Me.txtIp.Text
        concentradorActual.Root = Me.txtRoot.Text

        ' The dialog closes with OK only when the save succeeds; on failure it stays open so the
        ' user can retry.
        If GuardarConfig(concentradorActual) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If

    End Sub

    Private Sub btnAgregar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAgregar.Click

        Me.ddlConcentrador.Enabled = False

        Me.pnlConfigGeneral.Visible = True
        Me.pnlConfigDetalle.Visible = True
        Me.btnEditar.Visible = False

        Me.txtNombre.Text = String.Empty
        Me.txtNombre.Enabled = True
        Me.txtUsuario.Text = String.Empty
        Me.txtContraseña.Text = String.Empty
        Me.txtIp.Text = String.Empty
        Me.txtRoot.Text = String.Empty

        esNuevo = True
        concentradorActual = New frmPrincipal.Concentrador
        ' The new entry gets the next sequential number, e.g. with 3 items it becomes 4 and is
        ' saved as section CONCENTRADOR4.
        concentradorActual.Numero = (Me.ddlConcentrador.Items.Count + 1)

        Me.AcceptButton = btnConfirmar

        Me.txtNombre.Focus()

        Me.DialogResult = Windows.Forms.DialogResult.None

    End Sub

    Private Function GuardarConfig(ByVal con As frmPrincipal.Concentrador) As Boolean
        Dim lector As System.IO.StreamReader
        Try
            Dim crypto As New WINDAZ4.EncriptacionLogica

            Dim archTemp As String = Path.Combine(Path.GetTempPath, "renrovan.ini")
            Dim archCrypt As String = Path.Combine(Application.StartupPath, "RENROVAN.dat")
            Dim archTempCrypt As String = Path.Combine(Path.GetTempPath, "renrovan2.ini")

            Dim conf As New IniConfigSource
            conf.CaseSensitive = False : conf.AutoSave = False


            If File.Exists(archCrypt) Then
                ' The decrypt call fills lector with a reader over the decrypted content, which
                ' the INI source then loads.
                crypto.EncryptOrDecryptFile(archCrypt, lector, crypto.CreateKey("<ENCRYPTION_KEY>"), crypto.CreateIV("<ENCRYPTION_KEY>"), EncriptacionLogica.CryptoAction.ActionDecrypt, False)
                conf.Load(lector.BaseStream)
                lector.Close()
            Else
                conf.AddConfig("GENERALES")
            End If
            ' CANTIDAD counts the entries after the save: the current item count plus one when
            ' adding, or unchanged when editing.
            conf.Configs("GENERALES").Set("CANTIDAD", If(esNuevo, Me.ddlConcentrador.Items.Count + 1, Me.ddlConcentrador.Items.Count))
            ' Adding creates a section named from Numero; editing looks up the existing section
            ' with that name.
            Dim seccion As IConfig = If(esNuevo, conf.AddConfig("CONCENTRADOR" & con.Numero), conf.Configs("CONCENTRADOR" & con.Numero))
            With seccion
                .Set("NOMBRE", con.Nombre)
                .Set("USUARIO", con.Usuario)
                .Set("PASSWORD", con.Password)
                .Set("DIRECCION", con.Direccion)
                .Set("ROOT", con.Root)
            End With

            ' Leftover temp files are removed first so the save and the OpenOrCreate write start
            ' from empty files.
            If File.Exists(archTemp) Then
                File.Delete(archTemp)
            End If
            If File.Exists(archTempCrypt) Then
                File.Delete(archTempCrypt)
            End If

            conf.Save(archTemp)

            Dim r As StreamReader = File.OpenText(archTemp)
            ' The saved INI text is trimmed and re-encoded as UTF-8, and any zero bytes are
            ' dropped before it is written for encryption.
            Dim buff As Byte() = New UTF8Encoding(True).GetBytes(r.ReadToEnd.Trim)
            buff = buff.Where(Function(x) x > 0).ToArray

            Dim salida As New FileStream(archTempCrypt, FileMode.OpenOrCreate)
            salida.Write(buff, 0, buff.Length)
            salida.Close()
            r.Close()

            ' The old encrypted file is deleted before the freshly encrypted one is written to the
            ' same path.
            If File.Exists(archCrypt) Then File.Delete(archCrypt)
            crypto.EncryptOrDecryptFile(archTempCrypt, archCrypt, crypto.CreateKey("<ENCRYPTION_KEY>"), crypto.CreateIV("<ENCRYPTION_KEY>"), EncriptacionLogica.CryptoAction.ActionEncrypt, False)
            ' Both plain-text temp files are deleted only on success; if an exception occurs
            ' earlier, they are left in the temp folder.
            File.Delete(archTemp)
            File.Delete(archTempCrypt)

            Return True
        Catch ex As Exception
            MessageBox.Show("Error al intentar guardar la configuración" & Environment.NewLine & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the form to its initial state and rebuilds the drop-down from configConcentradores,
    ''' so a just-saved entry appears only if the caller's list already holds it.
    ''' </summary>
    Private Sub btnLimpiar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLimpiar.Click
        Me.txtNombre.Text = String.Empty
        Me.txtUsuario.Text = String.Empty
        Me.txtContraseña.Text = String.Empty
        Me.txtIp.Text = String.Empty
        Me.txtRoot.Text = String.Empty

        Me.pnlConfigDetalle.Visible = False
        Me.pnlConfigGeneral.Visible = False
        btnAgregar.Enabled = True
        btnEditar.Visible = True
        Me.ddlConcentrador.Enabled = True

        ' Restores btnEditar as the Enter key target, replacing btnConfirmar set by the edit or
        ' add paths.
        Me.AcceptButton = btnEditar

        Me.ddlConcentrador.Items.Clear()
        For Each con As frmPrincipal.Concentrador In configConcentradores
            Me.ddlConcentrador.Items.Add(New DictionaryEntry(con.Numero, con.Nombre))
        Next

        Me.DialogResult = Windows.Forms.DialogResult.None

    End Sub

End Class
