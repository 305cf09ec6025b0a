''' <summary>
''' Holds one decoded record of type 22, "Uso de transporte con integración", as settable properties
''' that callers fill and display code reads through the IVisualizador interface. TIPO and
''' DESCRIPCION are constant for every instance. Two read-only properties turn numeric codes into
''' Spanish labels each time they are read, so they always match the current OPERATION_CODE and
''' INTEGRATION_TYPE. The class keeps no other state and does no validation, so any value a caller
''' assigns is kept as given.
''' </summary>
Public Class RegistroVisualizador22
    Implements IVisualizador

    ''' <summary>
    ''' Always returns 22, whatever data the instance holds, so it identifies the record kind rather
    ''' than reflecting a parsed field.
    ''' </summary>
    Public ReadOnly Property TIPO() As Short Implements IVisualizador.TIPO
        Get
            Return 22
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION() As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Uso de transporte con integración"
        End Get
    End Property

    ''' <summary>
    ''' Only RECORD_VERSION and DTSN, besides TIPO and DESCRIPCION, are reachable through
    ''' IVisualizador; the remaining properties need a reference typed as this class.
    ''' </summary>
    Public Property RECORD_VERSION() As String Implements IVisualizador.RECORD_VERSION
    Public Property DTSN() As Integer Implements IVisualizador.DTSN
    ''' <summary>
    ''' An unassigned FECHA keeps DateTime.MinValue, the Visual Basic default, so callers cannot
    ''' tell a missing date from that value.
    ''' </summary>
    Public Property FECHA() As DateTime
    Public Property CARD_ISSUER_ID() As Integer
    Public Property CARD_TYPE() As String
    Public Property CARD_DESIGN_ID() As Integer
    Public Property CARD_SERIAL_NUMBER() As Integer
    Public Property CARD_CHECK_DIGIT() As Integer
    Public Property CARD_INTERNAL_SERIAL_NUMBER() As String
    Public Property SGC() As Integer
    Public Property CARD_VERSION() As Integer

    Public Property PURSE_VERSION() As Integer
    Public Property PURSE_ISSUER() As Integer
    Public Property PURSE_ID() As Integer
    Public Property PURSE_TYPE() As String
    Public Property PURSE_INDEX() As String
    ''' <summary>
    ''' Date in Visual Basic is the same type as DateTime, so PURSE_DATE behaves exactly like FECHA.
    ''' </summary>
    Public Property PURSE_DATE() As Date
    Public Property PURSE_BALANCE() As Decimal
    Public Property PTC() As Integer
    Public Property LTC() As Integer
    Public Property CARD_TRANSIT_VERSION() As Integer
    Public Property APPLICATION_VERSION() As Integer
    Public Property APPLICATION_ID() As Integer
    Public Property APPLICATION_ISSUER_ID() As Integer
    Public Property APP_TSN() As Integer
    Public Property VALIDATION_TYPE() As Integer
    Public Property RULE_ORDER() As Integer
    Public Property CHECK_IN() As Integer
    Public Property CHECK_OUT() As Integer
    Public Property FARE_RULE() As Decimal
    Public Property EXTENDED_FARE_RULE() As Decimal
    Public Property OPERATION_CODE() As Integer

    ''' <summary>
    ''' Recomputed on every read from OPERATION_CODE and never stored. For example, a code of 124
    ''' yields "Check-Out sin Check-In" and 156 yields "Check-out tarifa tope". Codes between listed
    ''' cases, such as 2 or 110, fall to the final branch.
    ''' </summary>
    Public ReadOnly Property OPERATION_CODE_DES() As String
        Get
            Select Case OPERATION_CODE
                Case 1
                    Return "Uso en el transporte"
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
                ' Also catches the Integer default 0, so a record whose OPERATION_CODE was never
                ' set reads as "N/S".
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    Public Property FARE_VALUE() As Decimal
    Public Property TRANSACTION_AMOUNT() As Decimal
    Public Property ITG_START_TIME() As DateTime
    Public Property ITG_REMAINING_TIME() As Integer
    Public Property INTEGRATION_TYPE() As Integer

    ''' <summary>
    ''' Maps only codes 1 to 4 to an origin and destination pairing of line or line group. For
    ''' example, 3 gives "Origen Grupo de Líneas, Destino Línea". Any other value, including an
    ''' unset 0, returns "N/S".
    ''' </summary>
    Public ReadOnly Property INTEGRATION_TYPE_DES() As String
        Get
            Select Case INTEGRATION_TYPE
                Case 1
                    Return "Origen Línea, Destino Línea"
                Case 2
                    Return "Origen Línea, Destino Grupo de Líneas"
                Case 3
                    Return "Origen Grupo de Líneas, Destino Línea"
                Case 4
                    Return "Origen Grupo de Líneas, Destino Grupo de Líneas"
                Case Else
                    Return "N/S"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' None of the ITG_ properties is checked against the others here, so consistency between
    ''' values such as ITG_SOURCE_SECTION and ITG_CURRENT_SECTION depends entirely on whoever fills
    ''' them.
    ''' </summary>
    Public Property ITG_SOURCE_SECTION() As Integer
    Public Property ITG_CURRENT_SECTION() As Integer
    Public Property ITG_COUNTER() As Integer
    Public Property ITG_MULTIPLE() As Integer
    Public Property ITG_ACCUMULATED_VALUE() As Decimal
    Public Property ITG_PROVISION_VALUE() As Decimal
    Public Property ITG_APPLICATION_ID() As Integer
    Public Property ITG_APP_ISSUER_ID() As Integer
    Public Property ITG_TSN() As Integer
    Public Property ITG_ID() As Integer
    ''' <summary>
    ''' Monetary fields use Decimal, so sums of DISCOUNT, ITG_DISCOUNT and other amounts do not
    ''' suffer binary floating-point rounding.
    ''' </summary>
    Public Property DISCOUNT() As Decimal
    Public Property ITG_DISCOUNT() As Decimal

End Class
