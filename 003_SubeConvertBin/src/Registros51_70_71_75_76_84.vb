''' <summary>
''' Decodes binary records of types 51, 70, 71, 75, 76 and 84, each through a Friend reader class
''' derived from RegistroSube that is paired with a public IVisualizador class holding the decoded
''' result. Each Leer overload first calls VerificarVersion, which reads the version byte at start+1
''' and, for types 70 and 71, also sets the record size; a False result stops the read before
''' fileData is touched. The reader then takes the record timestamp, adds one to a per-day counter
''' in fileData.RegistrosPorFecha (RegistrosFecha2 for ArchivoBinario, RegistrosFecha for
''' FileDataView) and stores a new visualizer in _RegistroVisualizador. Of these readers, only type
''' 75 read into an ArchivoBinario decodes its full standard header; the rest keep just the version
''' and the date.
''' </summary>
Friend Class Registro51
    Inherits RegistroSube

    ''' <summary>
    ''' Type 51 has one fixed length of 50 whatever version byte it carries, so the size is set here
    ''' rather than in VerificarVersion.
    ''' </summary>
    Sub New()
        _Size = 50
    End Sub

    ''' <summary>
    ''' Any version is accepted: the byte after the type byte is stored in _Version and the check
    ''' cannot fail, so Leer always goes on to decode the record.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

    ''' <summary>
    ''' Reads into an ArchivoBinario: verifies the version, takes the timestamp, adds one to the
    ''' matching day bucket and builds a RegistroVisualizador51 holding only version and date.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        ' The four bytes at offsets 6 to 9 from the record start hold the timestamp; they are
        ' copied into a new array because this ReadDate overload takes the bytes alone, with no
        ' offset.
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        ' Buckets are matched on the date part only, so two records stamped 10:15 and 18:40 on the
        ' same day land in one entry and leave its Registros at 2. The first match is used, and a
        ' new bucket is added only when none exists for that day.
        Dim _registrosFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha2(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        ' Runs on every successful read, whether the bucket was just created at zero or already
        ' existed.
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador51()
        ' The numeric version is kept as a String on the visualizer because RECORD_VERSION is
        ' declared as String.
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

    ''' <summary>
    ''' Same steps as the ArchivoBinario overload, but counts into the RegistrosFecha list that
    ''' FileDataView keeps.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        Dim _registrosFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador51()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

End Class


''' <summary>
''' Display form of a type 51 record; besides the constant type and description it carries only the
''' version, the full timestamp and a DTSN.
''' </summary>
Public Class RegistroVisualizador51
    Implements IVisualizador

    Private _Version As String

    ''' <summary>
    ''' Constant type code that identifies this visualizer as a record 51, whatever bytes it was
    ''' read from.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 51
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Actualización de campo en tarjeta"
        End Get
    End Property

    ''' <summary>
    ''' Keeps the full timestamp with its time of day, while the per-day counters in the reader use
    ''' only FECHA's date part.
    ''' </summary>
    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    ''' <summary>
    ''' Neither type 51 reader sets this, so it keeps the Integer default of 0.
    ''' </summary>
    Public Property DTSN As Integer Implements IVisualizador.DTSN

End Class


''' <summary>
''' Reader for type 70 records, whose length depends on the version byte and is therefore fixed
''' during VerificarVersion.
''' </summary>
Friend Class Registro70
    Inherits RegistroSube

    ''' <summary>
    ''' Zero is a placeholder: the real length is unknown until VerificarVersion reads the version
    ''' at start+1.
    ''' </summary>
    Sub New()
        _Size = 0
    End Sub

    ''' <summary>
    ''' Maps the version to a record length: 1 gives 114 bytes, 2 gives 118, and 3 or 4 give 128.
    ''' Any other value sets an error and returns False, so both Leer overloads return False without
    ''' adding a day count.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Select Case _Version
            Case 1 : _Size = 114
            Case 2 : _Size = 118
            Case 3, 4 : _Size = 128
            Case Else
                ' For example, a record at position 2048 with version 7 yields the message ending
                ' in "(7)", and _Size stays at whatever it held before.
                _MessageError = "El registro 70 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Needs VerificarVersion to pass so that _Size is set; the body then only takes the date,
    ''' updates the day bucket and builds the visualizer.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        Dim _registrosFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha2(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador70()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

    ''' <summary>
    ''' FileDataView counterpart; it also fails without touching fileData when the version is
    ''' unsupported.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        Dim _registrosFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador70()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

