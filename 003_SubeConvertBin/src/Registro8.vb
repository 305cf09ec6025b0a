''' <summary>
''' Reads record code 8. The version byte right after the code sets the record length: version 1 is
''' 129 bytes, version 2 is 133, and any other version is rejected. Size stays 0 until
''' VerificarVersion has run, so callers should read it only after Leer. Each Leer overload counts
''' the record under its calendar day in RegistrosPorFecha and builds a RegistroVisualizador8 with
''' the version and date.
''' </summary>
Class Registro8
    Inherits RegistroSube

    Public Sub New()
        _Size = 0
    End Sub

    ''' <summary>
    ''' Sets both _Version and _Size and returns False with a message for an unsupported version.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        '       01 Codigo de registro
        'Byte 1 01 Versión

        _Version = Read1(byteData, start + 1)
        If _Version = 1 Then
            _Size = 129
        ElseIf _Version = 2 Then
            _Size = 133
        Else
            _MessageError = "El registro 8 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
            Return False
        End If

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData As Byte(), start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        '       01 Codigo de registro
        '       01 Versión
        start += 2
        'Bytes 51 reservados
        start += 51
        'Byte 4 datosServidorNI Número interno de cabecera
        Dim dtsn = Read4(byteData, start)
        'Byte 4 datosServidorFecha Fecha yyyy/mm/dd hh:mm:ss
        Dim fechaMovimiento = ReadDate(byteData, start)

        ' Records are grouped by the date without its time part, so all records of one day share
        ' one counter. A missing counter is created on first use.
        Dim regFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fechaMovimiento.Date).FirstOrDefault()
        If IsNothing(regFecha) Then
            regFecha = New RegistrosFecha2(fechaMovimiento.Date)
            fileData.RegistrosPorFecha.Add(regFecha)
        End If
        With regFecha
            .Registros += 1
        End With

        _RegistroVisualizador = New RegistroVisualizador8
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fechaMovimiento
        _RegistroVisualizador.DTSN = dtsn
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData As Byte(), start As Integer) As Boolean
        If Not VerificarVersion(byteData, start) Then Return False
        ' The four date bytes sit at offsets 57 to 60, after the code, the version, the 51
        ' reserved bytes and the 4-byte DTSN.
        Dim bytesFechaVendido(3) As Byte
        bytesFechaVendido(0) = byteData(start + 57)
        bytesFechaVendido(1) = byteData(start + 58)
        bytesFechaVendido(2) = byteData(start + 59)
        bytesFechaVendido(3) = byteData(start + 60)

        Dim fechaMovimiento = ReadDate(bytesFechaVendido)

        Dim regFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fechaMovimiento.Date).FirstOrDefault()
        If IsNothing(regFecha) Then
            regFecha = New RegistrosFecha(fechaMovimiento.Date)
            fileData.RegistrosPorFecha.Add(regFecha)
        End If
        With regFecha
            .Registros += 1
        End With

        _RegistroVisualizador = New RegistroVisualizador8
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fechaMovimiento
        Return True
    End Function

End Class
