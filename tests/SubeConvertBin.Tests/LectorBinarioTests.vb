''' <summary>
''' Checks that LectorBinario and UnificadoFileConverter read the binaries built with BinFile:
''' header and name fields, per-record fields at their byte offsets, totals, the derived tables, the
''' closing of open shifts and services, the log being released after failures, and the rejection of
''' malformed files and names. Each test writes its file into a new temporary folder named by a
''' Guid, so tests never share a file. LeerCabecera must succeed before LeerArchivo is called, and
''' the assertions then inspect lector.Archivo and lector.Visualizador.
''' </summary>
Public Class LectorBinarioTests

    ''' <summary>
    ''' Reads the header first and then the whole file, failing the test with the reader's
    ''' MessageError. The 1000 limit is above both ticket amounts in Ejemplo, so nothing is skipped.
    ''' </summary>
    Private Shared Function Leer(ruta As String) As LectorBinario
        Dim lector As New LectorBinario(False, 1000)
        Assert.True(lector.LeerCabecera(ruta), lector.MessageError)
        Assert.True(lector.LeerArchivo(ruta), lector.MessageError)
        Return lector
    End Function

    <Fact>
    Public Sub LeeCabeceraRegistrosYTotales()
        ' Ejemplo holds ten records: the 102-byte header, an opening, four GPS points, two
        ' tickets, a section change and the closing 99.
        Dim lector = Leer(EscribirEjemplo())
        Dim a = lector.Archivo

        Assert.Equal(NombreEjemplo, a.Archivo)
        Assert.Equal("abc", a.Integrador)
        Assert.Equal(1S, a.IdEmpresa)
        Assert.Equal(42, a.Interno)
        ' The name field 0000012345 and R100's default device number 12345 agree, so Dispositivo
        ' and Validador.NumeroSerie both expect 12345.
        Assert.Equal(12345L, a.Dispositivo)
        ' The date and time come from the name's 20261201_083000 part, not from the 08:00 record
        ' dates.
        Assert.Equal(New Date(2026, 12, 1, 8, 30, 0), a.FechaLiquidacion)
        Assert.Equal("01.02", a.VersionApp)
        Assert.Equal(12345L, a.Validador.NumeroSerie)

        Assert.Equal(10, a.Registros)
        Assert.Equal(2, a.RegistrosMonetarios)
        ' The two tickets are 15000 and 20000 cents, which is 150.00 plus 200.00, giving 350.
        Assert.Equal(350D, a.ImporteTotal)
        ' The last two GPS points carry 12340 metres, and the expected total is 12.34 km.
        Assert.Equal(12.34D, a.KmTotales)
        ' Every record is dated on Dia, so exactly one date group is expected, holding all ten
        ' records.
        Dim dia = Assert.Single(a.RegistrosPorFecha)
        Assert.Equal(10, dia.Registros)
        Assert.Equal(2S, dia.RegistrosMonetarios)

        Assert.Equal({5}, a.CambiosLinea)
        Assert.Equal({51}, a.CambiosRamal)
        ' Section 2 comes from the R203 opening and section 3 from the R175 change.
        Assert.Equal({2S, 3S}, a.CambiosSeccion.Select(Function(c) c.Seccion))

        Assert.Equal(1, a.TablaVentas.Rows.Count)
        Assert.Equal(2S, a.TablaVentas.Rows(0)("RegistrosMonetarios"))
        Assert.Equal(350D, a.TablaVentas.Rows(0)("ImporteTotal"))
        Assert.Equal(12.34D, a.TablaVentas.Rows(0)("KmTotales"))
        Assert.Equal({150D, 200D}, a.TablaVentasDetalle.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("Tarifa"))))
        Assert.Equal(51S, a.TablaVentasDetalle.Rows(0)("Ramal"))
        ' One row is expected per R220 point, and Ejemplo has four of them.
        Assert.Equal(4, a.TablaVentasKm.Rows.Count)
        Assert.Equal(2, a.TablaVentasSecciones.Rows.Count)
        Assert.Equal(10, lector.Visualizador.Count)
    End Sub

    ''' <summary>
    ''' Un registro de cada tipo de tarjeta, monedero y dispositivo, con los campos que se comprueban
    ''' en su lugar del registro: identificadores de ocho bytes, importes, legajo y número de serie.
    ''' </summary>
    Friend Shared Function ConTarjetasYDispositivos() As Byte()()
        Dim h = Dia.AddHours(8.2)
        ' 98765432109, 123456789012345 and 5000000000 are all above 2^32, so a field read with
        ' fewer than eight bytes would not match.
        Dim r10 = Nuevo(10, 1, 128) : Poner(r10, 23, 98765432109L, 8) : PonerFecha(r10, 57, h) : Poner(r10, 61, 15000, 4) : Poner(r10, 67, 123456789012345L, 8) : Poner(r10, 79, 5000000000L, 8)
        ' Dated the day before Dia, so a second date group with a single record must appear.
        Dim r13 = Nuevo(13, 1, 54) : Poner(r13, 2, 77, 4) : PonerFecha(r13, 6, Dia.AddDays(-1))
        ' Record 14 has its amount and legajo at different offsets in versions 1 and 2. Legajo
        ' 4321 appears in r14v2 and r161, while r14v1's 1234 must not become the file's Legajo.
        Dim r14v1 = Nuevo(14, 1, 106) : PonerFecha(r14v1, 6, h) : Poner(r14v1, 48, 12000, 4) : Poner(r14v1, 104, 1234, 2)
        Dim r14v2 = Nuevo(14, 2, 147) : PonerFecha(r14v2, 6, h) : Poner(r14v2, 86, 25000, 4) : Poner(r14v2, 142, 4321, 2)
        Dim r71 = Nuevo(71, 6, 114) : PonerFecha(r71, 6, h)
        Dim r75 = Nuevo(75, 1, 94) : PonerFecha(r75, 6, h) : Poner(r75, 12, 9876543210L, 8) : Poner(r75, 24, 5000, 4)
        Dim r89 = Nuevo(89, 3, 22) : PonerFecha(r89, 6, h)
        Dim r161 = Nuevo(161, 1, 52) : PonerFecha(r161, 6, h) : Poner(r161, 38, 999, 4) : Poner(r161, 44, 4321, 4)
        Dim apertura = R203(Dia.AddHours(8.1), 1, 51, 5, 2, 1) : Poner(apertura, 30, 624, 2) : Poner(apertura, 32, 7, 2)
        Dim r213 = Nuevo(213, 2, 26) : PonerFecha(r213, 6, h) : Poner(r213, 10, 8765432109L, 8) : r213(18) = 4 : r213(19) = 3
        Return {R100(Dia.AddHours(8)), apertura, r10, r13, r14v1, r14v2, r71, r75, r89, r161, r213, R99(Dia.AddHours(9))}
    End Function

    <Fact>
    Public Sub LeeCadaCampoDesdeSuLugarEnElRegistro()
        Dim lector = Leer(Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), NombreEjemplo), ConTarjetasYDispositivos()))
        Dim a = lector.Archivo
        Dim v = lector.Visualizador

        Dim r10 = v.OfType(Of RegistroVisualizador10)().Single()
        Assert.Equal({98765432109L, 123456789012345L, 5000000000L}, {r10.INTERNAL_SAM_SERIAL_NUMBER, r10.MOBILE_DEVICE_HW_ID, r10.TRIP_TOKEN_ID})
        Assert.Equal(123456789012345L, a.TablaVentasDetalle.Select("TipoTransaccion = 10")(0)("TarjetaExterno"))
        Assert.Equal(77, v.OfType(Of RegistroVisualizador13)().Single().DTSN)
        Assert.Contains(a.RegistrosPorFecha, Function(f) f.Fecha = Dia.AddDays(-1) AndAlso f.Registros = 1)
        ' Index 6 is r71, counting R100, apertura, r10, r13, r14v1 and r14v2 before it.
        Assert.Equal("6", Assert.IsType(Of RegistroVisualizador71)(v(6)).RECORD_VERSION)
        Dim r75 = v.OfType(Of RegistroVisualizador75)().Single()
        Assert.Equal(5000, r75.Transaction_Amount)
        Assert.Equal(9876543210L, r75.SAM_Internal_Serial_Number_CSN)
        Assert.Equal("3", v.OfType(Of RegistroVisualizador89)().Single().RECORD_VERSION)
        ' The last entry is R99, whose record version is 1.
        Assert.Equal("1", v.Last().RECORD_VERSION)
        Assert.Equal(4321, a.Legajo)
        Dim r203v = v.OfType(Of RegistroVisualizador203)().Single()
        Assert.Equal({624, 7}, {r203v.APPLICATION_ID, r203v.APPLICATION_ISSUER_ID})
        Assert.Equal(8765432109L, a.Gps.NumeroSerie)
        Assert.Equal(3, a.Gps.Proveedor)
    End Sub

    <Fact>
    Public Sub ServicioYaCerradoNoSeCierraOtraVezAlEmpezarOtroTurno()
        ' The service is closed at 9:00, then a new shift starts at 10:00 without a shift end.
        Dim ruta = Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), NombreEjemplo),
                            R100(Dia.AddHours(8)), R203(Dia.AddHours(8.1), 1, 51, 5, 2, 1),
                            R220(Dia.AddHours(8.2), 2, 5, 0), R220(Dia.AddHours(8.3), 3, 7, 0), R220(Dia.AddHours(9), 4, 8, 1000),
                            R220(Dia.AddHours(10), 5, 5, 0), R99(Dia.AddHours(11)))

        ' Inicio de turno y de servicio, cierre de servicio, el fin de turno creado y el nuevo inicio.
        Assert.Equal({5, 7, 8, 6, 5}, Leer(ruta).Archivo.TablaVentasKm.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("TipoEvento"))))
        ' UnificadoFileConverter must produce the same event sequence as LectorBinario.
        Dim datos = New UnificadoFileConverter().ReadFile(ruta, False, 1000)
        Assert.Equal({5, 7, 8, 6, 5}, datos.TableFileGpsData.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("C_TIPO_EVENTO"))))
    End Sub

    <Fact>
    Public Sub ConLogDeRegistrosUnaLecturaFallidaDejaElLogCerrado()
        ' The log is looked up in a Logs folder under the current directory, so it is created here
        ' and the current directory is switched to this folder.
        Dim carpeta = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(carpeta, "Logs"))
        Dim log = IO.Path.Combine(carpeta, "Logs", "Log_registros.txt")
        ' sin100 passes the name check but has no header record. malNombre has the full example
        ' with an invalid name.
        Dim sin100 = Escribir(IO.Path.Combine(carpeta, NombreEjemplo), R99(Dia))
        Dim malNombre = Escribir(IO.Path.Combine(carpeta, "abc_x.bin"), Ejemplo())
        Dim anterior = Environment.CurrentDirectory
        Environment.CurrentDirectory = carpeta
        Try
            Dim lector As New LectorBinario(False, 1000, True)
            Assert.True(lector.LeerCabecera(sin100))
            Assert.False(lector.LeerArchivo(sin100))
            ' An exclusive open fails while a reader still holds the log, so each of these checks
            ' proves the log was closed after the failed read.
            IO.File.Open(log, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Dispose()
            Assert.False(New LectorBinario(False, 1000, True).LeerCabecera(malNombre))
            IO.File.Open(log, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Dispose()
            Assert.ThrowsAny(Of Exception)(Function() New UnificadoFileConverter().ReadFile(malNombre, False, 1000, True))
            IO.File.Open(log, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None).Dispose()
        Finally
            ' The current directory is process-wide, so it is restored even when an assertion
            ' fails.
            Environment.CurrentDirectory = anterior
        End Try
    End Sub

    <Fact>
    Public Sub CierraServicioYTurnoQueQuedaronAbiertos()
        Dim ruta = Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), NombreEjemplo),
                            R100(Dia.AddHours(8)), R203(Dia.AddHours(8.1), 1, 51, 5, 2, 1),
                            R220(Dia.AddHours(8.2), 2, 5, 0), R220(Dia.AddHours(8.3), 3, 7, 0), R22(Dia.AddHours(8.4), 4, 15000),
                            R220(Dia.AddHours(10), 5, 5, 0), R220(Dia.AddHours(10.5), 6, 7, 0), R99(Dia.AddHours(11)))
        ' Nothing closes the 10:00 shift or the 10:30 service, and the 99 follows them.
        Dim km = Leer(ruta).Archivo.TablaVentasKm.Rows.Cast(Of DataRow)

        ' Inicio de turno, inicio de servicio, los dos cierres creados, el nuevo inicio de turno y
        ' un nuevo servicio, sin otro cierre del servicio ya cerrado.
        Assert.Equal({5, 7, 8, 6, 5, 7}, km.Select(Function(r) CInt(r("TipoEvento"))))
        Dim gps = New UnificadoFileConverter().ReadFile(ruta, False, 1000).TableFileGpsData.Rows.Cast(Of DataRow)
        Assert.Equal({5, 7, 8, 6, 5, 7}, gps.Select(Function(r) CInt(r("C_TIPO_EVENTO"))))
        Dim cierreServicio = km(2)
        ' The inserted closes are dated just before the new 10:00 shift start: the service at
        ' 09:59:58 and the shift at 09:59:59.
        Assert.Equal(Dia.AddHours(10).AddSeconds(-2), cierreServicio("FechaHoraEvento"))
        ' Only the 150.00 ticket falls inside the first service.
        Assert.Equal(1S, cierreServicio("Boletos"))
        Assert.Equal(150D, cierreServicio("Importe"))
        Assert.Equal(CByte(12), cierreServicio("Error")) ' Inicio_Servicio_Sin_Fin
        Dim cierreTurno = km(3)
        Assert.Equal(Dia.AddHours(10).AddSeconds(-1), cierreTurno("FechaHoraEvento"))
        Assert.Equal(CByte(11), cierreTurno("Error")) ' Inicio_Turno_Sin_Fin
        ' The shift started at 8.2 h and closes at 10 h, so (10 - 8.2) * 60 gives 108 minutes.
        Assert.Equal(CInt((10 - 8.2) * 60), cierreTurno("MinutosTurno"))
    End Sub

    <Theory>
    <InlineData("vacio", "El binario está vacío")>
    <InlineData("sin100", "El binario no contiene ningún registro 100")>
    <InlineData("desconocido", "El registro 1 en la posición 102 no existe")>
    <InlineData("sin99", "El último registro del binario no es un registro 99")>
    Public Sub RechazaArchivosMalFormados(caso As String, mensaje As String)
        Dim registros As Byte()() = Nothing
        Select Case caso
            ' An empty array writes a zero-byte file.
            Case "vacio" : registros = {}
            Case "sin100" : registros = {R99(Dia)}
            ' R100 is 102 bytes long, so the two bytes of type 1 start at position 102.
            Case "desconocido" : registros = {R100(Dia), New Byte() {1, 1}}
            Case "sin99" : registros = {R100(Dia), R203(Dia, 1, 51, 5, 2, 1)}
        End Select
        Dim ruta = Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), NombreEjemplo), registros)

        Dim lector As New LectorBinario(False, 1000)
        Assert.True(lector.LeerCabecera(ruta))
        Assert.False(lector.LeerArchivo(ruta))
        Assert.StartsWith(mensaje, lector.MessageError)

        Dim conversor As New UnificadoFileConverter
        ' The converter is not checked for the missing-99 case, only the reader is.
        If caso <> "sin99" Then
            Assert.Null(conversor.ReadFile(ruta, False, 1000))
            Assert.StartsWith(mensaje, conversor.MessageError)
        End If
    End Sub

    <Fact>
    Public Sub RechazaNombreDeArchivoInvalido()
        ' The name has fewer fields than NombreEjemplo, so the header read fails before the
        ' records are read.
        Dim ruta = Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "abc_x_001_00042.bin"), Ejemplo())
        Dim lector As New LectorBinario(False, 1000)
        Assert.False(lector.LeerCabecera(ruta))
        Assert.False(String.IsNullOrEmpty(lector.MessageError))
    End Sub

    <Fact>
    Public Sub SalteaImportesInvalidosCuandoSeLoPide()
        Dim ruta = EscribirEjemplo()
        ' Compared with Leer's 1000, the limit 160 lies between the ticket amounts 150.00 and
        ' 200.00. With skipping on, one ticket is flagged and only one detail row remains.
        Dim lector As New LectorBinario(True, 160)
        Assert.True(lector.LeerCabecera(ruta) AndAlso lector.LeerArchivo(ruta))
        Assert.True(lector.Archivo.TieneImportesInvalidos)
        Assert.Equal(1, lector.Archivo.TablaVentasDetalle.Rows.Count)
    End Sub

End Class
