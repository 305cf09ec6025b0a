Public Class frmCodigos

    Public Sub New(ByVal titulo As String, ByVal listaItems As List(Of Integer))

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Text = titulo
        ' The list box sorts items as text, so 10 precedes 9.
        For Each item As Integer In listaItems
            Me.listItems.Items.Add(item)
        Next

    End Sub

End Class
