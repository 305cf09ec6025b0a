''' <summary>
''' Checks that UnificadoFileConverter.ReadFile turns a written binary into record data. Each test
''' reads a file with the same arguments, False and 1000, and asserts the result is not Nothing,
''' showing MessageError if it is. It then compares fixed expected values against three things: the
''' returned data (Interno, the detail table, counters, per-date totals), the converter's
''' Visualizador list of typed records, and single fields read out of those records. The second test
''' writes the LectorBinarioTests.ConTarjetasYDispositivos content under NombreEjemplo in a fresh
''' GUID-named temp folder.
''' </summary>
Public Class UnificadoFileConverterTests

    <Fact>
    Public Sub LeeElArchivoEnLasTablasDeFileDataView()
        Dim conversor As New UnificadoFileConverter
        Dim datos = conversor.ReadFile(EscribirEjemplo(), False, 1000)

        Assert.True(datos IsNot Nothing, conversor.MessageError)
        Assert.Equal(42, datos.Interno)
        Assert.Equal(2, datos.TableFileDetailData.Rows.Count)
        Assert.Equal(2, datos.cantidadRegistrosMonetarios)
        Assert.Equal(10, conversor.Visualizador.Count)
        Assert.Equal(10, datos.RegistrosPorFecha.Single().Registros)
    End Sub

    <Fact>
    Public Sub LeeCadaCampoDesdeSuLugarEnElRegistro()
        Dim conversor As New UnificadoFileConverter
        Dim datos = conversor.ReadFile(Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), NombreEjemplo), LectorBinarioTests.ConTarjetasYDispositivos()), False, 1000)

        Assert.True(datos IsNot Nothing, conversor.MessageError)
        Dim r14 = conversor.Visualizador.OfType(Of RegistroVisualizador14)().ToArray()
        Assert.Equal({12000D, 25000D}, r14.Select(Function(r) r.FARE_VALUE))
        Assert.Equal(1234, r14(0).LAST_4_PAN)
        Dim r203v = conversor.Visualizador.OfType(Of RegistroVisualizador203)().Single()
        Assert.Equal({624, 7}, {r203v.APPLICATION_ID, r203v.APPLICATION_ISSUER_ID})
        Assert.Equal("123456789012345", datos.TableFileDetailData.Select("D_TIPO_TRANSACCION = 10")(0)("D_TARJETA_INTERNO"))
        Assert.Equal(8765432109L, datos.gpsNumeroSerie)
    End Sub

End Class
