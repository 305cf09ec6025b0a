''' <summary>
''' Parses one type 18 record at offset start into either an ArchivoBinario or a FileDataView. Each
''' Leer overload reads the version, decodes a date from bytes start+6 to start+9 and adds to that
''' day's counter in the container's RegistrosPorFecha list. It finishes by building a
''' RegistroVisualizador18 for display.
''' </summary>
Friend Class Registro18
    Inherits RegistroSube

    Sub New()
        MyBase.New
        ' Sets this type's record length to 54 bytes.
        _Size = 54
    End Sub

    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = CShort(Read1(byteData, start + 1))
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then
            Return False
        End If

        ' ReadDate receives the four date bytes in file order. Byte start+1 holds the version and
        ' was already read by VerificarVersion.
        Dim fecha As Date = ReadDate({byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

        Dim registro As RegistrosFecha2
        registro = (From x As RegistrosFecha2 In fileData.RegistrosPorFecha
                   Where x.Fecha = fecha.Date).FirstOrDefault
        If IsNothing(registro) Then
            registro = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(registro)
        End If
        With registro
            .Registros += 1
        End With

        _RegistroVisualizador = New RegistroVisualizador18
        ' _Version is a Short and RECORD_VERSION is a String, so a version byte of 2 is stored as
        ' "2".
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        Return True

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean

        If VerificarVersion(byteData, start) = False Then
            Return False
        End If

        Dim fecha As Date = ReadDate({byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

        Dim registro As RegistrosFecha
        registro = (From x As RegistrosFecha In fileData.RegistrosPorFecha
                   Where x.Fecha = fecha.Date).FirstOrDefault
        If IsNothing(registro) Then
            registro = New RegistrosFecha(fecha.Date)
            ' Adding the new bucket to the list lets later records with the same date find it
            ' instead of creating a duplicate.
            fileData.RegistrosPorFecha.Add(registro)
        End If
        With registro
            .Registros += 1
        End With

        _RegistroVisualizador = New RegistroVisualizador18
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = fecha
        Return True

    End Function

End Class
