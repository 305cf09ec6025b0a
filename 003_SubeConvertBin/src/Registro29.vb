''' <summary>
''' Decodes one type 29 record of 36 bytes from a byte buffer for either an ArchivoBinario or a
''' FileDataView target. Both readers take the version from the byte at start+1 and build the date
''' from bytes start+6 to start+9. Each then finds or creates the entry for that calendar day in
''' RegistrosPorFecha and increments its Registros. Each stores version and date on a new
''' RegistroVisualizador29 display row. DTSN is not read, so the row's DTSN stays 0. The display row
''' reports type 29 and a fixed description text.
''' </summary>
Class Registro29
    Inherits RegistroSube

    Public Sub New()
        ' Declared length of a type 29 record in bytes; only the first ten bytes are touched here.
        _Size = 36
    End Sub


    ''' <summary>
    ''' Reads the version and always succeeds, whatever the byte holds.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False

        ' The four date bytes sit at fixed offsets from start, and start itself is not moved.
        Dim fecha = ReadDate(
                        {
                         byteData(start + 6),
                         byteData(start + 7),
                         byteData(start + 8),
                         byteData(start + 9)
                        })

        ' Finds the entry for the record's calendar day by a linear scan; the time of day is
        ' dropped before comparing.
        Dim RFecha2 = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault

        ' Creates the day's entry only when the scan found none. Three records on one day
        ' therefore leave one entry with Registros equal to 3.
        If IsNothing(RFecha2) Then
            RFecha2 = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha2)
        End If

        RFecha2.Registros += 1


        ' The display row gets version and full date with time, while the day counter above used
        ' only the date part.
        _RegistroVisualizador = New RegistroVisualizador29
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha


        Return True

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False


        ' Identical byte positions to the ArchivoBinario reader, so both targets see the same date
        ' for a record.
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
            ' This target keeps RegistrosFecha entries, not the RegistrosFecha2 entries of
            ' ArchivoBinario.
            RFecha = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha)
        End If

        RFecha.Registros += 1


        _RegistroVisualizador = New RegistroVisualizador29
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha


        Return True

    End Function

End Class

Public Class RegistroVisualizador29
    Implements IVisualizador

    ''' <summary>
    ''' Type code 29, fixed for all instances.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 29
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Detección en HotList ABT"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class
