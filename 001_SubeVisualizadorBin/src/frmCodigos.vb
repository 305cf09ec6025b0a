Public Class frmCodigos

    Public Sub New(ByVal titulo As String, ByVal listaItems As List(Of Integer))

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.Text = titulo
        ' Added in numeric order, since a sorted list box would order them as text (10 before 9).
        For Each item As Integer In listaItems.OrderBy(Function(i) i)
            Me.listItems.Items.Add(item)
        Next

    End Sub

End Class
