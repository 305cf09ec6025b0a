''' <summary>
''' Imports one binary record file in two steps: LeerCabecera takes the file's metadata from the
''' underscore-separated parts of its name, then LeerArchivo parses the content into the
''' ArchivoBinario built in the constructor and adds the summary rows to its tables. Parsing skips
''' the records before the first code 100. From there it reads each record by creating the class
''' named after its code, and it requires the last record read to be code 99. Each record read adds
''' its display object to Visualizador, and any failure returns False with the reason in
''' MessageError. When logging is on, LeerCabecera opens the log file that LeerArchivo writes to and
''' closes, so the two calls must come in that order.
''' </summary>
Public Class LectorBinario
    Property MessageError As String
    Property Visualizador As List(Of IVisualizador)
    Property Archivo As ArchivoBinario
    ''' <summary>
    ''' Opened by LeerCabecera only when logging is on; closed by LeerCabecera's failure path or at
    ''' the end of LeerArchivo.
    ''' </summary>
    Dim _FileLog As IO.StreamWriter
    Dim _LogeaRegistros As Boolean = False

#Region "Public methods"

    ''' <summary>
    ''' The ArchivoBinario and the Visualizador list are created once here, so reading another file
    ''' with the same instance keeps filling the same objects.
    ''' </summary>
    Public Sub New(salteaImportesInvalidos As Boolean, maximoImporteValido As Decimal, Optional logeaRegistros As Boolean = False)
        _Visualizador = New List(Of IVisualizador)
        _Archivo = New ArchivoBinario(maximoImporteValido)
        _Archivo.SalteaImportesInvalidos = salteaImportesInvalidos
        _LogeaRegistros = logeaRegistros
    End Sub

    Public Function LeerCabecera(pathArchivo As String) As Boolean
        Try
            If _LogeaRegistros Then
                ' The log goes to Logs\Log_registros.txt under the current directory and is
                ' appended to; if the folder does not exist, opening throws and the catch reports
                ' it as a header failure.
                _FileLog = New IO.StreamWriter(IO.File.Open(System.IO.Path.Combine(Environment.CurrentDirectory, "Logs\Log_registros.txt"), IO.FileMode.Append))

                _FileLog.WriteLine("{0} -Inicio importación de binario {1}", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), pathArchivo)
            End If

            If _LogeaRegistros Then _FileLog.WriteLine("{0} -    Inicio importación cabecera", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))

            ' The first six parts are taken by fixed position and the last three are counted from
            ' the end, so extra parts in between are ignored; a missing or non-numeric part throws
            ' and ends in the catch.
            Dim fileNameParts = IO.Path.GetFileName(pathArchivo).Split("_")
            _Archivo.Archivo = IO.Path.GetFileName(pathArchivo)
            _Archivo.Integrador = fileNameParts(0)
            _Archivo.IdEmpresa = Short.Parse(fileNameParts(1))
            _Archivo.IdConcentrador = Short.Parse(fileNameParts(2))
            _Archivo.Interno = Integer.Parse(fileNameParts(3))
            _Archivo.Dispositivo = Long.Parse(fileNameParts(4))
            _Archivo.Secuencia = Integer.Parse(fileNameParts(5))
            ' The third-last part (yyyyMMdd) and the second-last part (HHmmss) are joined into one
            ' 14-digit string before parsing.
            _Archivo.FechaLiquidacion = Date.ParseExact(fileNameParts(fileNameParts.Length - 3) & fileNameParts(fileNameParts.Length - 2), "yyyyMMddHHmmss", Nothing)
            ' Remove(5) keeps only the first five characters of the last part, which drops the
            ' extension: "01234.bin" gives "01234". A part shorter than five characters throws.
            _Archivo.VersionApp = fileNameParts(fileNameParts.Length - 1).Remove(5)
            _Archivo.Linea = _Archivo.Empresa
            Return True
        Catch ex As Exception
            _MessageError = ex.Message
            ' After a failed header the log is already closed, so LeerArchivo must not follow it
            ' while logging is on.
            If _FileLog IsNot Nothing Then _FileLog.Close()
            Return False
        End Try
    End Function

    Public Function LeerArchivo(pathArchivo As String) As Boolean
        ' Relies on _FileLog having been opened by a successful LeerCabecera when logging is on.
        If _LogeaRegistros Then _FileLog.WriteLine("{0} -    Inicio importación datos", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
        If Not LeerRenglones(pathArchivo, _Archivo) Then
            ' The log is closed on both the failure and the success path, so each header-plus-data
            ' pair uses one log session.
            If _LogeaRegistros Then _FileLog.Close()
            Return False
        End If
        If _LogeaRegistros Then _FileLog.WriteLine("{0} -    Inicio importación totales", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
        CalcularTotales(_Archivo)
        If _LogeaRegistros Then _FileLog.Close()
        Return True
    End Function

#End Region


#Region "Privated methods"

    ''' <summary>
    ''' Returns False with MessageError set on an empty file, an unknown record code, a record that
    ''' fails to read, a file with no record 100, or a file whose last record read is not 99.
    ''' </summary>
    Private Function LeerRenglones(pathArchivo As String, ByRef fileData As ArchivoBinario) As Boolean
        If _LogeaRegistros Then _FileLog.WriteLine("{0} -        Pasando archivo a memoria", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
        Dim fileContent = IO.File.ReadAllBytes(pathArchivo)
        ' The size is reported in thousands of bytes, not 1024-byte units.
        If _LogeaRegistros Then _FileLog.WriteLine("{0} -        Archivo cargado a memoria ({1} kb)", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), fileContent.Length / 1000)

        If _LogeaRegistros Then _FileLog.WriteLine("{0} -        Validando tamaño de archivo", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
        If fileContent.Length = 0 Then
            MessageError = "El binario está vacío"
            Return False
        End If

        If _LogeaRegistros Then _FileLog.WriteLine("{0} -        Comienzo de parseo de registros", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"))
        Dim iPosArchivo = 0
        ' A record's code is the value of its first byte.
        Dim codRegistro = Integer.Parse(fileContent(iPosArchivo))
        If _LogeaRegistros Then _FileLog.WriteLine("{0} -        Primer registro: {1}", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), codRegistro)

        'Buscamos el primer 100
        Do While codRegistro <> 100
            If _LogeaRegistros Then _FileLog.WriteLine("{0} -            Leyendo registro {1}", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), codRegistro)
            ' Record classes are found by name, so code 8 resolves to SubeConvertBin.Registro8. A
            ' code with no such class stops the import.
            Dim tipoRegistro = Type.GetType("SubeConvertBin.Registro" & codRegistro)
            If tipoRegistro Is Nothing Then
                MessageError = String.Format("El registro {0} en la posición {1} no existe en la lista de registros conocidos. Último registro leido sin errores: {2}", codRegistro, iPosArchivo, fileData.UltimoRegistro)
                Return False
            End If

            Dim registro As IRegistroSube = Activator.CreateInstance(tipoRegistro)
            ' Records before the first 100 only go through Saltear to learn their size. They are
            ' not stored in fileData, shown, or counted in Registros.
            If Not registro.Saltear(fileContent, iPosArchivo) Then
                MessageError = registro.MessageError
                Return False
            End If
            iPosArchivo += registro.Size

            ' Running past the end while skipping means no record 100 was found.
            If iPosArchivo >= fileContent.Length Then
                MessageError = "El binario no contiene ningún registro 100"
                Return False
            End If

            codRegistro = Integer.Parse(fileContent(iPosArchivo))
        Loop

        'Pasamos los registros a la clase ArchivoBinario
        For i As Integer = iPosArchivo To fileContent.Length - 1
            codRegistro = Integer.Parse(fileContent(i))
            If _LogeaRegistros Then _FileLog.WriteLine("{0} -            Leyendo registro {1}", Now.ToString("dd/MM/yyyy HH:mm:ss:ffff"), codRegistro)
            Dim tipoRegistro = Type.GetType("SubeConvertBin.Registro" & codRegistro)
            If tipoRegistro Is Nothing Then
                MessageError = String.Format("El registro {0} en la posición {1} no existe en la lista de registros conocidos. Último registro leido sin errores: {2}", codRegistro, i, fileData.UltimoRegistro)
                Return False
            End If

            Dim registro As IRegistroSube = Activator.CreateInstance(tipoRegistro)
            ' Leer stores the record's data in fileData and sets the Size used below to step to
            ' the next record.
            If Not registro.Leer(fileData, fileContent, i) Then
                MessageError = registro.MessageError
                Return False
            End If

            ' Visualizador keeps one display entry per record read, in file order.
            _Visualizador.Add(registro.RegistroVisualizador)

            ' UltimoRegistro also feeds the error messages above, which report the last record
            ' read without errors.
            fileData.UltimoRegistro = codRegistro
            i += registro.Size - 1
            fileData.Registros += 1
        Next
        ' The loop stops only when i passes the end of the content, so this checks that the last
        ' record read was 99. Bytes after a 99 would be read as more records.
        If fileData.UltimoRegistro <> 99 Then
            MessageError = "El último registro del binario no es un registro 99"
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Derives the totals and adds one summary row to TablaVentas and one row to
    ''' TablaVentasSecciones per section change. It runs only after LeerRenglones has succeeded.
    ''' </summary>
    Private Sub CalcularTotales(ByRef fileData As ArchivoBinario)
        ' A sum over an empty table yields DBNull, which cannot convert to Decimal. The amount
        ' is the sum of the fares of the detail rows added by the records.
        If fileData.TablaVentasDetalle.Rows.Count > 0 Then
            fileData.ImporteTotal = CType(fileData.TablaVentasDetalle.Compute("Sum(Tarifa)", ""), Decimal)
        End If

        ' Kilometres count only detail rows with TipoEvento 6. If no row matches, or the sum or
        ' its conversion fails, KmTotales is set to 0.
        If fileData.TablaVentasKm.Rows.Count > 0 Then
            Try
                fileData.KmTotales = fileData.TablaVentasKm.Compute("Sum(DistanciaKmts)", "TipoEvento = 6")
            Catch ex As Exception
                fileData.KmTotales = 0
            End Try
        End If

        ' The row takes the header values from the file name plus the counters and device data
        ' gathered while reading. Boletos and KmProductivos are always written as 0.
        Dim newRow As DataRow = fileData.TablaVentas.NewRow()
        newRow("Archivo") = fileData.Archivo
        newRow("Integrador") = fileData.Integrador
        newRow("IdEmpresa") = fileData.IdEmpresa
        newRow("IdConcentrador") = fileData.IdConcentrador
        newRow("Interno") = fileData.Interno
        newRow("Dispositivo") = fileData.Dispositivo
        newRow("Secuencia") = fileData.Secuencia
        newRow("FechaHoraLiquidacion") = fileData.FechaLiquidacion
        newRow("VersionApp") = fileData.VersionApp
        newRow("Empresa") = fileData.Empresa
        newRow("Linea") = fileData.Linea
        newRow("FechaHoraBajada") = fileData.FechaBajada
        newRow("Legajo") = fileData.Legajo
        newRow("LegajoOriginal") = fileData.Legajo
        newRow("ImporteTotal") = fileData.ImporteTotal
        newRow("Boletos") = 0
        newRow("Registros") = fileData.Registros
        newRow("RegistrosMonetarios") = fileData.RegistrosMonetarios
        newRow("RegistrosPowerUp") = fileData.RegistrosPowerUp
        newRow("RegistrosError15") = fileData.RegistrosError15
        newRow("RegistrosError36") = fileData.RegistrosError36
        newRow("KmTotales") = fileData.KmTotales
        newRow("KmProductivos") = 0
        newRow("Dominio") = fileData.Dominio
        newRow("EOD") = fileData.EOD
        newRow("VersionHotList") = fileData.VersionHotList
        newRow("VersionLine") = fileData.Linea

        ' The two-argument If stores DBNull in the column whenever a device field is Nothing, for
        ' example when no record supplied that device's data.
        newRow("MkNumeroSerie") = If(fileData.MountingKit.NumeroSerie, DBNull.Value)
        newRow("MkProveedor") = If(fileData.MountingKit.Proveedor, DBNull.Value)
        newRow("MkMarca") = If(fileData.MountingKit.Marca, DBNull.Value)
        newRow("MkModelo") = If(fileData.MountingKit.Modelo, DBNull.Value)
        newRow("MkVersionBoot") = If(fileData.MountingKit.VersionBoot, DBNull.Value)
        newRow("MkVersionApp") = If(fileData.MountingKit.VersionApp, DBNull.Value)
        newRow("MkVersionConfig") = If(fileData.MountingKit.VersionConfig, DBNull.Value)

        newRow("ValidadorNumeroSerie") = If(fileData.Validador.NumeroSerie, DBNull.Value)
        newRow("ValidadorProveedor") = If(fileData.Validador.Proveedor, DBNull.Value)
        newRow("ValidadorMarca") = If(fileData.Validador.Marca, DBNull.Value)
        newRow("ValidadorModelo") = If(fileData.Validador.Modelo, DBNull.Value)
        newRow("ValidadorVersionBoot") = If(fileData.Validador.VersionBoot, DBNull.Value)
        newRow("ValidadorVersionApp") = If(fileData.Validador.VersionApp, DBNull.Value)
        newRow("ValidadorVersionConfig") = If(fileData.Validador.VersionConfig, DBNull.Value)

        newRow("TecladoNumeroSerie") = If(fileData.Teclado.NumeroSerie, DBNull.Value)
        newRow("TecladoProveedor") = If(fileData.Teclado.Proveedor, DBNull.Value)
        newRow("TecladoMarca") = If(fileData.Teclado.Marca, DBNull.Value)
        newRow("TecladoModelo") = If(fileData.Teclado.Modelo, DBNull.Value)
        newRow("TecladoVersionBoot") = If(fileData.Teclado.VersionBoot, DBNull.Value)
        newRow("TecladoVersionApp") = If(fileData.Teclado.VersionApp, DBNull.Value)
        newRow("TecladoVersionConfig") = If(fileData.Teclado.VersionConfig, DBNull.Value)

        newRow("LectoGrabadorNumeroSerie") = If(fileData.LectoGrabador.NumeroSerie, DBNull.Value)
        newRow("LectoGrabadorProveedor") = If(fileData.LectoGrabador.Proveedor, DBNull.Value)
        newRow("LectoGrabadorMarca") = If(fileData.LectoGrabador.Marca, DBNull.Value)
        newRow("LectoGrabadorModelo") = If(fileData.LectoGrabador.Modelo, DBNull.Value)
        newRow("LectoGrabadorVersionBoot") = If(fileData.LectoGrabador.VersionBoot, DBNull.Value)
        newRow("LectoGrabadorVersionApp") = If(fileData.LectoGrabador.VersionApp, DBNull.Value)
        newRow("LectoGrabadorVersionConfig") = If(fileData.LectoGrabador.VersionConfig, DBNull.Value)

        newRow("GpsNumeroSerie") = If(fileData.Gps.NumeroSerie, DBNull.Value)
        newRow("GpsProveedor") = If(fileData.Gps.Proveedor, DBNull.Value)
        newRow("GpsMarca") = If(fileData.Gps.Marca, DBNull.Value)
        newRow("GpsModelo") = If(fileData.Gps.Modelo, DBNull.Value)
        newRow("GpsVersionBoot") = If(fileData.Gps.VersionBoot, DBNull.Value)
        newRow("GpsVersionApp") = If(fileData.Gps.VersionApp, DBNull.Value)
        newRow("GpsVersionConfig") = If(fileData.Gps.VersionConfig, DBNull.Value)

        newRow("GprsNumeroSerie") = If(fileData.Gprs.NumeroSerie, DBNull.Value)
        newRow("GprsProveedor") = If(fileData.Gprs.Proveedor, DBNull.Value)
        newRow("GprsMarca") = If(fileData.Gprs.Marca, DBNull.Value)
        newRow("GprsModelo") = If(fileData.Gprs.Modelo, DBNull.Value)
        newRow("GprsVersionBoot") = If(fileData.Gprs.VersionBoot, DBNull.Value)
        newRow("GprsVersionApp") = If(fileData.Gprs.VersionApp, DBNull.Value)
        newRow("GprsVersionConfig") = If(fileData.Gprs.VersionConfig, DBNull.Value)

        ' Rows.Add with ItemArray adds a new row built from the values, not the row created by
        ' NewRow.
        fileData.TablaVentas.Rows.Add(newRow.ItemArray)

        ' Each section change becomes its own row, linked to the summary row by the file name in
        ' Archivo.
        For Each seccion In fileData.CambiosSeccion
            Dim newRow2 As DataRow = fileData.TablaVentasSecciones.NewRow()
            newRow2("Archivo") = fileData.Archivo
            newRow2("DTSN") = seccion.DTSN
            newRow2("FechaHoraEvento") = seccion.Fecha
            newRow2("Linea") = seccion.Linea
            newRow2("Ramal") = seccion.Ramal
            newRow2("Latitud") = seccion.Latitud
            newRow2("Longitud") = seccion.Longitud
            newRow2("Seccion") = seccion.Seccion
            newRow2("Sentido") = seccion.Sentido
            newRow2("FechaHoraInicioServicio") = If(seccion.InicioServicio, DBNull.Value)
            newRow2("IdTurno") = If(seccion.IdTurno, DBNull.Value)
            newRow2("IdServicio") = If(seccion.IdServicio, DBNull.Value)
            fileData.TablaVentasSecciones.Rows.Add(newRow2.ItemArray)
        Next

    End Sub

#End Region


End Class
