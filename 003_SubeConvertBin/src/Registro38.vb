''' <summary>
''' Reads a type 38 record, with its size set to 32, using only the version byte and the four date
''' bytes at offsets 6 to 9. Each Leer overload counts the record once in fileData's per-day buckets
''' and leaves a RegistroVisualizador38 holding the version and date in _RegistroVisualizador.
''' Neither overload writes a table row or touches any error counter, and exceptions from short
''' buffers are not caught.
''' </summary>
Friend Class Registro38
    Inherits RegistroSube

    Public Sub New()
        Me._Size = 32
    End Sub

    Protected Overrides Function VerificarVersion(ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        Me._Version = CShort(Me.Read1(byteData, start + 1))
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        If False = Me.VerificarVersion(byteData, start) Then
            Return False
        End If

        ' Only the date is decoded, from bytes 6-9 relative to start. Nothing else in the record
        ' is read, so no DTSN is available to pass on.
        Dim fecha As DateTime = Me.ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))

        Dim registros = (From c In fileData.RegistrosPorFecha
                         Where c.Fecha = fecha.Date).FirstOrDefault()
        If IsNothing(registros) Then
            registros = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(registros)
        End If
        registros.Registros += 1

        ' A new viewer is created on each call, replacing the previous one. Its DTSN is never
        ' assigned and stays 0.
        Me._RegistroVisualizador = New RegistroVisualizador38()
        Me._RegistroVisualizador.RECORD_VERSION = CStr(Me._Version)
        Me._RegistroVisualizador.FECHA = fecha

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        If False = Me.VerificarVersion(byteData, start) Then
            Return False
        End If

        Dim fecha As DateTime = Me.ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))

        Dim registros = (From c In fileData.RegistrosPorFecha
                         Where c.Fecha = fecha.Date).FirstOrDefault()
        If IsNothing(registros) Then
            registros = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(registros)
        End If
        registros.Registros += 1

        Me._RegistroVisualizador = New RegistroVisualizador38()
        Me._RegistroVisualizador.RECORD_VERSION = CStr(Me._Version)
        Me._RegistroVisualizador.FECHA = fecha

        Return True
    End Function
End Class

''' <summary>
''' TIPO and DESCRIPCION are constants; FECHA and RECORD_VERSION are the only properties that
''' Registro38.Leer fills.
''' </summary>
Public Class RegistroVisualizador38
    Implements IVisualizador

    Public ReadOnly Property TIPO() As Int16 Implements IVisualizador.TIPO
        Get
            Return 38
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Hotlist de SAM"
        End Get
    End Property


    Private _Fecha As DateTime
    Public Property FECHA() As DateTime
        Get
            Return Me._Fecha
        End Get
        Set(ByVal value As DateTime)
            Me._Fecha = value
        End Set
    End Property


    Private _Version As String
    Public Property RECORD_VERSION() As String Implements IVisualizador.RECORD_VERSION
        Get
            Return Me._Version
        End Get
        Set(ByVal value As String)
            Me._Version = value
        End Set
    End Property

    Private _DTSN As Integer
    Public Property DTSN() As Integer Implements IVisualizador.DTSN
        Get
            Return Me._DTSN
        End Get
        Set(ByVal value As Integer)
            Me._DTSN = value
        End Set
    End Property

End Class
