''' <summary>
''' End-of-communication record. Its length is set by its version, and its date is used as the
''' file's reference date.
''' </summary>
Class Registro99
    Inherits RegistroSube


    Sub New()
        _Size = 0 'Registro de longitud variable, dependiendo la versión
    End Sub

    ''' <summary>
    ''' Sets _Size: version 1 is 30 bytes, version 2 is 50, version 3 is 62. Other versions leave
    ''' _Size as it was and reject the record.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean

        Dim version As Integer
        ' The index throws on a buffer too short for offset 1. Leer runs this inside its Try.
        version = ReadBYTE({byteData(start + 1)})
        _Version = version

        Select Case version

            Case 1
                _Size = 30
            Case 2
                _Size = 50
            Case 3
                _Size = 62
            Case Else
                _MessageError = String.Concat(
                    "El registro 99 en la posición ", start, " leído tiene una versión no soportada (", version, ")")
                Return False
        End Select

        Return True
    End Function


    ''' <summary>
    ''' Only the FileDataView overload sets FechaConfiguracion. This one only counts the record by
    ''' day.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        Try
            If VerificarVersion(byteData, start) = False Then Return False

            'v3.36.1.0 ------------------------------------------------------------------------
            'El dato de FECHA debería estar en el registro 50 (fecha de generación del archivo),
            'pero por un error del hard, llega en cero y asigna como fecha de liquidación el
            'valor "1 de enero de 2000".
            'Para solucionar esto, se obtiene "la fecha" del registro 99 (único registro
            'presente en TODOS los archivos generados), y en base a esto se asigna la fecha
            'de liquidación correcta.
            'Esto solo aplicaría con archivos nuevos (wvc).
            Dim fecha As Date
            ' Unlike record 86, the date here starts at offset 2, right after the type and version
            ' bytes.
            fecha = ReadDate({byteData((start + 2)), byteData((start + 3)), byteData((start + 4)), byteData((start + 5))})

            'lleno los registros por fecha - la llave es la FECHA DEL RESUMEN de ventas y no la fecha de generación del archivo
            Dim rf As RegistrosFecha2
            rf = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(rf) Then
                rf = New RegistrosFecha2(fecha.Date)
                fileData.RegistrosPorFecha.Add(rf)
            End If
            rf.Registros += 1

            _RegistroVisualizador = New RegistroVisualizador99 With {
             .RECORD_VERSION = CStr(_Version),
             .FECHA = fecha
            }

            Return True

        Catch ex As Exception
            _MessageError = $"Error con lectura de registro 99 en posición {start}: {ex.Message}"
            Return False
        End Try

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        Try
            If VerificarVersion(byteData, start) = False Then Return False

            'v3.36.1.0 ------------------------------------------------------------------------
            'El dato de FECHA debería estar en el registro 50 (fecha de generación del archivo),
            'pero por un error del hard, llega en cero y asigna como fecha de liquidación el
            'valor "1 de enero de 2000".
            'Para solucionar esto, se obtiene "la fecha" del registro 99 (único registro
            'presente en TODOS los archivos generados), y en base a esto se asigna la fecha
            'de liquidación correcta.
            'Esto solo aplicaría con archivos nuevos (wvc).
            Dim fecha As Date
            fecha = ReadDate({byteData((start + 2)), byteData((start + 3)), byteData((start + 4)), byteData((start + 5))})
            ' Each record 99 read overwrites this value, so with several in a file the last one
            ' wins.
            fileData.FechaConfiguracion = fecha

            'lleno los registros por fecha - la llave es la FECHA DEL RESUMEN de ventas y no la fecha de generación del archivo
            Dim rf As RegistrosFecha
            rf = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(rf) Then
                rf = New RegistrosFecha(fecha.Date)
                fileData.RegistrosPorFecha.Add(rf)
            End If
            rf.Registros += 1

            _RegistroVisualizador = New RegistroVisualizador99 With {
             .RECORD_VERSION = CStr(_Version),
             .FECHA = fecha
            }

            Return True

        Catch ex As Exception
            ' start is never changed in this method, so the position reported is the record's
            ' first byte.
            _MessageError = $"Error con lectura de registro 99 en posición {start}: {ex.Message}"
            Return False
        End Try

    End Function

End Class
