''' <summary>
''' Display object for a type 14 EMV card transport record in version 1. It is also the base of
''' RegistroVisualizador14_V2, which reuses TIPO, DESCRIPCION and every property here.
''' </summary>
Public Class RegistroVisualizador14
    Implements IVisualizador

    ''' <summary>
    ''' Backing field for DTSN, one of the four IVisualizador members this class implements together
    ''' with TIPO, DESCRIPCION and RECORD_VERSION; the other properties are plain class members.
    ''' </summary>
    Private _DTSN As Integer
    ''' <summary>
    ''' Date is a value type, so a record whose FECHA was never set reads back Date's default value
    ''' instead of an empty marker.
    ''' </summary>
    Private _Fecha As Date
    ''' <summary>
    ''' Nothing until RECORD_VERSION is assigned; the V2 subclass inherits this field, so both
    ''' versions keep their version text here.
    ''' </summary>
    Private _Version As String
    Private _CardIssuerId As Integer
    ''' <summary>
    ''' These String fields stay Nothing until their setters run, while the numeric fields start at
    ''' 0.
    ''' </summary>
    Private _Brand As String
    Private _AppType As String
    Private _CardInternalSerialNumber As String
    ''' <summary>
    ''' Check-in and check-out are kept as raw integers; no setter converts them to times or checks
    ''' them against each other.
    ''' </summary>
    Private _CheckIn As Integer
    Private _CheckOut As Integer
    ''' <summary>
    ''' Read by OPERATION_CODE_DES, so whatever integer is set here decides which label that
    ''' property returns.
    ''' </summary>
    Private _OperationCode As Integer
    Private _FareValue As Decimal
    ''' <summary>
    ''' Long, so token values beyond the Integer range fit without overflow.
    ''' </summary>
    Private _TransactionToken As Long
    Private _PanHash As String
    Private _CardBin As Integer
    Private _Last4PAN As Integer

    ''' <summary>
    ''' Returns 14 for both record versions, including through the V2 subclass. Only RECORD_VERSION
    ''' tells them apart.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            ' Not Overridable and not backed by a field, so nothing at run time can change the
            ' value.
            Return 14
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            ' Constant text shared with the V2 subclass, which declares no DESCRIPCION of its own.
            Return "Registro de Transacciones Exitosas. Uso en Transporte EMV"
        End Get
    End Property

    Public Property DTSN As Integer Implements IVisualizador.DTSN
        Get
            Return _DTSN
        End Get
        Set(value As Integer)
            ' Stored without checks; any Integer, negative or zero, is accepted.
            _DTSN = value
        End Set
    End Property

    Public Property FECHA As Date
        Get
            Return _Fecha
        End Get
        Set(value As Date)
            _Fecha = value
        End Set
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public Property CARD_ISSUER_ID As Integer
        Get
            Return _CardIssuerId
        End Get
        Set(value As Integer)
            _CardIssuerId = value
        End Set
    End Property

    Public Property BRAND As String
        Get
            Return _Brand
        End Get
        Set(value As String)
            _Brand = value
        End Set
    End Property

    Public Property APP_TYPE As String
        Get
            Return _AppType
        End Get
        Set(value As String)
            _AppType = value
        End Set
    End Property

    Public Property CARD_INTERNAL_SERIAL_NUMBER As String
        Get
            Return _CardInternalSerialNumber
        End Get
        Set(value As String)
            _CardInternalSerialNumber = value
        End Set
    End Property

    Public Property CHECK_IN As Integer
        Get
            Return _CheckIn
        End Get
        Set(value As Integer)
            _CheckIn = value
        End Set
    End Property

    Public Property CHECK_OUT As Integer
        Get
            Return _CheckOut
        End Get
        Set(value As Integer)
            _CheckOut = value
        End Set
    End Property

    Public Property OPERATION_CODE As Integer
        Get
            Return _OperationCode
        End Get
        Set(value As Integer)
            _OperationCode = value
        End Set
    End Property

    ''' <summary>
    ''' Codes not listed here, including an unset 0, show "N/S". Adding a code means adding a Case
    ''' here.
    ''' </summary>
    Public ReadOnly Property OPERATION_CODE_DES As String
        Get
            ' Matches the backing field directly, so the label follows the last value set; for
            ' example _OperationCode = 124 gives "Check-Out sin Check-In", while 2, which sits
            ' between listed codes, falls through to Case Else.
            Select Case _OperationCode
                Case 1
                    Return "Uso en el transporte"
                ' Code 14 here is an operation code held in OPERATION_CODE and is separate from
                ' the record type returned by TIPO.
                Case 14
                    Return "Uso de transporte EMV"
                Case 100
                    Return "Cancelación Tarifa Plana"
                Case 101
                    Return "Cancelación Tarifa Seccionada"
                Case 102
                    Return "Cancelación Tarifa Zonal"
                Case 103
                    Return "Monto Provisionado"
                Case 104
                    Return "Ajuste de Tarifa"
                Case 105
                    Return "Ajuste de Tarifa por Reversa"
                Case 113
                    Return "Cancelación de Viaje Check-in"
                Case 114
                    Return "Cancelación de Viaje Check-out"
                Case 123
                    Return "Aplicación de Provision del Purse"
                Case 124
                    Return "Check-Out sin Check-In"
                Case 125
                    Return "CheckOut devolución (Mapping v2)"
                Case 130
                    Return "Uso de Mapping v2 con monto cero"
                Case 132
                    Return "Uso Autopistas"
                Case 145
                    Return "Tarifa Plana con SUG"
                Case 146
                    Return "Tarifa Seccionada con SUG"
                Case 147
                    Return "Tarifa Zonal con SUG"
                ' The listed codes are not contiguous: 148, 149 and 157 through 160 have no Case
                ' and read "N/S".
                Case 150
                    Return "Anulación de Provision por cancelación de servicio"
                Case 151
                    Return "Check-in con SUG"
                Case 152
                    Return "Check-out con SUG"
                Case 153
                    Return "Cobro de Provision con SUG"
                Case 154
                    Return "Check-out sin Check-in con SUG"
                Case 155
                    Return "Check-out cobro (Mapping 2)"
                Case 156
                    Return "Check-out tarifa tope"
                Case 161
                    Return "Tarifas Especiales"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Registro14.Leer stores the raw integer in hundredths here, e.g. 12345 for a fare of 123.45.
    ''' Divide by 100 for the amount.
    ''' </summary>
    Public Property FARE_VALUE As Decimal
        Get
            ' Returns the stored Decimal as is; neither accessor scales, so a value set as 12345
            ' reads back as 12345.
            Return _FareValue
        End Get
        Set(value As Decimal)
            _FareValue = value
        End Set
    End Property

    Public Property TRANSACTION_TOKEN As Long
        Get
            Return _TransactionToken
        End Get
        Set(value As Long)
            ' Assigned without range checks; any Long is accepted.
            _TransactionToken = value
        End Set
    End Property

    Public Property PAN_HASH As String
        Get
            Return _PanHash
        End Get
        Set(value As String)
            ' Kept as the text it was given; no hashing or formatting happens in this class.
            _PanHash = value
        End Set
    End Property

    ''' <summary>
    ''' Held as Integer, so leading zeros of the printed digits are lost.
    ''' </summary>
    Public Property CARD_BIN As Integer
        Get
            ' For example a BIN assigned as 12345 reads back as 12345, with nothing added or
            ' padded by the getter.
            Return _CardBin
        End Get
        Set(value As Integer)
            _CardBin = value
        End Set
    End Property

    ''' <summary>
    ''' Integer storage drops leading zeros: last digits 0042 are held as 42 and need padding to
    ''' four places to match the card.
    ''' </summary>
    Public Property LAST_4_PAN As Integer
        Get
            ' The getter does no padding itself, so LAST_4_PAN.ToString("D4") is one way to turn
            ' 42 back into 0042.
            Return _Last4PAN
        End Get
        Set(value As Integer)
            _Last4PAN = value
        End Set
    End Property

End Class
