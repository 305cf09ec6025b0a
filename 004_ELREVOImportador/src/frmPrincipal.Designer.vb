<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrincipal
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrincipal))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblDir = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblHoraFin = New System.Windows.Forms.Label()
        Me.lblTitFin = New System.Windows.Forms.Label()
        Me.lblHoraInicio = New System.Windows.Forms.Label()
        Me.lblTitInicio = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblAccion = New System.Windows.Forms.Label()
        Me.lblActual = New System.Windows.Forms.Label()
        Me.lblTitActual = New System.Windows.Forms.Label()
        Me.lblArchivos = New System.Windows.Forms.Label()
        Me.lblTitArchivos = New System.Windows.Forms.Label()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.picRenrovan = New System.Windows.Forms.PictureBox()
        Me.picSube = New System.Windows.Forms.PictureBox()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.lblVersion = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.VerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblSiempreVisible = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.picRenrovan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSube, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip.SuspendLayout()
        Me.MenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lblDir)
        Me.GroupBox1.Font = New System.Drawing.Font("Verdana", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(13, 106)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox1.Size = New System.Drawing.Size(658, 52)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Directorio de archivos"
        '
        'lblDir
        '
        Me.lblDir.AutoSize = True
        Me.lblDir.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDir.Location = New System.Drawing.Point(14, 24)
        Me.lblDir.Margin = New System.Windows.Forms.Padding(10)
        Me.lblDir.Name = "lblDir"
        Me.lblDir.Size = New System.Drawing.Size(49, 18)
        Me.lblDir.TabIndex = 0
        Me.lblDir.Text = "lblDir"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.lblHoraFin)
        Me.GroupBox2.Controls.Add(Me.lblTitFin)
        Me.GroupBox2.Controls.Add(Me.lblHoraInicio)
        Me.GroupBox2.Controls.Add(Me.lblTitInicio)
        Me.GroupBox2.Font = New System.Drawing.Font("Verdana", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(13, 164)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox2.Size = New System.Drawing.Size(658, 54)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Tiempo"
        '
        'lblHoraFin
        '
        Me.lblHoraFin.AutoSize = True
        Me.lblHoraFin.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoraFin.Location = New System.Drawing.Point(414, 22)
        Me.lblHoraFin.Margin = New System.Windows.Forms.Padding(0)
        Me.lblHoraFin.Name = "lblHoraFin"
        Me.lblHoraFin.Size = New System.Drawing.Size(89, 18)
        Me.lblHoraFin.TabIndex = 3
        Me.lblHoraFin.Text = "lblHoraFin"
        Me.lblHoraFin.Visible = False
        '
        'lblTitFin
        '
        Me.lblTitFin.AutoSize = True
        Me.lblTitFin.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitFin.Location = New System.Drawing.Point(315, 22)
        Me.lblTitFin.Margin = New System.Windows.Forms.Padding(10, 10, 3, 10)
        Me.lblTitFin.Name = "lblTitFin"
        Me.lblTitFin.Size = New System.Drawing.Size(96, 18)
        Me.lblTitFin.TabIndex = 2
        Me.lblTitFin.Text = "Hora de fin:"
        Me.lblTitFin.Visible = False
        '
        'lblHoraInicio
        '
        Me.lblHoraInicio.AutoSize = True
        Me.lblHoraInicio.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHoraInicio.Location = New System.Drawing.Point(132, 22)
        Me.lblHoraInicio.Margin = New System.Windows.Forms.Padding(0)
        Me.lblHoraInicio.Name = "lblHoraInicio"
        Me.lblHoraInicio.Size = New System.Drawing.Size(109, 18)
        Me.lblHoraInicio.TabIndex = 1
        Me.lblHoraInicio.Text = "lblHoraInicio"
        '
        'lblTitInicio
        '
        Me.lblTitInicio.AutoSize = True
        Me.lblTitInicio.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitInicio.Location = New System.Drawing.Point(14, 22)
        Me.lblTitInicio.Margin = New System.Windows.Forms.Padding(10, 10, 3, 10)
        Me.lblTitInicio.Name = "lblTitInicio"
        Me.lblTitInicio.Size = New System.Drawing.Size(115, 18)
        Me.lblTitInicio.TabIndex = 0
        Me.lblTitInicio.Text = "Hora de inicio:"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.lblAccion)
        Me.GroupBox3.Controls.Add(Me.lblActual)
        Me.GroupBox3.Controls.Add(Me.lblTitActual)
        Me.GroupBox3.Controls.Add(Me.lblArchivos)
        Me.GroupBox3.Controls.Add(Me.lblTitArchivos)
        Me.GroupBox3.Font = New System.Drawing.Font("Verdana", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(13, 224)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.GroupBox3.Size = New System.Drawing.Size(658, 67)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Acción"
        '
        'lblAccion
        '
        Me.lblAccion.AutoSize = True
        Me.lblAccion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccion.Location = New System.Drawing.Point(14, 19)
        Me.lblAccion.Margin = New System.Windows.Forms.Padding(10)
        Me.lblAccion.Name = "lblAccion"
        Me.lblAccion.Size = New System.Drawing.Size(66, 14)
        Me.lblAccion.TabIndex = 8
        Me.lblAccion.Text = "lblAccion"
        '
        'lblActual
        '
        Me.lblActual.AutoSize = True
        Me.lblActual.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActual.Location = New System.Drawing.Point(408, 40)
        Me.lblActual.Margin = New System.Windows.Forms.Padding(0)
        Me.lblActual.Name = "lblActual"
        Me.lblActual.Size = New System.Drawing.Size(77, 18)
        Me.lblActual.TabIndex = 7
        Me.lblActual.Text = "lblActual"
        Me.lblActual.Visible = False
        '
        'lblTitActual
        '
        Me.lblTitActual.AutoSize = True
        Me.lblTitActual.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitActual.Location = New System.Drawing.Point(345, 40)
        Me.lblTitActual.Margin = New System.Windows.Forms.Padding(10, 10, 3, 10)
        Me.lblTitActual.Name = "lblTitActual"
        Me.lblTitActual.Size = New System.Drawing.Size(60, 18)
        Me.lblTitActual.TabIndex = 6
        Me.lblTitActual.Text = "Actual:"
        Me.lblTitActual.Visible = False
        '
        'lblArchivos
        '
        Me.lblArchivos.AutoSize = True
        Me.lblArchivos.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblArchivos.Location = New System.Drawing.Point(204, 40)
        Me.lblArchivos.Margin = New System.Windows.Forms.Padding(0)
        Me.lblArchivos.Name = "lblArchivos"
        Me.lblArchivos.Size = New System.Drawing.Size(96, 18)
        Me.lblArchivos.TabIndex = 5
        Me.lblArchivos.Text = "lblArchivos"
        Me.lblArchivos.Visible = False
        '
        'lblTitArchivos
        '
        Me.lblTitArchivos.AutoSize = True
        Me.lblTitArchivos.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitArchivos.Location = New System.Drawing.Point(117, 40)
        Me.lblTitArchivos.Margin = New System.Windows.Forms.Padding(10, 10, 3, 10)
        Me.lblTitArchivos.Name = "lblTitArchivos"
        Me.lblTitArchivos.Size = New System.Drawing.Size(78, 18)
        Me.lblTitArchivos.TabIndex = 4
        Me.lblTitArchivos.Text = "Archivos:"
        Me.lblTitArchivos.Visible = False
        '
        'ProgressBar
        '
        Me.ProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar.Location = New System.Drawing.Point(12, 297)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(660, 25)
        Me.ProgressBar.TabIndex = 3
        '
        'picRenrovan
        '
        Me.picRenrovan.Image = CType(resources.GetObject("picRenrovan.Image"), System.Drawing.Image)
        Me.picRenrovan.Location = New System.Drawing.Point(13, 34)
        Me.picRenrovan.Name = "picRenrovan"
        Me.picRenrovan.Size = New System.Drawing.Size(201, 66)
        Me.picRenrovan.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picRenrovan.TabIndex = 4
        Me.picRenrovan.TabStop = False
        '
        'picSube
        '
        Me.picSube.Image = CType(resources.GetObject("picSube.Image"), System.Drawing.Image)
        Me.picSube.Location = New System.Drawing.Point(261, 34)
        Me.picSube.Name = "picSube"
        Me.picSube.Size = New System.Drawing.Size(146, 66)
        Me.picSube.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picSube.TabIndex = 5
        Me.picSube.TabStop = False
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancelar.Location = New System.Drawing.Point(597, 34)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(75, 66)
        Me.btnCancelar.TabIndex = 6
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblVersion})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 325)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(684, 22)
        Me.StatusStrip.TabIndex = 8
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(669, 17)
        Me.lblVersion.Spring = True
        Me.lblVersion.Text = "Ver.: 0.0"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'MenuStrip
        '
        Me.MenuStrip.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.MenuStrip.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VerToolStripMenuItem})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(684, 24)
        Me.MenuStrip.TabIndex = 9
        '
        'VerToolStripMenuItem
        '
        Me.VerToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblSiempreVisible})
        Me.VerToolStripMenuItem.Name = "VerToolStripMenuItem"
        Me.VerToolStripMenuItem.Size = New System.Drawing.Size(77, 20)
        Me.VerToolStripMenuItem.Text = "Opciones"
        '
        'lblSiempreVisible
        '
        Me.lblSiempreVisible.CheckOnClick = True
        Me.lblSiempreVisible.Name = "lblSiempreVisible"
        Me.lblSiempreVisible.Size = New System.Drawing.Size(168, 22)
        Me.lblSiempreVisible.Text = "Siempre visible"
        '
        'frmPrincipal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 347)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.picSube)
        Me.Controls.Add(Me.picRenrovan)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.MinimumSize = New System.Drawing.Size(600, 385)
        Me.Name = "frmPrincipal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SUBE - Importador de Ventas"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.picRenrovan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSube, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents lblDir As System.Windows.Forms.Label
    Private WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents lblHoraFin As System.Windows.Forms.Label
    Private WithEvents lblTitFin As System.Windows.Forms.Label
    Private WithEvents lblHoraInicio As System.Windows.Forms.Label
    Private WithEvents lblTitInicio As System.Windows.Forms.Label
    Private WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Private WithEvents lblAccion As System.Windows.Forms.Label
    Private WithEvents lblActual As System.Windows.Forms.Label
    Private WithEvents lblTitActual As System.Windows.Forms.Label
    Private WithEvents lblArchivos As System.Windows.Forms.Label
    Private WithEvents lblTitArchivos As System.Windows.Forms.Label
    Private WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents picRenrovan As System.Windows.Forms.PictureBox
    Private WithEvents picSube As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Private WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Private WithEvents lblVersion As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Private WithEvents VerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents lblSiempreVisible As System.Windows.Forms.ToolStripMenuItem

End Class
