''' <summary>
''' Decodes a type-175 section-change record from a byte buffer and folds it into the parse state
''' shared across records, with one Leer overload for ArchivoBinario and one for FileDataView. Each
''' overload first checks the version. It then reads the fields from start and zeroes any
''' out-of-range coordinates. Next it flushes a pending CambioSeccion203 entry whose section
''' differs, appends the new change, and updates the current section and the last known coordinates.
''' Finally it bumps the per-day record counter and leaves a RegistroVisualizador175 in
''' _RegistroVisualizador. On failure it returns False with the reason in _MessageError.
''' </summary>
Friend Class Registro175
  Inherits RegistroSube

  Public Sub New()
    Me._Size = 28
  End Sub

  ''' <summary>
  ''' Reads the version from the byte right after start and accepts only 3. _Version is stored
  ''' before the check, so a rejected record still reports the version it carried. For example,
  ''' version 2 at offset 480 fails with a message naming 480 and 2.
  ''' </summary>
  Protected Overrides Function VerificarVersion(byteData As Byte(), start As Integer) As Boolean
    Dim version As Integer = ReadBYTE({byteData(start + 1)})
    Me._Version = version
    If (version <> 3) Then
      Me._MessageError = String.Concat("El registro 175 en la posición ", start, " leído tiene una versión no soportada (", version, ")")
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Reads and writes fileData as state shared between records: the last position, the pending
  ''' CambioSeccion203, the CambiosSeccion list and the per-day counters. Records therefore have to
  ''' be fed in file order for the fallbacks and flushes to line up.
  ''' </summary>
  Protected Friend Overrides Function Leer(ByRef fileData As ArchivoBinario, byteData() As Byte, start As Integer) As Boolean
    ' Any exception inside, such as an index beyond the end of byteData, becomes a False return
    ' with the message built in the Catch.
    Try
      If Not Me.VerificarVersion(byteData, start) Then
        Return False
      Else
        ' Steps past the two leading bytes, the second of which VerificarVersion already read as
        ' the version.
        start += 2
        Dim dtsn As Integer = Me.Read4(byteData, start)
        Dim fecha As DateTime = Me.ReadDate(byteData, start)
        Dim type As Integer = Me.Read1(byteData, start)
        start += 1
        Dim serialNumber As Integer = Me.Read4(byteData, start)
        Dim seccion As Integer = Me.Read2(byteData, start)
        Dim mode As Integer = Me.Read1(byteData, start)
        Dim gpsConfig As Integer = Me.Read1(byteData, start)
        Dim latitud As Decimal = Me.ReadLatLon(byteData, start)
        Dim longitud As Decimal = Me.ReadLatLon(byteData, start)

        ' Out-of-range coordinates become 0, which the code below treats as having no fix. A
        ' genuine reading of exactly 0 is handled the same way.
        If (latitud < -90 OrElse latitud > 90) Then latitud = 0
        If (longitud < -180 OrElse longitud > 180) Then longitud = 0

        Dim cambioSeccion As New CambiosSeccion2()
        cambioSeccion.DTSN = dtsn
        cambioSeccion.Fecha = fecha
        cambioSeccion.Ramal = fileData.RamalAbierto.Value
        cambioSeccion.Linea = fileData.Linea
        cambioSeccion.Legajo = fileData.Legajo
        cambioSeccion.Seccion = CType(seccion, Short)
        ' A zero coordinate falls back to the last known one. For example, a latitude read as 95
        ' was zeroed above, so the change takes UltimaLatitud, and UltimaLatitud itself is left
        ' unchanged further down.
        cambioSeccion.Latitud = If(latitud <> 0, latitud, fileData.UltimaLatitud)
        cambioSeccion.Longitud = If(longitud <> 0, longitud, fileData.UltimaLongitud)
        ' Uses -1 when no current direction is set.
        cambioSeccion.Sentido = If(fileData.SentidoActual, -1)
        cambioSeccion.InicioServicio = If(fileData.UltimoInicioServicio Is Nothing, Nothing, fileData.UltimoInicioServicio)
        cambioSeccion.IdTurno = fileData.IdTurno
        cambioSeccion.IdServicio = fileData.IdServicio

        ' A pending CambioSeccion203 is appended ahead of this change only when its section
        ' differs. With the same section it is dropped by the reset below, so that section is not
        ' listed twice in a row.
        If (Not IsNothing(fileData.CambioSeccion203) AndAlso cambioSeccion.Seccion <> fileData.CambioSeccion203.Seccion) Then
          fileData.CambioSeccion203.InicioServicio = If(fileData.UltimoInicioServicio Is Nothing, Nothing, fileData.UltimoInicioServicio)
          ' Missing coordinates are filled from this record's clamped readings, not from the
          ' last-known fallback, so they may still be 0.
          If (fileData.CambioSeccion203.Latitud = 0) Then
            fileData.CambioSeccion203.Latitud = latitud
          End If
          If (fileData.CambioSeccion203.Longitud = 0) Then
            fileData.CambioSeccion203.Longitud = longitud
          End If

          fileData.CambiosSeccion.Add(fileData.CambioSeccion203)
        End If

        ' Cleared on every successful pass, so a pending entry lives only until the next 175
        ' record.
        fileData.CambioSeccion203 = Nothing

        fileData.CambiosSeccion.Add(cambioSeccion)
        fileData.SeccionActual = CType(seccion, Short)

        ' Only nonzero readings advance the last known position that later records fall back on.
        If (latitud <> 0) Then
          fileData.UltimaLatitud = latitud
        End If

        If (longitud <> 0) Then
          fileData.UltimaLongitud = longitud
        End If

        ' Records are counted per calendar day. The first record of a day creates its bucket, so
        ' the list holds one entry per distinct date seen.
        Dim registrosDeFecha As RegistrosFecha2 = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault()

        If (IsNothing(registrosDeFecha)) Then
          registrosDeFecha = New RegistrosFecha2(fecha.Date)
          fileData.RegistrosPorFecha.Add(registrosDeFecha)
        End If

        registrosDeFecha.Registros += 1

        ' The display record keeps the clamped readings, not the fallback values stored in the
        ' change list.
        Dim registro As New RegistroVisualizador175()
        ' The numeric version is stored as text; for example, 3 becomes "3".
        registro.RECORD_VERSION = Me._Version
        registro.DTSN = dtsn
        registro.FECHA = fecha
        registro.CARD_SERIAL_NUMBER = serialNumber
        registro.TYPE = type
        registro.SECTION = seccion
        registro.MODE = mode
        registro.GPS_CONFIG = gpsConfig
        registro.LATITUD = latitud
        registro.LONGITUD = longitud

        Me._RegistroVisualizador = registro
        Return True
      End If
    Catch ex As Exception
      ' start is the local copy. If a field read failed, it has already moved past the version
      ' bytes, so the reported position may not be the record's first byte.
      Me._MessageError = String.Format("Error con lectura de registro 175 en posición {0}: {1}", start, ex.Message)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Decodes the same way as the ArchivoBinario overload. The change keeps the date and an HHmmss
  ''' time separately, stores coordinates without the last-known fallback, and takes the service
  ''' start from fechaInicioServicio.
  ''' </summary>
  Protected Friend Overrides Function Leer(ByRef fileData As FileDataView, byteData() As Byte, start As Integer) As Boolean
    Try
      If Not Me.VerificarVersion(byteData, start) Then
        Return False
      Else
        start += 2
        Dim dtsn As Integer = Me.Read4(byteData, start)
        Dim fecha As DateTime = Me.ReadDate(byteData, start)
        Dim type As Integer = Me.Read1(byteData, start)
        start += 1
        Dim serialNumber As Integer = Me.Read4(byteData, start)
        Dim seccion As Integer = Me.Read2(byteData, start)
        Dim mode As Integer = Me.Read1(byteData, start)
        Dim gpsConfig As Integer = Me.Read1(byteData, start)
        Dim latitud As Decimal = Me.ReadLatLon(byteData, start)

        If (latitud < -90 OrElse latitud > 90) Then latitud = 0

        Dim longitud As Decimal = Me.ReadLatLon(byteData, start)

        If (longitud < -180 OrElse longitud > 180) Then longitud = 0

        Dim cambioSeccion As New CambiosSeccion()
        cambioSeccion.Fecha = fecha.Date
        ' For example, a reading at 14:05:09 gives "140509".
        cambioSeccion.Hora = fecha.ToString("HHmmss")
        cambioSeccion.Ramal = fileData.Ramal
        cambioSeccion.Linea = fileData.Linea
        cambioSeccion.Legajo = fileData.Legajo
        cambioSeccion.Seccion = seccion
        cambioSeccion.Latitud = latitud
        cambioSeccion.Longitud = longitud
        ' Uses -1 when Codigo_Sentido is null or empty.
        cambioSeccion.Sentido = If(String.IsNullOrEmpty(fileData.Codigo_Sentido), -1, fileData.Codigo_Sentido)
        ' The service start is split into a date and an HHmmss time. The date makes a round trip
        ' through the current culture's short date text.
        cambioSeccion.FechaInicioServicio = If(fileData.fechaInicioServicio Is Nothing, Nothing, New Date?(Date.Parse(fileData.fechaInicioServicio.Value.ToShortDateString())))
        cambioSeccion.HoraInicioServicio = If(fileData.fechaInicioServicio Is Nothing, Nothing, fileData.fechaInicioServicio.Value.ToString("HHmmss"))

        ' Same flush rule as the other overload, with the service start split the same way and
        ' zero coordinates filled from this record.
        If (Not IsNothing(fileData.cambioSeccion203) AndAlso cambioSeccion.Seccion <> fileData.cambioSeccion203.Seccion) Then
          fileData.cambioSeccion203.FechaInicioServicio = If(fileData.fechaInicioServicio Is Nothing, Nothing, New Date?(Date.Parse(fileData.fechaInicioServicio.Value.ToShortDateString())))
          fileData.cambioSeccion203.HoraInicioServicio = If(fileData.fechaInicioServicio Is Nothing, Nothing, fileData.fechaInicioServicio.Value.ToString("HHmmss"))
          If (fileData.cambioSeccion203.Latitud = 0D) Then
            fileData.cambioSeccion203.Latitud = latitud
          End If
          If (fileData.cambioSeccion203.Longitud = 0D) Then
            fileData.cambioSeccion203.Longitud = longitud
          End If

          fileData.CambiosSeccion.Add(fileData.cambioSeccion203)
        End If

        fileData.cambioSeccion203 = Nothing

        fileData.CambiosSeccion.Add(cambioSeccion)
        fileData.Codigo_Seccion = seccion

        If (latitud <> 0) Then
          fileData.UltimaLatitud = latitud
        End If

        If (longitud <> 0) Then
          fileData.UltimaLongitud = longitud
        End If

        'registros por fecha para validación
        Dim registrosDeFecha As RegistrosFecha = fileData.RegistrosPorFecha.Where(Function(x) x.Fecha = fecha.Date).FirstOrDefault()

        If (IsNothing(registrosDeFecha)) Then
          registrosDeFecha = New RegistrosFecha(fecha.Date)
          fileData.RegistrosPorFecha.Add(registrosDeFecha)
        End If

        registrosDeFecha.Registros += 1

        Dim registro As New RegistroVisualizador175()
        registro.RECORD_VERSION = Me._Version
        registro.DTSN = dtsn
        registro.FECHA = fecha
        registro.CARD_SERIAL_NUMBER = serialNumber
        registro.TYPE = type
        registro.SECTION = seccion
        registro.MODE = mode
        registro.GPS_CONFIG = gpsConfig
        registro.LATITUD = latitud
        registro.LONGITUD = longitud

        Me._RegistroVisualizador = registro
        Return True
      End If
    Catch ex As Exception
      Me._MessageError = String.Format("Error con lectura de registro 175 en posición {0}: {1}", start, ex.Message)
      Return False
    End Try

  End Function
