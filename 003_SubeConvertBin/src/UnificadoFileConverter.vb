''' <summary>
''' Converts a binary record file into a FileDataView of DataTables, reporting failure through
''' MessageError and a Nothing result. ReadFile prepares the tables, then LoadHeader takes fields
''' from the file name, LoadData walks the bytes record by record, and LoadFooter builds summary
''' rows from the counters and lists the records filled. The order matters because the footer reads
''' what the records accumulated. Each record's first byte picks a class named
''' SubeConvertBin.Registro plus that number, created by reflection and driven through
''' IRegistroSube. Records before the first type-100 record are only skipped, while later ones are
''' parsed into the shared FileDataView and add a visualizer entry to Visualizador.
''' </summary>
Public Interface IVisualizador
    ReadOnly Property TIPO As Short
    ReadOnly Property DESCRIPCION As String
    Property RECORD_VERSION As String
    Property DTSN As Integer

End Interface


''' <summary>
''' Contract each record class must meet so the converter can build it by reflection and step
''' through the byte array with it.
''' </summary>
Public Interface IRegistroSube

    ''' <summary>
    ''' Checks the record at start without filling any data. Returning False aborts the read, and
    ''' MessageError is then copied to the converter.
    ''' </summary>
    Function Saltear(ByVal byteData() As Byte, ByVal start As Integer) As Boolean

    ''' <summary>
    ''' Parses the record at start into fileData. The converter uses this overload for every record
    ''' from the first type-100 record on.
    ''' </summary>
    Function Leer(ByRef fileData As FileDataView, ByVal byteData() As Byte, ByVal start As Integer) As Boolean
    Function Leer(ByRef fileData As ArchivoBinario, ByVal byteData() As Byte, ByVal start As Integer) As Boolean

    ReadOnly Property MessageError As String

    ''' <summary>
    ''' Byte length of the record, which the converter adds to the position to reach the next
    ''' record's type byte. It must be at least 1, or both loops in LoadData stop advancing.
    ''' </summary>
    ReadOnly Property Size As Integer

    ''' <summary>
    ''' Taken after a successful Leer and appended to the converter's Visualizador list.
    ''' </summary>
    ReadOnly Property RegistroVisualizador As IVisualizador

End Interface

''' <summary>
''' One instance keeps the log writer, the last error and the visualizer list across calls, so
''' ReadFile is not built for concurrent use on the same instance.
''' </summary>
Public Class UnificadoFileConverter
    ''' <summary>
    ''' Set by LoadData on each failure path and never cleared by ReadFile, so after a successful
    ''' read it may still hold an earlier message.
    ''' </summary>
    Public MessageError As String = String.Empty
    ''' <summary>
    ''' Open only while a ReadFile call with logging runs. Every exit path of ReadFile closes it.
    ''' </summary>
    Dim fileLog As System.IO.StreamWriter
    Dim _logeaRegistros As Boolean = False
    ''' <summary>
    ''' Grows with every record read and is not emptied by ReadFile, so consecutive reads append to
    ''' the same list unless the caller replaces it through the property.
    ''' </summary>
    Dim _Visualizador As New List(Of IVisualizador)

    Property Visualizador As List(Of IVisualizador)
        Get
            Return _Visualizador
        End Get
        Set(value As List(Of IVisualizador))
            _Visualizador = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the filled FileDataView, or Nothing when LoadData rejects the bytes. Header parse
    ''' errors and record exceptions are rethrown. impoInvalido and salteaImportesInvalidos only
    ''' configure the FileDataView, and any use they have happens in the record classes.
    ''' </summary>
    Public Function ReadFile(ByVal fileToRead As String, ByVal salteaImportesInvalidos As Boolean, ByVal impoInvalido As Decimal, Optional ByVal logeaRegistros As Boolean = False) As FileDataView
        Dim myFileData As New FileDataView(impoInvalido)
        myFileData.salteaImportesInvalidos = salteaImportesInvalidos
        _logeaRegistros = logeaRegistros
        If _logeaRegistros Then
            ' The log path is relative to the current directory and opened in append mode, before
            ' the Try. If the Logs folder is missing, the exception leaves ReadFile before any
            ' table is prepared.
            fileLog = New System.IO.StreamWriter(System.IO.File.Open(IO.Path.Combine(Environment.CurrentDirectory, "Logs\Log_registros.txt"), IO.FileMode.Append))
            fileLog.WriteLine("{0} -Inicio importación de binario {1}", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), fileToRead)
        End If

        'PREPARA TABLAS DE IMPORTACIÓN
        myFileData.TableFileData = CreateTableFileData()
        myFileData.TableFileDetailData = CreateTableFileDetailData()
        myFileData.TableFileTransactionData = CreateTableFileTransactionData()
        myFileData.TableFileGpsData = CreateTableFileGpsData()
        myFileData.TableFileResumenData = CreateTableFileResumenData()
        myFileData.TableFileSeccionesData = CreateTableFileSeccionData()

        ' A header or record that throws still closes the log before the exception goes on, so
        ' the next logged read can open it again.
        Try
            'CARGA HEADER
            If _logeaRegistros Then
                fileLog.WriteLine("{0} -    Inicio importación cabecera", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
            End If
            LoadHeader(fileToRead, myFileData)

            'RECEPCIONA ARCHIVO COMO BINARIO
            If _logeaRegistros Then
                fileLog.WriteLine("{0} -    Inicio importación datos", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
            End If
            ' On a rejected file the reason is in MessageError. The log must be closed here
            ' because this Return skips the close at the end of the Try.
            If Not LoadData(fileToRead, myFileData) Then
                If _logeaRegistros Then
                    fileLog.Close()
                End If
                Return Nothing
            End If

            If _logeaRegistros Then
                fileLog.WriteLine("{0} -    Inicio importación totales", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
            End If
            LoadFooter(myFileData)

            If _logeaRegistros Then
                fileLog.Close()
            End If
        Catch
            If _logeaRegistros Then
                fileLog.Close()
            End If
            Throw
        End Try

        Return myFileData
    End Function

    ''' <summary>
    ''' Splits the file name (not the path) on underscores. Part 1 becomes Empresa and part 3
    ''' becomes Interno. The third-to-last and second-to-last parts together must be a
    ''' yyyyMMddHHmmss stamp, so the last part, which carries the extension, is ignored. A name with
    ''' fewer than four parts, or non-numeric fields, throws.
    ''' </summary>
    Private Sub LoadHeader(ByVal fileToRead As String, ByRef fileData As FileDataView)
        Dim headerParts As String() = System.IO.Path.GetFileName(fileToRead).Split("_"c)

        fileData.Archivo = IO.Path.GetFileName(fileToRead)
        ' Parsing and reformatting drops leading zeros, so a part "0345" is stored as "345".
        fileData.Interno = Integer.Parse(headerParts(3)).ToString()

        fileData.Empresa = Integer.Parse(headerParts(1)).ToString()
        fileData.Linea = fileData.Empresa
        ' Reverse()(2) is the third part from the end and Reverse()(1) the second. Their
        ' concatenation must be exactly eight date digits followed by six time digits.
        fileData.FechaLiquidacion = DateTime.ParseExact(headerParts.Reverse()(2) + headerParts.Reverse()(1), "yyyyMMddHHmmss", Nothing)

    End Sub

    ''' <summary>
    ''' Returns False with MessageError set for an empty file, an unknown record type, a record that
    ''' reports failure, a missing type-100 record, or a file not ending in type 99. Record
    ''' exceptions propagate to ReadFile.
    ''' </summary>
    Private Function LoadData(ByVal fileToRead As String, ByRef fileData As FileDataView) As Boolean
        If _logeaRegistros Then
            fileLog.WriteLine("{0} -        Pasando archivo a memoria", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
        End If
        Dim fileByteData() As Byte = System.IO.File.ReadAllBytes(fileToRead)

        If _logeaRegistros Then
            fileLog.WriteLine("{0} -        Archivo cargado a memoria ({1} kb)", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), fileByteData.Length / 1000.0)
        End If

        If _logeaRegistros Then
            fileLog.WriteLine("{0} -        Validando tamaño de archivo", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
        End If
        ' An empty file would make the first type-byte read below go out of range.
        If fileByteData.Length = 0 Then
            MessageError = "El binario está vacío"
            Return False
        End If

        If _logeaRegistros Then
            fileLog.WriteLine("{0} -        Comienzo de parseo de registros", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
        End If

        'SALTEA POSIBLES BASURAS EN EL INICIO DEL ARCHIVO
        Dim start As Integer = 0
        ' The byte (0 to 255) is the record type. It is turned into an Integer through its string
        ' form.
        Dim registro As Integer = Integer.Parse(fileByteData(start))
        If _logeaRegistros Then
            fileLog.WriteLine("{0} -        Primer registro: {1}", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), registro)
        End If
        ' Preamble phase: each record before the first type 100 is checked with Saltear and jumped
        ' over by its Size. It adds nothing to fileData, ultimoRegistro or Visualizador.
        While registro <> 100
            If _logeaRegistros Then
                fileLog.WriteLine("{0} -            Leyendo registro {1}", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), registro)
            End If
            ' Type.GetType with a namespace-qualified name searches only the calling assembly and
            ' the core library. Record classes therefore have to live in this assembly with
            ' exactly this name and a public parameterless constructor.
            Dim registerType As Type = Type.GetType("SubeConvertBin.Registro" & registro)
            If registerType Is Nothing Then
                MessageError = String.Format("El registro {0} en la posición {1} no existe en la lista de registros conocidos. Último registro leido sin errores: {2}", registro, start, fileData.ultimoRegistro)
                Return False
            End If

            ' CType throws InvalidCastException if a class with the matching name does not
            ' implement IRegistroSube.
            Dim regInstance As IRegistroSube = CType(Activator.CreateInstance(registerType), IRegistroSube)

            If Not regInstance.Saltear(fileByteData, start) Then
                MessageError = regInstance.MessageError
                Return False
            End If
            start += regInstance.Size

            ' Running off the end while still skipping means no type-100 record exists. A record
            ' ending exactly at the last byte is treated the same way.
            If start >= fileByteData.Length Then
                MessageError = "El binario no contiene ningún registro 100"
                Return False
            End If
            registro = Integer.Parse(fileByteData(start))
        End While

        ' Main phase, starting at the first type-100 record. Each iteration reads one whole record
        ' and then jumps i to the byte after it.
        For i As Integer = start To fileByteData.Length - 1
            registro = Integer.Parse(fileByteData(i))
            If _logeaRegistros Then
                fileLog.WriteLine("{0} -            Leyendo registro {1}", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), registro)
            End If
            Dim registerType As Type = Type.GetType("SubeConvertBin.Registro" & registro)
            If registerType Is Nothing Then
                MessageError = String.Format("El registro {0} en la posición {1} no existe en la lista de registros conocidos. Último registro leido sin errores: {2}", registro, i, fileData.ultimoRegistro)
                Return False
            End If

            Dim regInstance As IRegistroSube = CType(Activator.CreateInstance(registerType), IRegistroSube)

            ' The error text reports position i and the last type read successfully, which helps
            ' locate where the stream went out of step.
            If Not regInstance.Leer(fileData, fileByteData, i) Then
                MessageError = regInstance.MessageError
                Return False
            End If

            _Visualizador.Add(regInstance.RegistroVisualizador)

            fileData.ultimoRegistro = registro
            ' Net step of Size: i is bumped by Size - 1 here and the For adds 1. For example, a
            ' 32-byte record at i = 10 sets i to 41, and Next moves it to 42, the next type byte.
            i += (regInstance.Size - 1)
            fileData.cantidadTotalRegistros += 1
        Next

        ' The file must end on a type-99 record. The check is skipped only while ultimoRegistro is
        ' still Nothing.
        If fileData.ultimoRegistro IsNot Nothing AndAlso fileData.ultimoRegistro <> 99 Then
            MessageError = "El último registro del binario no es un registro 99"
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Turns the state left by the records into rows: totals, one row in TableFileData, one resumen
    ''' row per date and one row per section change. It must run after LoadData.
    ''' </summary>
    Private Sub LoadFooter(ByRef fileData As FileDataView)

        ' Sums are taken only when detail rows exist, so an empty table leaves the totals at
        ' whatever FileDataView holds by default.
        If fileData.TableFileDetailData.Rows.Count > 0 Then
            fileData.TotalImporte = CType(fileData.TableFileDetailData.Compute("Sum(D_IMPORTE_TARIFA)", ""), Decimal)
            fileData.TotalMontoDescontar = CType(fileData.TableFileDetailData.Compute("Sum(D_MONTO_DESCONTAR)", ""), Decimal)
            fileData.TotalSaldo = CType(fileData.TableFileDetailData.Compute("Sum(D_SALDO)", ""), Decimal)
        End If

        If fileData.TableFileGpsData.Rows.Count > 0 Then
            Try
                ' Only GPS rows with C_TIPO_EVENTO = 6 count. When none match, Sum yields DBNull
                ' and the cast to Integer throws, which the Catch turns into Nothing.
                fileData.kmTotales = CType(fileData.TableFileGpsData.Compute("Sum(C_DISTANCIA_KTMS)", "C_TIPO_EVENTO = 6"), Integer)
            Catch ex As Exception
                fileData.kmTotales = Nothing
            End Try

        End If

        ' Exactly one summary row per file. Several columns get fixed values instead of the
        ' computed ones, for example C_USUARIO 1 and C_KM_TOTALES 0.
        Dim dataDrFileData As DataRow = fileData.TableFileData.NewRow()

        dataDrFileData.Item("C_ARCHIVO") = fileData.Archivo
        dataDrFileData.Item("C_ID") = fileData.IdArchivo
        dataDrFileData.Item("C_INTERNO") = fileData.Interno
        dataDrFileData.Item("C_RAMAL") = DBNull.Value
        dataDrFileData.Item("C_EMPRESA") = fileData.Empresa
        dataDrFileData.Item("C_LINEA") = fileData.Linea
        dataDrFileData.Item("C_DISPOSITIVO") = fileData.Dispositivo
        dataDrFileData.Item("C_FECHA_BAJADA") = Date.Now
        dataDrFileData.Item("C_FECHA_LIQUIDACION") = fileData.FechaLiquidacion
        dataDrFileData.Item("C_USUARIO") = 1
        dataDrFileData.Item("C_OPERADOR") = 0
        dataDrFileData.Item("C_LEGAJO") = fileData.Legajo
        dataDrFileData.Item("C_REGISTROS") = fileData.cantidadTotalRegistros
        dataDrFileData.Item("C_REGISTROS_MONETARIOS") = fileData.cantidadRegistrosMonetarios
        dataDrFileData.Item("C_REGISTROS_POWERUP") = fileData.cantidadRegistrosPowerUp
        dataDrFileData.Item("C_REGISTROS_ERROR_15") = fileData.cantidadRegistrosError15
        dataDrFileData.Item("C_REGISTROS_ERROR_36") = fileData.cantidadRegistrosError36
        dataDrFileData.Item("C_IMPORTETOTAL") = 0
        dataDrFileData.Item("C_CANTIDADBOLETOS") = 0
        dataDrFileData.Item("C_ID_BINARIO") = DBNull.Value
        dataDrFileData.Item("C_LIQUIDADO") = DBNull.Value
        dataDrFileData.Item("C_KM_TOTALES") = 0
        dataDrFileData.Item("C_KM_PRODUCTIVOS") = 0
        dataDrFileData.Item("C_DOMINIO") = fileData.Dominio


        ' Equipment fields the records never set stay Nothing and are written as DBNull. This also
        ' applies to every validator, keypad, reader, GPS and GPRS field below.
        dataDrFileData.Item("C_MK_NUMERO_SERIE") = If(fileData.mountingKitNumeroSerie IsNot Nothing, fileData.mountingKitNumeroSerie, DBNull.Value)
        dataDrFileData.Item("C_MK_PROVEEDOR") = If(fileData.mountingKitProveedor IsNot Nothing, fileData.mountingKitProveedor, DBNull.Value)
        dataDrFileData.Item("C_MK_MARCA") = If(fileData.mountingKitMarca IsNot Nothing, fileData.mountingKitMarca, DBNull.Value)
        dataDrFileData.Item("C_MK_MODELO") = If(fileData.mountingKitModelo IsNot Nothing, fileData.mountingKitModelo, DBNull.Value)
        dataDrFileData.Item("C_MK_VERSION_BOOT") = If(fileData.mountingKitBootVersion IsNot Nothing, fileData.mountingKitBootVersion, DBNull.Value)
        dataDrFileData.Item("C_MK_VERSION_APP") = If(fileData.mountingKitAppVersion IsNot Nothing, fileData.mountingKitAppVersion, DBNull.Value)
        dataDrFileData.Item("C_MK_VERSION_CONFIG") = If(fileData.mountingKitConfigurationVersion IsNot Nothing, fileData.mountingKitConfigurationVersion, DBNull.Value)
        dataDrFileData.Item("C_EOD") = If(fileData.numeroEOD IsNot Nothing, fileData.numeroEOD, DBNull.Value)
        dataDrFileData.Item("C_VERSION_HOTLIST") = If(fileData.versionHotList IsNot Nothing, fileData.versionHotList, DBNull.Value)
        dataDrFileData.Item("C_VERSION_LINE") = If(fileData.versionLine IsNot Nothing, fileData.versionLine, DBNull.Value)

        dataDrFileData.Item("C_VALIDADOR_MARCA") = If(fileData.validadorMarca IsNot Nothing, fileData.validadorMarca, DBNull.Value)
        dataDrFileData.Item("C_VALIDADOR_MODELO") = If(fileData.validadorModelo IsNot Nothing, fileData.validadorModelo, DBNull.Value)
        dataDrFileData.Item("C_VALIDADOR_VERSION_BOOT") = If(fileData.validadorBootVersion IsNot Nothing, fileData.validadorBootVersion, DBNull.Value)
        dataDrFileData.Item("C_VALIDADOR_VERSION_APP") = If(fileData.validadorAppVersion IsNot Nothing, fileData.validadorAppVersion, DBNull.Value)
        dataDrFileData.Item("C_VALIDADOR_VERSION_CONFIG") = If(fileData.validadorConfigurationVersion IsNot Nothing, fileData.validadorConfigurationVersion, DBNull.Value)
        dataDrFileData.Item("C_VALIDADOR_NUMERO_SERIE") = If(fileData.validadorNumeroSerie IsNot Nothing, fileData.validadorNumeroSerie, DBNull.Value)

        dataDrFileData.Item("C_TECLADO_MARCA") = If(fileData.tecladoMarca IsNot Nothing, fileData.tecladoMarca, DBNull.Value)
        dataDrFileData.Item("C_TECLADO_MODELO") = If(fileData.tecladoModelo IsNot Nothing, fileData.tecladoModelo, DBNull.Value)
        dataDrFileData.Item("C_TECLADO_VERSION_BOOT") = If(fileData.tecladoBootVersion IsNot Nothing, fileData.tecladoBootVersion, DBNull.Value)
        dataDrFileData.Item("C_TECLADO_VERSION_APP") = If(fileData.tecladoAppVersion IsNot Nothing, fileData.tecladoAppVersion, DBNull.Value)
        dataDrFileData.Item("C_TECLADO_VERSION_CONFIG") = If(fileData.tecladoConfigurationVersion IsNot Nothing, fileData.tecladoConfigurationVersion, DBNull.Value)
        dataDrFileData.Item("C_TECLADO_NUMERO_SERIE") = If(fileData.tecladoNumeroSerie IsNot Nothing, fileData.tecladoNumeroSerie, DBNull.Value)

        dataDrFileData.Item("C_LECTOGRABADOR_MARCA") = If(fileData.lectoGrabadorMarca IsNot Nothing, fileData.lectoGrabadorMarca, DBNull.Value)
        dataDrFileData.Item("C_LECTOGRABADOR_MODELO") = If(fileData.lectoGrabadorModelo IsNot Nothing, fileData.lectoGrabadorModelo, DBNull.Value)
        dataDrFileData.Item("C_LECTOGRABADOR_VERSION_BOOT") = If(fileData.lectoGrabadorBootVersion IsNot Nothing, fileData.lectoGrabadorBootVersion, DBNull.Value)
        dataDrFileData.Item("C_LECTOGRABADOR_VERSION_APP") = If(fileData.lectoGrabadorAppVersion IsNot Nothing, fileData.lectoGrabadorAppVersion, DBNull.Value)
        dataDrFileData.Item("C_LECTOGRABADOR_VERSION_CONFIG") = If(fileData.lectoGrabadorConfigurationVersion IsNot Nothing, fileData.lectoGrabadorConfigurationVersion, DBNull.Value)
        dataDrFileData.Item("C_LECTOGRABADOR_NUMERO_SERIE") = If(fileData.lectoGrabadorNumeroSerie IsNot Nothing, fileData.lectoGrabadorNumeroSerie, DBNull.Value)

        dataDrFileData.Item("C_GPS_MARCA") = If(fileData.gpsMarca IsNot Nothing, fileData.gpsMarca, DBNull.Value)
        dataDrFileData.Item("C_GPS_MODELO") = If(fileData.gpsModelo IsNot Nothing, fileData.gpsModelo, DBNull.Value)
        dataDrFileData.Item("C_GPS_VERSION_BOOT") = If(fileData.gpsBootVersion IsNot Nothing, fileData.gpsBootVersion, DBNull.Value)
        dataDrFileData.Item("C_GPS_VERSION_APP") = If(fileData.gpsAppVersion IsNot Nothing, fileData.gpsAppVersion, DBNull.Value)
        dataDrFileData.Item("C_GPS_VERSION_CONFIG") = If(fileData.gpsConfigurationVersion IsNot Nothing, fileData.gpsConfigurationVersion, DBNull.Value)
        dataDrFileData.Item("C_GPS_NUMERO_SERIE") = If(fileData.gpsNumeroSerie IsNot Nothing, fileData.gpsNumeroSerie, DBNull.Value)

        dataDrFileData.Item("C_GPRS_MARCA") = If(fileData.gprsMarca IsNot Nothing, fileData.gprsMarca, DBNull.Value)
        dataDrFileData.Item("C_GPRS_MODELO") = If(fileData.gprsModelo IsNot Nothing, fileData.gprsModelo, DBNull.Value)
        dataDrFileData.Item("C_GPRS_VERSION_BOOT") = If(fileData.gprsBootVersion IsNot Nothing, fileData.gprsBootVersion, DBNull.Value)
        dataDrFileData.Item("C_GPRS_VERSION_APP") = If(fileData.gprsAppVersion IsNot Nothing, fileData.gprsAppVersion, DBNull.Value)
        dataDrFileData.Item("C_GPRS_VERSION_CONFIG") = If(fileData.gprsConfigurationVersion IsNot Nothing, fileData.gprsConfigurationVersion, DBNull.Value)
        dataDrFileData.Item("C_GPRS_NUMERO_SERIE") = If(fileData.gprsNumeroSerie IsNot Nothing, fileData.gprsNumeroSerie, DBNull.Value)


        ' The row becomes part of the table only here, after every column has been filled.
        fileData.TableFileData.Rows.Add(dataDrFileData)

        ' One resumen row per entry that the records added to RegistrosPorFecha, in list order. An
        ' empty list adds none.
        For Each item As RegistrosFecha In fileData.RegistrosPorFecha
            Dim dataDr As DataRow = fileData.TableFileResumenData.NewRow()
            dataDr.Item("C_ARCHIVO") = fileData.Archivo
            dataDr.Item("C_DISPOSITIVO") = fileData.Dispositivo
            dataDr.Item("C_FECHA") = item.Fecha
            dataDr.Item("C_REGISTROS") = item.Registros
            dataDr.Item("C_REGISTROS_MONETARIOS") = item.Monetarios
            dataDr.Item("C_REGISTROS_POWERUP") = item.PowerUp
            dataDr.Item("C_REGISTROS_ERROR_15") = item.Error15
            dataDr.Item("C_REGISTROS_ERROR_36") = item.Error36
            fileData.TableFileResumenData.Rows.Add(dataDr)
        Next


        ' One row per entry in CambiosSeccion. File-level values (file, interno, empresa, device)
        ' are repeated on each row, while ramal, line and legajo come from the entry.
        For Each item As CambiosSeccion In fileData.CambiosSeccion
            Dim dataDrSeccion As DataRow = fileData.TableFileSeccionesData.NewRow()
            dataDrSeccion.Item("C_ARCHIVO") = fileData.Archivo
            dataDrSeccion.Item("C_INTERNO") = fileData.Interno

            dataDrSeccion.Item("C_RAMAL") = item.Ramal
            dataDrSeccion.Item("C_EMPRESA") = fileData.Empresa
            dataDrSeccion.Item("C_LINEA") = item.Linea
            dataDrSeccion.Item("C_DISPOSITIVO") = fileData.Dispositivo
            dataDrSeccion.Item("C_LEGAJO") = item.Legajo

            dataDrSeccion.Item("C_FECHA_EVENTO") = item.Fecha
            dataDrSeccion.Item("C_HORA_EVENTO") = item.Hora
            dataDrSeccion.Item("C_SECCION") = item.Seccion
            dataDrSeccion.Item("C_LONGITUD") = item.Longitud
            dataDrSeccion.Item("C_LATITUD") = item.Latitud

            dataDrSeccion.Item("C_SENTIDO") = item.Sentido
            ' A missing start date and an empty or Nothing start time are both stored as DBNull
            ' instead of a default value.
            If item.FechaInicioServicio.HasValue Then
                dataDrSeccion.Item("C_FECHA_INICIO_SERVICIO") = item.FechaInicioServicio
            Else
                dataDrSeccion.Item("C_FECHA_INICIO_SERVICIO") = DBNull.Value
            End If
            If Not String.IsNullOrEmpty(item.HoraInicioServicio) Then
                dataDrSeccion.Item("C_HORA_INICIO_SERVICIO") = item.HoraInicioServicio
            Else
                dataDrSeccion.Item("C_HORA_INICIO_SERVICIO") = DBNull.Value
            End If
            fileData.TableFileSeccionesData.Rows.Add(dataDrSeccion)
        Next

    End Sub

End Class
