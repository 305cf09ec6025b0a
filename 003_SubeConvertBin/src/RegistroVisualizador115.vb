''' <summary>
''' Display holder for a type 115 record. Registro115 fills only FECHA and RECORD_VERSION, so DTSN
''' keeps its default of 0.
''' </summary>
Public Class RegistroVisualizador115
    Implements IVisualizador

    Private _Fecha As Date
    Private _Version As String
    Private _DTSN As Integer

    ''' <summary>
    ''' Fixed code identifying the record type; every instance reports 115 whatever its fields hold.
    ''' </summary>
    Public ReadOnly Property TIPO() As Short Implements IVisualizador.TIPO
        Get
            Return 115
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            ' The label is fixed for the class and never changes with the record's contents.
            Return "Login/logout de operador RDC"
        End Get
    End Property

    ''' <summary>
    ''' FECHA has no Implements clause, so code working through IVisualizador cannot reach the date
    ''' and must use this concrete class.
    ''' </summary>
    Public Property FECHA() As Date
        Get
            Return _Fecha
        End Get
        Set(ByVal value As Date)
            _Fecha = value
        End Set
    End Property

    ''' <summary>
    ''' _Version holds Nothing until this setter runs, since nothing in the class assigns a default.
    ''' </summary>
    Public Property RECORD_VERSION() As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(ByVal value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN() As Integer Implements IVisualizador.DTSN
        Get
            Return _DTSN
        End Get
        Set(ByVal value As Integer)
            _DTSN = value
        End Set
    End Property

End Class
