''' <summary>
''' Displays a Cantidades object: the constructor stores it, and the Load handler later copies its
''' sixteen Cantidad properties into the matching text boxes.
''' </summary>
Public Class frmDetalles

    ''' <summary>
    ''' Set by the constructor and read on Load; it must not be Nothing by then, or the first
    ''' property read fails.
    ''' </summary>
    Protected _Cantidades As Cantidades

    Public Sub New(ByVal cantidades As Cantidades)

        InitializeComponent()

        _Cantidades = cantidades

    End Sub

    ''' <summary>
    ''' Values are read once here, so later changes to the Cantidades properties do not appear in
    ''' the text boxes.
    ''' </summary>
    Private Sub frmDetalles_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtCantidad10.Text = _Cantidades.Cantidad10
        txtCantidad12.Text = _Cantidades.Cantidad12
        txtCantidad19.Text = _Cantidades.Cantidad19
        txtCantidad22.Text = _Cantidades.Cantidad22
        txtCantidad33.Text = _Cantidades.Cantidad33
        txtCantidad34.Text = _Cantidades.Cantidad34
        txtCantidad89.Text = _Cantidades.Cantidad89
        txtCantidad99.Text = _Cantidades.Cantidad99

        txtCantidad100.Text = _Cantidades.Cantidad100
        txtCantidad161.Text = _Cantidades.Cantidad161
        txtCantidad175.Text = _Cantidades.Cantidad175
        txtCantidad203.Text = _Cantidades.Cantidad203
        txtCantidad206.Text = _Cantidades.Cantidad206
        txtCantidad211.Text = _Cantidades.Cantidad211
        txtCantidad213.Text = _Cantidades.Cantidad213
        txtCantidad220.Text = _Cantidades.Cantidad220
    End Sub
End Class
