''' <summary>
''' Decodes a 44-byte record of type 203, which carries card, application and line data, and applies
''' it to whichever of two parse states is in use. Each Leer overload first calls VerificarVersion
''' to capture the version. It then reads the fields in a fixed order from the same start and copies
''' them into a RegistroVisualizador203 kept in _RegistroVisualizador. Only while
''' fileData.ServicioAbierto is false does it update the current line, branch, section and
''' direction, store a section-change snapshot and increment the count for the record's calendar
''' day. RegistroVisualizador203 exposes the decoded values under type 203.
''' </summary>
Class Registro203
    Inherits RegistroSube


    Sub New()
        MyBase.New()
        ' The two header bytes plus every field read in Leer except the date add up to 40 of these
        ' 44 bytes.
        _Size = 44
    End Sub

    ''' <summary>
    ''' Only stores the byte after the record start as the version, and returns True for any value.
    ''' </summary>
    Protected Overrides Function VerificarVersion(byteData() As Byte, start As Integer) As Boolean

        _Version = Read1(byteData, start + 1)

        Return True

    End Function

    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean

        If Not VerificarVersion(byteData, start) Then
            Return False
        End If

        ' Skips the two header bytes. From here the readers are called one after another on the
        ' same start, so the order of these lines is the field layout, and moving one line shifts
        ' every later field.
        start += 2 'Version + Item Length
        Dim dtsn As Integer = Read4(byteData, start)
        Dim fecha As Date = ReadDate(byteData, start)
        Dim cardIssuerId As Integer = Read2(byteData, start)
        Dim cardType As String = TipoTarjeta(Read1(byteData, start))
        Dim cardDesignId As Integer = Read1(byteData, start)
        Dim cardSerialNumber As Integer = Read4(byteData, start)
        Dim cardCheckDigit As Integer = Read1(byteData, start)
        Dim cardInternalSerialNumber As String = ReadByte7(byteData, start)
        Dim cardVersion As Integer = Read1(byteData, start)
        Dim cardVersionIntegrationSector As Integer = Read1(byteData, start)
        Dim applicationVersion As Integer = Read1(byteData, start)
        ' Skips one byte between the application version and the application id; that byte is not
        ' stored.
        start += 1
        Dim applicationId As Integer = Read2(byteData, start)
        Dim applicationIssuerId As Integer = Read2(byteData, start)
        Dim destinySection As Integer = Read1(byteData, start)
        start += 1  'RESERVED
        Dim lineDetailID As Integer = Read2(byteData, start)
        Dim lineMasterId As Integer = Read2(byteData, start)
        Dim lineSectionId As Integer = Read1(byteData, start)
        Dim lineDirectionId As Integer = Read1(byteData, start)
        Dim baseFareValue As Integer = Read2(byteData, start)

        Dim reg As New RegistroVisualizador203

        reg.RECORD_VERSION = _Version
        reg.DTSN = dtsn
        reg.FECHA = fecha
        reg.CARD_ISSUER_ID = cardIssuerId
        reg.CARD_TYPE = cardType
        reg.CARD_DESIGN_ID = cardDesignId
        reg.CARD_SERIAL_NUMBER = cardSerialNumber
        reg.CARD_CHECK_DIGIT = cardCheckDigit
        reg.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
        reg.CARD_VERSION = cardVersion
        reg.CARD_VERSION_INTEGRATION_SECTOR = cardVersionIntegrationSector
        reg.APPLICATION_VERSION = applicationVersion
        reg.APPLICATION_ID = applicationId
        reg.APPLICATION_ISSUER_ID = applicationIssuerId
        reg.DESTINY_SECTION = destinySection
        reg.LINE_DETAIL_ID = lineDetailID
        reg.LINE_MASTER_ID = lineMasterId
        reg.LINE_SECTION_ID = lineSectionId
        reg.BASE_FARE_VALUE = baseFareValue

        ' The visualizer is assigned before the state updates below, so it keeps the decoded
        ' fields even when those updates fail and False is returned.
        _RegistroVisualizador = reg

        ' While a service is open, no line, branch, section or snapshot state changes, and this
        ' record is not counted for its day.
        If Not fileData.ServicioAbierto Then

            Try

                ' A line is added to CambiosLinea only when it differs from the current one. If
                ' Linea starts at 0, records with master ids 5, 5, 7 give [5, 7].
                If fileData.Linea <> lineMasterId Then
                    fileData.Linea = lineMasterId
                    fileData.CambiosLinea.Add(fileData.Linea)
                End If
                fileData.SeccionActual = lineSectionId
                ' RamalAbierto is Nothing before the first branch is known, and that case always
                ' counts as a change, so the first record adds its branch to CambiosRamal even
                ' when the id is 0.
                If fileData.RamalAbierto Is Nothing OrElse fileData.RamalAbierto <> lineDetailID Then
                    fileData.RamalAbierto = lineDetailID
                    fileData.CambiosRamal.Add(fileData.RamalAbierto)
                End If
                fileData.SentidoActual = lineDirectionId

                ' A new snapshot replaces the previous one on every record. It combines this
                ' record's dtsn, calendar day (time dropped) and section with the Linea,
                ' RamalAbierto, Legajo, last latitude and longitude, IdTurno and IdServicio
                ' already held in fileData.
                fileData.CambioSeccion203 = New CambiosSeccion2

                fileData.CambioSeccion203.DTSN = dtsn
                fileData.CambioSeccion203.Fecha = fecha.Date
                fileData.CambioSeccion203.Ramal = fileData.RamalAbierto
                fileData.CambioSeccion203.Linea = fileData.Linea
                fileData.CambioSeccion203.Legajo = fileData.Legajo
                fileData.CambioSeccion203.Seccion = lineSectionId
                fileData.CambioSeccion203.Latitud = fileData.UltimaLatitud
                fileData.CambioSeccion203.Longitud = fileData.UltimaLongitud
                fileData.CambioSeccion203.IdTurno = fileData.IdTurno
                fileData.CambioSeccion203.IdServicio = fileData.IdServicio

                ' Sentido falls back to 0 when SentidoActual is empty; the FileDataView overload
                ' uses -1 in the same case.
                If Not String.IsNullOrEmpty(fileData.SentidoActual) Then
                    fileData.CambioSeccion203.Sentido = fileData.SentidoActual
                Else
                    fileData.CambioSeccion203.Sentido = 0
                End If

                ' Records are counted per calendar day: the first record of a day creates its
                ' RegistrosFecha2 entry and later ones reuse it, so two records on one day and one
                ' on the next give counts 2 and 1.
                Dim objRegistro As RegistrosFecha2 = (From registro As RegistrosFecha2 In fileData.RegistrosPorFecha Where registro.Fecha = fecha.Date).FirstOrDefault

                If IsNothing(objRegistro) Then
                    objRegistro = New RegistrosFecha2(fecha.Date)
                    fileData.RegistrosPorFecha.Add(objRegistro)
                End If

                objRegistro.Registros += 1

            Catch ex As Exception
                ' By this point start already points past the last field read, so the reported
                ' position is that offset, not the start of the record.
                _MessageError = String.Format("Error con lectura de registro 203 en posición {0}: {1}", start, ex.Message)
                Return False
            End Try

        End If

        Return True

    End Function

    ''' <summary>
    ''' Uses the same field layout as the ArchivoBinario overload but updates the FileDataView state
    ''' instead: pipe-joined id histories, SeccionGPS, Ramal and a CambiosSeccion snapshot that
    ''' includes the hour.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean

        If Not VerificarVersion(byteData, start) Then
            Return False
        End If

        start += 2 'Version + Item Length
        Dim dtsn As Integer = Read4(byteData, start)
        Dim fecha As Date = ReadDate(byteData, start)
        Dim cardIssuerId As Integer = Read2(byteData, start)
        Dim cardType As String = TipoTarjeta(Read1(byteData, start))
        Dim cardDesignId As Integer = Read1(byteData, start)
        Dim cardSerialNumber As Integer = Read4(byteData, start)
        Dim cardCheckDigit As Integer = Read1(byteData, start)
        Dim cardInternalSerialNumber As String = ReadByte7(byteData, start)
        Dim cardVersion As Integer = Read1(byteData, start)
        Dim cardVersionIntegrationSector As Integer = Read1(byteData, start)
        Dim applicationVersion As Integer = Read1(byteData, start)
        start += 1
        Dim applicationId As Integer = Read2(byteData, start)
        Dim applicationIssuerId As Integer = Read2(byteData, start)
        Dim destinySection As Integer = Read1(byteData, start)
        start += 1  'Reserved
        Dim lineDetailID As Integer = Read2(byteData, start)
        Dim lineMasterId As Integer = Read2(byteData, start)
        Dim lineSectionId As Integer = Read1(byteData, start)
        Dim lineDirectionId As Integer = Read1(byteData, start)
        Dim baseFareValue As Integer = Read2(byteData, start)

        Dim reg As New RegistroVisualizador203

        reg.RECORD_VERSION = _Version
        reg.DTSN = dtsn
        reg.FECHA = fecha
        reg.CARD_ISSUER_ID = cardIssuerId
        reg.CARD_TYPE = cardType
        reg.CARD_DESIGN_ID = cardDesignId
        reg.CARD_SERIAL_NUMBER = cardSerialNumber
        reg.CARD_CHECK_DIGIT = cardCheckDigit
        reg.CARD_INTERNAL_SERIAL_NUMBER = cardInternalSerialNumber
        reg.CARD_VERSION = cardVersion
        reg.CARD_VERSION_INTEGRATION_SECTOR = cardVersionIntegrationSector
        reg.APPLICATION_VERSION = applicationVersion
        reg.APPLICATION_ID = applicationId
        reg.APPLICATION_ISSUER_ID = applicationIssuerId
        reg.DESTINY_SECTION = destinySection
        reg.LINE_DETAIL_ID = lineDetailID
        reg.LINE_MASTER_ID = lineMasterId
        reg.LINE_SECTION_ID = lineSectionId
        reg.BASE_FARE_VALUE = baseFareValue

        _RegistroVisualizador = reg

        If Not fileData.ServicioAbierto Then

            Try

                ' A branch id of 0 leaves SeccionGPS unchanged unless it is empty, in which case
                ' it takes the Ramal held before this record. This must run before Ramal is
                ' overwritten below; otherwise the fallback would copy the new 0.
                If lineDetailID = 0 Then
                    If String.IsNullOrEmpty(fileData.SeccionGPS) Then fileData.SeccionGPS = fileData.Ramal
                Else
                    fileData.SeccionGPS = lineDetailID
                End If

                ' Each id is appended to a pipe-separated history with no separator before the
                ' first, so ids 12 then 15 turn LineId from empty into "12" and then "12|15". A
                ' repeated id is appended again.
                fileData.LineId = fileData.LineId + If(fileData.LineId.Length > 0, "|", String.Empty) + lineDetailID.ToString
                fileData.LineMaster = fileData.LineMaster + If(fileData.LineMaster.Length > 0, "|", String.Empty) + lineMasterId.ToString
                fileData.LineSection = fileData.LineSection + If(fileData.LineSection.Length > 0, "|", String.Empty) + lineSectionId.ToString
                fileData.LineDirection = fileData.LineDirection + If(fileData.LineDirection.Length > 0, "|", String.Empty) + lineDirectionId.ToString

                ' As in the other overload, Cambio_Lineas gets an entry only when the line
                ' changes.
                If fileData.Linea <> lineMasterId Then
                    fileData.Linea = lineMasterId
                    fileData.Cambio_Lineas.Add(fileData.Linea)
                End If

                fileData.Codigo_Seccion = lineSectionId

                If fileData.Seccion <> lineSectionId Then
                    fileData.Seccion = lineSectionId
                End If

                ' Ramal is always overwritten, even with 0, unlike SeccionGPS above.
                fileData.Ramal = lineDetailID
                fileData.Codigo_Sentido = lineDirectionId
                fileData.cambioSeccion203 = New CambiosSeccion

                fileData.cambioSeccion203.Fecha = fecha.Date
                ' Hora holds the time of day as six digits, so 14:05:09 becomes "140509", while
                ' Fecha keeps only the day.
                fileData.cambioSeccion203.Hora = fecha.ToString("HHmmss")
                fileData.cambioSeccion203.Ramal = fileData.Ramal
                fileData.cambioSeccion203.Linea = fileData.Linea
                fileData.cambioSeccion203.Legajo = fileData.Legajo
                fileData.cambioSeccion203.Seccion = lineSectionId
                fileData.cambioSeccion203.Latitud = fileData.UltimaLatitud
                fileData.cambioSeccion203.Longitud = fileData.UltimaLongitud

                If Not String.IsNullOrEmpty(fileData.Codigo_Sentido) Then
                    fileData.cambioSeccion203.Sentido = fileData.Codigo_Sentido
                Else
                    fileData.cambioSeccion203.Sentido = -1
                End If

                ' Uses the same per-day counting as the other overload, but with RegistrosFecha
                ' entries.
                Dim objRegistro As RegistrosFecha = (From registro As RegistrosFecha In fileData.RegistrosPorFecha Where registro.Fecha = fecha.Date).FirstOrDefault

                If IsNothing(objRegistro) Then
                    objRegistro = New RegistrosFecha(fecha.Date)
                    fileData.RegistrosPorFecha.Add(objRegistro)
                End If

                objRegistro.Registros += 1

            Catch ex As Exception
                _MessageError = String.Format("Error con lectura de registro 203 en posición {0}: {1}", start, ex.Message)
                Return False
            End Try

        End If

        Return True

    End Function

