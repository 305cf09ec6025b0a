''' <summary>
''' Display descriptor for type 15 records. It carries only the type code, a fixed description, the
''' record date and its version.
''' </summary>
Public Class RegistroVisualizador15
    Implements IVisualizador

    ''' <summary>
    ''' Holds the full date and time of the record. If it is never assigned it keeps Date.MinValue.
    ''' </summary>
    Private _Fecha As Date
    Private _Version As String

    ''' <summary>
    ''' "Firma" de la representacion interna del registro
    ''' </summary>
    ''' <value>Tipo de registro "habilitado"</value>
    ''' <returns>Un entero</returns>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            ' Type code of this descriptor. It matches the number in the class name, as each of
            ' the other descriptors does.
            Return 15
        End Get
    End Property
    ''' <summary>
    ''' Descripcion del tipo de registro
    ''' </summary>
    ''' <returns>Descripcion del tipo de registro</returns>
    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            ' Fixed text shown for every type 15 record. It holds no data from the record itself.
            Return "Débito del purse sin confirmar"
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
            _Version = value
        End Set
    End Property
    ''' <value>
    ''' Corresponde al numero almacenado en el registro de hardware de la tarjeta. No existe ningun proceso o desarrollo conocido que utilice o represente el valor de esta propiedad.
    ''' </value>
    Public Property DTSN As Integer Implements IVisualizador.DTSN

End Class
