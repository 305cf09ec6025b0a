' Stand-in for Microsoft SQL Server: not the real product. This file holds its TDS layer (packets,
' tokens and the few data types the tables use), written from the MS-TDS protocol description.

Imports System.Net.Sockets

''' <summary>
''' Messages of the TDS protocol over one TCP connection: each message is one or more packets of an
''' 8-byte header (type, status, big-endian length, SPID, packet id, window) and a payload.
''' </summary>
Friend Class Canal
    Private ReadOnly _red As NetworkStream
    ''' <summary>
    ''' 4096 until the login agrees on the client's size.
    ''' </summary>
    Public TamañoPaquete As Integer = 4096

    Public Sub New(red As NetworkStream)
        _red = red
    End Sub

    ''' <summary>
    ''' Reads one whole message. Returns Nothing when the client has closed the connection.
    ''' </summary>
    Public Function Leer(ByRef tipo As Byte, ByRef estado As Byte) As Byte()
        Dim datos As New MemoryStream
        Dim primero As Boolean = True
        Do
            Dim cabecera As Byte() = LeerExacto(8)
            If cabecera Is Nothing Then Return Nothing
            If primero Then
                tipo = cabecera(0)
                estado = cabecera(1)
                primero = False
            End If
            Dim cuerpo As Byte() = LeerExacto(cabecera(2) * 256 + cabecera(3) - 8)
            If cuerpo Is Nothing Then Return Nothing
            datos.Write(cuerpo, 0, cuerpo.Length)
            If (cabecera(1) And 1) = 1 Then Return datos.ToArray()
        Loop
    End Function

    Private Function LeerExacto(cantidad As Integer) As Byte()
        Dim b(cantidad - 1) As Byte
        Dim leidos As Integer = 0
        While leidos < cantidad
            Dim n As Integer = _red.Read(b, leidos, cantidad - leidos)
            If n = 0 Then Return Nothing
            leidos += n
        End While
        Return b
    End Function

    ''' <summary>
    ''' Sends a message cut into packets no larger than the agreed size; the last one carries the
    ''' end-of-message status bit.
    ''' </summary>
    Public Sub Enviar(tipo As Byte, datos As Byte())
        Dim posicion As Integer = 0
        Dim id As Integer = 1
        Do
            Dim n As Integer = Math.Min(TamañoPaquete - 8, datos.Length - posicion)
            Dim largo As Integer = n + 8
            Dim cabecera As Byte() = {tipo, If(posicion + n >= datos.Length, CByte(1), CByte(0)), CByte(largo >> 8), CByte(largo And &HFF), 0, 0, CByte(id Mod 256), 0}
            _red.Write(cabecera, 0, 8)
            _red.Write(datos, posicion, n)
            posicion += n
            id += 1
        Loop While posicion < datos.Length
    End Sub
End Class

''' <summary>
''' The TYPE_INFO of a column or parameter: the type code and, by type, its length, precision,
''' scale and collation.
''' </summary>
Friend Class TipoTds
    Public Codigo As Byte
    Public Largo As Integer
    Public Precision As Byte
    Public Escala As Byte
    Public Collation As Byte()
End Class

