''' <summary>
''' Display descriptor created by Registro17 for each type 17 record it reads.
''' </summary>
Public Class RegistroVisualizador17
    Implements IVisualizador

    Private _Fecha As Date
    Private _Version As String

    ''' <summary>
    ''' "Firma" de la representacion interna del registro
    ''' </summary>
    ''' <value>Tipo de registro "habilitado"</value>
    ''' <returns>Un entero</returns>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            ' Type code matching Registro17. Each descriptor returns its own number.
            Return 17
        End Get
    End Property
    ''' <summary>
    ''' Descripcion del tipo de registro
    ''' </summary>
    ''' <returns>Descripcion del tipo de registro</returns>
    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            ' Fixed text, the same for every type 17 record.
            Return "Débito del purse"
        End Get
    End Property
    ''' <value>
    ''' Fecha a la que corresponde el registro
    ''' </value>
    ''' <remarks>
    ''' Se devuelve la fecha y hora a la que corresponde el registro
    ''' </remarks>
    Public Property FECHA As Date
        Get
            ' Full date and time passed in by Registro17, not only the day used for counting. If
            ' unset it stays at Date.MinValue.
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property
    ''' <value>
    ''' Version del registro
    ''' </value>
    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            ' Registro17 assigns the version byte read at start + 1 here.
            _Version = value
        End Set
    End Property
    ''' <value>
    ''' Corresponde al numero almacenado en el registro de hardware de la tarjeta. No existe ningun proceso o desarrollo conocido que utilice o represente el valor de esta propiedad.
    ''' </value>
    Public Property DTSN As Integer Implements IVisualizador.DTSN

End Class
