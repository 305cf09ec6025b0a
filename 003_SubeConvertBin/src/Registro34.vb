''' <summary>
''' Decodes a type 34 record, which RegistroVisualizador34 describes as an operator shift start or
''' end and whose size is set to 32. It reads only four fields, each at a fixed offset from start:
''' DTSN, event date, external card serial and internal card serial. Each Leer overload stores the
''' version through VerificarVersion, counts the record in fileData's per-day buckets, appends one
''' transaction row with no rejection code, and leaves a RegistroVisualizador34 in
''' _RegistroVisualizador. Neither overload catches exceptions, so a short buffer or an unknown
''' column propagates to the caller instead of setting _MessageError.
''' </summary>
Friend Class Registro34
    Inherits RegistroSube

    Public Sub New()
        Me._Size = 32
    End Sub

    ''' <summary>
    ''' The version comes from the byte at start + 1; the method returns True whenever that read
    ''' succeeds.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        Me._Version = CShort(Me.Read1(byteData, start + 1))
        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        If False = Me.VerificarVersion(byteData, start) Then
            Return False
        End If

        ' Offsets are fixed relative to start rather than read through a moving cursor. Bytes 2-5
        ' hold DTSN, 6-9 the date, 14-17 the external serial and 19-25 the internal serial. Bytes
        ' 10-13, 18 and 26-31 are not read, so a new field needs its own explicit offsets. If
        ' byteData ends before start + 25, the indexing throws IndexOutOfRangeException out of
        ' Leer.
        Dim dtsn As Integer = Me.ReadDWORD(byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5))
        Dim fecha As DateTime = Me.ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))
        Dim cardSerialNumber As Integer = Me.ReadDWORD(byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17))
        Dim cardInternalSerialNumber As String = Me.ReadByte7(byteData(start + 19), byteData(start + 20), byteData(start + 21), byteData(start + 22), byteData(start + 23), byteData(start + 24), byteData(start + 25))

        ' The day bucket is incremented before the row is added, so if the table step throws, this
        ' record is still counted.
        Dim registros = (From c In fileData.RegistrosPorFecha
                         Where c.Fecha = fecha.Date).FirstOrDefault()
        If IsNothing(registros) Then
            registros = New RegistrosFecha2(fecha.Date)
            fileData.RegistrosPorFecha.Add(registros)
        End If
        registros.Registros += 1

        Dim rowVentasTransacciones = fileData.TablaVentasTransacciones.NewRow()
        rowVentasTransacciones("Archivo") = fileData.Archivo
        rowVentasTransacciones("DTSN") = dtsn
        rowVentasTransacciones("FechaHoraEvento") = fecha
        rowVentasTransacciones("TipoTransaccion") = 34
        rowVentasTransacciones("TarjetaExterno") = cardSerialNumber
        rowVentasTransacciones("TarjetaInterno") = cardInternalSerialNumber
        ' This record carries no rejection code, so the column is DBNull and the record never
        ' feeds the Error15/Error36 counters.
        rowVentasTransacciones("CodigoRechazo") = DBNull.Value
        rowVentasTransacciones("Latitud") = fileData.UltimaLatitud
        rowVentasTransacciones("Longitud") = fileData.UltimaLongitud
        ' As in Registro33, ItemArray copies the values into a new row, and the row built above is
        ' never attached.
        fileData.TablaVentasTransacciones.Rows.Add(rowVentasTransacciones.ItemArray)

        Dim r As New RegistroVisualizador34()
        r.RECORD_VERSION = CStr(Me._Version)
        r.DTSN = dtsn
        r.FECHA = fecha
        r.CARD_SERIAL_NUMBER = cardSerialNumber
        r.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
        Me._RegistroVisualizador = r

        Return True
    End Function

    ''' <summary>
    ''' Performs the same four fixed-offset reads as the ArchivoBinario overload, writing to
    ''' TableFileTransactionData with per-file columns from fileData.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        If False = Me.VerificarVersion(byteData, start) Then
            Return False
        End If

        Dim dtsn As Integer = Me.ReadDWORD(byteData(start + 2), byteData(start + 3), byteData(start + 4), byteData(start + 5))
        Dim fecha As DateTime = Me.ReadDate(byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9))
        Dim cardSerialNumber As Integer = Me.ReadDWORD(byteData(start + 14), byteData(start + 15), byteData(start + 16), byteData(start + 17))
        Dim cardInternalSerialNumber As String = Me.ReadByte7(byteData(start + 19), byteData(start + 20), byteData(start + 21), byteData(start + 22), byteData(start + 23), byteData(start + 24), byteData(start + 25))

        Dim registros = (From c In fileData.RegistrosPorFecha
                         Where c.Fecha = fecha.Date).FirstOrDefault()
        If IsNothing(registros) Then
            registros = New RegistrosFecha(fecha.Date)
            fileData.RegistrosPorFecha.Add(registros)
        End If
        registros.Registros += 1

        Dim rowFileTransactionData = fileData.TableFileTransactionData.NewRow()
        rowFileTransactionData("C_ARCHIVO") = fileData.Archivo
        rowFileTransactionData("C_DISPOSITIVO") = fileData.Dispositivo
        rowFileTransactionData("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
        rowFileTransactionData("C_INTERNO") = fileData.Interno
        rowFileTransactionData("C_RAMAL") = fileData.Ramal
        rowFileTransactionData("C_EMPRESA") = fileData.Empresa
        rowFileTransactionData("C_LINEA") = fileData.Linea
        ' Both columns are culture- and format-dependent text. The date follows the current
        ' culture, and the time is 24-hour without separators, for example "140509".
        rowFileTransactionData("C_FECHA_EVENTO") = fecha.ToShortDateString()
        rowFileTransactionData("C_HORA_EVENTO") = fecha.ToString("HHmmss")
        rowFileTransactionData("C_TIPO_TRANSACCION") = 34
        rowFileTransactionData("C_ERROR_TRANSACCION") = DBNull.Value
        rowFileTransactionData("C_TARJETA_INTERNO") = cardInternalSerialNumber
        rowFileTransactionData("C_TARJETA_EXTERNO") = cardSerialNumber
        rowFileTransactionData("C_LATITUD") = fileData.UltimaLatitud
        rowFileTransactionData("C_LONGITUD") = fileData.UltimaLongitud
        rowFileTransactionData("C_FECHA_ANTERIOR") = DBNull.Value
        rowFileTransactionData("C_FECHA_POSTERIOR") = DBNull.Value
        ' The DataRow itself is added here, unlike in the ArchivoBinario overload.
        fileData.TableFileTransactionData.Rows.Add(rowFileTransactionData)

        ' The viewer gets only the four decoded fields plus the version, and it replaces any
        ' viewer left by an earlier call.
        Dim r As New RegistroVisualizador34()
        r.RECORD_VERSION = CStr(Me._Version)
        r.DTSN = dtsn
        r.FECHA = fecha
        r.CARD_SERIAL_NUMBER = cardSerialNumber
        r.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
        Me._RegistroVisualizador = r

        Return True
    End Function
End Class

''' <summary>
''' Holds the four fields Registro34 decodes, plus the version. TIPO and DESCRIPCION are fixed
''' constants.
''' </summary>
Public Class RegistroVisualizador34
    Implements IVisualizador

    Public ReadOnly Property TIPO() As Int16 Implements IVisualizador.TIPO
        Get
            Return 34
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Inicio/fin de turno de operador"
        End Get
    End Property


    Private _Version As String
    Public Property RECORD_VERSION() As String Implements IVisualizador.RECORD_VERSION
        Get
            Return Me._Version
        End Get
        Set(ByVal value As String)
            Me._Version = value
        End Set
    End Property

    Private _DTSN As Integer
    Public Property DTSN() As Integer Implements IVisualizador.DTSN
        Get
            Return Me._DTSN
        End Get
        Set(ByVal value As Integer)
            Me._DTSN = value
        End Set
    End Property

    Private _Fecha As DateTime
    Public Property FECHA() As DateTime
        Get
            Return Me._Fecha
        End Get
        Set(ByVal value As DateTime)
            Me._Fecha = value
        End Set
    End Property

    Private _CardSerialNumber As Integer
    Public Property CARD_SERIAL_NUMBER() As Integer
        Get
            Return Me._CardSerialNumber
        End Get
        Set(ByVal value As Integer)
            Me._CardSerialNumber = value
        End Set
    End Property

    Private _CardInternalSerialNumber As String
    Public Property CARD_INTERNAL_SERIAL_NUMBER() As String
        Get
            Return Me._CardInternalSerialNumber
        End Get
        Set(ByVal value As String)
            Me._CardInternalSerialNumber = value
        End Set
    End Property
End Class
