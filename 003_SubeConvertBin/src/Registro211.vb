''' <summary>
''' Decodes a type-211 record from a byte buffer into two kinds of file summary, ArchivoBinario and
''' FileDataView, through two Leer overloads that walk the fields the same way. Each overload first
''' calls VerificarVersion, which stores the version and sets _Size and _offsetRead; the reads after
''' it depend on that state. The walk reads the card and application fields, the bus number and, in
''' version 4 only, an identifier. It then updates the summary's bus number, bus-number history,
''' per-day counts and identifier, and stores a RegistroVisualizador211; failures return False with
''' a message in _MessageError.
''' </summary>
Friend Class Registro211
    Inherits RegistroSube

    ''' <summary>
    ''' Byte shift added to the gap before the bus number: 0 for versions 1 and 2, -2 for version 4,
    ''' set only by VerificarVersion.
    ''' </summary>
    Private _offsetRead As Int16

    Sub New()
        _Size = 0
        _offsetRead = 0
    End Sub

    ''' <summary>
    ''' Reads the version from the byte after the record's first byte without moving start. Versions
    ''' 1 and 2 share one 92-byte layout and version 4 is 72 bytes; any other version fails, and
    ''' then _Size and _offsetRead keep whatever an earlier call left.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean
        _Version = Read1(byteData, start + 1)

        Select Case _Version
            Case 1, 2
                _Size = 92
                _offsetRead = 0
            Case 4
                _Size = 72
                _offsetRead = -2
            Case Else
                _MessageError = "El registro 211 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
                Return False
        End Select

        Return True
    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        Try
            If Not VerificarVersion(byteData, start) Then
                Return False
            End If

            ' Skips the first byte and the version byte; the reads below are handed start in field
            ' order, so their order must follow the record layout.
            start += 2
            Dim registro_fecha As DateTime = ReadDate(byteData, start)
            Dim registro_issuerID As Integer = Read2(byteData, start)
            Dim registro_cardDesignID As Integer = Read1(byteData, start)
            Dim registro_cardType As String = TipoTarjeta(Read1(byteData, start))
            Dim registro_cardSerialNumber As Integer = Read4(byteData, start)
            Dim registro_cardCheckDigit As Integer = Read1(byteData, start)
            Dim registro_cardIntSerialNumber As String = ReadByte7(byteData, start)
            Dim registro_cardVersion As Integer = Read1(byteData, start)
            Dim registro_appVersion As Integer = Read1(byteData, start)
            Dim registro_appIssuerID As Integer = Read2(byteData, start)
            Dim registro_appID As Integer = Read2(byteData, start)

            ' Skips the gap before the bus number: 4 + 0 = 4 bytes for versions 1 and 2, 4 + (-2)
            ' = 2 bytes for version 4.
            start += 4 + _offsetRead

            Dim fileBusNbr As Integer = Read4(byteData, start)
            ' A zero leaves Interno as an earlier record set it, yet the history below still
            ' receives every value, zero and repeats included, in reading order.
            If fileBusNbr <> 0 Then fileData.Interno = fileBusNbr

            fileData.CambiosInterno.Add(fileBusNbr)

            ' Matches on the calendar day only, so records at 08:00 and 23:59 of one day share an
            ' entry and raise its count to 2; a new day's entry is created and then incremented to
            ' 1.
            Dim currDateData As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x As RegistrosFecha2) x.Fecha = registro_fecha.Date).FirstOrDefault

            If IsNothing(currDateData) Then
                currDateData = New RegistrosFecha2(registro_fecha.Date)
                fileData.RegistrosPorFecha.Add(currDateData)
            End If

            currDateData.Registros += 1

            ' Only version 4 carries the identifier, 7 bytes further on; an empty result leaves
            ' Dominio untouched, so a later non-empty value overwrites an earlier one but an empty
            ' one never clears it.
            If _Version = 4 Then
                start += 7

                Dim newID As String = ReadText7(byteData, start)
                If newID.Length > 0 Then
                    fileData.Dominio = newID
                End If
            End If

            _RegistroVisualizador = New RegistroVisualizador211 With {
                .RECORD_VERSION = _Version,
                .FECHA = registro_fecha,
                .CARD_ISSUER_ID = registro_issuerID,
                .CARD_TYPE = registro_cardType,
                .CARD_DESIGN_ID = registro_cardDesignID,
                .CARD_SERIAL_NUMBER = registro_cardSerialNumber,
                .CARD_CHECK_DIGIT = registro_cardCheckDigit,
                .CARD_INTERNAL_SERIAL_NUMBER = registro_cardIntSerialNumber,
                .CARD_VERSION = registro_cardVersion,
                .APPLICATION_VERSION = registro_appVersion,
                .APPLICATION_ID = registro_appID,
                .APPLICATION_ISSUER_ID = registro_appIssuerID,
                .BUS_NBR = fileBusNbr
            }
            Return True
        Catch ex As Exception
            ' start here is the cursor at the point of failure, already past the header bytes and
            ' any fields read, not the record's first byte.
            _MessageError = String.Format("Error con lectura de registro 211 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same walk as the ArchivoBinario overload; only the targets differ (Cambio_Internos and
    ''' RegistrosFecha), so a layout change must be made in both.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        Try
            If Not VerificarVersion(byteData, start) Then
                Return False
            End If

            start += 2
            Dim registro_fecha As DateTime = ReadDate(byteData, start)
            Dim registro_issuerID As Integer = Read2(byteData, start)
            Dim registro_cardDesignID As Integer = Read1(byteData, start)
            Dim registro_cardType As String = TipoTarjeta(Read1(byteData, start))
            Dim registro_cardSerialNumber As Integer = Read4(byteData, start)
            Dim registro_cardCheckDigit As Integer = Read1(byteData, start)
            Dim registro_cardIntSerialNumber As String = ReadByte7(byteData, start)
            Dim registro_cardVersion As Integer = Read1(byteData, start)
            Dim registro_appVersion As Integer = Read1(byteData, start)
            Dim registro_appIssuerID As Integer = Read2(byteData, start)
            Dim registro_appID As Integer = Read2(byteData, start)

            start += 4 + _offsetRead

            Dim fileBusNbr As Integer = Read4(byteData, start)
            If fileBusNbr <> 0 Then fileData.Interno = fileBusNbr

            fileData.Cambio_Internos.Add(fileBusNbr)

            Dim currDateData As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x As RegistrosFecha) x.Fecha = registro_fecha.Date).FirstOrDefault

            If IsNothing(currDateData) Then
                currDateData = New RegistrosFecha(registro_fecha.Date)
                fileData.RegistrosPorFecha.Add(currDateData)
            End If

            currDateData.Registros += 1

            If _Version = 4 Then
                start += 7

                Dim newID As String = ReadText7(byteData, start)
                If newID.Length > 0 Then
                    fileData.Dominio = newID
                End If
            End If

            _RegistroVisualizador = New RegistroVisualizador211 With {
                .RECORD_VERSION = _Version,
                .FECHA = registro_fecha,
                .CARD_ISSUER_ID = registro_issuerID,
                .CARD_TYPE = registro_cardType,
                .CARD_DESIGN_ID = registro_cardDesignID,
                .CARD_SERIAL_NUMBER = registro_cardSerialNumber,
                .CARD_CHECK_DIGIT = registro_cardCheckDigit,
                .CARD_INTERNAL_SERIAL_NUMBER = registro_cardIntSerialNumber,
                .CARD_VERSION = registro_cardVersion,
                .APPLICATION_VERSION = registro_appVersion,
                .APPLICATION_ID = registro_appID,
                .APPLICATION_ISSUER_ID = registro_appIssuerID,
                .BUS_NBR = fileBusNbr
            }
            Return True
        Catch ex As Exception
            _MessageError = String.Format("Error con lectura de registro 211 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function

End Class

Public Class RegistroVisualizador211
    Implements IVisualizador

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 211
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Información de configuración del dispositivo"
        End Get
    End Property

    ''' <summary>
    ''' Typed String for IVisualizador, so the numeric version from Leer is stored as text, e.g. 4
    ''' becomes "4".
    ''' </summary>
    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
    Public Property FECHA As DateTime
    Public Property CARD_ISSUER_ID As Integer
    Public Property CARD_DESIGN_ID As Integer
    Public Property CARD_TYPE As String
    Public Property CARD_SERIAL_NUMBER As Integer
    Public Property CARD_CHECK_DIGIT As Integer
    Public Property CARD_INTERNAL_SERIAL_NUMBER As String
    Public Property CARD_VERSION As Integer
    Public Property APPLICATION_VERSION As Integer
    Public Property APPLICATION_ISSUER_ID As Integer
    Public Property APPLICATION_ID As Integer
    Public Property BUS_NBR As Integer

    ''' <summary>
    ''' The getter always returns -1 and assignments are discarded.
    ''' </summary>
    Public Property DTSN As Integer Implements IVisualizador.DTSN
        Get
            Return -1
        End Get
        Set(value As Integer)
        End Set
    End Property
End Class
