''' <summary>
''' Flat row for a type 220 GPS position record, with fixed TIPO and DESCRIPCION values and settable
''' fields for position, route and device data. TYPE and STATUS hold numeric codes, and TYPE_DES and
''' STATUS_DES turn them into text by casting them to enums declared in Registro220.
''' </summary>
Public Class RegistroVisualizador220
    Implements IVisualizador
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 220
        End Get
    End Property
    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Posicionamiento GPS"
        End Get
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
    Public Property DTSN As Integer Implements IVisualizador.DTSN
    Public Property FECHA As DateTime
    Public Property CONTROL_POINT As Integer
    Public Property LINE As Integer
    Public Property SEQUENCE As Integer
    Public Property TYPE As UInt16
    Public ReadOnly Property TYPE_DES As String
        Get
            ' Casting the code to Registro220.TipoPuntoControl and calling ToString gives the
            ' member name for a defined value.
            Return CType(Me.TYPE, Registro220.TipoPuntoControl).ToString
        End Get
    End Property
    Public Property DIRECTION As Integer
    Public Property TSP_ID As Integer
    Public Property VEHICLE As Integer
    Public Property DEVICE As Integer
    Public Property LATITUD As Decimal
    Public Property LONGITUD As Decimal
    Public Property VELOCITY As Decimal
    Public Property DISTANCIA As Decimal
    Public Property STATUS As UInt16
    Public ReadOnly Property STATUS_DES As String
        Get
            ' STATUS_DES is computed on each read, so it always follows the current STATUS value.
            Return CType(Me.STATUS, Registro220.Status).ToString
        End Get
    End Property
    ''' <summary>
    ''' Nullable, so a missing signal reading stays Nothing rather than 0.
    ''' </summary>
    Public Property SIGNAL_LEVEL As Nullable(Of Integer)
End Class
