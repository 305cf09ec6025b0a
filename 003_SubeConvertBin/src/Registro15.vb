''' <summary>
''' Reads one type 120-byte type 15 record, either into an ArchivoBinario or into a FileDataView.
''' Both readers store the byte at start+1 as the version and take the date from the four bytes at
''' start+6 to start+9. Each adds one to that day's entry in the target's RegistrosPorFecha,
''' creating the entry when none matches. Each then builds a RegistroVisualizador15 with version and
''' date, and neither reads DTSN.
''' </summary>
Class Registro15
    Inherits RegistroSube

    Public Sub New()
        ' Declared record length in bytes; the readers here only use offsets up to start+9 of it.
        _Size = 120
    End Sub
    ''' <summary>
    ''' Never rejects a version, so the early Return False in both readers is never taken.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        ' Bytes start+6 to start+9 go to ReadDate as a new four-byte array, so start stays
        ' pointing at the record's first byte.
        Dim fecha = ReadDate(
            {
             byteData(start + 6),
             byteData(start + 7),
             byteData(start + 8),
             byteData(start + 9)
            })
        ' The lookup compares calendar days. A record at 23:59 and one at 00:01 the next day land
        ' in two different entries.
        Dim RFecha2 = fileData.RegistrosPorFecha.Where(
                Function(x) x.Fecha = fecha.Date
                ).FirstOrDefault
        If IsNothing(RFecha2) Then
            RFecha2 = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha2)
        End If
        RFecha2.Registros += 1
        _RegistroVisualizador = New RegistroVisualizador15
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        ' DTSN is left unset here, so the display row carries the Integer default 0.
        Return True
    End Function

    ''' <summary>
    ''' Same steps as the ArchivoBinario reader, but counting into RegistrosFecha entries of the
    ''' FileDataView.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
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
            RFecha = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(RFecha)
        End If
        RFecha.Registros += 1
        _RegistroVisualizador = New RegistroVisualizador15
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        Return True
    End Function

End Class
