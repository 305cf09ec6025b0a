<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDetalles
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDetalles))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCantidad10 = New System.Windows.Forms.TextBox()
        Me.grpCantidades = New System.Windows.Forms.GroupBox()
        Me.txtCantidad12 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCantidad22 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtCantidad19 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCantidad99 = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtCantidad89 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCantidad34 = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtCantidad33 = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtCantidad220 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtCantidad213 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtCantidad211 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtCantidad206 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtCantidad203 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtCantidad175 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtCantidad161 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtCantidad100 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.grpCantidades.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(6, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 21)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "10"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad10
        '
        Me.txtCantidad10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad10.Location = New System.Drawing.Point(112, 21)
        Me.txtCantidad10.Name = "txtCantidad10"
        Me.txtCantidad10.ReadOnly = True
        Me.txtCantidad10.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad10.TabIndex = 1
        '
        'grpCantidades
        '
        Me.grpCantidades.Controls.Add(Me.txtCantidad220)
        Me.grpCantidades.Controls.Add(Me.Label9)
        Me.grpCantidades.Controls.Add(Me.txtCantidad213)
        Me.grpCantidades.Controls.Add(Me.Label10)
        Me.grpCantidades.Controls.Add(Me.txtCantidad211)
        Me.grpCantidades.Controls.Add(Me.Label11)
        Me.grpCantidades.Controls.Add(Me.txtCantidad206)
        Me.grpCantidades.Controls.Add(Me.Label12)
        Me.grpCantidades.Controls.Add(Me.txtCantidad203)
        Me.grpCantidades.Controls.Add(Me.Label13)
        Me.grpCantidades.Controls.Add(Me.txtCantidad175)
        Me.grpCantidades.Controls.Add(Me.Label14)
        Me.grpCantidades.Controls.Add(Me.txtCantidad161)
        Me.grpCantidades.Controls.Add(Me.Label15)
        Me.grpCantidades.Controls.Add(Me.txtCantidad100)
        Me.grpCantidades.Controls.Add(Me.Label16)
        Me.grpCantidades.Controls.Add(Me.txtCantidad99)
        Me.grpCantidades.Controls.Add(Me.Label5)
        Me.grpCantidades.Controls.Add(Me.txtCantidad89)
        Me.grpCantidades.Controls.Add(Me.Label6)
        Me.grpCantidades.Controls.Add(Me.txtCantidad34)
        Me.grpCantidades.Controls.Add(Me.Label7)
        Me.grpCantidades.Controls.Add(Me.txtCantidad33)
        Me.grpCantidades.Controls.Add(Me.Label8)
        Me.grpCantidades.Controls.Add(Me.txtCantidad22)
        Me.grpCantidades.Controls.Add(Me.Label3)
        Me.grpCantidades.Controls.Add(Me.txtCantidad19)
        Me.grpCantidades.Controls.Add(Me.Label4)
        Me.grpCantidades.Controls.Add(Me.txtCantidad12)
        Me.grpCantidades.Controls.Add(Me.Label2)
        Me.grpCantidades.Controls.Add(Me.txtCantidad10)
        Me.grpCantidades.Controls.Add(Me.Label1)
        Me.grpCantidades.Location = New System.Drawing.Point(12, 12)
        Me.grpCantidades.Name = "grpCantidades"
        Me.grpCantidades.Size = New System.Drawing.Size(403, 245)
        Me.grpCantidades.TabIndex = 2
        Me.grpCantidades.TabStop = False
        Me.grpCantidades.Text = "Cantidad de Registros"
        '
        'txtCantidad12
        '
        Me.txtCantidad12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad12.Location = New System.Drawing.Point(112, 47)
        Me.txtCantidad12.Name = "txtCantidad12"
        Me.txtCantidad12.ReadOnly = True
        Me.txtCantidad12.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad12.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 21)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "12"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad22
        '
        Me.txtCantidad22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad22.Location = New System.Drawing.Point(112, 99)
        Me.txtCantidad22.Name = "txtCantidad22"
        Me.txtCantidad22.ReadOnly = True
        Me.txtCantidad22.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad22.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 21)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "22"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad19
        '
        Me.txtCantidad19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad19.Location = New System.Drawing.Point(112, 73)
        Me.txtCantidad19.Name = "txtCantidad19"
        Me.txtCantidad19.ReadOnly = True
        Me.txtCantidad19.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad19.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(6, 73)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 21)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "19"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad99
        '
        Me.txtCantidad99.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad99.Location = New System.Drawing.Point(112, 203)
        Me.txtCantidad99.Name = "txtCantidad99"
        Me.txtCantidad99.ReadOnly = True
        Me.txtCantidad99.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad99.TabIndex = 15
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(6, 203)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 21)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "99"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad89
        '
        Me.txtCantidad89.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad89.Location = New System.Drawing.Point(112, 177)
        Me.txtCantidad89.Name = "txtCantidad89"
        Me.txtCantidad89.ReadOnly = True
        Me.txtCantidad89.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad89.TabIndex = 13
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(6, 177)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 21)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "89"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad34
        '
        Me.txtCantidad34.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad34.Location = New System.Drawing.Point(112, 151)
        Me.txtCantidad34.Name = "txtCantidad34"
        Me.txtCantidad34.ReadOnly = True
        Me.txtCantidad34.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad34.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(6, 151)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 21)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "34"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad33
        '
        Me.txtCantidad33.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad33.Location = New System.Drawing.Point(112, 125)
        Me.txtCantidad33.Name = "txtCantidad33"
        Me.txtCantidad33.ReadOnly = True
        Me.txtCantidad33.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad33.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(6, 125)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 21)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "33"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad220
        '
        Me.txtCantidad220.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad220.Location = New System.Drawing.Point(291, 203)
        Me.txtCantidad220.Name = "txtCantidad220"
        Me.txtCantidad220.ReadOnly = True
        Me.txtCantidad220.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad220.TabIndex = 31
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(185, 203)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 21)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "220"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad213
        '
        Me.txtCantidad213.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad213.Location = New System.Drawing.Point(291, 177)
        Me.txtCantidad213.Name = "txtCantidad213"
        Me.txtCantidad213.ReadOnly = True
        Me.txtCantidad213.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad213.TabIndex = 29
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(185, 177)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 21)
        Me.Label10.TabIndex = 28
        Me.Label10.Text = "213"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad211
        '
        Me.txtCantidad211.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad211.Location = New System.Drawing.Point(291, 151)
        Me.txtCantidad211.Name = "txtCantidad211"
        Me.txtCantidad211.ReadOnly = True
        Me.txtCantidad211.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad211.TabIndex = 27
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(185, 151)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(100, 21)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "211"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad206
        '
        Me.txtCantidad206.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad206.Location = New System.Drawing.Point(291, 125)
        Me.txtCantidad206.Name = "txtCantidad206"
        Me.txtCantidad206.ReadOnly = True
        Me.txtCantidad206.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad206.TabIndex = 25
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(185, 125)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(100, 21)
        Me.Label12.TabIndex = 24
        Me.Label12.Text = "206"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad203
        '
        Me.txtCantidad203.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad203.Location = New System.Drawing.Point(291, 99)
        Me.txtCantidad203.Name = "txtCantidad203"
        Me.txtCantidad203.ReadOnly = True
        Me.txtCantidad203.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad203.TabIndex = 23
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(185, 99)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(100, 21)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "203"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad175
        '
        Me.txtCantidad175.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad175.Location = New System.Drawing.Point(291, 73)
        Me.txtCantidad175.Name = "txtCantidad175"
        Me.txtCantidad175.ReadOnly = True
        Me.txtCantidad175.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad175.TabIndex = 21
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(185, 73)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(100, 21)
        Me.Label14.TabIndex = 20
        Me.Label14.Text = "175"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad161
        '
        Me.txtCantidad161.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad161.Location = New System.Drawing.Point(291, 47)
        Me.txtCantidad161.Name = "txtCantidad161"
        Me.txtCantidad161.ReadOnly = True
        Me.txtCantidad161.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad161.TabIndex = 19
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(185, 47)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(100, 21)
        Me.Label15.TabIndex = 18
        Me.Label15.Text = "161"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCantidad100
        '
        Me.txtCantidad100.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCantidad100.Location = New System.Drawing.Point(291, 21)
        Me.txtCantidad100.Name = "txtCantidad100"
        Me.txtCantidad100.ReadOnly = True
        Me.txtCantidad100.Size = New System.Drawing.Size(67, 20)
        Me.txtCantidad100.TabIndex = 17
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(185, 21)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(100, 21)
        Me.Label16.TabIndex = 16
        Me.Label16.Text = "100"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmDetalles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(427, 267)
        Me.Controls.Add(Me.grpCantidades)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDetalles"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Detalles"
        Me.grpCantidades.ResumeLayout(False)
        Me.grpCantidades.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents Label1 As Label
    Private WithEvents txtCantidad10 As TextBox
    Private WithEvents grpCantidades As GroupBox
    Private WithEvents txtCantidad220 As TextBox
    Private WithEvents Label9 As Label
    Private WithEvents txtCantidad213 As TextBox
    Private WithEvents Label10 As Label
    Private WithEvents txtCantidad211 As TextBox
    Private WithEvents Label11 As Label
    Private WithEvents txtCantidad206 As TextBox
    Private WithEvents Label12 As Label
    Private WithEvents txtCantidad203 As TextBox
    Private WithEvents Label13 As Label
    Private WithEvents txtCantidad175 As TextBox
    Private WithEvents Label14 As Label
    Private WithEvents txtCantidad161 As TextBox
    Private WithEvents Label15 As Label
    Private WithEvents txtCantidad100 As TextBox
    Private WithEvents Label16 As Label
    Private WithEvents txtCantidad99 As TextBox
    Private WithEvents Label5 As Label
    Private WithEvents txtCantidad89 As TextBox
    Private WithEvents Label6 As Label
    Private WithEvents txtCantidad34 As TextBox
    Private WithEvents Label7 As Label
    Private WithEvents txtCantidad33 As TextBox
    Private WithEvents Label8 As Label
    Private WithEvents txtCantidad22 As TextBox
    Private WithEvents Label3 As Label
    Private WithEvents txtCantidad19 As TextBox
    Private WithEvents Label4 As Label
    Private WithEvents txtCantidad12 As TextBox
    Private WithEvents Label2 As Label
End Class
