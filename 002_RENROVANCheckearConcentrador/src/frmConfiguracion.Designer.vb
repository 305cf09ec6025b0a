<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfiguracion
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfiguracion))
        Me.btnCerrar = New System.Windows.Forms.Button
        Me.btnEditar = New System.Windows.Forms.Button
        Me.pnlConfigGeneral = New System.Windows.Forms.Panel
        Me.txtContraseña = New System.Windows.Forms.TextBox
        Me.txtUsuario = New System.Windows.Forms.TextBox
        Me.txtNombre = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ddlConcentrador = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnlConfigDetalle = New System.Windows.Forms.Panel
        Me.btnConfirmar = New System.Windows.Forms.Button
        Me.txtRoot = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtIp = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnAgregar = New System.Windows.Forms.Button
        Me.btnLimpiar = New System.Windows.Forms.Button
        Me.pnlConfigGeneral.SuspendLayout()
        Me.pnlConfigDetalle.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCerrar
        '
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCerrar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCerrar.Location = New System.Drawing.Point(374, 227)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(128, 39)
        Me.btnCerrar.TabIndex = 4
        Me.btnCerrar.Text = "&Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'btnEditar
        '
        Me.btnEditar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEditar.Location = New System.Drawing.Point(392, 57)
        Me.btnEditar.Name = "btnEditar"
        Me.btnEditar.Size = New System.Drawing.Size(100, 25)
        Me.btnEditar.TabIndex = 6
        Me.btnEditar.Text = "&Editar"
        Me.btnEditar.UseVisualStyleBackColor = True
        '
        'pnlConfigGeneral
        '
        Me.pnlConfigGeneral.Controls.Add(Me.txtContraseña)
        Me.pnlConfigGeneral.Controls.Add(Me.txtUsuario)
        Me.pnlConfigGeneral.Controls.Add(Me.txtNombre)
        Me.pnlConfigGeneral.Controls.Add(Me.Label5)
        Me.pnlConfigGeneral.Controls.Add(Me.btnEditar)
        Me.pnlConfigGeneral.Controls.Add(Me.Label4)
        Me.pnlConfigGeneral.Controls.Add(Me.Label3)
        Me.pnlConfigGeneral.Location = New System.Drawing.Point(14, 40)
        Me.pnlConfigGeneral.Name = "pnlConfigGeneral"
        Me.pnlConfigGeneral.Size = New System.Drawing.Size(495, 85)
        Me.pnlConfigGeneral.TabIndex = 2
        Me.pnlConfigGeneral.Visible = False
        '
        'txtContraseña
        '
        Me.txtContraseña.Location = New System.Drawing.Point(156, 60)
        Me.txtContraseña.MaxLength = 100
        Me.txtContraseña.Name = "txtContraseña"
        Me.txtContraseña.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtContraseña.Size = New System.Drawing.Size(198, 22)
        Me.txtContraseña.TabIndex = 5
        Me.txtContraseña.UseSystemPasswordChar = True
        '
        'txtUsuario
        '
        Me.txtUsuario.Location = New System.Drawing.Point(156, 32)
        Me.txtUsuario.MaxLength = 100
        Me.txtUsuario.Name = "txtUsuario"
        Me.txtUsuario.Size = New System.Drawing.Size(198, 22)
        Me.txtUsuario.TabIndex = 3
        '
        'txtNombre
        '
        Me.txtNombre.Location = New System.Drawing.Point(156, 4)
        Me.txtNombre.MaxLength = 100
        Me.txtNombre.Name = "txtNombre"
        Me.txtNombre.Size = New System.Drawing.Size(198, 22)
        Me.txtNombre.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(0, 63)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(150, 15)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Contraseña"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(0, 35)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 15)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Usuario"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(0, 7)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 15)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Nombre"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ddlConcentrador
        '
        Me.ddlConcentrador.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlConcentrador.FormattingEnabled = True
        Me.ddlConcentrador.Location = New System.Drawing.Point(170, 12)
        Me.ddlConcentrador.Name = "ddlConcentrador"
        Me.ddlConcentrador.Size = New System.Drawing.Size(198, 22)
        Me.ddlConcentrador.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(14, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(150, 15)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Concentrador"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlConfigDetalle
        '
        Me.pnlConfigDetalle.Controls.Add(Me.btnConfirmar)
        Me.pnlConfigDetalle.Controls.Add(Me.txtRoot)
        Me.pnlConfigDetalle.Controls.Add(Me.Label7)
        Me.pnlConfigDetalle.Controls.Add(Me.txtIp)
        Me.pnlConfigDetalle.Controls.Add(Me.Label6)
        Me.pnlConfigDetalle.Location = New System.Drawing.Point(14, 131)
        Me.pnlConfigDetalle.Name = "pnlConfigDetalle"
        Me.pnlConfigDetalle.Size = New System.Drawing.Size(495, 90)
        Me.pnlConfigDetalle.TabIndex = 3
        Me.pnlConfigDetalle.Visible = False
        '
        'btnConfirmar
        '
        Me.btnConfirmar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfirmar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfirmar.Location = New System.Drawing.Point(392, 59)
        Me.btnConfirmar.Name = "btnConfirmar"
        Me.btnConfirmar.Size = New System.Drawing.Size(100, 25)
        Me.btnConfirmar.TabIndex = 4
        Me.btnConfirmar.Text = "Co&nfirmar"
        Me.btnConfirmar.UseVisualStyleBackColor = True
        '
        'txtRoot
        '
        Me.txtRoot.Location = New System.Drawing.Point(156, 31)
        Me.txtRoot.MaxLength = 1000
        Me.txtRoot.Name = "txtRoot"
        Me.txtRoot.Size = New System.Drawing.Size(336, 22)
        Me.txtRoot.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(0, 34)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(150, 15)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Root"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIp
        '
        Me.txtIp.Location = New System.Drawing.Point(156, 3)
        Me.txtIp.MaxLength = 1000
        Me.txtIp.Name = "txtIp"
        Me.txtIp.Size = New System.Drawing.Size(198, 22)
        Me.txtIp.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(0, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 15)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "IP"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAgregar
        '
        Me.btnAgregar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAgregar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAgregar.Location = New System.Drawing.Point(402, 10)
        Me.btnAgregar.Name = "btnAgregar"
        Me.btnAgregar.Size = New System.Drawing.Size(100, 25)
        Me.btnAgregar.TabIndex = 5
        Me.btnAgregar.Text = "&Agregar"
        Me.btnAgregar.UseVisualStyleBackColor = True
        '
        'btnLimpiar
        '
        Me.btnLimpiar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLimpiar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLimpiar.Location = New System.Drawing.Point(240, 227)
        Me.btnLimpiar.Name = "btnLimpiar"
        Me.btnLimpiar.Size = New System.Drawing.Size(128, 39)
        Me.btnLimpiar.TabIndex = 6
        Me.btnLimpiar.Text = "&Limpiar"
        Me.btnLimpiar.UseVisualStyleBackColor = True
        '
        'frmConfiguracion
        '
        Me.AcceptButton = Me.btnEditar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(514, 278)
        Me.Controls.Add(Me.btnLimpiar)
        Me.Controls.Add(Me.btnAgregar)
        Me.Controls.Add(Me.pnlConfigGeneral)
        Me.Controls.Add(Me.ddlConcentrador)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.pnlConfigDetalle)
        Me.Controls.Add(Me.btnCerrar)
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfiguracion"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configuración"
        Me.pnlConfigGeneral.ResumeLayout(False)
        Me.pnlConfigGeneral.PerformLayout()
        Me.pnlConfigDetalle.ResumeLayout(False)
        Me.pnlConfigDetalle.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents btnCerrar As System.Windows.Forms.Button
    Private WithEvents btnEditar As System.Windows.Forms.Button
    Friend WithEvents pnlConfigGeneral As System.Windows.Forms.Panel
    Private WithEvents txtContraseña As System.Windows.Forms.TextBox
    Private WithEvents txtUsuario As System.Windows.Forms.TextBox
    Private WithEvents txtNombre As System.Windows.Forms.TextBox
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents ddlConcentrador As System.Windows.Forms.ComboBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlConfigDetalle As System.Windows.Forms.Panel
    Private WithEvents txtRoot As System.Windows.Forms.TextBox
    Private WithEvents Label7 As System.Windows.Forms.Label
    Private WithEvents txtIp As System.Windows.Forms.TextBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents btnConfirmar As System.Windows.Forms.Button
    Private WithEvents btnAgregar As System.Windows.Forms.Button
    Private WithEvents btnLimpiar As System.Windows.Forms.Button
End Class
