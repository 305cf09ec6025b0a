' Handles a 114-byte record from which only the version byte and a timestamp are decoded. Each
' Leer overload reads the timestamp from bytes 6 to 9 past start and adds one to that day's
' counter in fileData.RegistrosPorFecha, creating the entry on first use. It then leaves a
' RegistroVisualizador152 with version and timestamp in _RegistroVisualizador. The remaining bytes
' of the record are not read, and nothing is written to a transaction table.
Imports SubeConvertBin.Tipos

Friend Class Registro152
    Inherits RegistroSube

    Public Sub New()
        MyBase.New()
        _Size = 114
    End Sub

    ''' <summary>
    ''' Stores the byte after the record's first byte as _Version and never rejects, so the version
    ''' guard in Leer always passes.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

#Region " Formato Archivo "

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        If Not Me.VerificarVersion(byteData, start) Then
            Return False
        End If

        Dim timeStamp As Date = ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))
        ' Only the date part is compared, so a timestamp of 23:59 and one of 00:01 the next day
        ' land in two different entries.
        Dim regFecha As RegistrosFecha2 = (From x As RegistrosFecha2 In fileData.RegistrosPorFecha Where x.Fecha = timeStamp.Date).FirstOrDefault
        If IsNothing(regFecha) Then
            regFecha = New RegistrosFecha2(timeStamp.Date)
            fileData.RegistrosPorFecha.Add(regFecha)
        End If
        With regFecha
            .Registros += 1
        End With

        ' The visualizer keeps the full timestamp, time included, while the counter above only
        ' kept its date.
        _RegistroVisualizador = New RegistroVisualizador152
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = timeStamp

        Return True
    End Function

    ''' <summary>
    ''' Mirrors the ArchivoBinario overload, but uses FileDataView and RegistrosFecha.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        If Not Me.VerificarVersion(byteData, start) Then
            Return False
        End If

        Dim timeStamp As Date = ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))
        Dim regFecha As RegistrosFecha = (From x As RegistrosFecha In fileData.RegistrosPorFecha Where x.Fecha = timeStamp.Date).FirstOrDefault
        If IsNothing(regFecha) Then
            regFecha = New RegistrosFecha(timeStamp.Date)
            fileData.RegistrosPorFecha.Add(regFecha)
        End If
        With regFecha
            .Registros += 1
        End With

        _RegistroVisualizador = New RegistroVisualizador152
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = timeStamp

        Return True
    End Function

#End Region

End Class
