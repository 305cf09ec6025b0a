' Decodes fixed-width fields from a record held in a byte buffer. Each ReadN overload copies N
' bytes starting at a ByRef cursor, passes the copy to a single-array decoder and advances the
' cursor by N, so derived record classes can read a record field by field in order. Multi-byte
' integers, packed timestamps and coordinates are read big-endian, with the byte order reversed on
' little-endian hosts before BitConverter sees them. Text fields are fixed-width ASCII, and the
' lookup functions and enums map small coded numbers to labels. Derived classes fill the protected
' fields that the IRegistroSube properties expose, and the skip decision is handed to
' VerificarVersion.
Imports System.BitConverter

Partial Friend MustInherit Class RegistroSube
    Implements IRegistroSube

    ''' <summary>
    ''' These fields are Protected so derived record classes can set them. MessageError and Size are
    ''' exposed read-only through IRegistroSube, while _Version has no property in this class.
    ''' </summary>
    Protected _MessageError As String
    Protected _Size As Integer
    Protected _RegistroVisualizador As Object
    Protected _Version As Short

    Friend ReadOnly Property MessageError As String Implements IRegistroSube.MessageError
        Get
            Return _MessageError
        End Get
    End Property

    Friend ReadOnly Property Size As Integer Implements IRegistroSube.Size
        Get
            Return _Size
        End Get
    End Property

    ''' <summary>
    ''' The backing field is typed Object, so it is converted to IVisualizador when read. Nothing
    ''' comes back as Nothing, and an object that does not implement the interface fails at this
    ''' conversion.
    ''' </summary>
    Friend ReadOnly Property RegistroVisualizador As IVisualizador Implements IRegistroSube.RegistroVisualizador
        Get
            Return _RegistroVisualizador
        End Get
    End Property

    ''' <summary>
    ''' Passes the buffer and offset straight to VerificarVersion and returns its answer. Unlike the
    ''' ReadN helpers, start is passed by value here, so the caller's cursor does not move.
    ''' </summary>
    Protected Friend Function Saltear(byteData As Byte(), start As Integer) As Boolean Implements IRegistroSube.Saltear
        Return VerificarVersion(byteData, start)
    End Function

    ''' <summary>
    ''' Returns the first byte as an unsigned value from 0 to 255 and ignores any extra bytes.
    ''' </summary>
    Protected Function ReadBYTE(byteFieldData() As Byte) As Integer
        Return byteFieldData(0)
    End Function

    ''' <summary>
    ''' Formats the bytes as hex without dashes, parses that as a base-16 UInt64 and returns it as
    ''' decimal text. The bytes are therefore read as one big-endian unsigned number on any host;
    ''' for example, {00,00,00,00,00,01,00} gives "256". Seven bytes reach at most 2^56-1, which
    ''' fits in a UInt64.
    ''' </summary>
    Protected Function ReadByte7(ParamArray byteFieldData() As Byte) As String
        Return Convert.ToUInt64(BitConverter.ToString(byteFieldData, 0).Replace("-", ""), 16)
    End Function

    ''' <summary>
    ''' Works like ReadByte7 but takes eight bytes. Eight bytes of 0xFF give "18446744073709551615",
    ''' the UInt64 maximum, so no eight-byte input overflows.
    ''' </summary>
    Protected Function ReadByte8(byteFieldData() As Byte) As String
        Return Convert.ToUInt64(BitConverter.ToString(byteFieldData, 0).Replace("-", ""), 16)
    End Function

    ''' <summary>
    ''' Decodes byte for byte as ASCII with no trimming. Zero padding stays in the string as NUL
    ''' characters, and bytes above 0x7F become '?'.
    ''' </summary>
    Protected Function ReadText(byteFieldData() As Byte) As String
        Return System.Text.Encoding.ASCII.GetString(byteFieldData)
    End Function

    ''' <summary>
    ''' Builds a big-endian unsigned 16-bit value by arithmetic, so the host byte order does not
    ''' matter. For example, {0x01, 0x02} gives 1*256 + 2 = 258; the range is 0 to 65535.
    ''' </summary>
    Protected Function ReadWORD(byteFieldData() As Byte) As Integer
        Return (byteFieldData(0) * 256) + byteFieldData(1)
    End Function

    ''' <summary>
    ''' On little-endian hosts this reverses the passed array in place so BitConverter reads a
    ''' big-endian signed Int32, which mutates the caller's array; the ReadN wrappers pass a fresh
    ''' copy for that reason. {00,00,01,00} gives 256 and {FF,FF,FF,FF} gives -1. With more than
    ''' four bytes, the reversal brings the last four to the front, so only those are read.
    ''' </summary>
    Protected Function ReadDWORD(ParamArray byteFieldData() As Byte) As Integer
        If IsLittleEndian Then
            Array.Reverse(byteFieldData)
        End If
        Return ToInt32(byteFieldData, 0)
    End Function

    ''' <summary>
    ''' Decodes a packed 32-bit big-endian timestamp. The top 15 bits count days, with day 1 being 1
    ''' January 2003, and the low 17 bits count seconds, up to 131071, which can exceed one day. The
    ''' passed array is reversed in place on little-endian hosts.
    ''' </summary>
    Protected Function ReadDate(ParamArray byteFieldData() As Byte) As Date

        If BitConverter.IsLittleEndian Then
            Array.Reverse(byteFieldData)
        End If

        ' The Long mask keeps a sign-extended negative Int32 from yielding a negative day count,
        ' so dias stays between 0 and 32767. For example, 0x00020E10 gives dias 1 and segs 0x0E10
        ' = 3600, which decodes to 2003-01-01 01:00:00.
        Dim dias As Integer = (BitConverter.ToInt32(byteFieldData, 0) And &HFFFE0000L) >> 17
        Dim segs As Integer = (BitConverter.ToInt32(byteFieldData, 0) And &H1FFFF)

        Dim fecha As Date

        ' The literal is parsed with the current culture, but day and month are both 1, so the
        ' culture's day/month order does not change the result.
        fecha = Date.Parse("01/01/2003").AddDays(dias - 1)
        ' A time-only string parses to today's date at midnight. hora is therefore today plus segs
        ' seconds, and its distance from Date.Today in days shows how far the seconds spill past
        ' one day.
        Dim hora As Date = Date.Parse("00:00").AddSeconds(segs)
        Dim days As Double = (hora - Date.Today).TotalDays

        ' A day is added only when the seconds exceed a full day. For example, segs 100000 is
        ' 1.157 days, so Convert.ToInt32 adds one day and TimeOfDay supplies 03:46:40, which is
        ' 13600 s.
        If days > 1 Then
            fecha = fecha.AddDays(Convert.ToInt32(days))
        End If

        Return fecha.Add(hora.TimeOfDay)
    End Function

    ''' <summary>
    ''' Reads a big-endian signed Int32, reversing the passed array in place on little-endian hosts.
    ''' It then turns the decimal digits into a value with the decimal point after the third
    ''' character.
    ''' </summary>
    Protected Function ReadLatLon(byteFieldData() As Byte) As Decimal

        If BitConverter.IsLittleEndian Then
            Array.Reverse(byteFieldData)
        End If

        Dim valor As Decimal = ToInt32(byteFieldData, 0)

        ' A writable es-AR culture with a comma decimal separator and a dot group separator is
        ' built on every call, so the parse below does not depend on the machine's culture.
        Dim cultureInfo = New System.Globalization.CultureInfo("es-AR")
        cultureInfo.NumberFormat.NumberDecimalSeparator = ","
        cultureInfo.NumberFormat.NumberGroupSeparator = "."

        Dim retVal As Decimal
        Try
            ' The split counts characters, so a minus sign is one of the three: -34603722 becomes
            ' "-34,603722" and parses as -34.603722. Zero short-circuits to 0. A value shorter
            ' than three characters makes Substring throw, and the catch then returns the raw
            ' integer.
            retVal = If(valor = 0, 0, Decimal.Parse(valor.ToString.Substring(0, 3) & "," & valor.ToString.Substring(3), cultureInfo))
        Catch ex As Exception
            retVal = valor
        End Try

        Return retVal

    End Function


    ''' <summary>
    ''' Each ReadN helper reads a fixed number of bytes at start and advances the ByRef cursor by
    ''' that width, so successive calls consume a record in field order. If the buffer is too short,
    ''' the index throws before start changes.
    ''' </summary>
    Protected Function Read1(byteData() As Byte, ByRef start As Integer) As Integer
        Dim value As Integer = ReadBYTE({byteData(start + 0)})
        start += 1
        Return value
    End Function

    Protected Function Read2(byteData() As Byte, ByRef start As Integer) As Integer
        Dim value As Integer = ReadWORD({byteData(start + 0), byteData(start + 1)})
        start += 2
        Return value
    End Function

    Protected Function Read4(byteData() As Byte, ByRef start As Integer) As Integer
        Dim value As Integer = ReadDWORD({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3)})
        start += 4
        Return value
    End Function

    ''' <summary>
    ''' Big-endian signed 64-bit value, so identifiers beyond the 32-bit range keep all eight bytes.
    ''' </summary>
    Protected Function Read8(byteData() As Byte, ByRef start As Integer) As Long
        Dim valorCompleto() As Byte = {byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6), byteData(start + 7)}
        If IsLittleEndian Then Array.Reverse(valorCompleto)
        Dim value As Long = ToInt64(valorCompleto, 0)
        start += 8
        Return value
    End Function

    ''' <summary>
    ''' Returns the eight bytes as unsigned decimal text through ReadByte8, covering the full
    ''' unsigned 64-bit range instead of Read8's signed Long.
    ''' </summary>
    Protected Function Read8String(byteData() As Byte, ByRef start As Integer) As String
        Dim value As String = ReadByte8({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6), byteData(start + 7)})
        start += 8
        Return value
    End Function


    ''' <summary>
    ''' Reads ten ASCII bytes with ReadText; padding is kept.
    ''' </summary>
    Protected Function ReadText10(byteData() As Byte, ByRef start As Integer) As String
        Dim value As String = ReadText({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        start += 10
        Return value
    End Function


    ''' <summary>
    ''' Sixteen ASCII bytes, decoded the same way as ReadText10.
    ''' </summary>
    Protected Function ReadText16(byteData() As Byte, ByRef start As Integer) As String
        Dim value As String = ReadText({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9), byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13), byteData(start + 14), byteData(start + 15)})
        start += 16
        Return value
    End Function

    ''' <summary>
    ''' Consumes 16 bytes, but the value comes from ReadDWORD. On a little-endian host that reverses
    ''' all sixteen and reads the first four, so the result is bytes start+12 to start+15 read
    ''' big-endian, widened from Int32 to the Long return.
    ''' </summary>
    Protected Function Read16(byteData() As Byte, ByRef start As Integer) As Long
        Dim value As Integer = ReadDWORD({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9), byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13), byteData(start + 14), byteData(start + 15)})
        start += 16
        Return value
    End Function

    ''' <summary>
    ''' Consumes 20 bytes. On a little-endian host the value comes from bytes start+16 to start+19
    ''' read big-endian, for the same reason as Read16.
    ''' </summary>
    Protected Function Read20(byteData() As Byte, ByRef start As Integer) As Integer
        Dim value As Integer = ReadDWORD({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9), byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13), byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17), byteData(start + 18), byteData(start + 19)})
        start += 20
        Return value
    End Function

    ''' <summary>
    ''' Decodes a four-byte packed timestamp at start. Passing a copy keeps ReadDate's in-place
    ''' reversal away from the source buffer.
    ''' </summary>
    Protected Function ReadDate(byteData() As Byte, ByRef start As Integer) As Date
        Dim value As Date = ReadDate({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3)})
        start += 4
        Return value
    End Function

    ''' <summary>
    ''' Cursor form of ReadByte7: seven bytes become unsigned decimal text and start advances by 7.
    ''' </summary>
    Protected Function ReadByte7(byteData() As Byte, ByRef start As Integer) As String
        Dim value As String = ReadByte7({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6)})
        start += 7
        Return value
    End Function

    ''' <summary>
    ''' Cursor form of ReadLatLon. It copies four bytes and advances start before decoding, so the
    ''' source buffer is not reversed and start has moved even when the value falls back to the raw
    ''' integer.
    ''' </summary>
    Protected Function ReadLatLon(byteData() As Byte, ByRef start As Integer) As Decimal

        Dim valorCompleto() As Byte = {byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3)}
        start += 4

        If BitConverter.IsLittleEndian Then
            Array.Reverse(valorCompleto)
        End If

        Dim valor As Decimal = ToInt32(valorCompleto, 0)

        Dim cultureInfo = New System.Globalization.CultureInfo("es-AR")
        cultureInfo.NumberFormat.NumberDecimalSeparator = ","
        cultureInfo.NumberFormat.NumberGroupSeparator = "."

        Dim retVal As Decimal
        Try
            retVal = If(valor = 0, 0, Decimal.Parse(valor.ToString.Substring(0, 3) & "," & valor.ToString.Substring(3), cultureInfo))
        Catch ex As Exception
            retVal = valor
        End Try

        Return retVal

    End Function

    ''' <summary>
    ''' Gives the same result as ReadText for seven bytes, calling the ASCII encoder directly.
    ''' </summary>
    Protected Function ReadText7(byteData() As Byte, ByRef start As Integer) As String
        Dim value As String = System.Text.Encoding.ASCII.GetString({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6)})
        start += 7
        Return value
    End Function
    ''' <summary>
    ''' Thirty-two ASCII bytes, untrimmed.
    ''' </summary>
    Protected Function ReadText32(byteData() As Byte, ByRef start As Integer) As String
        Dim value As String = ReadText({byteData(start + 0), byteData(start + 1), byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5), byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9), byteData(start + 10), byteData(start + 11), byteData(start + 12), byteData(start + 13), byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17), byteData(start + 18), byteData(start + 19), byteData(start + 20), byteData(start + 21), byteData(start + 22), byteData(start + 23), byteData(start + 24), byteData(start + 25), byteData(start + 26), byteData(start + 27), byteData(start + 28), byteData(start + 29), byteData(start + 30), byteData(start + 31)})
        start += 32
        Return value
    End Function

    ''' <summary>
    ''' Codes 0 through 3 give "RFU" and codes 4 and 5 give the two SUBE labels. Every other value,
    ''' negatives included, gives "Desconocido".
    ''' </summary>
    Protected Function TipoTarjeta(index As Integer) As String
        Select Case index
            Case 0 : Return "RFU"
            Case 1 : Return "RFU"
            Case 2 : Return "RFU"
            Case 3 : Return "RFU"
            Case 4 : Return "SUBE_v1.0"
            Case 5 : Return "SUBE_v2.0"
            Case Else
                Return "Desconocido"
        End Select
    End Function

    ''' <summary>
    ''' Only 0 and 1 are named; any other code yields "Desconocido".
    ''' </summary>
    Protected Function TipoPurse(index As Integer) As String
        Select Case index
            Case 0 : Return "Value"
            Case 1 : Return "Trip"

            Case Else
                Return "Desconocido"
        End Select
    End Function

    ''' <summary>
    ''' Only 0 and 1 are named; any other code yields "Desconocido".
    ''' </summary>
    Protected Function IndexPurse(index As Integer) As String
        Select Case index
            Case 0 : Return "Purse_A"
            Case 1 : Return "RFU"
            Case Else
                Return "Desconocido"
        End Select
    End Function


    ''' <summary>
    ''' Numbering starts at 1, so a raw 0 converted to this enum has no name and formats as "0".
    ''' </summary>
    Protected Enum DeviceFunction
        Validador = 1
        Terminal_Autogestion = 2
        Terminal_Consulta = 3
        POS = 4
        Reservado1 = 5
        Reservado2 = 6
        Reservado3 = 7
        Reservado4 = 8
        Reservado5 = 9
        Molinete_Subte = 10
        Molinete_FFCC = 11
        Totem = 12
        Terminal_Inspeccion = 13
    End Enum

    ''' <summary>
    ''' There is no member for 14, so that code formats as its number when converted to text.
    ''' </summary>
    Protected Enum FuncionDispositivoExterno
        No_Definido = 0
        Teclado = 1
        LectorGrabador = 2
        Modulo_WiFi = 3
        Modulo_GPS = 4
        Modulo_GSM_GPRS = 5
        Software_Externo_Tipo_1 = 6
        Software_Externo_Tipo_2 = 7
        Software_Externo_Tipo_3 = 8
        Software_Externo_Tipo_4 = 9
        SIM_ICC_ID = 10
        SIM_IMSI = 11
        Mounting_Kit = 12
        Lector_SAM = 13
        AIPA_Server = 15
        RFU = 16
        EMV_Reader = 17
        VLIB = 18
        MLIB = 19
        EMV_Config = 20
        SAM_Auxiliar = 21
        Emv_Extended = 22

    End Enum

    ''' <summary>
    ''' Values 0 to 3 are contiguous, so any code above 3 has no name.
    ''' </summary>
    Protected Enum TarifaExtendida
        Tarifa_Normal = 0
        Tarifa_Promocional = 1
        Tarifa_Descuento = 2
        Tarifa_Descuento_Con_Tope = 3
    End Enum

    ''' <summary>
    ''' Only 0, 3, 4 and 5 are named; codes 1 and 2 format as numbers.
    ''' </summary>
    Protected Enum EstadosGetOn
        Normal = 0
        Entrada = 3
        Salida = 4
        Ajuste = 5
    End Enum

    ''' <summary>
    ''' Starts at 1, so 0 has no name.
    ''' </summary>
    Protected Enum ProcessStep
        Enviado = 1
        Confirmacion_Recibida = 2
    End Enum

End Class
