''' <summary>
''' Declares a record kind of size zero whose two Leer methods accept any input and do nothing. They
''' return True without reading bytes, touching RegistrosPorFecha or setting a display row. The
''' nested RegistroVisualizador0 reports type 0 and an empty description.
''' </summary>
Class RegistroNo
    Inherits RegistroSube

    Public Sub New()
        ' A declared size of zero bytes.
        _Size = 0
    End Sub


    ''' <summary>
    ''' Reads the byte at start+1 as the version, but neither Leer here calls it.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)

        Return True
    End Function

    ''' <summary>
    ''' Returns success without reading the buffer or changing fileData or the display row.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        Return True

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean

        Return True
    End Function




    ''' <summary>
    ''' Display row with type code 0, empty description and unset date, version and DTSN.
    ''' </summary>
    Public Class RegistroVisualizador0
        Implements IVisualizador

        Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
            Get
                Return ""
            End Get
        End Property

        Public Property FECHA As Date

        Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

        Public Property DTSN As Integer Implements IVisualizador.DTSN
    End Class
End Class
