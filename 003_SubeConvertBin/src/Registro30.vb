''' <summary>
''' Handles one type 30 record of 39 bytes, read from a byte buffer at a given offset into either an
''' ArchivoBinario or a FileDataView. Each reader stores the byte at start+1 as the version and
''' decodes the date from bytes start+6 to start+9. It adds one to that calendar day's entry in
''' RegistrosPorFecha, creating the entry when none matches. It then fills a RegistroVisualizador30
''' with version and date. DTSN is never read, and the display row returns type 30 and a fixed
''' description.
''' </summary>
Class Registro30
    Inherits RegistroSube

    Public Sub New()
        ' Declared length of a type 30 record in bytes; the readers here use only offsets up to
        ' start+9.
        _Size = 39
    End Sub


    ''' <summary>
    ''' Accepts any version byte, so both Leer methods always go on past their guard.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False

        ' The date comes from the fixed offsets 6 to 9 after start; start is read but not changed.
        Dim fecha = ReadDate(
        {
         byteData(start + 6),
         byteData(start + 7),
         byteData(start + 8),
         byteData(start + 9)
        })

        ' Compares on the date part only, so every record from one day increments the same entry.
        Dim RFecha2 = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault

        If IsNothing(RFecha2) Then
            RFecha2 = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha2)
        End If

        RFecha2.Registros += 1


        ' DTSN is left unset on this row and stays 0.
        _RegistroVisualizador = New RegistroVisualizador30
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False


        ' Uses the same four date bytes as the ArchivoBinario reader.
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
            ' A new RegistrosFecha is added only when no entry for this day exists yet, so the
            ' list keeps one entry per day this method can find.
            RFecha = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha)
        End If

        RFecha.Registros += 1

        _RegistroVisualizador = New RegistroVisualizador30
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha

        Return True
    End Function

End Class


Public Class RegistroVisualizador30
    Implements IVisualizador

    ''' <summary>
    ''' Type code 30 for every instance.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 30
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Rechazo ABT"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class
