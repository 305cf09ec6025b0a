''' <summary>
''' Holds the display data for a type 35 record: a fixed type number and description, plus the date,
''' version and DTSN set by a reader. The Leer methods in Registro35 set only version and date, so
''' DTSN stays at its default of 0 there.
''' </summary>
Public Class RegistroVisualizador35
    Implements IVisualizador

    Private _Fecha As Date
    Private _Version As String
    Private _DTSN As Integer

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            ' Fixed at 35 for every instance, matching the record type read by Registro35.
            Return 35
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Transacciones Rechazadas Uso Transporte EMV"
        End Get
    End Property

    Public Property FECHA As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN As Integer Implements IVisualizador.DTSN
        Get
            Return _DTSN
        End Get
        Set(value As Integer)
            _DTSN = value
        End Set
    End Property

End Class
