' Stand-in for Microsoft SQL Server: not the real product. This file answers one client connection:
' pre-login, login, SQL batches, RPC calls, transaction manager requests and bulk loads.

Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Friend Class Sesion
    Private Shared _ultimaTransaccion As Long = 0
    Private ReadOnly _cliente As TcpClient
    Private _canal As Canal
    Private _baseLogin As String
    ''' <summary>
    ''' The connection's current database, the one named in its login.
    ''' </summary>
    Public Base As String
    ''' <summary>
    ''' The open transaction's descriptor, 0 when there is none.
    ''' </summary>
    Private _transaccion As Long = 0
    Private _baseTransaccion As String
    ''' <summary>
    ''' The table named by the last insert bulk, waiting for its BULK LOAD rows.
    ''' </summary>
    Private _tablaBulk As DataTable

    Public Sub New(cliente As TcpClient)
        _cliente = cliente
    End Sub

    Public Function Tabla(nombre As String) As DataTable
        Return Almacen.Tabla(Base, nombre)
    End Function

    ''' <summary>
    ''' Answers each message in turn until the client closes; a transaction left open is rolled back.
    ''' </summary>
    Public Sub Atender()
        Try
            _canal = New Canal(_cliente.GetStream())
            Do
                Dim tipo As Byte, estado As Byte
                Dim datos As Byte() = _canal.Leer(tipo, estado)
                If datos Is Nothing Then Exit Do
                Dim w As New Respuesta
                Dim tamaño As Integer = 0
                SyncLock Almacen.Cerrojo
                    ' Status bit 8: a pooled connection being reused starts over, without its transaction.
                    If (estado And 8) <> 0 Then
                        If _transaccion <> 0 Then Cancelar()
                        Base = _baseLogin
                        w.EnvChange(18, New Byte() {}, New Byte() {})
                    End If
                    Try
                        Select Case tipo
                            Case &H12
                                w.W.Write(Prelogin)
                            Case &H10
                                tamaño = Login(datos, w)
                            Case 1
                                Lote(datos, w)
                            Case 3
                                Rpc(datos, w)
                            Case 7
                                CargaMasiva(datos, w)
                            Case &HE
                                Transaccion(datos, w)
                            Case 6
                                w.Done(&HFD, &H20, 0)
                            Case Else
                                Throw New ErrorSql(50000, String.Format("The stand-in does not serve TDS messages of type {0}", tipo))
                        End Select
                    Catch ex As Exception
                        Console.WriteLine("Error: {0}", ex.Message)
                        w.ErrorSql(If(TypeOf ex Is ErrorSql, CType(ex, ErrorSql).Numero, 50000), 16, ex.Message, "")
                        w.Done(&HFD, 2, 0)
                    End Try
                    If _transaccion = 0 AndAlso Almacen.Sucio Then Almacen.Guardar()
                End SyncLock
                _canal.Enviar(4, w.ToArray())
                If tamaño > 0 Then _canal.TamañoPaquete = tamaño
            Loop
        Catch ex As IOException
        Finally
            SyncLock Almacen.Cerrojo
                If _transaccion <> 0 Then Cancelar()
            End SyncLock
            _cliente.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Options VERSION 13.0.4001, ENCRYPTION not supported (so no TLS), INSTOPT 0, THREADID
    ''' empty, MARS off.
    ''' </summary>
    Private Shared ReadOnly Prelogin As Byte() = {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                                                  13, 0, 15, &HA1, 0, 0, 2, 0, 0}

    ''' <summary>
    ''' Any user and password log in; the database of the LOGIN7 record (offset and length at bytes
    ''' 68 and 70) becomes the current one. Returns the packet size to use from then on.
    ''' </summary>
    Private Function Login(datos As Byte(), w As Respuesta) As Integer
        Dim tamaño As Integer = BitConverter.ToInt32(datos, 8)
        If tamaño < 512 OrElse tamaño > 32767 Then tamaño = 4096
        Dim base As String = Encoding.Unicode.GetString(datos, BitConverter.ToUInt16(datos, 68), BitConverter.ToUInt16(datos, 70) * 2)
        If base = "" Then base = "master"
        If Not Almacen.ExisteBase(base) Then
            w.ErrorSql(4060, 11, String.Format("Cannot open database ""{0}"" requested by the login. The login failed.", base), "")
            w.Done(&HFD, 2, 0)
            Return 0
        End If
        _baseLogin = base
        Me.Base = base
        w.EnvChange(1, base, "master")
        w.EnvChange(7, CollationPorDefecto, New Byte() {})
        w.LoginAck()
        w.EnvChange(4, tamaño.ToString(), "4096")
        w.Done(&HFD, 0, 0)
        Return tamaño
    End Function

    ''' <summary>
    ''' A reader of the message after its ALL_HEADERS block, whose first 4 bytes give its length.
    ''' </summary>
    Private Shared Function SinCabeceras(datos As Byte()) As BinaryReader
        Dim largo As Integer = BitConverter.ToInt32(datos, 0)
        Return New BinaryReader(New MemoryStream(datos, largo, datos.Length - largo))
    End Function

    ''' <summary>
    ''' SQL text only as far as the clients send it: SqlBulkCopy's metadata batch, its insert bulk
    ''' and TRUNCATE TABLE.
    ''' </summary>
    Private Sub Lote(datos As Byte(), w As Respuesta)
        Dim largo As Integer = BitConverter.ToInt32(datos, 0)
        Dim sql As String = Encoding.Unicode.GetString(datos, largo, datos.Length - largo)
        Dim m As Match = Regex.Match(sql, "SET FMTONLY ON select \* from (.+?) SET FMTONLY OFF", RegexOptions.IgnoreCase)
        If m.Success Then
            Metadatos(Tabla(m.Groups(1).Value), w)
            Return
        End If
        m = Regex.Match(sql, "^\s*insert bulk\s+(.+?)\s*\(", RegexOptions.IgnoreCase)
        If m.Success Then
            _tablaBulk = Tabla(m.Groups(1).Value)
            w.Done(&HFD, 0, 0)
            Return
        End If
        m = Regex.Match(sql, "^\s*TRUNCATE\s+TABLE\s+(\S+?)\s*;?\s*$", RegexOptions.IgnoreCase)
        If m.Success Then
            Tabla(m.Groups(1).Value).Clear()
            Almacen.Sucio = True
            w.Done(&HFD, 0, 0)
            Return
        End If
        Throw New ErrorSql(50000, "The stand-in does not run this SQL: " & sql)
    End Sub

    ''' <summary>
    ''' Answers "select @@trancount; SET FMTONLY ON select * from T SET FMTONLY OFF; exec
    ''' ..sp_tablecollations_100 N'T'": the transaction count, T's columns without rows, and one
    ''' row per column (colid, name and two collation columns left NULL, so no COLLATE is added).
    ''' </summary>
    Private Sub Metadatos(t As DataTable, w As Respuesta)
        Dim cuenta As New DataTable
        cuenta.Columns.Add("trancount", GetType(Integer))
        cuenta.Rows.Add(If(_transaccion = 0, 0, 1))
        w.Tabla(cuenta, &HFD)
        w.Tabla(t.Clone(), &HFD)
        Dim colaciones As New DataTable
        colaciones.Columns.Add("colid", GetType(Integer))
        colaciones.Columns.Add("name", GetType(String))
        colaciones.Columns.Add("tds_collation_100", GetType(String))
        colaciones.Columns.Add("collation_100", GetType(String))
        For i As Integer = 0 To t.Columns.Count - 1
            colaciones.Rows.Add(i + 1, t.Columns(i).ColumnName)
        Next
        w.Tabla(colaciones, &HFF)
        w.ReturnStatus(0)
        w.Done(&HFE, 1, 0)
        w.Done(&HFD, 0, 0)
    End Sub

    ''' <summary>
    ''' The rows of a BULK LOAD message (COLMETADATA, ROW tokens, DONE) are appended to the table of
    ''' the preceding insert bulk, each value into the column of the same name.
    ''' </summary>
    Private Sub CargaMasiva(datos As Byte(), w As Respuesta)
        Dim tabla As DataTable = _tablaBulk
        _tablaBulk = Nothing
        If tabla Is Nothing Then Throw New ErrorSql(4804, "BULK LOAD without a preceding insert bulk.")
        Dim r As New BinaryReader(New MemoryStream(datos))
        r.ReadByte()
        Dim n As Integer = r.ReadUInt16()
        Dim tipos(n - 1) As TipoTds
        Dim columnas(n - 1) As DataColumn
        For i As Integer = 0 To n - 1
            r.ReadUInt32()
            r.ReadUInt16()
            tipos(i) = LeerTipo(r)
            Dim nombre As String = LeerBVarchar(r)
            If Not tabla.Columns.Contains(nombre) Then Throw New ErrorSql(4819, String.Format("Column {0} does not exist in {1}.", nombre, tabla.TableName))
            columnas(i) = tabla.Columns(nombre)
        Next
        Dim filas As New List(Of DataRow)
        Do While r.ReadByte() = &HD1
            Dim fila As DataRow = tabla.NewRow()
            For i As Integer = 0 To n - 1
                fila(columnas(i)) = LeerValor(r, tipos(i))
            Next
            filas.Add(fila)
        Loop
        For Each fila As DataRow In filas
            tabla.Rows.Add(fila)
        Next
        Almacen.Sucio = True
        w.Done(&HFD, &H10, filas.Count)
    End Sub

    ''' <summary>
    ''' A stored procedure call by name; its parameters go to its routine by name (with the @).
    ''' </summary>
    Private Sub Rpc(datos As Byte(), w As Respuesta)
        Dim r As BinaryReader = SinCabeceras(datos)
        Dim largo As Integer = r.ReadUInt16()
        Dim nombre As String = If(largo = &HFFFF, "procedure id " & r.ReadUInt16(), Encoding.Unicode.GetString(r.ReadBytes(largo * 2)))
        r.ReadUInt16()
        Dim parametros As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Do While r.BaseStream.Position < r.BaseStream.Length
            Dim nombreParametro As String = LeerBVarchar(r)
            r.ReadByte()
            parametros(nombreParametro) = LeerValor(r, LeerTipo(r))
        Loop
        Dim resultado As New Respuesta
        Try
            Dim procedimiento As Procedimientos.Procedimiento = Nothing
            If Not Procedimientos.Lista.TryGetValue(Procedimientos.Clave(nombre), procedimiento) Then
                Throw New ErrorSql(2812, String.Format("Could not find stored procedure '{0}'.", nombre))
            End If
            Dim filas As Integer = procedimiento(Me, parametros, resultado)
            If filas >= 0 Then resultado.Done(&HFF, &H11, filas)
            resultado.ReturnStatus(0)
            resultado.Done(&HFE, 0, 0)
            w.Agregar(resultado)
        Catch ex As Exception
            Console.WriteLine("Error in {0}: {1}", nombre, ex.Message)
            w.ErrorSql(If(TypeOf ex Is ErrorSql, CType(ex, ErrorSql).Numero, 50000), 16, ex.Message, nombre)
            w.Done(&HFE, 2, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Transaction manager requests 5 (begin), 7 (commit) and 8 (rollback), answered with the
    ''' ENVCHANGE of the transaction descriptor (8, 9 or 10).
    ''' </summary>
    Private Sub Transaccion(datos As Byte(), w As Respuesta)
        Dim r As BinaryReader = SinCabeceras(datos)
        Dim pedido As Integer = r.ReadUInt16()
        Select Case pedido
            Case 5
                If _transaccion <> 0 Then Throw New ErrorSql(50000, "The stand-in does not nest transactions.")
                Almacen.Comenzar(Base)
                _ultimaTransaccion += 1
                _transaccion = _ultimaTransaccion
                _baseTransaccion = Base
                w.EnvChange(8, BitConverter.GetBytes(_transaccion), New Byte() {})
            Case 7
                If _transaccion = 0 Then Throw New ErrorSql(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                w.EnvChange(9, New Byte() {}, BitConverter.GetBytes(_transaccion))
                _transaccion = 0
                Almacen.Confirmar(_baseTransaccion)
            Case 8
                If _transaccion = 0 Then Throw New ErrorSql(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
                w.EnvChange(10, New Byte() {}, BitConverter.GetBytes(_transaccion))
                Cancelar()
            Case Else
                Throw New ErrorSql(50000, String.Format("The stand-in does not serve transaction manager request {0}.", pedido))
        End Select
        w.Done(&HFD, 0, 0)
    End Sub

    Private Sub Cancelar()
        _transaccion = 0
        Almacen.Restaurar(_baseTransaccion)
    End Sub
End Class