''' <summary>
''' The few TDS types the stand-in's tables and its clients use: INTN, BITN, DECIMALN/NUMERICN,
''' FLTN, MONEYN, DATETIMN, GUID, the character types and the binary types.
''' </summary>
Friend Module Tipos
    ''' <summary>
    ''' SQL_Latin1_General_CP1_CI_AS: LCID 1033, case-insensitive, sort id 52 (code page 1252).
    ''' </summary>
    Friend ReadOnly CollationPorDefecto As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly Base1900 As New DateTime(1900, 1, 1)
    Private ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

    ''' <summary>
    ''' The SQL type a DataTable column stands for: String is nvarchar(MaxLength) (nvarchar(4000)
    ''' without one), Byte/Int16/Int32/Int64 are tinyint/smallint/int/bigint, Boolean is bit,
    ''' Decimal is decimal(18,6), DateTime is datetime and Double is float.
    ''' </summary>
    Friend Function DeColumna(c As DataColumn) As TipoTds
        Select Case Type.GetTypeCode(c.DataType)
            Case TypeCode.String
                Return New TipoTds With {.Codigo = &HE7, .Largo = If(c.MaxLength > 0 AndAlso c.MaxLength <= 4000, c.MaxLength * 2, 8000), .Collation = CollationPorDefecto}
            Case TypeCode.Byte
                Return New TipoTds With {.Codigo = &H26, .Largo = 1}
            Case TypeCode.Int16
                Return New TipoTds With {.Codigo = &H26, .Largo = 2}
            Case TypeCode.Int32
                Return New TipoTds With {.Codigo = &H26, .Largo = 4}
            Case TypeCode.Int64
                Return New TipoTds With {.Codigo = &H26, .Largo = 8}
            Case TypeCode.Boolean
                Return New TipoTds With {.Codigo = &H68, .Largo = 1}
            Case TypeCode.Decimal
                Return New TipoTds With {.Codigo = &H6A, .Largo = 17, .Precision = 18, .Escala = 6}
            Case TypeCode.DateTime
                Return New TipoTds With {.Codigo = &H6F, .Largo = 8}
            Case TypeCode.Double
                Return New TipoTds With {.Codigo = &H6D, .Largo = 8}
        End Select
        Throw New NotSupportedException(String.Format("The stand-in has no SQL type for column {0} ({1})", c.ColumnName, c.DataType.Name))
    End Function

    Friend Sub EscribirTipo(w As BinaryWriter, t As TipoTds)
        w.Write(t.Codigo)
        Select Case t.Codigo
            Case &HE7
                w.Write(CUShort(t.Largo))
                w.Write(t.Collation)
            Case &H6A
                w.Write(CByte(t.Largo))
                w.Write(t.Precision)
                w.Write(t.Escala)
            Case Else
                w.Write(CByte(t.Largo))
        End Select
    End Sub

    ''' <summary>
    ''' Writes a value of a type made by DeColumna; Nothing and DBNull are NULL.
    ''' </summary>
    Friend Sub EscribirValor(w As BinaryWriter, t As TipoTds, v As Object)
        If v Is Nothing OrElse v Is DBNull.Value Then
            If t.Codigo = &HE7 Then w.Write(&HFFFFUS) Else w.Write(CByte(0))
            Return
        End If
        Select Case t.Codigo
            Case &HE7
                Dim b As Byte() = Encoding.Unicode.GetBytes(CStr(v))
                w.Write(CUShort(Math.Min(b.Length, t.Largo)))
                w.Write(b, 0, Math.Min(b.Length, t.Largo))
            Case &H26
                w.Write(CByte(t.Largo))
                Select Case t.Largo
                    Case 1 : w.Write(CByte(v))
                    Case 2 : w.Write(CShort(v))
                    Case 4 : w.Write(CInt(v))
                    Case Else : w.Write(CLng(v))
                End Select
            Case &H68
                w.Write(CByte(1))
                w.Write(If(CBool(v), CByte(1), CByte(0)))
            Case &H6D
                w.Write(CByte(8))
                w.Write(CDbl(v))
            Case &H6F
                Dim d As DateTime = CDate(v)
                Dim dias As Integer = (d.Date - Base1900).Days
                ' Time of day counts in 1/300 seconds; rounding up to midnight moves to the next day.
                Dim tics As Long = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                If tics >= 25920000 Then
                    dias += 1
                    tics = 0
                End If
                w.Write(CByte(8))
                w.Write(dias)
                w.Write(CUInt(tics))
            Case &H6A
                ' Sign byte and a 16-byte magnitude, as SQL Server's decimal length 17 (SqlClient's bulk
                ' copy writes all 16 bytes whatever the precision).
                Dim d As Decimal = CDec(v)
                w.Write(CByte(17))
                w.Write(If(d < 0, CByte(0), CByte(1)))
                w.Write(CULng(Decimal.Round(Math.Abs(d) * CDec(10 ^ t.Escala))))
                w.Write(0UL)
        End Select
    End Sub

    Friend Function LeerTipo(r As BinaryReader) As TipoTds
        Dim t As New TipoTds With {.Codigo = r.ReadByte()}
        Select Case t.Codigo
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                t.Largo = r.ReadByte()
            Case &H6A, &H6C
                t.Largo = r.ReadByte()
                t.Precision = r.ReadByte()
                t.Escala = r.ReadByte()
            Case &HE7, &HEF, &HA7, &HAF
                t.Largo = r.ReadUInt16()
                t.Collation = r.ReadBytes(5)
            Case &HA5, &HAD
                t.Largo = r.ReadUInt16()
            Case Else
                Throw New NotSupportedException(String.Format("The stand-in does not read TDS type 0x{0:X2}", t.Codigo))
        End Select
        Return t
    End Function

    ''' <summary>
    ''' Reads one value of type t as sent in an RPC parameter or a bulk load row; NULL is DBNull.
    ''' Character types without N use code page 1252, the one of the server's collation.
    ''' </summary>
    Friend Function LeerValor(r As BinaryReader, t As TipoTds) As Object
        Select Case t.Codigo
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim b As Byte()
                If t.Largo = &HFFFF Then
                    b = LeerPlp(r)
                Else
                    Dim n As Integer = r.ReadUInt16()
                    b = If(n = &HFFFF, Nothing, r.ReadBytes(n))
                End If
                If b Is Nothing Then Return DBNull.Value
                Select Case t.Codigo
                    Case &HE7, &HEF : Return Encoding.Unicode.GetString(b)
                    Case &HA7, &HAF : Return Ansi.GetString(b)
                    Case Else : Return b
                End Select
        End Select
        Dim largo As Integer = r.ReadByte()
        If largo = 0 Then Return DBNull.Value
        Select Case t.Codigo
            Case &H26
                Select Case largo
                    Case 1 : Return r.ReadByte()
                    Case 2 : Return r.ReadInt16()
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
            Case &H68
                Return r.ReadByte() <> 0
            Case &H6D
                Return If(largo = 4, CDbl(r.ReadSingle()), r.ReadDouble())
            Case &H6E
                If largo = 4 Then Return r.ReadInt32() / 10000D
                Dim alto As Long = r.ReadInt32()
                Return ((alto << 32) Or r.ReadUInt32()) / 10000D
            Case &H6F
                If largo = 4 Then Return Base1900.AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
                Dim dias As Integer = r.ReadInt32()
                Return Base1900.AddDays(dias).AddMilliseconds(Math.Round(r.ReadUInt32() * 10 / 3.0))
            Case &H6A, &H6C
                Dim positivo As Boolean = r.ReadByte() = 1
                Dim magnitud(15) As Byte
                r.Read(magnitud, 0, largo - 1)
                If BitConverter.ToInt32(magnitud, 12) <> 0 Then Throw New OverflowException("Decimal value out of the stand-in's range")
                Return New Decimal(BitConverter.ToInt32(magnitud, 0), BitConverter.ToInt32(magnitud, 4), BitConverter.ToInt32(magnitud, 8), Not positivo, t.Escala)
            Case Else
                Return New Guid(r.ReadBytes(16))
        End Select
    End Function

    ''' <summary>
    ''' A (max) value: total length (all ones for NULL), then chunks each preceded by its length,
    ''' ended by a zero length.
    ''' </summary>
    Private Function LeerPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim m As New MemoryStream
        Do
            Dim n As Integer = CInt(r.ReadUInt32())
            If n = 0 Then Return m.ToArray()
            m.Write(r.ReadBytes(n), 0, n)
        Loop
    End Function

    ''' <summary>
    ''' A B_VARCHAR: a length byte in characters, then UCS-2.
    ''' </summary>
    Friend Function LeerBVarchar(r As BinaryReader) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
    End Function

    Friend Sub EscribirBVarchar(w As BinaryWriter, s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
End Module

''' <summary>
''' An error to send to the client as an ERROR token with SQL Server's number for it.
''' </summary>
Friend Class ErrorSql
    Inherits Exception
    Public ReadOnly Numero As Integer

    Public Sub New(numero As Integer, mensaje As String)
        MyBase.New(mensaje)
        Me.Numero = numero
    End Sub
End Class

''' <summary>
''' The token stream of one response message.
''' </summary>
Friend Class Respuesta
    Private ReadOnly _m As New MemoryStream
    Public ReadOnly W As New BinaryWriter(_m)

    Public Function ToArray() As Byte()
        Return _m.ToArray()
    End Function

    Public Sub Agregar(otra As Respuesta)
        W.Write(otra.ToArray())
    End Sub

    ''' <summary>
    ''' Writes a token whose body is preceded by its 2-byte length.
    ''' </summary>
    Private Sub ConLargo(token As Byte, escribir As Action(Of BinaryWriter))
        Dim m As New MemoryStream
        escribir(New BinaryWriter(m))
        W.Write(token)
        W.Write(CUShort(m.Length))
        W.Write(m.ToArray())
    End Sub

    Public Sub EnvChange(tipo As Byte, nuevo As Byte(), viejo As Byte())
        ConLargo(&HE3, Sub(b)
                           b.Write(tipo)
                           b.Write(CByte(nuevo.Length))
                           b.Write(nuevo)
                           b.Write(CByte(viejo.Length))
                           b.Write(viejo)
                       End Sub)
    End Sub

    Public Sub EnvChange(tipo As Byte, nuevo As String, viejo As String)
        ConLargo(&HE3, Sub(b)
                           b.Write(tipo)
                           EscribirBVarchar(b, nuevo)
                           EscribirBVarchar(b, viejo)
                       End Sub)
    End Sub

    Public Sub LoginAck()
        ConLargo(&HAD, Sub(b)
                           b.Write(CByte(1))
                           b.Write(New Byte() {&H74, 0, 0, 4})
                           EscribirBVarchar(b, "Microsoft SQL Server")
                           b.Write(New Byte() {13, 0, 15, &HA1})
                       End Sub)
    End Sub

    Public Sub ErrorSql(numero As Integer, clase As Byte, mensaje As String, procedimiento As String)
        ConLargo(&HAA, Sub(b)
                           b.Write(numero)
                           b.Write(CByte(1))
                           b.Write(clase)
                           b.Write(CUShort(mensaje.Length))
                           b.Write(Encoding.Unicode.GetBytes(mensaje))
                           EscribirBVarchar(b, "SqlServerStandIn")
                           EscribirBVarchar(b, procedimiento)
                           b.Write(1)
                       End Sub)
    End Sub

    ''' <summary>
    ''' DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF). Status bits: 1 more results follow,
    ''' 2 error, &amp;H10 the row count is valid, &amp;H20 attention acknowledged.
    ''' </summary>
    Public Sub Done(token As Byte, estado As UShort, filas As Long)
        W.Write(token)
        W.Write(estado)
        W.Write(CUShort(0))
        W.Write(filas)
    End Sub

    Public Sub ReturnStatus(valor As Integer)
        W.Write(CByte(&H79))
        W.Write(valor)
    End Sub

    ''' <summary>
    ''' A result set: COLMETADATA with every column nullable and updatable, one ROW per row, then a
    ''' done token of the given kind with the row count.
    ''' </summary>
    Public Sub Tabla(t As DataTable, token As Byte)
        Dim tipos As TipoTds() = t.Columns.Cast(Of DataColumn)().Select(AddressOf DeColumna).ToArray()
        W.Write(CByte(&H81))
        W.Write(CUShort(tipos.Length))
        For i As Integer = 0 To tipos.Length - 1
            W.Write(0UI)
            W.Write(CUShort(5))
            EscribirTipo(W, tipos(i))
            EscribirBVarchar(W, t.Columns(i).ColumnName)
        Next
        For Each fila As DataRow In t.Rows
            W.Write(CByte(&HD1))
            For i As Integer = 0 To tipos.Length - 1
                EscribirValor(W, tipos(i), fila(i))
            Next
        Next
        Done(token, &H11, t.Rows.Count)
    End Sub
End Class