End Class

''' <summary>
''' Display form of a 175 record. TIPO and DESCRIPCION are fixed, and Leer fills the rest.
''' </summary>
Public Class RegistroVisualizador175
  Implements IVisualizador

  Public ReadOnly Property TIPO As Short Implements IVisualizador.TIPO
    Get
      Return 175
    End Get
  End Property

  Public ReadOnly Property DESCRIPCION As String Implements IVisualizador.DESCRIPCION
    Get
      Return ("Cambio de sección")
    End Get
  End Property

  Private _Version As String
  Public Property RECORD_VERSION As String Implements IVisualizador.RECORD_VERSION
    Get
      Return _Version
    End Get
    Set(value As String)
      _Version = value
    End Set
  End Property

  Private _DTSN As Integer
  Public Property DTSN As Integer Implements IVisualizador.DTSN
    Get
      Return _DTSN
    End Get
    Set(value As Integer)
      _DTSN = value
    End Set
  End Property

  Private _Fecha As DateTime
  Public Property FECHA As DateTime
    Get
      Return _Fecha
    End Get
    Set(value As DateTime)
      _Fecha = value
    End Set
  End Property

  Private _Type As Integer
  Public Property TYPE As Integer
    Get
      Return _Type
    End Get
    Set(value As Integer)
      _Type = value
    End Set
  End Property
  
  ''' <summary>
  ''' Text for TYPE comes from CodigosHelper, so it follows whatever TYPE currently holds.
  ''' </summary>
  Public ReadOnly Property TYPE_DES As String
    Get
      Return CodigosHelper.GetCambioSeccionTypeDes(_Type)
    End Get
  End Property
  
  Private _CardSerialNumber As Integer
  Public Property CARD_SERIAL_NUMBER As Integer
    Get
      Return _CardSerialNumber
    End Get
    Set(value As Integer)
      _CardSerialNumber = value
    End Set
  End Property

  Private _Seccion As Integer
  Public Property SECTION As Integer
    Get
      Return _Seccion
    End Get
    Set(value As Integer)
      _Seccion = value
    End Set
  End Property

  Private _Mode As Integer
  Public Property MODE As Integer
    Get
      Return _Mode
    End Get
    Set(value As Integer)
      _Mode = value
    End Set
  End Property

  Private _GPSConfig As Integer
  Public Property GPS_CONFIG As Integer
    Get
      Return _GPSConfig
    End Get
    Set(value As Integer)
      _GPSConfig = value
    End Set
  End Property

  ''' <summary>
  ''' Only 1 reads as "Habilitado"; 0 and every other value read as "Deshabilitado".
  ''' </summary>
  Public ReadOnly Property GPS_CONFIG_DES As String
    Get
      Return If(_GPSConfig = 1, "Habilitado", "Deshabilitado")
    End Get
  End Property

  Private _Latitud As Decimal
  Public Property LATITUD As Decimal
    Get
      Return _Latitud
    End Get
    Set(value As Decimal)
      _Latitud = value
    End Set
  End Property

  Private _Longitud As Decimal
  Public Property LONGITUD As Decimal
    Get
      Return _Longitud
    End Get
    Set(value As Decimal)
      _Longitud = value
    End Set
  End Property
End Class
