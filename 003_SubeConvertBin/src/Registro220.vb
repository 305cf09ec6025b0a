''' <summary>
''' Decodes one GPS control-point record from a byte buffer and folds it into a per-file running
''' state of shifts and services. VerificarVersion must run first: it reads the version byte and
''' sets the record size (44 bytes for version 3, 46 for version 4). Each Leer overload then reads
''' the fields in wire order and fills a viewer object. It opens, closes or invents shift and
''' service starts, appends one table row and adds one to the counter for the event's calendar day.
''' The two overloads follow the same steps, one for an ArchivoBinario target and one for a
''' FileDataView target, with different row columns. LimpiarTurno and LimpiarServicio reset the
''' shared counters between shifts and services.
''' </summary>
Class Registro220
    Inherits RegistroSube
    Public Sub New()
        ' The size stays 0 until VerificarVersion has seen a supported version.
        _Size = 0
    End Sub

    Protected Overrides Function VerificarVersion(ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        ' The version is the byte right after start. start is not moved here, which is why each
        ' Leer skips the first two bytes itself.
        _Version = Read1(byteData, start + 1)
        Select Case _Version
            Case 3
                _Size = 44
            Case 4
                _Size = 46
            Case Else
                ' Any version other than 3 or 4 leaves _Size unchanged and returns False, so the
                ' caller gets the message and no fields are read.
                _MessageError = "El registro 220 en la posición " & start & " leído tiene una versión no soportada (" & _Version & ")"
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Reads the fields in their byte order and applies the event to the shift and service state
    ''' held in fileData. It then writes one row to TablaVentasKm and bumps the day counter. Returns
    ''' False with _MessageError set on an unsupported version or on any exception.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        Try
            If VerificarVersion(byteData, start) = False Then Return False
            ' Every later read continues from start, so the order of the Read calls below is the
            ' record layout and must not be rearranged.
            start += 2
            Dim dtsn As Integer = Read4(byteData, start) 'Numero de secuencia del mensaje - 4 bytes (NO ME SIRVE PARA ORDENAR YA QUE SE REPITE PARA LOS REGISTROS DE VENTAS DE BOLETOS Y KM)
            Dim fechaHoraEvento As DateTime = ReadDate(byteData, start)
            Dim controlPoint As Integer = Read2(byteData, start)
            Dim line As Integer = Read2(byteData, start)
            Dim sequence As Integer = Read2(byteData, start)
            Dim type As TipoPuntoControl = Read1(byteData, start)
            Dim direction As Integer = Read1(byteData, start)
            Dim tspID As Integer = Read2(byteData, start)
            Dim vehicle As Integer = Read4(byteData, start)
            Dim device As Integer = Read4(byteData, start)
            Dim longitud As Decimal = ReadLatLon(byteData, start)
            Dim latitud As Decimal = ReadLatLon(byteData, start)

            ' Out-of-range coordinates become 0, and 0 is treated below as "no position": it never
            ' overwrites UltimaLatitud or UltimaLongitud. For example, a longitude of 200 ends up
            ' as 0.
            If longitud < -180 OrElse longitud > 180 Then
                longitud = 0
            End If
            If latitud < -90 OrElse latitud > 90 Then
                latitud = 0
            End If

            Dim velocity As Integer = Read2(byteData, start)

            Dim distancia As Integer = Read4(byteData, start)

            Dim estado As Status
            Dim gpsSignalLevel As Integer

            ' Version 3 carries a one-byte status that is cast straight to the Status enum.
            ' Version 4 carries two status bytes decoded bit by bit, followed by a signal-level
            ' byte, which accounts for the two extra bytes in _Size.
            If _Version = 3 Then
                estado = Read1(byteData, start)
            Else
                ' The two status bytes are swapped before building the BitArray, so indices 0 to 7
                ' are the bits of the byte at start + 1. They must be captured before Read2 moves
                ' past the field.
                Dim data() As Byte = New Byte() {byteData(start + 1), byteData(start + 0)}
                Dim GPSStatusBits As New BitArray(data)
                ' The value read here moves past the status field; each branch below then replaces
                ' it.
                estado = Read2(byteData, start)
                ' Bits 4 or 7 take priority over the others. For example, second byte 0x30 (bits 4
                ' and 5) gives GPS_Sin_Posicion, while 0x28 (bits 3 and 5) gives
                ' Generada_Por_Distancia.
                If GPSStatusBits(4) = True OrElse GPSStatusBits(7) = True Then
                    estado = Status.GPS_Sin_Posicion
                ElseIf GPSStatusBits(5) OrElse GPSStatusBits(3) Then
                    estado = Status.Generada_Por_Distancia
                ElseIf GPSStatusBits(6) Then
                    estado = Status.Generada_Por_Operativo
                Else
                    estado = Status.No_Definido
                End If
            End If

            ' For version 3 the signal level stays at the Integer default of 0.
            If _Version = 4 Then
                gpsSignalLevel = Read1(byteData, start)
            End If


            ' The viewer object carries the raw decoded values, including the coordinates after
            ' range clamping and before any state handling.
            _RegistroVisualizador = New RegistroVisualizador220
            With DirectCast(_RegistroVisualizador, RegistroVisualizador220)

                .RECORD_VERSION = _Version
                .DTSN = dtsn
                .FECHA = fechaHoraEvento
                .CONTROL_POINT = controlPoint
                .LINE = line
                .SEQUENCE = sequence
                .TYPE = type
                .DIRECTION = direction
                .TSP_ID = tspID
                .VEHICLE = vehicle
                .DEVICE = device
                .LONGITUD = longitud
                .LATITUD = latitud
                .VELOCITY = velocity
                .DISTANCIA = distancia
                .STATUS = estado
                .SIGNAL_LEVEL = gpsSignalLevel

            End With


            ' These flags record which case ran, so the row can be filled with the old shift and
            ' service values before they are cleared at the end.
            Dim esTipoFinDeTurno As Boolean = False
            Dim esTipoCierreServicio As Boolean = False
            Dim kmRechazados As Boolean = False
            Dim errorType As CodigoError = CodigoError.Sin_Error

            Select Case type

                Case TipoPuntoControl.Inicio_Turno

                    ' A new shift start while a shift is still open closes it implicitly. The
                    ' service close is stamped 2 seconds and the shift close 1 second before the
                    ' new start, so they fall in order before it.
                    If fileData.UltimoInicioTurno IsNot Nothing Then

                        If fileData.UltimoInicioServicio IsNot Nothing Then
                            fileData.CrearCierreServicio(fechaHoraEvento.AddSeconds(-2))
                        End If

                        fileData.CrearCierreTurno(fechaHoraEvento.AddSeconds(-1))

                    End If

                    LimpiarTurno(fileData)

                    fileData.UltimoInicioTurno = fechaHoraEvento
                    ' A null IdTurno counts as 0, so the first shift in a file gets 1.
                    ' LimpiarTurno does not reset this counter, so shift numbers keep rising
                    ' through the file.
                    fileData.IdTurno = If(fileData.IdTurno, 0) + 1
                    ' Passing Nothing clears the service start, so no service is open at the start
                    ' of a shift.
                    LimpiarServicio(Nothing, fileData)

                Case TipoPuntoControl.Fin_Turno

                    ' A shift end with no known start borrows the service start if one exists,
                    ' otherwise the event time. It is marked fictitious so that the row can be
                    ' flagged.
                    If fileData.UltimoInicioTurno Is Nothing Then

                        If fileData.UltimoInicioServicio IsNot Nothing Then
                            fileData.UltimoInicioTurno = fileData.UltimoInicioServicio
                        Else
                            fileData.UltimoInicioTurno = fechaHoraEvento
                        End If

                        fileData.InicioTurnoFicticio = True
                        errorType = CodigoError.Cierre_Turno_Sin_Inicio

                    End If

                    ' This also flags shifts whose start was invented earlier by an
                    ' Inicio_Servicio without a shift.
                    If fileData.InicioTurnoFicticio Then
                        errorType = CodigoError.Cierre_Turno_Sin_Inicio
                    End If

                    ' The shift total comes from the record's own distance in metres, rounded to
                    ' two decimals. For example, 123456 m gives 123.46 km.
                    fileData.KilometrosTurno = Math.Round(distancia / 1000, 2)

                    ' Rejected service kilometres are taken out of the metres written to the row,
                    ' while KilometrosTurno keeps the raw total. For example, 1,500,000 m minus
                    ' 1200.5 rejected km gives 299,500 m.
                    distancia -= (fileData.KilometrosRechazadosTurno * 1000)

                    esTipoFinDeTurno = True

                Case TipoPuntoControl.Inicio_Servicio

                    ' A service started outside any shift opens a fictitious shift at the same
                    ' moment.
                    If fileData.UltimoInicioTurno Is Nothing Then
                        fileData.UltimoInicioTurno = fechaHoraEvento
                        fileData.InicioTurnoFicticio = True
                        errorType = CodigoError.Inicio_Servicio_Sin_Turno
                    End If

                    ' A service still open is closed at the exact time the new one starts, before
                    ' its counters are reset.
                    If fileData.ServicioAbierto Then
                        fileData.CrearCierreServicio(fechaHoraEvento)
                    End If

                    ' Sets the service start to this event and zeroes the service tickets, amount
                    ' and kilometres.
                    LimpiarServicio(fechaHoraEvento, fileData)
                    fileData.ServicioAbierto = True

                    If latitud <> 0 Then
                        fileData.UltimaLatitud = latitud
                    End If
                    If longitud <> 0 Then
                        fileData.UltimaLongitud = longitud
                    End If

                    ' A null IdServicio counts as 0, so the first service gets 1.
                    fileData.IdServicio = If(fileData.IdServicio, 0) + 1

                Case TipoPuntoControl.Cierre_Servicio

                    If fileData.UltimoInicioServicio Is Nothing Then
                        fileData.UltimoInicioServicio = fechaHoraEvento
                        errorType = CodigoError.Cierre_Servicio_Sin_Inicio
                    End If

                    fileData.KilometrosServicio = Math.Round(distancia / 1000, 2)

                    If fileData.KilometrosServicio > 1000 Then 'Al importar los archivos la aplicación de Sube alerta en kms > 1000. Cargamos los servicios de mas de 1000 kms como kms rechazados
                        ' A service over 1000 km is rejected outright if its start lies after the
                        ' close. Rejected kilometres build up in KilometrosRechazadosTurno until
                        ' Fin_Turno subtracts them.
                        If fileData.UltimoInicioServicio > fechaHoraEvento Then 'Si el inicio del servicio es posterior al evento se rechaza el servicio
                            kmRechazados = True
                            fileData.KilometrosRechazadosTurno += fileData.KilometrosServicio
                        Else
                            Dim duracion As TimeSpan = (fechaHoraEvento - fileData.UltimoInicioServicio).Value
                            ' Average speed in km/h, with a zero duration treated as one hour. For
                            ' example, 1200 km over 10 h gives 120, which is above 90 and
                            ' rejected, while 1200 km over 20 h gives 60 and is kept.
                            Dim velocidadPromedio As Decimal = fileData.KilometrosServicio / If(duracion.TotalHours = 0, 1, duracion.TotalHours)
                            If velocidadPromedio > 90 Then  'Al importar los archivos la aplicación de Sube alerta si el promedio de velocidad desde el inicio del servicio > 90. Si se da esta situación se rechaza el servicio
                                kmRechazados = True
                                fileData.KilometrosRechazadosTurno += fileData.KilometrosServicio
                            End If
                        End If
                    End If

                    fileData.ServicioAbierto = False

                    esTipoCierreServicio = True

                Case TipoPuntoControl.Cambio_Seccion

                    ' A section change with no open service gets a service start at the event time
                    ' and an error code, but no service is opened.
                    If fileData.UltimoInicioServicio Is Nothing Then
                        fileData.UltimoInicioServicio = fechaHoraEvento
                        errorType = CodigoError.Cambio_Seccion_Sin_Inicio_Servicio
                    End If

            End Select

            ' The row is built from the state after the case above, so a Fin_Turno or
            ' Cierre_Servicio still sees its own start time and totals.
            Dim fila As DataRow = fileData.TablaVentasKm.NewRow()
            fila("Archivo") = fileData.Archivo
            fila("DTSN") = dtsn
            fila("FechaHoraEvento") = fechaHoraEvento
            ' A line of 0 falls back to the file-level line.
            fila("Linea") = If(line <> 0, line, fileData.Linea)
            fila("TipoEvento") = type
            ' A direction of 255 falls back to the current direction held in fileData, or DBNull
            ' when there is none.
            fila("Sentido") = If(direction <> 255, direction, If(fileData.SentidoActual Is Nothing, DBNull.Value, DirectCast(fileData.SentidoActual, Object)))
            fila("Interno") = vehicle
            fila("Latitud") = latitud
            fila("Longitud") = longitud
            fila("Velocidad") = velocity
            fila("DistanciaMetros") = distancia
            fila("DistanciaKmts") = Math.Round(distancia / 1000, 2)
            fila("Estado") = estado
            fila("NivelSeñal") = gpsSignalLevel
            fila("Ramal") = If(fileData.RamalAbierto Is Nothing, DBNull.Value, DirectCast(fileData.RamalAbierto, Object))
            fila("Seccion") = If(fileData.SeccionActual Is Nothing, DBNull.Value, DirectCast(fileData.SeccionActual, Object))
            fila("FechaHoraInicioTurno") = If(fileData.UltimoInicioTurno Is Nothing, DBNull.Value, DirectCast(fileData.UltimoInicioTurno, Object))
            ' Minutes are written only on a shift end; every other event gets DBNull.
            fila("MinutosTurno") = If(esTipoFinDeTurno AndAlso fileData.UltimoInicioTurno IsNot Nothing, fechaHoraEvento.Subtract(fileData.UltimoInicioTurno.Value).TotalMinutes, DBNull.Value)
            fila("IdTurno") = If(fileData.IdTurno Is Nothing, DBNull.Value, DirectCast(fileData.IdTurno, Object))
            fila("FechaHoraInicioServicio") = If(fileData.UltimoInicioServicio Is Nothing, DBNull.Value, DirectCast(fileData.UltimoInicioServicio, Object))
            ' Minutes are 0 for every event except a service close.
            fila("MinutosServicio") = If(Not esTipoCierreServicio, 0, fechaHoraEvento.Subtract(fileData.UltimoInicioServicio.Value).TotalMinutes)
            fila("IdServicio") = If(fileData.IdServicio Is Nothing, DBNull.Value, DirectCast(fileData.IdServicio, Object))
            ' A shift end reports the shift's tickets and amount; every other event reports the
            ' current service's. Amounts are divided by 100.
            fila("Boletos") = If(type = TipoPuntoControl.Fin_Turno, fileData.BoletosTurno, fileData.BoletosServicio)
            fila("Importe") = If(type = TipoPuntoControl.Fin_Turno, fileData.ImporteTurno / 100, fileData.ImporteServicio / 100)
            fila("Duplicado") = False
            fila("KmRechazados") = kmRechazados
            fila("Error") = errorType

            ' The shift is cleared only after the row has read its start time and totals, and so
            ' is the start of a service that this row closes.
            If esTipoFinDeTurno Then
                LimpiarTurno(fileData)
            End If
            If esTipoCierreServicio Then
                fileData.UltimoInicioServicio = Nothing
            End If

            ' Only non-zero coordinates update the last known position, so records with an invalid
            ' fix keep the previous one.
            If latitud <> 0 Then
                fileData.UltimaLatitud = latitud
            End If

            If longitud <> 0 Then
                fileData.UltimaLongitud = longitud
            End If

            ' Rows.Add receives the values of fila, so the table gets a new row holding copies of
            ' those values.
            fileData.TablaVentasKm.Rows.Add(fila.ItemArray)

            ' The per-day counter is found by a linear search on the calendar date and created on
            ' first use, so each date gets exactly one entry.
            Dim findRegistrosFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fechaHoraEvento.Date).FirstOrDefault
            If IsNothing(findRegistrosFecha) Then
                findRegistrosFecha = New RegistrosFecha2(fechaHoraEvento.Date)
                fileData.RegistrosPorFecha.Add(findRegistrosFecha)
            End If

            With findRegistrosFecha
                .Registros += 1
            End With

            Return True
        Catch ex As Exception
            ' start here is the value it holds when the exception is raised, which after the skip
            ' of two bytes is past the record's first byte.
            _MessageError = String.Format("Error con lectura de registro 220 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Same decoding and shift/service handling as the ArchivoBinario overload. This one keeps no
    ''' shift or service ids, stores the service-start position in the valueLatitudUltima203 and
    ''' valueLongitudUltima203 fields, and writes a row shaped for TableFileGpsData.
    ''' </summary>
    Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
        Try
            If VerificarVersion(byteData, start) = False Then Return False
            start += 2
            Dim dtsn As Integer = Read4(byteData, start) 'Numero de secuencia del mensaje - 4 bytes (NO ME SIRVE PARA ORDENAR YA QUE SE REPITE PARA LOS REGISTROS DE VENTAS DE BOLETOS Y KM)
            Dim fechaHoraEvento As DateTime = ReadDate(byteData, start)
            Dim controlPoint As Integer = Read2(byteData, start)
            Dim line As Integer = Read2(byteData, start)
            Dim sequence As Integer = Read2(byteData, start)
            Dim type As TipoPuntoControl = Read1(byteData, start)
            Dim direction As Integer = Read1(byteData, start)
            Dim tspID As Integer = Read2(byteData, start)
            Dim vehicle As Integer = Read4(byteData, start)
            Dim device As Integer = Read4(byteData, start)
            Dim longitud As Decimal = ReadLatLon(byteData, start)

            If longitud < -180 OrElse longitud > 180 Then
                longitud = 0
            End If

            Dim latitud As Decimal = ReadLatLon(byteData, start)

            If latitud < -90 OrElse latitud > 90 Then
                latitud = 0
            End If

            Dim velocity As Integer = Read2(byteData, start)

            Dim distancia As Integer = Read4(byteData, start)

            Dim estado As Status
            Dim gpsSignalLevel As Integer

            If _Version = 3 Then
                estado = Read1(byteData, start)
            Else
                Dim data() As Byte = New Byte() {byteData(start + 1), byteData(start + 0)}
                Dim GPSStatusBits As New BitArray(data)
                estado = Read2(byteData, start)
                If GPSStatusBits(4) = True OrElse GPSStatusBits(7) = True Then
                    estado = Status.GPS_Sin_Posicion
                ElseIf GPSStatusBits(5) OrElse GPSStatusBits(3) Then
                    estado = Status.Generada_Por_Distancia
                ElseIf GPSStatusBits(6) Then
                    estado = Status.Generada_Por_Operativo
                Else
                    estado = Status.No_Definido
                End If
            End If

            If _Version = 4 Then
                gpsSignalLevel = Read1(byteData, start)
            End If


            _RegistroVisualizador = New RegistroVisualizador220
            With DirectCast(_RegistroVisualizador, RegistroVisualizador220)

                .RECORD_VERSION = _Version
                .DTSN = dtsn
                .FECHA = fechaHoraEvento
                .CONTROL_POINT = controlPoint
                .LINE = line
                .SEQUENCE = sequence
                .TYPE = type
                .DIRECTION = direction
                .TSP_ID = tspID
                .VEHICLE = vehicle
                .DEVICE = device
                .LONGITUD = longitud
                .LATITUD = latitud
                .VELOCITY = velocity
                .DISTANCIA = distancia
                .STATUS = estado
                .SIGNAL_LEVEL = gpsSignalLevel

            End With

            Dim esTipoFinDeTurno As Boolean = False
            Dim esTipoCierreServicio As Boolean = False
            Dim kmRechazados As Boolean = False
            Dim errorType As CodigoError = CodigoError.Sin_Error

            Select Case type

                Case TipoPuntoControl.Inicio_Turno

                    ' Same implicit closing as in the other overload: the service closes 2 seconds
                    ' and the shift 1 second before the new shift start.
                    If fileData.fechaInicioTurno IsNot Nothing Then

                        If fileData.fechaInicioServicio IsNot Nothing Then
                            fileData.CrearCierreServicio(fechaHoraEvento.AddSeconds(-2))
                        End If

                        fileData.CrearCierreTurno(fechaHoraEvento.AddSeconds(-1))

                    End If

                    LimpiarTurno(fileData)

                    fileData.fechaInicioTurno = fechaHoraEvento

                    LimpiarServicio(Nothing, fileData)

                Case TipoPuntoControl.Fin_Turno

                    If fileData.fechaInicioTurno Is Nothing Then

                        If fileData.fechaInicioServicio IsNot Nothing Then
                            fileData.fechaInicioTurno = fileData.fechaInicioServicio
                        Else
                            fileData.fechaInicioTurno = fechaHoraEvento
                        End If

                        fileData.inicioTurnoFicticio = True
                        errorType = CodigoError.Cierre_Turno_Sin_Inicio

                    End If

                    If fileData.inicioTurnoFicticio Then
                        errorType = CodigoError.Cierre_Turno_Sin_Inicio
                    End If

                    fileData.kmTurno = Math.Round(distancia / 1000, 2)

                    distancia -= (fileData.kmTurnoRechazados * 1000)

                    esTipoFinDeTurno = True

                Case TipoPuntoControl.Inicio_Servicio

                    If fileData.fechaInicioTurno Is Nothing Then
                        fileData.fechaInicioTurno = fechaHoraEvento
                        fileData.inicioTurnoFicticio = True
                        errorType = CodigoError.Inicio_Servicio_Sin_Turno
                    End If

                    If fileData.ServicioAbierto Then
                        fileData.CrearCierreServicio(fechaHoraEvento)
                    End If

                    LimpiarServicio(fechaHoraEvento, fileData)
                    fileData.ServicioAbierto = True

                    If latitud <> 0 Then
                        ' The service-start position goes into separate fields, and again only
                        ' when the coordinate is non-zero.
                        fileData.valueLatitudUltima203 = latitud
                    End If
                    If longitud <> 0 Then
                        fileData.valueLongitudUltima203 = longitud
                    End If

                Case TipoPuntoControl.Cierre_Servicio

                    If fileData.fechaInicioServicio Is Nothing Then
                        fileData.fechaInicioServicio = fechaHoraEvento
                        errorType = CodigoError.Cierre_Servicio_Sin_Inicio
                    End If

                    fileData.kmServicio = Math.Round(distancia / 1000, 2)

                    If fileData.kmServicio > 1000 Then
                        ' Same rule as the other overload: reject when the start lies after the
                        ' close, or when the average exceeds 90 km/h with a zero duration counted
                        ' as one hour.
                        If fileData.fechaInicioServicio > fechaHoraEvento Then
                            kmRechazados = True
                            fileData.kmTurnoRechazados += fileData.kmServicio
                        Else
                            Dim duracion As TimeSpan = (fechaHoraEvento - fileData.fechaInicioServicio).Value
                            Dim velocidadPromedio As Decimal = Convert.ToDouble(fileData.kmServicio) / If(duracion.TotalHours = 0, 1, duracion.TotalHours)
                            If velocidadPromedio > 90 Then
                                kmRechazados = True
                                fileData.kmTurnoRechazados += fileData.kmServicio
                            End If
                        End If
                    End If

                    fileData.ServicioAbierto = False
                    esTipoCierreServicio = True
                Case TipoPuntoControl.Cambio_Seccion
                    If fileData.fechaInicioServicio Is Nothing Then
                        fileData.fechaInicioServicio = fechaHoraEvento
                        errorType = CodigoError.Cambio_Seccion_Sin_Inicio_Servicio
                    End If
            End Select


            ' The row is filled before the shift or service is cleared below, so it carries the
            ' start times and totals of the shift or service being closed.
            Dim fila As DataRow = fileData.TableFileGpsData.NewRow()
            fila("C_ARCHIVO") = fileData.Archivo
            fila("C_INTERNO") = fileData.Interno
            fila("C_RAMAL") = fileData.Ramal
            fila("C_EMPRESA") = fileData.Empresa
            fila("C_LINEA") = fileData.Linea
            fila("C_DISPOSITIVO") = fileData.Dispositivo
            ' Date and time go into separate columns, the time as HHmmss. For example, 14:05:09
            ' becomes "140509".
            fila("C_FECHA_EVENTO") = fechaHoraEvento.Date
            fila("C_HORA_EVENTO") = fechaHoraEvento.ToString("HHmmss")
            ' The download timestamp is the local clock at parse time, not a value from the
            ' record.
            fila("C_FECHA_BAJADA") = Now
            fila("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
            fila("C_TIPO_EVENTO") = Integer.Parse(type)
            fila("C_LONGITUD") = longitud
            fila("C_LATITUD") = latitud

            ' A negative distance marks the row as rejected but is zeroed only when there was no
            ' GPS position. For example, 800,000 m with 1200 rejected km becomes -400,000 and is
            ' flagged.
            If distancia < 0 Then
                'Km negativo implica error 27-29-32
                kmRechazados = True
                If estado = Status.GPS_Sin_Posicion Then
                    distancia = 0
                End If
            End If

            fila("C_DISTANCIA_MTS") = distancia
            fila("C_DISTANCIA_KTMS") = Math.Round(distancia / 1000, 2)
            fila("C_VELOCIDAD") = velocity
            fila("C_ESTADO") = Integer.Parse(estado)
            fila("C_SECCION") = fileData.SeccionGps
            fila("C_LEGAJO") = fileData.Legajo
            ' A shift end reports shift tickets and amount; every other event reports service
            ' values. Amounts are divided by 100.
            fila("C_BOLETOS") = If(type = TipoPuntoControl.Fin_Turno, fileData.cantidadBoletosTurno, fileData.cantidadBoletosServicio)
            fila("C_IMPORTE") = If(type = TipoPuntoControl.Fin_Turno, fileData.importeBoletosTurno / 100, fileData.importeBoletosServicio / 100)
            ' Only the calendar day of the shift start is kept here; its time goes to the next
            ' column as HHmmss.
            fila("C_FECHA_INICIO_TURNO") = If(Not IsNothing(fileData.fechaInicioTurno), DateTime.Parse(fileData.fechaInicioTurno.Value.ToShortDateString), DBNull.Value)
            fila("C_HORA_INICIO_TURNO") = If(Not IsNothing(fileData.fechaInicioTurno), fileData.fechaInicioTurno.Value.ToString("HHmmss"), DBNull.Value)
            ' Minutes are 0 unless this is a shift end. For a shift end with no start, DBNull is
            ' written.
            fila("C_TOTAL_MINUTOS_TURNO") = If(Not esTipoFinDeTurno, 0, If(Not IsNothing(fileData.fechaInicioTurno), fechaHoraEvento.Subtract(fileData.fechaInicioTurno.Value).TotalMinutes, DBNull.Value))
            ' Kilometres per minute over the shift. For example, 120 km over 240 minutes gives
            ' 0.5. It is 0 when this is not a shift end, when there is no start, or when the
            ' minutes are not positive.
            fila("C_VELOCIDAD_CALCULADA") = If(Not esTipoFinDeTurno, 0, If(Not IsNothing(fileData.fechaInicioTurno), If(fechaHoraEvento.Subtract(fileData.fechaInicioTurno.Value).TotalMinutes <= 0, 0, (Convert.ToDouble(fileData.kmTurno) / fechaHoraEvento.Subtract(fileData.fechaInicioTurno.Value).TotalMinutes)), 0))
            fila("C_KEY") = 0
            ' The original-distance column gets the same value as C_DISTANCIA_KTMS, after the
            ' rejected-km reduction and the negative-distance handling.
            fila("C_DISTANCIA_KTMS_ORI") = Math.Round(distancia / 1000, 2)
            fila("C_USU_MOD") = DBNull.Value
            fila("C_FECHA_MOD") = DBNull.Value
            fila("C_FECHA_EVENTO_ORIGINAL") = fechaHoraEvento.Date
            fila("C_HORA_EVENTO_ORIGINAL") = fechaHoraEvento.ToString("HHmmss")
            fila("C_RECHAZADO_KM") = If(kmRechazados, 1, 0)
            fila("C_INICIO_SEVICIO") = If(Not IsNothing(fileData.fechaInicioServicio), DateTime.Parse(fileData.fechaInicioServicio.Value.ToShortDateString), DBNull.Value)
            fila("C_HORA_INICIO_SEVICIO") = If(Not IsNothing(fileData.fechaInicioServicio), fileData.fechaInicioServicio.Value.ToString("HHmmss"), DBNull.Value)
            fila("C_DUPLICADO") = "N"
            fila("C_PORC_GPS") = gpsSignalLevel
            fila("C_ERROR") = errorType
            ' A direction of 255 falls back to Codigo_Sentido, or to DBNull when that is empty.
            fila("C_SENTIDO") = If(direction <> 255, direction, If(String.IsNullOrEmpty(fileData.Codigo_Sentido), DBNull.Value, fileData.Codigo_Sentido))

            If esTipoFinDeTurno Then
                LimpiarTurno(fileData)
            End If
            If esTipoCierreServicio Then
                fileData.fechaInicioServicio = Nothing
            End If

            If latitud <> 0 Then
                fileData.UltimaLatitud = latitud
            End If

            If longitud <> 0 Then
                fileData.UltimaLongitud = longitud
            End If

            ' Unlike the other overload, fila itself is the row added to the table.
            fileData.TableFileGpsData.Rows.Add(fila)

            Dim findRegistrosFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fechaHoraEvento.Date).FirstOrDefault
            If IsNothing(findRegistrosFecha) Then
                findRegistrosFecha = New RegistrosFecha(fechaHoraEvento.Date)
                fileData.RegistrosPorFecha.Add(findRegistrosFecha)
            End If

            With findRegistrosFecha
                .Registros += 1
            End With

            Return True
        Catch ex As Exception
            _MessageError = String.Format("Error con lectura de registro 220 en posición {0}: {1}", start, ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Starts a new service at the given time, or closes it when given Nothing, and zeroes its
    ''' tickets, amount and kilometres.
    ''' </summary>
    Protected Sub LimpiarServicio(ByVal transactionDateTime As DateTime?, ByRef fileData As FileDataView)
        fileData.fechaInicioServicio = transactionDateTime
        fileData.cantidadBoletosServicio = 0
        fileData.importeBoletosServicio = 0
        fileData.kmServicio = 0
    End Sub

    ''' <summary>
    ''' Same reset for the ArchivoBinario state. IdServicio is left untouched, so the service
    ''' numbering keeps counting.
    ''' </summary>
    Protected Sub LimpiarServicio(ByVal transactionDateTime As DateTime?, ByRef fileData As ArchivoBinario)
        fileData.UltimoInicioServicio = transactionDateTime
        fileData.BoletosServicio = 0
        fileData.ImporteServicio = 0
        fileData.KilometrosServicio = 0
    End Sub

    ''' <summary>
    ''' Clears the shift start, its totals and rejected kilometres, and both fictitious flags. The
    ''' service start is not touched; callers clear it separately.
    ''' </summary>
    Protected Sub LimpiarTurno(ByRef fileData As FileDataView)
        fileData.fechaInicioTurno = Nothing
        fileData.cantidadBoletosTurno = 0
        fileData.importeBoletosTurno = 0
        fileData.kmTurno = 0
        fileData.kmTurnoRechazados = 0
        fileData.inicioTurnoFicticio = False
        fileData.inicioServicioFicticio = False
    End Sub
    ''' <summary>
    ''' Same shift reset for ArchivoBinario. IdTurno is left untouched, so the shift numbering
    ''' continues.
    ''' </summary>
    Protected Sub LimpiarTurno(ByRef fileData As ArchivoBinario)
        fileData.UltimoInicioTurno = Nothing
        fileData.BoletosTurno = 0
        fileData.ImporteTurno = 0
        fileData.KilometrosTurno = 0
        fileData.KilometrosRechazadosTurno = 0
        fileData.InicioTurnoFicticio = False
        fileData.InicioServicioFicticio = False
    End Sub


    ''' <summary>
    ''' Maps a two-byte status field to a Status, checking bits in a fixed priority order. Its
    ''' mapping differs from the inline version-4 decoding in Leer: here bit 7 means Falla_GPS and
    ''' bits 3 and 5 count as Generada_Por_Operativo.
    ''' </summary>
    Protected Function ReadStatus(ByVal byteFieldData() As Byte) As Status
        ' After the swap, indices 0 to 7 come from byteFieldData(1) and indices 8 to 15 from
        ' byteFieldData(0).
        Dim data() As Byte = New Byte() {byteFieldData(1), byteFieldData(0)}
        Dim GPSStatusBits As New BitArray(data)

        'The bits in "GPS Status" field means:
        'Bit 15 - not used (reserved)
        'Bit 14 - not used (reserved)
        'Bit 13 - not used (reserved)
        'Bit 12 - not used (reserved)
        'Bit 11 - not used (reserved)
        'Bit 10 - not used (reserved)
        'Bit 9 - not used (reserved)
        If GPSStatusBits(7) = True Then 'Bit 8
            ' Index 7 is checked first, so it wins over every other bit, including index 4.
            Return Status.Falla_GPS
        ElseIf GPSStatusBits(4) = True Then 'Bit 7
            Return Status.GPS_Sin_Posicion
        ElseIf GPSStatusBits(8) = True Then 'Bit 6
            ' Index 8 is the lowest bit of byteFieldData(0). For example, {0x01, 0x00} gives
            ' Generada_Por_Panico.
            Return Status.Generada_Por_Panico
        ElseIf GPSStatusBits(1) = True OrElse GPSStatusBits(2) = True OrElse GPSStatusBits(3) = True OrElse GPSStatusBits(5) = True OrElse GPSStatusBits(6) = True Then 'Bit 2 - No se pueden cambiar atrás los bits numerados de mayor a menor
            'Generada por Distancia = 01100000
            Return Status.Generada_Por_Operativo
        Else
            Return Status.No_Definido
        End If
    End Function

    ''' <summary>
    ''' Written to the Error columns. The values run 0 to 3, then restart at 11 and at 21, so each
    ''' group starts at its own number.
    ''' </summary>
    Enum CodigoError As UInt16
        Sin_Error
        Cierre_Turno_Sin_Inicio
        Cierre_Servicio_Sin_Inicio
        Cierre_Servicio_Sin_Turno
        Inicio_Turno_Sin_Fin = 11
        Inicio_Servicio_Sin_Fin
        Inicio_Servicio_Sin_Turno
        Cambio_Seccion_Sin_Inicio_Turno = 21
        Cambio_Seccion_Sin_Inicio_Servicio
    End Enum

    'Possible values for the following "Status" field.
    Enum Status As UInt16
        ''' <summary>
        ''' Version 3 status bytes are cast straight to these values, 0 through 9, in declaration
        ''' order.
        ''' </summary>
        No_Definido
        Punto_Control
        Reenvio
        Generada_Por_Tiempo
        GPS_Sin_Posicion
        Generada_Por_Distancia
        Generada_Por_Operativo
        Falla_GPS
        Generada_Por_Panico
        RFU
    End Enum

    ''' <summary>
    ''' The type is read from a single byte, so Inicio_Turno is 5 through Cambio_Seccion at 9. Other
    ''' values match no Case in Leer and only produce a row.
    ''' </summary>
    Enum TipoPuntoControl As UInt16
        No_Definido
        Garage
        Punto_Externo
        Geo_Con_Turno_Abierto
        Geo_Con_Turno_Cerrado
        Inicio_Turno
        Fin_Turno
        Inicio_Servicio
        Cierre_Servicio
        Cambio_Seccion
        Inicio_Inspeccion
        Fin_Inspeccion
    End Enum

End Class
