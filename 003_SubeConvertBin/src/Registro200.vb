''' <summary>
''' Handles type-200 records, shown as "Reposo", by taking the version from the byte after start and
''' a timestamp from bytes 6 to 9. The record is counted under its calendar day in the shared
''' RegistrosPorFecha list, and a RegistroVisualizador200 exposes its version and timestamp. Both
''' Leer overloads do identical work for ArchivoBinario and FileDataView, and no other bytes are
''' decoded.
''' </summary>
Friend Class Registro200
  Inherits RegistroSube

  Public Sub New()
    Me._Size = 12
  End Sub

  ''' <summary>
  ''' Accepts any version; the byte after start is only recorded.
  ''' </summary>
  Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
    Me._Version = CType(Read1(byteData, start + 1), Short)
    Return True
  End Function

  ''' <summary>
  ''' There is no Try here, so an index beyond the end of byteData propagates to the caller rather
  ''' than returning False.
  ''' </summary>
  Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
    If Not VerificarVersion(byteData, start) Then Return False

    ' The timestamp comes from the four bytes at offsets 6 to 9 from start. Bytes 2 to 5 are not
    ' read.
    Dim fecha As Date = Me.ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

    'registros por fecha para validación
    Dim registrosDeFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault()

    ' The first record of a calendar day creates its bucket; later ones only increment it.
    If (IsNothing(registrosDeFecha)) Then
      registrosDeFecha = New RegistrosFecha2(fecha.Date)
      fileData.RegistrosPorFecha.Add(registrosDeFecha)
    End If

    registrosDeFecha.Registros += 1

    ' DTSN is never set, so the display record keeps its default 0.
    Me._RegistroVisualizador = New RegistroVisualizador200
    Me._RegistroVisualizador.RECORD_VERSION = Me._Version
    Me._RegistroVisualizador.FECHA = fecha

    Return True
  End Function

  ''' <summary>
  ''' Same steps as the ArchivoBinario overload, against the FileDataView state.
  ''' </summary>
  Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
    If Not VerificarVersion(byteData, start) Then Return False

    Dim fecha As Date = Me.ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

    'registros por fecha para validación
    Dim registrosDeFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault()

    If (IsNothing(registrosDeFecha)) Then
      registrosDeFecha = New RegistrosFecha(fecha.Date)
      fileData.RegistrosPorFecha.Add(registrosDeFecha)
    End If

    registrosDeFecha.Registros += 1

    Me._RegistroVisualizador = New RegistroVisualizador200
    Me._RegistroVisualizador.RECORD_VERSION = Me._Version
    Me._RegistroVisualizador.FECHA = fecha

    Return True
  End Function
End Class

Public Class RegistroVisualizador200
  Implements IVisualizador

  Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
    Get
      Return 200
    End Get
  End Property

  Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
    Get
      Return ("Reposo")
    End Get
  End Property

  Private _Fecha As DateTime
  Public Property FECHA As DateTime
    Get
      Return _Fecha
    End Get
    Set(value As DateTime)
      _Fecha = value
    End Set
  End Property

  Private _Version As String
  Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
    Get
      Return _Version
    End Get
    Set(value As String)
      _Version = value
    End Set
  End Property

  Private _DTSN As Integer
  Public Property DTSN As Integer Implements IVisualizador.DTSN
    Get
      Return _DTSN
    End Get
    Set(value As Integer)
      _DTSN = value
    End Set
  End Property
End Class
