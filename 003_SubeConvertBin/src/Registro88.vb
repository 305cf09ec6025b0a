''' <summary>
''' Reads one type 88 record of 24 bytes, at a given offset in a byte buffer, into either an
''' ArchivoBinario or a FileDataView. Both readers take the version from the byte at start+1 and
''' build the date from bytes start+6 to start+9. Each increments that calendar day's Registros
''' count in RegistrosPorFecha, adding the day's entry first when it is missing. Each then creates a
''' RegistroVisualizador88 display row holding version and date. No DTSN is read, and the row
''' reports type 88 with a fixed description.
''' </summary>
Class Registro88
    Inherits RegistroSube

    Public Sub New()
        ' Declared length of a type 88 record in bytes; the readers only reach offsets up to
        ' start+9, inside those 24.
        _Size = 24
    End Sub


    ''' <summary>
    ''' Keeps the version byte and accepts every value, so the readers' early exit is never taken.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        ' Bytes start+6 to start+9 are copied into a four-byte array for ReadDate; start stays
        ' unchanged.
        Dim fecha = ReadDate(
        {
         byteData(start + 6),
         byteData(start + 7),
         byteData(start + 8),
         byteData(start + 9)
        })
        ' The lookup drops the time of day, so all records of one calendar day share one counter.
        Dim RFecha2 = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault
        ' Only a day not yet in the list gets a new entry, created with the same date part the
        ' lookup compares against.
        If IsNothing(RFecha2) Then
            RFecha2 = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha2)
        End If
        RFecha2.Registros += 1
        ' The row gets the full date with time and the version; DTSN stays 0 because this reader
        ' does not read it.
        _RegistroVisualizador = New RegistroVisualizador88
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        ' Reads the date from the same fixed bytes as the ArchivoBinario reader.
        Dim fecha = ReadDate(
        {
         byteData(start + 6),
         byteData(start + 7),
         byteData(start + 8),
         byteData(start + 9)
        })
        Dim RFecha = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault
        If IsNothing(RFecha) Then
            ' This target counts into RegistrosFecha entries rather than RegistrosFecha2.
            RFecha = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha)
        End If
        RFecha.Registros += 1
        _RegistroVisualizador = New RegistroVisualizador88
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        Return True
    End Function


End Class
Public Class RegistroVisualizador88
    Implements IVisualizador

    ''' <summary>
    ''' Type code 88, the same for all instances.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 88
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Estado de memoria del dispositivo"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class
