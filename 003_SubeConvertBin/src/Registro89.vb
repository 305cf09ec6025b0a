''' <summary>
''' Parses a type-89 device event record whose length depends on its version byte: version 2 takes
''' 20 bytes and version 3 takes 22. VerificarVersion must run first because it sets _Size and
''' _Version. Each Leer then decodes the sequence number, the date and the event fields, adds the
''' record to a per-day bucket, counts power-up events and builds a RegistroVisualizador89. The
''' FileDataView overload also appends one row to the transaction table and takes the file-level
''' columns from the view itself. Failures become _MessageError and a False result, not an
''' exception.
''' </summary>
Class Registro89
    Inherits RegistroSube


    Sub New()
        ' Zero is a placeholder, since the real size is known only after VerificarVersion reads
        ' the version byte.
        _Size = 0 'Registro de longitud variable, dependiendo la versión
    End Sub

    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        'Version es de longitud variable, dependiendo la cantidad de dispositivos que intervienen
        'en la transacción (Batch).

        Dim version As Integer
        version = ReadBYTE({byteData(start + 1)})
        _Version = version

        ' For example, a version byte of 3 sets _Size to 22, while 4 leaves _Size as it was and
        ' returns False with a message ending in (4).
        Select Case version
            Case 2
                _Size = 20
            Case 3
                _Size = 22
            Case Else
                _MessageError = String.Concat(
                    "El registro 89 en la posición ", start, " leído tiene una versión no soportada (", version, ")")
                Return False
        End Select

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
        Try
            If VerificarVersion(byteData, start) = False Then Return False
            ' Steps past the byte at start and the version byte at start+1, so the field reads
            ' begin at the third byte.
            start = (start + 2)

            Dim DTSN As Integer
            Dim fecha As Date
            Dim eventType As Integer
            Dim eventSource As Integer
            Dim eventDestination As Integer
            Dim eventCode As Integer
            Dim eventErrorCode As Integer

            ' Every read gets the same start variable, so the field offsets follow from how the
            ' Read helpers handle that argument. Version 3's two extra bytes are not read here and
            ' matter only through _Size.
            DTSN = Read4(byteData, start)
            fecha = ReadDate(byteData, start)
            eventType = Read1(byteData, start)
            eventSource = Read1(byteData, start)
            eventDestination = Read1(byteData, start)

            ' Moves start forward by one byte before the two-byte event code and error code are
            ' read.
            start = (start + 1)
            eventCode = Read2(byteData, start)
            eventErrorCode = Read2(byteData, start)

            'lleno los registros por fecha
            Dim rf As RegistrosFecha2
            ' A bucket is created only when none has the same date part, so records from a day
            ' that is already present reuse its entry.
            rf = fileData.RegistrosPorFecha.Where(Function(p) p.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(rf) Then
                rf = New RegistrosFecha2(fecha.Date)
                fileData.RegistrosPorFecha.Add(rf)
            End If
            rf.Registros += 1

            'agrego la cantidad de reg powerup si el evento es el 200 (reset por PowerUp)
            If eventErrorCode = 200 Then
                fileData.RegistrosPowerUp += 1
                rf.RegistrosPowerUp += 1
            End If

            _RegistroVisualizador = New RegistroVisualizador89 With {
             .RECORD_VERSION = CStr(_Version),
             .DTSN = DTSN,
             .FECHA = fecha,
             .EVENT_TYPE = eventType,
             .EVENT_SOURCE = eventSource,
             .EVENT_DESTINATION = eventDestination,
             .EVENT_CODE = eventCode,
             .EVENT_ERROR_CODE = eventErrorCode
                                                                        }

            Return True

        Catch ex As Exception
            ' By this point start already includes the two-byte step, so the reported position is
            ' not the record's first byte.
            _MessageError = $"Error con lectura de registro 89 en posición {start}: {ex.Message}"
            Return False
        End Try

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
        Try
            If VerificarVersion(byteData, start) = False Then Return False
            start = (start + 2)

            Dim DTSN As Integer
            Dim fecha As Date
            Dim eventType As Integer
            Dim eventSource As Integer
            Dim eventDestination As Integer
            Dim eventCode As Integer
            Dim eventErrorCode As Integer

            DTSN = Read4(byteData, start)
            fecha = ReadDate(byteData, start)
            eventType = Read1(byteData, start)
            eventSource = Read1(byteData, start)
            eventDestination = Read1(byteData, start)

            start = (start + 1)
            eventCode = Read2(byteData, start)
            eventErrorCode = Read2(byteData, start)

            'lleno los registros por fecha
            Dim rf As RegistrosFecha
            rf = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(rf) Then
                rf = New RegistrosFecha(fecha.Date)
                fileData.RegistrosPorFecha.Add(rf)
            End If
            rf.Registros += 1

            'agrego la cantidad de reg powerup si el evento es el 200 (reset por PowerUp)
            If eventErrorCode = 200 Then
                ' This overload updates counters with different names from the ArchivoBinario ones
                ' but follows the same rule.
                fileData.cantidadRegistrosPowerUp += 1
                rf.PowerUp += 1
            End If

            ' guardo la fila en el datatable
            Dim row As DataRow = fileData.TableFileTransactionData.NewRow
            row.Item("C_ARCHIVO") = fileData.Archivo
            row.Item("C_DISPOSITIVO") = fileData.Dispositivo
            row.Item("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
            row.Item("C_INTERNO") = fileData.Interno
            row.Item("C_RAMAL") = fileData.Ramal
            row.Item("C_EMPRESA") = fileData.Empresa
            row.Item("C_LINEA") = fileData.Linea
            ' The date and the time go into separate text columns. A time of 14:05:09 becomes
            ' 140509, and the date text follows the current culture's short date format.
            row.Item("C_FECHA_EVENTO") = fecha.ToShortDateString
            row.Item("C_HORA_EVENTO") = fecha.ToString("HHmmss")
            ' The type column is always 89. The card, error and before/after date columns are
            ' DBNull because this record carries none of them.
            row.Item("C_TIPO_TRANSACCION") = 89
            row.Item("C_ERROR_TRANSACCION") = DBNull.Value
            row.Item("C_TARJETA_INTERNO") = DBNull.Value
            row.Item("C_TARJETA_EXTERNO") = DBNull.Value
            ' The position comes from the view's last stored latitude and longitude, not from this
            ' record.
            row.Item("C_LATITUD") = fileData.UltimaLatitud
            row.Item("C_LONGITUD") = fileData.UltimaLongitud
            row.Item("C_FECHA_ANTERIOR") = DBNull.Value
            row.Item("C_FECHA_POSTERIOR") = DBNull.Value
            fileData.TableFileTransactionData.Rows.Add(row)

            _RegistroVisualizador = New RegistroVisualizador89 With {
             .RECORD_VERSION = CStr(_Version),
             .DTSN = DTSN,
             .FECHA = fecha,
             .EVENT_TYPE = eventType,
             .EVENT_SOURCE = eventSource,
             .EVENT_DESTINATION = eventDestination,
             .EVENT_CODE = eventCode,
             .EVENT_ERROR_CODE = eventErrorCode
                                                                        }

            Return True

        Catch ex As Exception
            _MessageError = $"Error con lectura de registro 89 en posición {start}: {ex.Message}"
            Return False
        End Try

    End Function

End Class
