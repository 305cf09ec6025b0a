''' <summary>
''' Decodes a 16-byte record of type 206, which holds a reason code and the dates before and after a
''' change, into a RegistroVisualizador206 stored in _RegistroVisualizador. Both Leer overloads read
''' the same fields in the same order and increment the count for the new date's day. The
''' FileDataView overload also adds a type 206 row to TableFileTransactionData, filled with the
''' file's current context. Unlike Registro203, neither overload checks ServicioAbierto or catches
''' exceptions.
''' </summary>
Class Registro206
    Inherits RegistroSube

    Sub New()
        MyBase.New()
        ' The header, dtsn, reason and reserved byte take 8 of these 16 bytes, and the two dates
        ' share the rest.
        _Size = 16
    End Sub

    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean

        _Version = Read1(byteData, start + 1)

        Return True

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean

        If Not VerificarVersion(byteData, start) Then
            Return False
        End If

        ' Skips the two header bytes, the second of which VerificarVersion read as the version.
        start += 2
        Dim dtsn As Integer = Read4(byteData, start)
        Dim reason As Integer = Read1(byteData, start)
        start += 1 'RESERVED
        Dim prevDate As Date = ReadDate(byteData, start)
        Dim currentDate As Date = ReadDate(byteData, start)

        ' The record is counted under the day after the change, not the previous day, and this
        ' happens before the visualizer is built.
        Dim objRegistrosFecha = (From registro In fileData.RegistrosPorFecha Where registro.Fecha = currentDate.Date).FirstOrDefault

        If IsNothing(objRegistrosFecha) Then
            objRegistrosFecha = New RegistrosFecha2(currentDate.Date)
            fileData.RegistrosPorFecha.Add(objRegistrosFecha)
        End If

        objRegistrosFecha.Registros += 1

        Dim reg As New RegistroVisualizador206

        reg.RECORD_VERSION = _Version
        reg.DTSN = dtsn
        reg.REASON = reason
        reg.PREV_DATE = prevDate
        reg.FECHA = currentDate

        _RegistroVisualizador = reg

        Return True

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean

        If Not VerificarVersion(byteData, start) Then
            Return False
        End If

        start += 2
        Dim dtsn As Integer = Read4(byteData, start)
        Dim reason As Integer = Read1(byteData, start)
        start += 1 'RESERVED
        Dim prevDate As Date = ReadDate(byteData, start)
        Dim currentDate As Date = ReadDate(byteData, start)


        Dim objRegistrosFecha = (From registro In fileData.RegistrosPorFecha Where registro.Fecha = currentDate.Date).FirstOrDefault

        If IsNothing(objRegistrosFecha) Then
            objRegistrosFecha = New RegistrosFecha(currentDate.Date)
            fileData.RegistrosPorFecha.Add(objRegistrosFecha)
        End If

        objRegistrosFecha.Registros += 1

        ' The row takes Archivo, Ramal, Linea and the other context from fileData as it stands
        ' when this record is read. The event date and hour come from the new date, and the card
        ' and error columns are set to DBNull.
        Dim row As DataRow = fileData.TableFileTransactionData.NewRow

        row("C_ARCHIVO") = fileData.Archivo
        row("C_DISPOSITIVO") = fileData.Dispositivo
        row("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
        row("C_INTERNO") = fileData.Interno
        row("C_RAMAL") = fileData.Ramal
        row("C_EMPRESA") = fileData.Empresa
        row("C_LINEA") = fileData.Linea
        row("C_FECHA_EVENTO") = currentDate.ToShortDateString
        row("C_HORA_EVENTO") = currentDate.ToString("HHmmss")
        row("C_TIPO_TRANSACCION") = 206
        row("C_ERROR_TRANSACCION") = DBNull.Value
        row("C_TARJETA_INTERNO") = DBNull.Value
        row("C_TARJETA_EXTERNO") = DBNull.Value
        row("C_LATITUD") = fileData.UltimaLatitud
        row("C_LONGITUD") = fileData.UltimaLongitud
        row("C_FECHA_ANTERIOR") = prevDate
        row("C_FECHA_POSTERIOR") = currentDate

        fileData.TableFileTransactionData.Rows.Add(row)

        Dim reg As New RegistroVisualizador206

        reg.RECORD_VERSION = _Version
        reg.DTSN = dtsn
        reg.REASON = reason
        reg.PREV_DATE = prevDate
        reg.FECHA = currentDate

        _RegistroVisualizador = reg

        Return True

    End Function

End Class

Public Class RegistroVisualizador206
    Implements IVisualizador

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 206
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Cambio de fecha y hora"
        End Get
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
    Public Property DTSN As Integer Implements IVisualizador.DTSN
    Public Property REASON As Integer
    Public ReadOnly Property REASON_DES As String
        Get
            ' Reads the backing field of REASON: 0 to 10 give "Reservado", 11 to 14 each have
            ' their own label, and anything else, including negative values, gives "N/S". For
            ' example, REASON = 13 gives "Automático GPS".
            Select Case _Reason
                Case 0 To 10
                    Return "Reservado"
                Case 11
                    Return "Automático sin GPS"
                Case 12
                    Return "Manual"
                Case 13
                    Return "Automático GPS"
                Case 14
                    Return "Sincronización NTP"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    Public Property PREV_DATE As Date
    Public Property FECHA As Date

End Class
