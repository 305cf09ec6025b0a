' Decodes a 52-byte record carrying a DTSN, an event date-time, two card serial numbers and an
' operator id. Each Leer overload overwrites fileData.Legajo when the operator id is nonzero and
' adds one to that day's counter in fileData.RegistrosPorFecha. It then appends one transaction
' row typed 161 and finishes with a RegistroVisualizador161 in _RegistroVisualizador. The
' ArchivoBinario overload walks the bytes with sequential reads on start, while the FileDataView
' overload indexes fixed offsets and fills the wider C_ column set. Any exception becomes
' _MessageError and a False result.
Imports SubeConvertBin.Tipos

Friend Class Registro161
    Inherits RegistroSube

    Public Sub New()
        MyBase.New()
        _Size = 52
    End Sub

    ''' <summary>
    ''' Takes the byte at start + 1 as _Version and accepts every record.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

#Region " Formato Archivo "

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        Try
            If Not Me.VerificarVersion(byteData, start) Then
                Return False
            End If
            ' Skips the first two bytes, already covered by the version check, so the walk begins
            ' at offset 2.
            start += 2
            ' Every read below is passed the same start variable, so the reads line up only if
            ' each ReadN moves it by N bytes (ReadDate by four, ReadByte7 by seven). On that
            ' basis, DTSN is at 2, date at 6, card serial at 14, internal serial at 19 and
            ' operator id at 44. The walk then ends at 52, matching _Size and the FileDataView
            ' offsets. Calls with discarded results stand for fields passed over.
            Dim dtsn As Int32 = Read4(byteData, start)
            Dim fecha As Date = ReadDate(byteData, start)
            Read2(byteData, start)
            Read1(byteData, start)
            Read1(byteData, start)
            Dim cardSerialNumber As Int32 = Read4(byteData, start)
            Read1(byteData, start)
            Dim cardInterSerialNumber As Integer = ReadByte7(byteData, start)
            Read1(byteData, start)
            Read1(byteData, start)
            Read2(byteData, start)
            Read2(byteData, start)
            Read1(byteData, start)
            ' Moves past one byte with no read call; in the walk above this is offset 33, between
            ' the byte read at 32 and the pair at 34.
            start += 1
            Read2(byteData, start)
            Read2(byteData, start)
            Read4(byteData, start)
            Read1(byteData, start)
            Read1(byteData, start)
            Dim operatorId As Int32 = Read4(byteData, start)
            Read4(byteData, start)

            ' A zero id leaves fileData.Legajo as it was, while a nonzero id replaces it, so
            ' across several such records the last nonzero id wins.
            If operatorId <> 0 Then fileData.Legajo = operatorId

            ' Legajo and this counter change before the row is built, so if a later step throws,
            ' the method returns False but these changes remain.
            Dim regFecha As RegistrosFecha2 = (From x As RegistrosFecha2 In fileData.RegistrosPorFecha Where x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(regFecha) Then
                regFecha = New RegistrosFecha2(fecha.Date)
                fileData.RegistrosPorFecha.Add(regFecha)
            End If
            With regFecha
                .Registros += 1
            End With

            Dim r As DataRow = fileData.TablaVentasTransacciones.NewRow
            r.Item("Archivo") = fileData.Archivo
            r.Item("DTSN") = dtsn
            r.Item("FechaHoraEvento") = fecha
            r.Item("TipoTransaccion") = 161
            r.Item("TarjetaExterno") = cardSerialNumber
            r.Item("TarjetaInterno") = cardInterSerialNumber
            r.Item("CodigoRechazo") = DBNull.Value
            r.Item("Latitud") = fileData.UltimaLatitud
            r.Item("Longitud") = fileData.UltimaLongitud
            ' Adding r.ItemArray makes the table build a new row from the values, so r itself
            ' stays detached and later edits to it do not reach the table.
            fileData.TablaVentasTransacciones.Rows.Add(r.ItemArray)

            Dim regVisu As New RegistroVisualizador161
            With regVisu
                .RECORD_VERSION = _Version
                .DTSN = dtsn
                .FECHA = fecha
                .CARD_SERIAL_NUMBER = cardSerialNumber
                .CARD_INTERNAL_SERIAL_NUMBER = cardInterSerialNumber
                .OPERATOR_ID = operatorId
                _RegistroVisualizador = regVisu
            End With

            Return True
        Catch ex As Exception
            ' After the += 2 step start no longer points at the record's first byte, so the
            ' position in this message is wherever the walk had got to.
            _MessageError = String.Format("Error con lectura de registro 161 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the same fields at fixed offsets from start, leaving start itself unchanged.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        Try
            If Not Me.VerificarVersion(byteData, start) Then
                Return False
            End If
            Dim dtsn As Int32 = ReadDWORD(byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5))
            Dim fecha As Date = ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))
            Dim cardSerialNumber As Int32 = ReadDWORD(byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17))
            Dim cardInterSerialNumber As String = ReadByte7(byteData(start + 19), byteData(start + 20), byteData(start + 21), byteData(start + 22), byteData(start + 23), byteData(start + 24), byteData(start + 25))
            ' The operator id is at bytes 44-47. A failure in any of these four reads is
            ' reported with the record's start offset, which is unchanged in this overload.
            Dim operatorId As Int32 = ReadDWORD(byteData(start + 44), byteData(start + 45), byteData(start + 46), byteData(start + 47))

            If operatorId <> 0 Then fileData.Legajo = operatorId

            Dim regFecha As RegistrosFecha = (From x As RegistrosFecha In fileData.RegistrosPorFecha Where x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(regFecha) Then
                regFecha = New RegistrosFecha(fecha.Date)
                fileData.RegistrosPorFecha.Add(regFecha)
            End If
            With regFecha
                .Registros += 1
            End With

            ' File-level values from fileData are copied into each row next to the record's own
            ' date, time, card numbers and the position fileData holds at that moment.
            ' C_ERROR_TRANSACCION, C_FECHA_ANTERIOR and C_FECHA_POSTERIOR stay DBNull.
            Dim r As DataRow = fileData.TableFileTransactionData.NewRow
            r.Item("C_ARCHIVO") = fileData.Archivo
            r.Item("C_DISPOSITIVO") = fileData.Dispositivo
            r.Item("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
            r.Item("C_INTERNO") = fileData.Interno
            r.Item("C_RAMAL") = fileData.Ramal
            r.Item("C_EMPRESA") = fileData.Empresa
            r.Item("C_LINEA") = fileData.Linea
            ' The date is stored as culture-dependent short-date text, and the time separately as
            ' 24-hour digits with no separators: 14:05:09 gives "140509".
            r.Item("C_FECHA_EVENTO") = fecha.ToShortDateString
            r.Item("C_HORA_EVENTO") = fecha.ToString("HHmmss")
            r.Item("C_TIPO_TRANSACCION") = 161
            r.Item("C_ERROR_TRANSACCION") = DBNull.Value
            r.Item("C_TARJETA_INTERNO") = cardInterSerialNumber
            r.Item("C_TARJETA_EXTERNO") = cardSerialNumber
            r.Item("C_LATITUD") = fileData.UltimaLatitud
            r.Item("C_LONGITUD") = fileData.UltimaLongitud
            r.Item("C_FECHA_ANTERIOR") = DBNull.Value
            r.Item("C_FECHA_POSTERIOR") = DBNull.Value
            ' Here r itself is added, so the filled object becomes the attached row.
            fileData.TableFileTransactionData.Rows.Add(r)

            Dim regVisu As New RegistroVisualizador161
            With regVisu
                .RECORD_VERSION = _Version
                .DTSN = dtsn
                .FECHA = fecha
                .CARD_SERIAL_NUMBER = cardSerialNumber
                .CARD_INTERNAL_SERIAL_NUMBER = cardInterSerialNumber
                .OPERATOR_ID = operatorId
                _RegistroVisualizador = regVisu
            End With

            Return True
        Catch ex As Exception
            _MessageError = String.Format("Error con lectura de registro 161 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

#End Region

End Class
