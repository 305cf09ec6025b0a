Public Class LectorBinarioTests

    Private Shared Function Leer(ruta As String) As LectorBinario
        Dim lector As New LectorBinario(False, 1000)
        Assert.True(lector.LeerCabecera(ruta), lector.MessageError)
        Assert.True(lector.LeerArchivo(ruta), lector.MessageError)
        Return lector
    End Function

    <Fact>
    Public Sub LeeCabeceraRegistrosYTotales()
        Dim lector = Leer(EscribirEjemplo())
        Dim a = lector.Archivo

        Assert.Equal(NombreEjemplo, a.Archivo)
        Assert.Equal("abc", a.Integrador)
        Assert.Equal(1S, a.IdEmpresa)
        Assert.Equal(42, a.Interno)
        Assert.Equal(12345L, a.Dispositivo)
        Assert.Equal(New Date(2026, 12, 1, 8, 30, 0), a.FechaLiquidacion)
        Assert.Equal("01.02", a.VersionApp)
        Assert.Equal(12345L, a.Validador.NumeroSerie)

        Assert.Equal(10, a.Registros)
        Assert.Equal(2, a.RegistrosMonetarios)
        Assert.Equal(350D, a.ImporteTotal)
        Assert.Equal(12.34D, a.KmTotales)
        Dim dia = Assert.Single(a.RegistrosPorFecha)
        Assert.Equal(10, dia.Registros)
        Assert.Equal(2S, dia.RegistrosMonetarios)

        Assert.Equal({5}, a.CambiosLinea)
        Assert.Equal({51}, a.CambiosRamal)
        Assert.Equal({2S, 3S}, a.CambiosSeccion.Select(Function(c) c.Seccion))

        Assert.Equal(1, a.TablaVentas.Rows.Count)
        Assert.Equal(2S, a.TablaVentas.Rows(0)("RegistrosMonetarios"))
        Assert.Equal({150D, 200D}, a.TablaVentasDetalle.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("Tarifa"))))
        Assert.Equal(51S, a.TablaVentasDetalle.Rows(0)("Ramal"))
        Assert.Equal(4, a.TablaVentasKm.Rows.Count)
        Assert.Equal(2, a.TablaVentasSecciones.Rows.Count)
        Assert.Equal(10, lector.Visualizador.Count)
    End Sub

    <Fact>
    Public Sub CierraServicioYTurnoQueQuedaronAbiertos()
        Dim ruta = Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), NombreEjemplo),
                            R100(Dia.AddHours(8)), R203(Dia.AddHours(8.1), 1, 51, 5, 2, 1),
                            R220(Dia.AddHours(8.2), 2, 5, 0), R220(Dia.AddHours(8.3), 3, 7, 0), R22(Dia.AddHours(8.4), 4, 15000),
                            R220(Dia.AddHours(10), 5, 5, 0), R99(Dia.AddHours(11)))
        Dim km = Leer(ruta).Archivo.TablaVentasKm.Rows.Cast(Of DataRow)

        ' Inicio de turno, inicio de servicio, los dos cierres creados y el nuevo inicio de turno.
        Assert.Equal({5, 7, 8, 6, 5}, km.Select(Function(r) CInt(r("TipoEvento"))))
        Dim cierreServicio = km(2)
        Assert.Equal(Dia.AddHours(10).AddSeconds(-2), cierreServicio("FechaHoraEvento"))
        Assert.Equal(1S, cierreServicio("Boletos"))
        Assert.Equal(150D, cierreServicio("Importe"))
        Assert.Equal(CByte(12), cierreServicio("Error")) ' Inicio_Servicio_Sin_Fin
        Dim cierreTurno = km(3)
        Assert.Equal(Dia.AddHours(10).AddSeconds(-1), cierreTurno("FechaHoraEvento"))
        Assert.Equal(CByte(11), cierreTurno("Error")) ' Inicio_Turno_Sin_Fin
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
            Case "vacio" : registros = {}
            Case "sin100" : registros = {R99(Dia)}
            Case "desconocido" : registros = {R100(Dia), New Byte() {1, 1}}
            Case "sin99" : registros = {R100(Dia), R203(Dia, 1, 51, 5, 2, 1)}
        End Select
        Dim ruta = Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), NombreEjemplo), registros)

        Dim lector As New LectorBinario(False, 1000)
        Assert.True(lector.LeerCabecera(ruta))
        Assert.False(lector.LeerArchivo(ruta))
        Assert.StartsWith(mensaje, lector.MessageError)

        Dim conversor As New UnificadoFileConverter
        If caso <> "sin99" Then
            Assert.Null(conversor.ReadFile(ruta, False, 1000))
            Assert.StartsWith(mensaje, conversor.MessageError)
        End If
    End Sub

    <Fact>
    Public Sub RechazaNombreDeArchivoInvalido()
        Dim ruta = Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), "abc_x_001_00042.bin"), Ejemplo())
        Dim lector As New LectorBinario(False, 1000)
        Assert.False(lector.LeerCabecera(ruta))
        Assert.False(String.IsNullOrEmpty(lector.MessageError))
    End Sub

    <Fact>
    Public Sub SalteaImportesInvalidosCuandoSeLoPide()
        Dim ruta = EscribirEjemplo()
        Dim lector As New LectorBinario(True, 160)
        Assert.True(lector.LeerCabecera(ruta) AndAlso lector.LeerArchivo(ruta))
        Assert.True(lector.Archivo.TieneImportesInvalidos)
        Assert.Equal(1, lector.Archivo.TablaVentasDetalle.Rows.Count)
    End Sub

End Class
