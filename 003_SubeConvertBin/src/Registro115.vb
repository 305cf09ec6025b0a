' Handles a 48-byte record whose only decoded content is a version byte and an event date-time.
' Each Leer overload checks the version and reads the date from bytes 6 to 9 past start. It then
' adds one to that day's counter in fileData.RegistrosPorFecha and leaves a
' RegistroVisualizador115 in _RegistroVisualizador. The two overloads differ only in the fileData
' type and its counter type, and neither adds a transaction row.
Imports SubeConvertBin.Tipos

Friend Class Registro115
    Inherits RegistroSube

    Public Sub New()
        MyBase.New()
        _Size = 48
    End Sub

    ''' <summary>
    ''' Keeps the byte at start + 1 as _Version and accepts every record, so the Not checks in Leer
    ''' never return False. It still has to run first because the visualizer copies _Version.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

#Region "Formato File"

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        If Not Me.VerificarVersion(byteData, start) Then
            Return False
        End If

        Dim fecha As Date = ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))

        ' Matching on fecha.Date groups by calendar day: records at 08:15 and 22:40 on one day
        ' share a single entry, which ends with Registros = 2. The list is searched linearly for
        ' each record.
        Dim regFecha As RegistrosFecha2 = (From x As RegistrosFecha2 In fileData.RegistrosPorFecha Where x.Fecha = fecha.Date).FirstOrDefault
        If IsNothing(regFecha) Then
            regFecha = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(regFecha)
        End If
        With regFecha
            .Registros += 1
        End With

        ' A new visualizer is made per call, replacing the one kept from the previous record.
        _RegistroVisualizador = New RegistroVisualizador115
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha

        Return True
    End Function

    ''' <summary>
    ''' Same steps as the overload above, run against a FileDataView and its RegistrosFecha entries.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        If Not Me.VerificarVersion(byteData, start) Then
            Return False
        End If

        Dim fecha As Date = ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))

        Dim regFecha As RegistrosFecha = (From x As RegistrosFecha In fileData.RegistrosPorFecha Where x.Fecha = fecha.Date).FirstOrDefault
        If IsNothing(regFecha) Then
            regFecha = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(regFecha)
        End If
        With regFecha
            .Registros += 1
        End With

        _RegistroVisualizador = New RegistroVisualizador115
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha

        Return True
    End Function

#End Region

End Class
