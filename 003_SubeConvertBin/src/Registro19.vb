' Decodes a 60-byte record holding a DTSN, an event date-time, a card serial and an internal
' serial, with no operator field. Each Leer overload reads fixed offsets from start and appends
' one transaction row typed 19 with fileData's file-level values and position. It then adds one to
' that day's counter in fileData.RegistrosPorFecha and leaves a RegistroVisualizador19 in
' _RegistroVisualizador. The ArchivoBinario overload fills TablaVentasTransacciones and the
' FileDataView one the C_ columns of TableFileTransactionData. Exceptions become _MessageError and
' a False result.
Imports SubeConvertBin.Tipos

Friend Class Registro19
    Inherits RegistroSube

    Public Sub New()
        MyBase.New()
        _Size = 60
    End Sub

    ''' <summary>
    ''' Keeps the byte at start + 1 as _Version and never rejects a record, so the guards in both
    ''' Leer overloads always pass.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

#Region " Formato Archivo "

    ''' <summary>
    ''' The highest byte read is start + 25, so a buffer shorter than that from start throws and the
    ''' Catch turns it into False.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        Try
            If Not Me.VerificarVersion(byteData, start) Then
                Return False
            End If
            ' Layout relative to start: DTSN in bytes 2-5, date in 6-9, card serial in 14-17,
            ' internal serial in 19-25. Bytes 10-13 and 18 are skipped.
            Dim dtsn As Int32 = ReadDWORD(byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5))
            Dim fecha As Date = ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))
            Dim cardSerialNumber As Int32 = ReadDWORD(byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17))
            Dim cardInterSerialNumber As String = ReadByte7(byteData(start + 19), byteData(start + 20), byteData(start + 21), byteData(start + 22), byteData(start + 23), byteData(start + 24), byteData(start + 25))

            ' The row is added before the day counter is touched, so if a later step throws, the
            ' row stays in the table even though the method returns False.
            Dim r As DataRow = fileData.TablaVentasTransacciones.NewRow
            r.Item("Archivo") = fileData.Archivo
            r.Item("DTSN") = dtsn
            r.Item("FechaHoraEvento") = fecha
            r.Item("TipoTransaccion") = 19
            r.Item("TarjetaExterno") = cardSerialNumber
            r.Item("TarjetaInterno") = cardInterSerialNumber
            r.Item("CodigoRechazo") = DBNull.Value
            ' Latitud and Longitud take whatever position fileData holds when this record is read;
            ' none of this record's bytes feed them.
            r.Item("Latitud") = fileData.UltimaLatitud
            r.Item("Longitud") = fileData.UltimaLongitud
            ' Rows.Add with ItemArray builds a new row from the values, leaving r detached.
            fileData.TablaVentasTransacciones.Rows.Add(r.ItemArray)

            ' Grouping is by fecha.Date, so every record from one calendar day raises the same
            ' entry's Registros by one.
            Dim regFecha As RegistrosFecha2 = (From x As RegistrosFecha2 In fileData.RegistrosPorFecha Where x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(regFecha) Then
                regFecha = New RegistrosFecha2(fecha.Date)
                fileData.RegistrosPorFecha.Add(regFecha)
            End If
            With regFecha
                .Registros += 1
            End With

            Dim regVisu As New RegistroVisualizador19
            With regVisu
                .RECORD_VERSION = _Version
                .DTSN = dtsn
                .FECHA = fecha
                .CARD_SERIAL_NUMBER = cardSerialNumber
                .CARD_INTERNAL_SERIAL_NUMBER = cardInterSerialNumber
                _RegistroVisualizador = regVisu
            End With
            Return True
        Catch ex As Exception
            ' start is never reassigned here, so the position reported is the record's first byte.
            _MessageError = String.Format("Error con lectura de registro 19 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same decoding as the ArchivoBinario overload, but the row goes to TableFileTransactionData
    ''' with file-level columns copied from fileData.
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

            Dim r As DataRow = fileData.TableFileTransactionData.NewRow
            r.Item("C_ARCHIVO") = fileData.Archivo
            r.Item("C_DISPOSITIVO") = fileData.Dispositivo
            r.Item("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
            r.Item("C_INTERNO") = fileData.Interno
            r.Item("C_RAMAL") = fileData.Ramal
            r.Item("C_EMPRESA") = fileData.Empresa
            r.Item("C_LINEA") = fileData.Linea
            ' Short-date text follows the current culture, and the time is 24-hour digits only:
            ' 09:30:00 gives "093000".
            r.Item("C_FECHA_EVENTO") = fecha.ToShortDateString
            r.Item("C_HORA_EVENTO") = fecha.ToString("HHmmss")
            r.Item("C_TIPO_TRANSACCION") = 19
            r.Item("C_ERROR_TRANSACCION") = DBNull.Value
            r.Item("C_TARJETA_INTERNO") = cardInterSerialNumber
            r.Item("C_TARJETA_EXTERNO") = cardSerialNumber
            r.Item("C_LATITUD") = fileData.UltimaLatitud
            r.Item("C_LONGITUD") = fileData.UltimaLongitud
            r.Item("C_FECHA_ANTERIOR") = DBNull.Value
            r.Item("C_FECHA_POSTERIOR") = DBNull.Value
            ' r itself is added, so the attached row is the object filled above.
            fileData.TableFileTransactionData.Rows.Add(r)

            Dim regFecha As RegistrosFecha = (From x As RegistrosFecha In fileData.RegistrosPorFecha Where x.Fecha = fecha.Date).FirstOrDefault
            If IsNothing(regFecha) Then
                regFecha = New RegistrosFecha(fecha.Date)
                fileData.RegistrosPorFecha.Add(regFecha)
            End If
            With regFecha
                .Registros += 1
            End With

            ' The visualizer gets the same decoded values as the row, all but the version, and has
            ' no operator field.
            Dim regVisu As New RegistroVisualizador19
            With regVisu
                .RECORD_VERSION = _Version
                .DTSN = dtsn
                .FECHA = fecha
                .CARD_SERIAL_NUMBER = cardSerialNumber
                .CARD_INTERNAL_SERIAL_NUMBER = cardInterSerialNumber
                _RegistroVisualizador = regVisu
            End With
            Return True
        Catch ex As Exception
            _MessageError = String.Format("Error con lectura de registro 19 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

#End Region

End Class
