<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrincipal
    Inherits System.Windows.Forms.Form

    'Descartar reemplazos de formulario cuando se usa Dispose de énfasis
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrincipal))
        Me.tablaBinarios = New System.Windows.Forms.DataGridView()
        Me.cBinario = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cFecha = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cCoche = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cBoletos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cKm = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pickerDesde = New System.Windows.Forms.DateTimePicker()
        Me.pickerHasta = New System.Windows.Forms.DateTimePicker()
        Me.lblDesde = New System.Windows.Forms.Label()
        Me.lblHasta = New System.Windows.Forms.Label()
        Me.btnTraer = New System.Windows.Forms.Button()
        Me.btnSalir = New System.Windows.Forms.Button()
        Me.btnExportar = New System.Windows.Forms.Button()
        Me.lblConcentrador = New System.Windows.Forms.Label()
        Me.comboConcentradores = New System.Windows.Forms.ComboBox()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.comboTipoFiltro = New System.Windows.Forms.ComboBox()
        Me.lblTipoFiltro = New System.Windows.Forms.Label()
        Me.grpTotales = New System.Windows.Forms.GroupBox()
        Me.txtAmarillo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtRojo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTotales = New System.Windows.Forms.TextBox()
        Me.lblTotales = New System.Windows.Forms.Label()
        Me.btnConfigurar = New System.Windows.Forms.Button()
        CType(Me.tablaBinarios, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTotales.SuspendLayout()
        Me.SuspendLayout()
        '
        'tablaBinarios
        '
        Me.tablaBinarios.AllowUserToAddRows = False
        Me.tablaBinarios.AllowUserToDeleteRows = False
        Me.tablaBinarios.AllowUserToOrderColumns = True
        Me.tablaBinarios.AllowUserToResizeRows = False
        Me.tablaBinarios.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tablaBinarios.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.tablaBinarios.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tablaBinarios.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.cBinario, Me.cFecha, Me.cCoche, Me.cBoletos, Me.cKm})
        Me.tablaBinarios.Location = New System.Drawing.Point(14, 91)
        Me.tablaBinarios.Name = "tablaBinarios"
        Me.tablaBinarios.ReadOnly = True
        Me.tablaBinarios.RowHeadersVisible = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Verdana", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black
        Me.tablaBinarios.RowsDefaultCellStyle = DataGridViewCellStyle1
        Me.tablaBinarios.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tablaBinarios.Size = New System.Drawing.Size(910, 365)
        Me.tablaBinarios.TabIndex = 6
        Me.tablaBinarios.TabStop = False
        '
        'cBinario
        '
        Me.cBinario.HeaderText = "Binario"
        Me.cBinario.Name = "cBinario"
        Me.cBinario.ReadOnly = True
        '
        'cFecha
        '
        DataGridViewCellStyle2.Format = "dd/MM/yyyy HH:mm"
        DataGridViewCellStyle2.NullValue = Nothing
        Me.cFecha.DefaultCellStyle = DataGridViewCellStyle2
        Me.cFecha.HeaderText = "Fecha"
        Me.cFecha.Name = "cFecha"
        Me.cFecha.ReadOnly = True
        '
        'cCoche
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.cCoche.DefaultCellStyle = DataGridViewCellStyle3
        Me.cCoche.HeaderText = "Coche"
        Me.cCoche.Name = "cCoche"
        Me.cCoche.ReadOnly = True
        '
        'cBoletos
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.cBoletos.DefaultCellStyle = DataGridViewCellStyle4
        Me.cBoletos.HeaderText = "Boletos"
        Me.cBoletos.Name = "cBoletos"
        Me.cBoletos.ReadOnly = True
        '
        'cKm
        '
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.cKm.DefaultCellStyle = DataGridViewCellStyle5
        Me.cKm.HeaderText = "Kilometros"
        Me.cKm.Name = "cKm"
        Me.cKm.ReadOnly = True
        '
        'pickerDesde
        '
        Me.pickerDesde.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pickerDesde.CustomFormat = "dd/MM/yyyy"
        Me.pickerDesde.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.pickerDesde.Location = New System.Drawing.Point(521, 12)
        Me.pickerDesde.Name = "pickerDesde"
        Me.pickerDesde.Size = New System.Drawing.Size(128, 21)
        Me.pickerDesde.TabIndex = 1
        '
        'pickerHasta
        '
        Me.pickerHasta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pickerHasta.CustomFormat = "dd/MM/yyyy"
        Me.pickerHasta.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.pickerHasta.Location = New System.Drawing.Point(792, 12)
        Me.pickerHasta.Name = "pickerHasta"
        Me.pickerHasta.Size = New System.Drawing.Size(128, 21)
        Me.pickerHasta.TabIndex = 2
        '
        'lblDesde
        '
        Me.lblDesde.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDesde.AutoSize = True
        Me.lblDesde.BackColor = System.Drawing.Color.Transparent
        Me.lblDesde.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDesde.Location = New System.Drawing.Point(401, 12)
        Me.lblDesde.Name = "lblDesde"
        Me.lblDesde.Size = New System.Drawing.Size(108, 18)
        Me.lblDesde.TabIndex = 3
        Me.lblDesde.Text = "Fecha desde:"
        '
        'lblHasta
        '
        Me.lblHasta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHasta.AutoSize = True
        Me.lblHasta.BackColor = System.Drawing.Color.Transparent
        Me.lblHasta.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHasta.Location = New System.Drawing.Point(677, 12)
        Me.lblHasta.Name = "lblHasta"
        Me.lblHasta.Size = New System.Drawing.Size(105, 18)
        Me.lblHasta.TabIndex = 4
        Me.lblHasta.Text = "Fecha hasta:"
        '
        'btnTraer
        '
        Me.btnTraer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnTraer.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTraer.Location = New System.Drawing.Point(475, 50)
        Me.btnTraer.Name = "btnTraer"
        Me.btnTraer.Size = New System.Drawing.Size(128, 35)
        Me.btnTraer.TabIndex = 4
        Me.btnTraer.Text = "&Traer Datos"
        Me.btnTraer.UseVisualStyleBackColor = True
        '
        'btnSalir
        '
        Me.btnSalir.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSalir.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnSalir.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSalir.Location = New System.Drawing.Point(796, 511)
        Me.btnSalir.Name = "btnSalir"
        Me.btnSalir.Size = New System.Drawing.Size(128, 39)
        Me.btnSalir.TabIndex = 7
        Me.btnSalir.Text = "&Salir"
        Me.btnSalir.UseVisualStyleBackColor = True
        '
        'btnExportar
        '
        Me.btnExportar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExportar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExportar.Location = New System.Drawing.Point(634, 50)
        Me.btnExportar.Name = "btnExportar"
        Me.btnExportar.Size = New System.Drawing.Size(128, 35)
        Me.btnExportar.TabIndex = 5
        Me.btnExportar.Text = "&Exportar a Excel"
        Me.btnExportar.UseVisualStyleBackColor = True
        '
        'lblConcentrador
        '
        Me.lblConcentrador.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblConcentrador.AutoSize = True
        Me.lblConcentrador.BackColor = System.Drawing.Color.Transparent
        Me.lblConcentrador.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConcentrador.Location = New System.Drawing.Point(18, 12)
        Me.lblConcentrador.Name = "lblConcentrador"
        Me.lblConcentrador.Size = New System.Drawing.Size(117, 18)
        Me.lblConcentrador.TabIndex = 7
        Me.lblConcentrador.Text = "Concentrador:"
        '
        'comboConcentradores
        '
        Me.comboConcentradores.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboConcentradores.FormattingEnabled = True
        Me.comboConcentradores.Location = New System.Drawing.Point(141, 11)
        Me.comboConcentradores.Name = "comboConcentradores"
        Me.comboConcentradores.Size = New System.Drawing.Size(208, 21)
        Me.comboConcentradores.TabIndex = 0
        '
        'ProgressBar
        '
        Me.ProgressBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar.Location = New System.Drawing.Point(14, 511)
        Me.ProgressBar.MarqueeAnimationSpeed = 60
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(776, 39)
        Me.ProgressBar.Step = 30
        Me.ProgressBar.TabIndex = 8
        '
        'comboTipoFiltro
        '
        Me.comboTipoFiltro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoFiltro.FormattingEnabled = True
        Me.comboTipoFiltro.Location = New System.Drawing.Point(141, 41)
        Me.comboTipoFiltro.Name = "comboTipoFiltro"
        Me.comboTipoFiltro.Size = New System.Drawing.Size(208, 21)
        Me.comboTipoFiltro.TabIndex = 3
        '
        'lblTipoFiltro
        '
        Me.lblTipoFiltro.AutoSize = True
        Me.lblTipoFiltro.BackColor = System.Drawing.Color.Transparent
        Me.lblTipoFiltro.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoFiltro.Location = New System.Drawing.Point(48, 40)
        Me.lblTipoFiltro.Name = "lblTipoFiltro"
        Me.lblTipoFiltro.Size = New System.Drawing.Size(87, 18)
        Me.lblTipoFiltro.TabIndex = 10
        Me.lblTipoFiltro.Text = "Filtrar por:"
        '
        'grpTotales
        '
        Me.grpTotales.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpTotales.BackColor = System.Drawing.Color.Transparent
        Me.grpTotales.Controls.Add(Me.txtAmarillo)
        Me.grpTotales.Controls.Add(Me.Label2)
        Me.grpTotales.Controls.Add(Me.txtRojo)
        Me.grpTotales.Controls.Add(Me.Label1)
        Me.grpTotales.Controls.Add(Me.txtTotales)
        Me.grpTotales.Controls.Add(Me.lblTotales)
        Me.grpTotales.ForeColor = System.Drawing.Color.White
        Me.grpTotales.Location = New System.Drawing.Point(14, 462)
        Me.grpTotales.Name = "grpTotales"
        Me.grpTotales.Size = New System.Drawing.Size(910, 43)
        Me.grpTotales.TabIndex = 11
        Me.grpTotales.TabStop = False
        '
        'txtAmarillo
        '
        Me.txtAmarillo.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.txtAmarillo.BackColor = System.Drawing.Color.Yellow
        Me.txtAmarillo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAmarillo.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAmarillo.ForeColor = System.Drawing.Color.Black
        Me.txtAmarillo.Location = New System.Drawing.Point(864, 15)
        Me.txtAmarillo.Name = "txtAmarillo"
        Me.txtAmarillo.ReadOnly = True
        Me.txtAmarillo.Size = New System.Drawing.Size(40, 22)
        Me.txtAmarillo.TabIndex = 5
        Me.txtAmarillo.TabStop = False
        Me.txtAmarillo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(575, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(283, 22)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Binarios con Boletos en 0 y Km distinto de 0"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRojo
        '
        Me.txtRojo.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.txtRojo.BackColor = System.Drawing.Color.Red
        Me.txtRojo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRojo.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRojo.ForeColor = System.Drawing.Color.White
        Me.txtRojo.Location = New System.Drawing.Point(529, 15)
        Me.txtRojo.Name = "txtRojo"
        Me.txtRojo.ReadOnly = True
        Me.txtRojo.Size = New System.Drawing.Size(40, 22)
        Me.txtRojo.TabIndex = 3
        Me.txtRojo.TabStop = False
        Me.txtRojo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(230, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(293, 22)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Binarios con Km en 0 y Boletos distinto de 0"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTotales
        '
        Me.txtTotales.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.txtTotales.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTotales.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTotales.Location = New System.Drawing.Point(125, 15)
        Me.txtTotales.Name = "txtTotales"
        Me.txtTotales.ReadOnly = True
        Me.txtTotales.Size = New System.Drawing.Size(40, 22)
        Me.txtTotales.TabIndex = 1
        Me.txtTotales.TabStop = False
        Me.txtTotales.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblTotales
        '
        Me.lblTotales.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTotales.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotales.ForeColor = System.Drawing.Color.Black
        Me.lblTotales.Location = New System.Drawing.Point(6, 15)
        Me.lblTotales.Name = "lblTotales"
        Me.lblTotales.Size = New System.Drawing.Size(113, 22)
        Me.lblTotales.TabIndex = 0
        Me.lblTotales.Text = "Binarios Leidos"
        Me.lblTotales.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnConfigurar
        '
        Me.btnConfigurar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConfigurar.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConfigurar.Location = New System.Drawing.Point(790, 50)
        Me.btnConfigurar.Name = "btnConfigurar"
        Me.btnConfigurar.Size = New System.Drawing.Size(128, 35)
        Me.btnConfigurar.TabIndex = 12
        Me.btnConfigurar.Text = "&Configuración"
        Me.btnConfigurar.UseVisualStyleBackColor = True
        '
        'frmPrincipal
        '
        Me.AcceptButton = Me.btnTraer
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CancelButton = Me.btnSalir
        Me.ClientSize = New System.Drawing.Size(934, 562)
        Me.Controls.Add(Me.btnConfigurar)
        Me.Controls.Add(Me.tablaBinarios)
        Me.Controls.Add(Me.grpTotales)
        Me.Controls.Add(Me.comboTipoFiltro)
        Me.Controls.Add(Me.lblTipoFiltro)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.comboConcentradores)
        Me.Controls.Add(Me.lblConcentrador)
        Me.Controls.Add(Me.btnExportar)
        Me.Controls.Add(Me.btnSalir)
        Me.Controls.Add(Me.btnTraer)
        Me.Controls.Add(Me.lblHasta)
        Me.Controls.Add(Me.lblDesde)
        Me.Controls.Add(Me.pickerHasta)
        Me.Controls.Add(Me.pickerDesde)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(900, 350)
        Me.Name = "frmPrincipal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Checkear Concentrador"
        CType(Me.tablaBinarios, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTotales.ResumeLayout(False)
        Me.grpTotales.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents comboTipoFiltro As System.Windows.Forms.ComboBox
    Private WithEvents lblTipoFiltro As System.Windows.Forms.Label
    Private WithEvents tablaBinarios As System.Windows.Forms.DataGridView
    Private WithEvents pickerDesde As System.Windows.Forms.DateTimePicker
    Private WithEvents pickerHasta As System.Windows.Forms.DateTimePicker
    Private WithEvents lblDesde As System.Windows.Forms.Label
    Private WithEvents lblHasta As System.Windows.Forms.Label
    Private WithEvents btnTraer As System.Windows.Forms.Button
    Private WithEvents btnSalir As System.Windows.Forms.Button
    Private WithEvents btnExportar As System.Windows.Forms.Button
    Private WithEvents lblConcentrador As System.Windows.Forms.Label
    Private WithEvents comboConcentradores As System.Windows.Forms.ComboBox
    Private WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents grpTotales As System.Windows.Forms.GroupBox
    Private WithEvents txtAmarillo As System.Windows.Forms.TextBox
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents txtRojo As System.Windows.Forms.TextBox
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents txtTotales As System.Windows.Forms.TextBox
    Private WithEvents lblTotales As System.Windows.Forms.Label
    Friend WithEvents cBinario As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cFecha As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cCoche As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cBoletos As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cKm As System.Windows.Forms.DataGridViewTextBoxColumn
    Private WithEvents btnConfigurar As System.Windows.Forms.Button
End Class