End Class

Public Class RegistroVisualizador203
    Implements IVisualizador

    Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
        Get
            Return 203
        End Get
    End Property

    Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
        Get
            Return "Cambio de línea"
        End Get
    End Property

    Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
    Public Property DTSN As Integer Implements IVisualizador.DTSN
    Public Property FECHA As Date
    Public Property CARD_ISSUER_ID As Integer
    Public Property CARD_TYPE As String
    Public Property CARD_DESIGN_ID As Integer
    Public Property CARD_SERIAL_NUMBER As Integer
    Public Property CARD_CHECK_DIGIT As Integer
    Public Property CARD_INTERNAL_SERIAL_NUMBER As String
    Public Property CARD_VERSION As Integer
    Public Property CARD_VERSION_INTEGRATION_SECTOR As Integer
    Public Property APPLICATION_VERSION As Integer
    Public Property APPLICATION_ID As Integer
    Public Property APPLICATION_ISSUER_ID As Integer
    Public Property DESTINY_SECTION As Integer
    Public Property LINE_DETAIL_ID As Integer
    Public Property LINE_MASTER_ID As Integer
    ''' <summary>
    ''' LINE_SECTION_ID is a String and BASE_FARE_VALUE a Decimal, so the integers read in Leer are
    ''' converted on assignment. The fare keeps the raw two-byte value with no scaling.
    ''' </summary>
    Public Property LINE_SECTION_ID As String
    Public Property BASE_FARE_VALUE As Decimal

End Class
