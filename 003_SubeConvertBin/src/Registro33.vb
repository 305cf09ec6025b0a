''' <summary>
''' Decodes one card-rejection record (type 33) from a byte buffer and publishes it in three places:
''' a row in the caller's transaction table, a tally in the caller's per-day counter list, and a
''' RegistroVisualizador33 object left in _RegistroVisualizador for display. Each Leer overload
''' first lets VerificarVersion store the record version, then reads every field in record order
''' with the inherited Read helpers, which all share one start variable. The two overloads decode
''' the same fields in the same way and differ only in where they write: ArchivoBinario receives a
''' short row in TablaVentasTransacciones, while FileDataView receives a row that also carries
''' device, line and settlement columns. Any exception is caught and becomes a False result, with
''' the message stored in _MessageError.
''' </summary>
Friend Class Registro33
    Inherits RegistroSube

    ''' <summary>
    ''' The record length for type 33 is fixed at 52 when the object is built, so it is in place
    ''' before any Leer call. Leer never reads _Size itself.
    ''' </summary>
    Public Sub New()
        _Size = 52
    End Sub

    ''' <summary>
    ''' Takes the version from the record's second byte and stores it in _Version as a Short; the
    ''' byte at start is not examined. It returns True whenever that read succeeds, so a bad read
    ''' surfaces as an exception, not as False.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        Me._Version = CShort(Me.Read1(byteData, start + 1))
        Return True
    End Function

    ''' <summary>
    ''' Decodes one type 33 record at start in byteData into fileData and _RegistroVisualizador. All
    ''' fields are read before anything is written, so a failed read adds nothing to fileData. A
    ''' failure after the row is added leaves that row in the table even though False is returned
    ''' with _MessageError set.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        Try
            Dim fecha As DateTime

            If False = Me.VerificarVersion(byteData, start) Then
                Return False
            End If

            ' VerificarVersion was given start + 1 as an expression, so it could not move start;
            ' this step skips the two header bytes before the field reads begin.
            start += 2
            ' All reads below take the same start variable, so their order follows the record
            ' layout. Add or move a field only where it sits in the record.
            Dim dtsn As Integer = Me.Read4(byteData, start)
            ' The full timestamp goes to the row and the viewer, and its Date part alone selects
            ' the day bucket further down.
            fecha = Me.ReadDate(byteData, start)
            Dim cardIssuerId As Integer = Me.Read2(byteData, start)
            ' Only the text that TipoTarjeta returns for the type byte is kept. It reaches the
            ' viewer but is not written to either table.
            Dim cardType As String = Me.TipoTarjeta(Me.Read1(byteData, start))
            Dim cardDesignId As Integer = Me.Read1(byteData, start)
            Dim cardSerialNumber As Integer = Me.Read4(byteData, start)
            Dim cardCheckDigit As Integer = Me.Read1(byteData, start)
            ' The internal serial is kept as the string ReadByte7 produces from seven bytes, while
            ' the external serial read just above is a 4-byte integer; both go to the table row.
            Dim cardInternalSerialNumber As String = Me.ReadByte7(byteData, start)
            Dim SGC As Integer = Me.Read4(byteData, start)
            Dim cardVersion As Integer = Me.Read1(byteData, start)
            Dim purseVersion As Integer = Me.Read1(byteData, start)
            Dim purseIssuer As Integer = Me.Read2(byteData, start)
            Dim purseId As Integer = Me.Read2(byteData, start)
            Dim cardTransitVersion As Integer = Me.Read1(byteData, start)
            Dim applicationVersion As Integer = Me.Read1(byteData, start)
            Dim applicationID As Integer = Me.Read2(byteData, start)
            Dim applicationIssuerID As Integer = Me.Read2(byteData, start)
            ' rejectionCode feeds both the CodigoRechazo column and the error counters below,
            ' whereas internalRejectionCode only reaches the viewer.
            Dim rejectionCode As Integer = Me.Read2(byteData, start)
            Dim internalRejectionCode As Integer = Me.Read2(byteData, start)
            Dim dataCollect As Integer = Me.Read1(byteData, start)

            ' The row takes its schema from the table, so every column name used below must exist
            ' there. An unknown name throws ArgumentException, which the Catch turns into False.
            Dim rowVentasTransacciones = fileData.TablaVentasTransacciones.NewRow()
            rowVentasTransacciones("Archivo") = fileData.Archivo
            rowVentasTransacciones("DTSN") = dtsn
            rowVentasTransacciones("FechaHoraEvento") = fecha
            rowVentasTransacciones("TipoTransaccion") = 33
            rowVentasTransacciones("TarjetaExterno") = cardSerialNumber
            rowVentasTransacciones("TarjetaInterno") = cardInternalSerialNumber
            rowVentasTransacciones("CodigoRechazo") = rejectionCode
            ' Latitude and longitude are the last position held by fileData; none of the fields
            ' read from this record supply coordinates.
            rowVentasTransacciones("Latitud") = fileData.UltimaLatitud
            rowVentasTransacciones("Longitud") = fileData.UltimaLongitud
            ' Rows.Add with ItemArray copies the values into a new row created by the table, so
            ' rowVentasTransacciones itself is never attached, and changes made to it after this
            ' line do not reach the table.
            fileData.TablaVentasTransacciones.Rows.Add(rowVentasTransacciones.ItemArray)

            ' Looks up the bucket for the event's calendar day by linear search. For example,
            ' events at 23:59 and at 00:01 the next day land in two different buckets.
            ' FirstOrDefault yields Nothing when no bucket matches yet.
            Dim registros = (From c In fileData.RegistrosPorFecha
                             Where c.Fecha = fecha.Date).FirstOrDefault()
            If IsNothing(registros) Then
                ' This overload creates RegistrosFecha2 buckets, while the FileDataView overload
                ' creates RegistrosFecha, whose counter names differ.
                registros = New RegistrosFecha2(fecha.Date)
                fileData.RegistrosPorFecha.Add(registros)
            End If
            ' Every decoded record counts toward its day, whatever its rejection code.
            registros.Registros += 1
            ' Only rejection codes 15 and 16 are tallied beyond the daily total, each both in
            ' fileData's file-wide counter and in the day bucket. Code 16 increments the counters
            ' named Error36. Any other code, including 0, adds only to Registros.
            Select Case rejectionCode
                Case 15
                    fileData.RegistrosError15 += 1
                    registros.RegistrosError15 += 1
                Case 16
                    fileData.RegistrosError36 += 1
                    registros.RegistrosError36 += 1
            End Select

            ' The viewer receives every decoded field, including those never written to a table:
            ' issuer, design, check digit, SGC, card, purse and application values, internal
            ' rejection code and data collect.
            Dim r As New RegistroVisualizador33()
            ' _Version holds the Short stored by VerificarVersion, and CStr gives its decimal
            ' text; for example, a version byte of 3 becomes "3".
            r.RECORD_VERSION = CStr(Me._Version)
            r.DTSN = dtsn
            r.FECHA = fecha
            r.CARD_ISSUER_ID = cardIssuerId
            r.CARD_TYPE = cardType
            r.CARD_DESIGN_ID = cardDesignId
            r.CARD_SERIAL_NUMBER = cardSerialNumber
            r.CARD_CHECK_DIGIT = cardCheckDigit
            r.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
            r.SGC = SGC
            r.CARD_VERSION = cardVersion
            r.PURSE_VERSION = purseVersion
            r.PURSE_ISSUER = purseIssuer
            r.PURSE_ID = purseId
            r.CARD_TRANSIT_VERSION = cardTransitVersion
            r.APPLICATION_VERSION = applicationVersion
            r.APPLICATION_ID = applicationID
            r.APPLICATION_ISSUER_ID = applicationIssuerID
            r.REJECTION_CODE = rejectionCode
            r.INTERNAL_REJECTION_CODE = internalRejectionCode
            r.DATA_COLLECT = dataCollect
            ' This replaces the viewer left by any earlier call, so only the last record decoded
            ' by this instance is available.
            Me._RegistroVisualizador = r

            Return True
        Catch ex As Exception
            ' start is reported as it stood when the exception occurred. It was already moved 2
            ' past the record's first byte and possibly further by the field reads, so it is not
            ' the record's first byte.
            Me._MessageError = String.Format("Error con lectura de registro 33 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decodes the same layout as the ArchivoBinario overload, in the same field order, so a layout
    ''' change must be made in both. The output goes to TableFileTransactionData, with per-file
    ''' context columns copied from fileData.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData As Byte(), ByVal start As Integer) As Boolean
        Try
            Dim fecha As DateTime

            If False = Me.VerificarVersion(byteData, start) Then
                Return False
            End If

            ' Skips the two header bytes exactly as the other overload does.
            start += 2
            Dim dtsn As Integer = Me.Read4(byteData, start)
            fecha = Me.ReadDate(byteData, start)
            Dim cardIssuerId As Integer = Me.Read2(byteData, start)
            Dim cardType As String = Me.TipoTarjeta(Me.Read1(byteData, start))
            Dim cardDesignId As Integer = Me.Read1(byteData, start)
            Dim cardSerialNumber As Integer = Me.Read4(byteData, start)
            Dim cardCheckDigit As Integer = Me.Read1(byteData, start)
            Dim cardInternalSerialNumber As String = Me.ReadByte7(byteData, start)
            Dim SGC As Integer = Me.Read4(byteData, start)
            Dim cardVersion As Integer = Me.Read1(byteData, start)
            Dim purseVersion As Integer = Me.Read1(byteData, start)
            Dim purseIssuer As Integer = Me.Read2(byteData, start)
            Dim purseId As Integer = Me.Read2(byteData, start)
            Dim cardTransitVersion As Integer = Me.Read1(byteData, start)
            Dim applicationVersion As Integer = Me.Read1(byteData, start)
            Dim applicationID As Integer = Me.Read2(byteData, start)
            Dim applicationIssuerID As Integer = Me.Read2(byteData, start)
            Dim rejectionCode As Integer = Me.Read2(byteData, start)
            Dim internalRejectionCode As Integer = Me.Read2(byteData, start)
            Dim dataCollect As Integer = Me.Read1(byteData, start)

            Dim rowFileTransactionData = fileData.TableFileTransactionData.NewRow()
            ' C_ARCHIVO through C_LINEA are copied from fileData onto every row, not read from the
            ' record.
            rowFileTransactionData("C_ARCHIVO") = fileData.Archivo
            rowFileTransactionData("C_DISPOSITIVO") = fileData.Dispositivo
            rowFileTransactionData("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
            rowFileTransactionData("C_INTERNO") = fileData.Interno
            rowFileTransactionData("C_RAMAL") = fileData.Ramal
            rowFileTransactionData("C_EMPRESA") = fileData.Empresa
            rowFileTransactionData("C_LINEA") = fileData.Linea
            ' ToShortDateString follows the current culture, so the stored text depends on the
            ' machine's regional settings.
            rowFileTransactionData("C_FECHA_EVENTO") = fecha.ToShortDateString()
            ' "HHmmss" gives a 24-hour time without separators; for example, 14:05:09 becomes
            ' "140509".
            rowFileTransactionData("C_HORA_EVENTO") = fecha.ToString("HHmmss")
            rowFileTransactionData("C_TIPO_TRANSACCION") = 33
            rowFileTransactionData("C_ERROR_TRANSACCION") = rejectionCode
            rowFileTransactionData("C_TARJETA_INTERNO") = cardInternalSerialNumber
            rowFileTransactionData("C_TARJETA_EXTERNO") = cardSerialNumber
            rowFileTransactionData("C_LATITUD") = fileData.UltimaLatitud
            rowFileTransactionData("C_LONGITUD") = fileData.UltimaLongitud
            ' This record type always leaves the previous and next date columns as DBNull.
            rowFileTransactionData("C_FECHA_ANTERIOR") = DBNull.Value
            rowFileTransactionData("C_FECHA_POSTERIOR") = DBNull.Value
            ' Unlike the other overload, this adds the DataRow object itself, so later changes to
            ' rowFileTransactionData do reach the table.
            fileData.TableFileTransactionData.Rows.Add(rowFileTransactionData)

            Dim registros = (From c In fileData.RegistrosPorFecha
                             Where c.Fecha = fecha.Date).FirstOrDefault()
            If IsNothing(registros) Then
                registros = New RegistrosFecha(fecha.Date)
                fileData.RegistrosPorFecha.Add(registros)
            End If
            registros.Registros += 1
            ' The mapping matches the other overload, but here the counters are
            ' cantidadRegistrosError15/36 on fileData and Error15/Error36 on the bucket.
            Select Case rejectionCode
                Case 15
                    fileData.cantidadRegistrosError15 += 1
                    registros.Error15 += 1
                Case 16
                    fileData.cantidadRegistrosError36 += 1
                    registros.Error36 += 1
            End Select

            Dim r As New RegistroVisualizador33()
            r.RECORD_VERSION = CStr(Me._Version)
            r.DTSN = dtsn
            r.FECHA = fecha
            r.CARD_ISSUER_ID = cardIssuerId
            r.CARD_TYPE = cardType
            r.CARD_DESIGN_ID = cardDesignId
            r.CARD_SERIAL_NUMBER = cardSerialNumber
            r.CARD_CHECK_DIGIT = cardCheckDigit
            r.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
            r.SGC = SGC
            r.CARD_VERSION = cardVersion
            r.PURSE_VERSION = purseVersion
            r.PURSE_ISSUER = purseIssuer
            r.PURSE_ID = purseId
            r.CARD_TRANSIT_VERSION = cardTransitVersion
            r.APPLICATION_VERSION = applicationVersion
            r.APPLICATION_ID = applicationID
            r.APPLICATION_ISSUER_ID = applicationIssuerID
            r.REJECTION_CODE = rejectionCode
            r.INTERNAL_REJECTION_CODE = internalRejectionCode
            r.DATA_COLLECT = dataCollect
            Me._RegistroVisualizador = r

            Return True
        Catch ex As Exception
            Me._MessageError = String.Format("Error con lectura de registro 33 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Holds one decoded type 33 record for display. TIPO and DESCRIPCION are constants, and every
''' other property is a plain value filled by Registro33.Leer. Only RECORD_VERSION and DTSN belong
''' to IVisualizador; the card fields can be reached only through this concrete type.
''' </summary>
Public Class RegistroVisualizador33
    Implements IVisualizador

    ''' <summary>
    ''' 33 is the same value Leer writes into TipoTransaccion and C_TIPO_TRANSACCION.
    ''' </summary>
    Public ReadOnly Property TIPO() As Int16 Implements IVisualizador.TIPO
        Get
            Return 33
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Rechazo de tarjeta"
        End Get
    End Property


    ''' <summary>
    ''' Holds the version as text, converted from the Short with CStr by Leer.
    ''' </summary>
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

    ''' <summary>
    ''' Holds the full event timestamp, date and time, exactly as ReadDate returned it.
    ''' </summary>
    Private _Fecha As DateTime
    Public Property FECHA() As DateTime
        Get
            Return Me._Fecha
        End Get
        Set(ByVal value As DateTime)
            Me._Fecha = value
        End Set
    End Property

    Private _CardIssuerId As Integer
    Public Property CARD_ISSUER_ID() As Integer
        Get
            Return Me._CardIssuerId
        End Get
        Set(ByVal value As Integer)
            Me._CardIssuerId = value
        End Set
    End Property

    Private _CardType As String
    Public Property CARD_TYPE() As String
        Get
            Return Me._CardType
        End Get
        Set(ByVal value As String)
            Me._CardType = value
        End Set
    End Property

    Private _CardDesignId As Integer
    Public Property CARD_DESIGN_ID() As Integer
        Get
            Return Me._CardDesignId
        End Get
        Set(ByVal value As Integer)
            Me._CardDesignId = value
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

    Private _CardCheckDigit As Integer
    Public Property CARD_CHECK_DIGIT() As Integer
        Get
            Return Me._CardCheckDigit
        End Get
        Set(ByVal value As Integer)
            Me._CardCheckDigit = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as the string ReadByte7 produced, unlike the integer CARD_SERIAL_NUMBER.
    ''' </summary>
    Private _CardInternalSerialNumber As String
    Public Property CARD_INTERNAL_SERIAL_NUMBER() As String
        Get
            Return Me._CardInternalSerialNumber
        End Get
        Set(ByVal value As String)
            Me._CardInternalSerialNumber = value
        End Set
    End Property

    Private _SGC As Integer
    Public Property SGC() As Integer
        Get
            Return Me._SGC
        End Get
        Set(ByVal value As Integer)
            Me._SGC = value
        End Set
    End Property

    Private _CardVersion As Integer
    Public Property CARD_VERSION() As Integer
        Get
            Return Me._CardVersion
        End Get
        Set(ByVal value As Integer)
            Me._CardVersion = value
        End Set
    End Property

    Private _PurseVersion As Integer
    Public Property PURSE_VERSION() As Integer
        Get
            Return Me._PurseVersion
        End Get
        Set(ByVal value As Integer)
            Me._PurseVersion = value
        End Set
    End Property

    Private _PurseIssuer As Integer
    Public Property PURSE_ISSUER() As Integer
        Get
            Return Me._PurseIssuer
        End Get
        Set(ByVal value As Integer)
            Me._PurseIssuer = value
        End Set
    End Property

    Private _PurseId As Integer
    Public Property PURSE_ID() As Integer
        Get
            Return Me._PurseId
        End Get
        Set(ByVal value As Integer)
            Me._PurseId = value
        End Set
    End Property

    Private _CardTransitVersion As Integer
    Public Property CARD_TRANSIT_VERSION() As Integer
        Get
            Return Me._CardTransitVersion
        End Get
        Set(ByVal value As Integer)
            Me._CardTransitVersion = value
        End Set
    End Property

    Private _ApplicationVersion As Integer
    Public Property APPLICATION_VERSION() As Integer
        Get
            Return Me._ApplicationVersion
        End Get
        Set(ByVal value As Integer)
            Me._ApplicationVersion = value
        End Set
    End Property

    Private _ApplicationID As Integer
    Public Property APPLICATION_ID() As Integer
        Get
            Return Me._ApplicationID
        End Get
        Set(ByVal value As Integer)
            Me._ApplicationID = value
        End Set
    End Property

    Private _ApplicationIssuerID As Integer
    Public Property APPLICATION_ISSUER_ID() As Integer
        Get
            Return Me._ApplicationIssuerID
        End Get
        Set(ByVal value As Integer)
            Me._ApplicationIssuerID = value
        End Set
    End Property

    ''' <summary>
    ''' This is the code that selects the error counters in Leer; INTERNAL_REJECTION_CODE is stored
    ''' alongside it but is not counted anywhere.
    ''' </summary>
    Private _RejectionCode As Integer
    Public Property REJECTION_CODE() As Integer
        Get
            Return Me._RejectionCode
        End Get
        Set(ByVal value As Integer)
            Me._RejectionCode = value
        End Set
    End Property

    Private _InternalRejectionCode As Integer
    Public Property INTERNAL_REJECTION_CODE() As Integer
        Get
            Return Me._InternalRejectionCode
        End Get
        Set(ByVal value As Integer)
            Me._InternalRejectionCode = value
        End Set
    End Property

    Private _DataCollect As Integer
    Public Property DATA_COLLECT() As Integer
        Get
            Return Me._DataCollect
        End Get
        Set(ByVal value As Integer)
            Me._DataCollect = value
        End Set
    End Property
End Class