End Class

''' <summary>
''' Display form of a type 70 record, limited to the version and the timestamp; DTSN is never set by
''' the type 70 readers.
''' </summary>
Public Class RegistroVisualizador70
    Implements IVisualizador

    Private _Version As String

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 70
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Carga de purse sin confirmar"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN As Integer Implements IVisualizador.DTSN

End Class


''' <summary>
''' Reader for type 71 records; like type 70, its length is chosen from the version byte.
''' </summary>
Friend Class Registro71
    Inherits RegistroSube

    Sub New()
        ' Zero until VerificarVersion recognises a supported version.
        _Size = 0
    End Sub

    Protected Overrides Function VerificarVersion(ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        ' The version byte is read through ReadBYTE on a one-element array and then kept both
        ' locally and in _Version.
        Dim version As Integer = ReadBYTE(New Byte() {byteData(start + 1)})
        _Version = version


        ' Versions 6, 7 and 8/9 get the same lengths as type 70 versions 1, 2 and 3/4: 114, 118
        ' and 128 bytes. Any other value returns False with a message naming the position and the
        ' version.
        Select Case version
            Case 6 : _Size = 114
            Case 7 : _Size = 118
            Case 8, 9 : _Size = 128
            Case Else
                _MessageError = "El registro 71 en la posición " & start & " leído tiene una versión no soportada (" & version & ")"
                Return False
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Reads into an ArchivoBinario with the same date, bucket and visualizer steps as the other
    ''' short readers in this file.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        Dim _registrosFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha2(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador71()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

    ''' <summary>
    ''' FileDataView counterpart of the method above.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        Dim _registrosFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador71()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

End Class

''' <summary>
''' Display form of a type 71 record; it keeps the version and timestamp and leaves DTSN at 0.
''' </summary>
Public Class RegistroVisualizador71
    Implements IVisualizador

    Private _Version As String

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 71
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Carga de purse"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class


''' <summary>
''' Reader for type 75 records with a fixed length of 94 bytes. It is the one reader here that
''' decodes the full standard header, though only in its ArchivoBinario overload.
''' </summary>
Friend Class Registro75
    Inherits RegistroSube

    Sub New()
        _Size = 94
    End Sub

    ''' <summary>
    ''' Accepts every version; the value read is only copied to the visualizer.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

    ''' <summary>
    ''' Decodes the standard header field by field into the visualizer, then counts the record under
    ''' its day.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False

        ' Moves past the type byte and the version byte so that the header fields are read from
        ' offset 2 of the record.
        start = start + 2
        ' Standard header
        Dim _dtsn As Integer = Read4(byteData, start)
        ' The offsets line up with the other readers: after the two leading bytes, the 4-byte DTSN
        ' fills offsets 2 to 5, which puts the date at offsets 6 to 9, the same bytes the other
        ' Leer methods pass to ReadDate.
        Dim _fecha As DateTime = ReadDate(byteData, start)
        Dim _cardIssuerID As Integer = Read2(byteData, start)
        ' The SAM serial number is read as 8 bytes into a Long; the issuer, purse, amount, balance
        ' and counter fields that follow go into Integers.
        Dim _samInternalSerialNumber As Long = Read8(byteData, start)
        Dim _purseIssuer As Integer = Read2(byteData, start)
        Dim _purseID As Integer = Read1(byteData, start)
        Dim _transactionType As Integer = Read1(byteData, start)
        Dim _transactionAmount As Integer = Read4(byteData, start)
        Dim _purseBalance As Integer = Read4(byteData, start)
        Dim _ltc As Integer = Read4(byteData, start)
        Dim _ptc As Integer = Read4(byteData, start)

        '' Actualizo la lista de conteo por fecha
        Dim _registrosFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        ' Same day-bucket lookup as elsewhere, keyed on the date part of the header timestamp.
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha2(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        Dim _registro As New RegistroVisualizador75
        ' Every decoded field is copied onto a locally typed RegistroVisualizador75, because the
        ' type 75 properties are not part of IVisualizador.
        _registro.RECORD_VERSION = _Version
        _registro.FECHA = _fecha
        _registro.DTSN = _dtsn

        _registro.Card_Issuer_ID = _cardIssuerID
        _registro.SAM_Internal_Serial_Number_CSN = _samInternalSerialNumber
        _registro.Purse_Issuer = _purseIssuer
        _registro.Purse_ID = _purseID
        _registro.Transaction_Type = _transactionType
        _registro.Transaction_Amount = _transactionAmount
        _registro.Purse_Balance = _purseBalance
        _registro.LTC = _ltc
        _registro.PTC = _ptc
        ' Published only after every field is filled, so _RegistroVisualizador never holds a
        ' half-built type 75 result.
        _RegistroVisualizador = _registro

        Return True
    End Function

    ''' <summary>
    ''' The FileDataView overload does not decode the header: it reads the date from offsets 6 to 9
    ''' and fills only version and date, leaving DTSN, amounts and counters at their defaults.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        Dim _registrosFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador75()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

End Class

''' <summary>
''' Display form of a type 75 record. Besides the common fields, it exposes the standard header
''' values and a text label for the transaction type.
''' </summary>
Public Class RegistroVisualizador75
    Implements IVisualizador

    Private _Version As String
    ''' <summary>
    ''' Backing fields for the header properties below; LTC and PTC use auto-properties instead.
    ''' </summary>
    Private _CardIssuerID As Integer
    Private _InternalSerialNumber As Long
    Private _PurseIssuer As Integer
    Private _PurseId As Integer
    Private _TransactionType As Integer
    Private _TransactionAmount As Integer
    Private _PurseBalance As Integer

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 75
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Operaciones en el SAM purse"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN As Integer Implements IVisualizador.DTSN

    ' Parte comun estandar 

    Public Property Card_Issuer_ID As Integer
        Get
            Return _CardIssuerID
        End Get
        Set(value As Integer)
            _CardIssuerID = value
        End Set
    End Property

    Public Property SAM_Internal_Serial_Number_CSN As Long
        Get
            Return _InternalSerialNumber
        End Get
        Set(value As Long)
            _InternalSerialNumber = value
        End Set
    End Property

    Public Property Purse_Issuer As Integer
        Get
            Return _PurseIssuer
        End Get
        Set(value As Integer)
            _PurseIssuer = value
        End Set
    End Property

    Public Property Purse_ID As Integer
        Get
            Return _PurseId
        End Get
        Set(value As Integer)
            _PurseId = value
        End Set
    End Property

    Public Property Transaction_Type As Integer
        Get
            Return _TransactionType
        End Get
        Set(value As Integer)
            _TransactionType = value
        End Set
    End Property

    ''' <summary>
    ''' Turns the numeric transaction type into a label: 1 gives "Débito", 5 gives "Consulta de
    ''' Saldo", and any value outside 1 to 6, including the default 0 left by the FileDataView
    ''' reader, gives "N/D".
    ''' </summary>
    Public ReadOnly Property Transaction_Type_Desc As String
        Get
            Select Case _TransactionType
                Case 1 : Return "Débito"
                Case 2 : Return "Crédito"
                Case 3 : Return "Load Debit"
                Case 4 : Return "Load Credit"
                Case 5 : Return "Consulta de Saldo"
                Case 6 : Return "Reposición de Saldo"
                Case Else
                    Return "N/D"
            End Select
        End Get
    End Property

    Public Property Transaction_Amount As Integer
        Get
            Return _TransactionAmount
        End Get
        Set(value As Integer)
            _TransactionAmount = value
        End Set
    End Property

    Public Property Purse_Balance As Integer
        Get
            Return _PurseBalance
        End Get
        Set(value As Integer)
            _PurseBalance = value
        End Set
    End Property

    ''' <summary>
    ''' Counter values copied from the last two 4-byte header fields; they stay 0 when the record
    ''' came through the FileDataView reader.
    ''' </summary>
    Public Property LTC As Integer
    Public Property PTC As Integer


End Class


''' <summary>
''' Reader for type 76 records with a fixed length of 68 bytes; it keeps only the version and date.
''' </summary>
Friend Class Registro76
    Inherits RegistroSube

    Sub New()
        _Size = 68
    End Sub

    ''' <summary>
    ''' Any version byte passes; nothing here can make Leer return False.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function

    ''' <summary>
    ''' Reads into an ArchivoBinario: takes the date from offsets 6 to 9, adds one to that day's
    ''' bucket and builds a RegistroVisualizador76.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        Dim _registrosFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha2(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador76()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

    ''' <summary>
    ''' FileDataView counterpart, counting into RegistrosFecha buckets instead of RegistrosFecha2.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})
        Dim _registrosFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador76()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

End Class

''' <summary>
''' Display form of a type 76 record, holding the version and timestamp; DTSN stays 0.
''' </summary>
Public Class RegistroVisualizador76
    Implements IVisualizador

    Private _Version As String

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 76
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Errores del SAM en Credit/Load."
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public Property DTSN As Integer Implements IVisualizador.DTSN
End Class


''' <summary>
''' Reader for type 84 records with a fixed length of 82 bytes, following the same date-and-count
''' pattern as types 51 and 76.
''' </summary>
Friend Class Registro84
    Inherits RegistroSube

    Sub New()
        _Size = 82
    End Sub

    ''' <summary>
    ''' Any version is accepted and stored for display only.
    ''' </summary>
    Protected Overrides Function VerificarVersion(ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)
        Return True
    End Function


    ''' <summary>
    ''' Reads into an ArchivoBinario; the day count is increased before the visualizer is built, and
    ''' both happen only after the version check.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

        '' Actualizo la lista de conteo por fecha
        Dim _registrosFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha2(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador84()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

    ''' <summary>
    ''' FileDataView counterpart of the method above.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        If VerificarVersion(byteData, start) = False Then Return False
        Dim _fecha As DateTime = ReadDate(New Byte() {byteData(start + 6), byteData(start + 7), byteData(start + 8), byteData(start + 9)})

        '' Actualizo la lista de conteo por fecha
        Dim _registrosFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = _fecha.Date).FirstOrDefault()
        If IsNothing(_registrosFecha) Then
            _registrosFecha = New RegistrosFecha(_fecha.Date)
            fileData.RegistrosPorFecha.Add(_registrosFecha)
        End If
        _registrosFecha.Registros += 1

        '' RESULTADO
        _RegistroVisualizador = New RegistroVisualizador84()
        _RegistroVisualizador.RECORD_VERSION = _Version
        _RegistroVisualizador.FECHA = _fecha
        Return True
    End Function

End Class


''' <summary>
''' Display form of a type 84 record, limited to the version and the timestamp.
''' </summary>
Public Class RegistroVisualizador84
    Implements IVisualizador

    Private _Version As String

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 84
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Recuperación de backup de la tarjeta"
        End Get
    End Property

    Public Property FECHA As Date

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    ''' <summary>
    ''' Left at 0, since neither type 84 reader assigns it.
    ''' </summary>
    Public Property DTSN As Integer Implements IVisualizador.DTSN

End Class
