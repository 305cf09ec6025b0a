''' <summary>
''' Handles the 608-byte type 36 record the same way type 35 is handled. Its two Leer overloads, one
''' per file model, read the version byte and a four-byte date and add one to the count for that
''' calendar date, creating the date entry the first time that day appears. They then leave a
''' RegistroVisualizador36 holding version and date.
''' </summary>
Friend Class Registro36
    Inherits RegistroSube

    Public Sub New()
        MyBase.New()
        _Size = 608
    End Sub

    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        ' Any version value passes; it only feeds the visualizer.
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        Dim fecha As Date

        If Not VerificarVersion(byteData, start) Then
            Return False
        End If

        fecha = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

        ' Dates are matched on the date part only, so events at 08:00 and 22:30 of the same day
        ' share one entry and add 2 to its Registros.
        Dim fechaRegistro = (From t As RegistrosFecha2 In fileData.RegistrosPorFecha Where t.Fecha = fecha.Date).FirstOrDefault

        If IsNothing(fechaRegistro) Then
            fechaRegistro = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(fechaRegistro)
        End If

        fechaRegistro.Registros += 1

        _RegistroVisualizador = New RegistroVisualizador36
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha

        Return True

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        Dim fecha As Date

        If Not VerificarVersion(byteData, start) Then
            Return False
        End If

        fecha = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

        ' Same lookup against the FileDataView list, which holds RegistrosFecha rather than
        ' RegistrosFecha2.
        Dim fechaRegistro = (From t As RegistrosFecha In fileData.RegistrosPorFecha Where t.Fecha = fecha.Date).FirstOrDefault

        If IsNothing(fechaRegistro) Then
            fechaRegistro = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(fechaRegistro)
        End If

        fechaRegistro.Registros += 1

        _RegistroVisualizador = New RegistroVisualizador36
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha

        Return True

    End Function
End Class
