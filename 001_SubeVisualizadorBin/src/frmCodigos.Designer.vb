<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCodigos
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCodigos))
        Me.listItems = New System.Windows.Forms.ListBox
        Me.SuspendLayout()
        '
        'listItems
        '
        Me.listItems.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.listItems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listItems.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listItems.FormattingEnabled = True
        Me.listItems.ItemHeight = 25
        Me.listItems.Location = New System.Drawing.Point(0, 0)
        Me.listItems.Name = "listItems"
        Me.listItems.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.listItems.Size = New System.Drawing.Size(243, 212)
        Me.listItems.Sorted = False
        Me.listItems.TabIndex = 0
        Me.listItems.TabStop = False
        '
        'frmCodigos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(243, 212)
        Me.Controls.Add(Me.listItems)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCodigos"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Códigos"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents listItems As System.Windows.Forms.ListBox
End Class
