''' <summary>
''' Display values for one type-12 record. Only TIPO, DESCRIPCION, RECORD_VERSION and DTSN come from
''' IVisualizador; the other properties exist only on this class.
''' </summary>
Public Class RegistroVisualizador12
    Implements IVisualizador

    ''' <summary>
    ''' Backing store for RECORD_VERSION, one of the four values readable through an IVisualizador
    ''' reference. It is kept as text without parsing, so it stays Nothing until a caller assigns
    ''' it.
    ''' </summary>
    Private _Version As String
    ''' <summary>
    ''' Backing store for the interface DTSN. As an Integer it reads 0 until set, so an unset record
    ''' cannot be told apart from one whose DTSN really is 0.
    ''' </summary>
    Private _DTSN As Integer
    ''' <summary>
    ''' An unset date reads as DateTime.MinValue, not Nothing, because DateTime is a value type. A
    ''' display of FECHA shows that date when no value was assigned.
    ''' </summary>
    Private _Fecha As DateTime
    Private _CardIssuerId As Integer
    Private _CardType As String
    Private _CardDesignId As Integer
    Private _CardSerialNumber As Integer
    Private _CardCheckDigit As Integer
    ''' <summary>
    ''' Held as text while the other card numbers are Integers, so any formatting or leading
    ''' characters are kept exactly as assigned.
    ''' </summary>
    Private _CardInternalSerialNumber As String
    Private _SGC As Integer
    Private _CardVersion As Integer
    Private _PurseVersion As Integer
    Private _PurseIssuer As Integer
    Private _PurseId As Integer
    Private _PurseType As String
    Private _PurseIndex As String
    ''' <summary>
    ''' Like _Fecha, it defaults to DateTime.MinValue when the purse date is never assigned.
    ''' </summary>
    Private _PurseDate As DateTime
    ''' <summary>
    ''' Registro12 stores the card values here unscaled. Balance and the amount fields hold cents,
    ''' so 1250 means 12.50.
    ''' </summary>
    Private _PurseBalance As Decimal
    Private _PTC As Integer
    Private _LTC As Integer
    Private _CardTransitVersion As Integer
    Private _ApplicationVersion As Integer
    Private _ApplicationID As Integer
    Private _ApplicationIssuerID As Integer
    Private _APP_TSN As Integer
    ''' <summary>
    ''' Read as EstadosGetOn but kept as its integer value. GET_ON_STATUS_DES maps it to text.
    ''' </summary>
    Private _GetOnStatus As Integer
    ''' <summary>
    ''' CHECK_IN and CHECK_OUT are stored on their own and do not affect GET_ON_STATUS or its
    ''' description, which read only _GetOnStatus.
    ''' </summary>
    Private _CheckIn As Integer
    Private _CheckOut As Integer
    ''' <summary>
    ''' Fare rules use Decimal and are stored exactly as assigned, with no rounding or scaling in
    ''' this class.
    ''' </summary>
    Private _FareRule As Decimal
    Private _ExtendedFareRule As Decimal
    ''' <summary>
    ''' The only input to OPERATION_CODE_DES. Changing this field changes the description on the
    ''' next read.
    ''' </summary>
    Private _OperationCode As Integer
    Private _ValidationType As Integer
    Private _PartialFareSequence As Integer
    Private _FareValue As Decimal
    ''' <summary>
    ''' Discount is stored on its own. Nothing here keeps it consistent with _FareValue or
    ''' _EffectiveAmount.
    ''' </summary>
    Private _Discount As Decimal
    Private _EffectiveAmount As Decimal
    ''' <summary>
    ''' Filled from an integer in cents, stored as text.
    ''' </summary>
    Private _ProvisionValue As String
    Private _RuleOrder As Integer

    ''' <summary>
    ''' Matches the TipoTransaccion value 12 that Registro12 writes to the sales-detail rows.
    ''' </summary>
    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            ' The value is a literal with no setter and no backing field, so every instance
            ' reports 12 whatever its other properties hold.
            Return 12
        End Get
    End Property
    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            ' A fixed label shared by every instance. The text for each record's own operation
            ' comes from OPERATION_CODE_DES.
            Return "Uso de transporte"
        End Get
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property
    ''' <summary>
    ''' Implements the interface member, so a caller holding only an IVisualizador can read and
    ''' write DTSN but none of the card or purse properties below.
    ''' </summary>
    Public Property DTSN As Integer Implements IVisualizador.DTSN
        Get
            Return _DTSN
        End Get
        Set(value As Integer)
            _DTSN = value
        End Set
    End Property
    ''' <summary>
    ''' Not part of IVisualizador. Callers need a RegistroVisualizador12 reference, not the
    ''' interface, to reach this and the other class-only properties.
    ''' </summary>
    Public Property FECHA As DateTime
        Get
            Return _Fecha
        End Get
        Set(value As DateTime)
            _Fecha = value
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
    Public Property CARD_TYPE As String
        Get
            Return _CardType
        End Get
        Set(value As String)
            _CardType = value
        End Set
    End Property
    Public Property CARD_DESIGN_ID As Integer
        Get
            Return _CardDesignId
        End Get
        Set(value As Integer)
            _CardDesignId = value
        End Set
    End Property
    Public Property CARD_SERIAL_NUMBER As Integer
        Get
            Return _CardSerialNumber
        End Get
        Set(value As Integer)
            _CardSerialNumber = value
        End Set
    End Property
    Public Property CARD_CHECK_DIGIT As Integer
        Get
            Return _CardCheckDigit
        End Get
        Set(value As Integer)
            _CardCheckDigit = value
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
    Public Property SGC As Integer
        Get
            Return _SGC
        End Get
        Set(value As Integer)
            _SGC = value
        End Set
    End Property
    Public Property CARD_VERSION As Integer
        Get
            Return _CardVersion
        End Get
        Set(value As Integer)
            _CardVersion = value
        End Set
    End Property
    Public Property PURSE_VERSION As Integer
        Get
            Return _PurseVersion
        End Get
        Set(value As Integer)
            _PurseVersion = value
        End Set
    End Property
    Public Property PURSE_ISSUER As Integer
        Get
            Return _PurseIssuer
        End Get
        Set(value As Integer)
            _PurseIssuer = value
        End Set
    End Property
    Public Property PURSE_ID As Integer
        Get
            Return _PurseId
        End Get
        Set(value As Integer)
            _PurseId = value
        End Set
    End Property
    Public Property PURSE_TYPE As String
        Get
            Return _PurseType
        End Get
        Set(value As String)
            _PurseType = value
        End Set
    End Property
    Public Property PURSE_INDEX As String
        Get
            Return _PurseIndex
        End Get
        Set(value As String)
            _PurseIndex = value
        End Set
    End Property
    Public Property PURSE_DATE As DateTime
        Get
            Return _PurseDate
        End Get
        Set(value As DateTime)
            _PurseDate = value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the value as given with no division. Assigning 1250 reads back as 1250, so
    ''' scaling to currency is left to whoever formats it.
    ''' </summary>
    Public Property PURSE_BALANCE As Decimal
        Get
            Return _PurseBalance
        End Get
        Set(value As Decimal)
            _PurseBalance = value
        End Set
    End Property
    Public Property PTC As Integer
        Get
            Return _PTC
        End Get
        Set(value As Integer)
            _PTC = value
        End Set
    End Property
    Public Property LTC As Integer
        Get
            Return _LTC
        End Get
        Set(value As Integer)
            _LTC = value
        End Set
    End Property
    Public Property CARD_TRANSIT_VERSION As Integer
        Get
            Return _CardTransitVersion
        End Get
        Set(value As Integer)
            _CardTransitVersion = value
        End Set
    End Property
    Public Property APPLICATION_VERSION As Integer
        Get
            Return _ApplicationVersion
        End Get
        Set(value As Integer)
            _ApplicationVersion = value
        End Set
    End Property
    Public Property APPLICATION_ID As Integer
        Get
            Return _ApplicationID
        End Get
        Set(value As Integer)
            _ApplicationID = value
        End Set
    End Property
    Public Property APPLICATION_ISSUER_ID As Integer
        Get
            Return _ApplicationIssuerID
        End Get
        Set(value As Integer)
            _ApplicationIssuerID = value
        End Set
    End Property
    Public Property APP_TSN As Integer
        Get
            Return _APP_TSN
        End Get
        Set(value As Integer)
            _APP_TSN = value
        End Set
    End Property
    ''' <summary>
    ''' Any Integer is accepted, including values that GET_ON_STATUS_DES has no text for.
    ''' </summary>
    Public Property GET_ON_STATUS As Integer
        Get
            Return _GetOnStatus
        End Get
        Set(value As Integer)
            _GetOnStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Only 0, 3, 4 and 5 have a description.
    ''' </summary>
    Public ReadOnly Property GET_ON_STATUS_DES As String
        Get
            ' The description is worked out from the field on every read, not cached, so it always
            ' matches the current GET_ON_STATUS. For example, status 3 gives "Entrada (Check-In)"
            ' and status 1 falls through to the final Return.
            Select Case Me._GetOnStatus
                Case 0 : Return "Normal (Default)"
                Case 3 : Return "Entrada (Check-In)"
                Case 4 : Return "Salida (Check-Out)"
                Case 5 : Return "Ajuste Purse Valor Provisionado"
            End Select
            ' Any other status is shown as "N/S".
            Return "N/S"
        End Get
    End Property
    ''' <summary>
    ''' Stored independently. Setting CHECK_IN does not change GET_ON_STATUS.
    ''' </summary>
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
    Public Property FARE_RULE As Decimal
        Get
            Return _FareRule
        End Get
        Set(value As Decimal)
            _FareRule = value
        End Set
    End Property
    Public Property EXTENDED_FARE_RULE As Decimal
        Get
            Return _ExtendedFareRule
        End Get
        Set(value As Decimal)
            _ExtendedFareRule = value
        End Set
    End Property
    ''' <summary>
    ''' Accepts any Integer. Only codes listed in OPERATION_CODE_DES get their own text.
    ''' </summary>
    Public Property OPERATION_CODE As Integer
        Get
            Return _OperationCode
        End Get
        Set(value As Integer)
            _OperationCode = value
        End Set
    End Property
    ''' <summary>
    ''' Text for the raw operation code. It is for display only; which codes count as fares is
    ''' decided by the list in Registro12.
    ''' </summary>
    Public ReadOnly Property OPERATION_CODE_DES As String
        Get
            ' Each Case returns straight away, so the first match wins and no Case Else is needed;
            ' unmatched codes reach the Return after End Select. For example, code 103 gives
            ' "Monto Provisionado" and code 2 gives the fallback.
            Select Case Me._OperationCode
                Case 1 : Return "Uso en el transporte"
                Case 100 : Return "Cancelación Tarifa Plana"
                Case 101 : Return "Cancelación Tarifa Seccionada"
                Case 102 : Return "Cancelación Tarifa Zonal"
                Case 103 : Return "Monto Provisionado"
                Case 104 : Return "Ajuste de Tarifa"
                Case 105 : Return "Ajuste de Tarifa por Reversa"
                Case 113 : Return "Cancelación de Viaje Check-in"
                Case 114 : Return "Cancelación de Viaje Check-out"
                Case 123 : Return "Aplicación de Provision del Purse"
                Case 124 : Return "Check-Out sin Check-In"
                Case 125 : Return "CheckOut devolución (Mapping v2)"
                Case 130 : Return "Uso de Mapping v2 con monto cero"
                Case 132 : Return "Uso Autopistas"
                Case 145 : Return "Tarifa Plana con SUG"
                Case 146 : Return "Tarifa Seccionada con SUG"
                Case 147 : Return "Tarifa Zonal con SUG"
                Case 150 : Return "Anulación de Provision por cancelación de servicio"
                Case 151 : Return "Check-in con SUG"
                Case 152 : Return "Check-out con SUG"
                Case 153 : Return "Cobro de Provision con SUG"
                Case 154 : Return "Check-out sin Check-in con SUG"
                Case 155 : Return "Check-out cobro (Mapping 2)"
                Case 156 : Return "Check-out tarifa tope"
                Case 161 : Return "Tarifas Especiales"
            End Select
            ' Unlisted codes, including 0 and 204, are shown as "N/S".
            Return "N/S"
        End Get
    End Property
    Public Property VALIDATION_TYPE As Integer
        Get
            Return _ValidationType
        End Get
        Set(value As Integer)
            _ValidationType = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as assigned. The class does not check it against OPERATION_CODE or the fare amounts.
    ''' </summary>
    Public Property PARTIAL_FARE_SEQUENCE As Integer
        Get
            Return _PartialFareSequence
        End Get
        Set(value As Integer)
            _PartialFareSequence = value
        End Set
    End Property
    ''' <summary>
    ''' Unscaled cents, like DISCOUNT and EFFECTIVE_AMOUNT.
    ''' </summary>
    Public Property FARE_VALUE As Decimal
        Get
            ' Stored unscaled with no validation. A negative or zero fare is kept as is.
            Return _FareValue
        End Get
        Set(value As Decimal)
            _FareValue = value
        End Set
    End Property
    Public Property DISCOUNT As Decimal
        Get
            Return _Discount
        End Get
        Set(value As Decimal)
            _Discount = value
        End Set
    End Property
    ''' <summary>
    ''' Not calculated from FARE_VALUE and DISCOUNT. With FARE_VALUE 700 and DISCOUNT 200, this
    ''' still reads whatever was last assigned, or 0 if nothing was.
    ''' </summary>
    Public Property EFFECTIVE_AMOUNT As Decimal
        Get
            Return _EffectiveAmount
        End Get
        Set(value As Decimal)
            _EffectiveAmount = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other amounts this is a String, so comparing or adding it needs parsing first. An
    ''' unset value reads Nothing, not "0".
    ''' </summary>
    Public Property PROVISION_VALUE As String
        Get
            Return _ProvisionValue
        End Get
        Set(value As String)
            _ProvisionValue = value
        End Set
    End Property
    ''' <summary>
    ''' Reads 0 until assigned, like every other Integer property here.
    ''' </summary>
    Public Property RULE_ORDER As Integer
        Get
            Return _RuleOrder
        End Get
        Set(value As Integer)
            _RuleOrder = value
        End Set
    End Property
End Class
