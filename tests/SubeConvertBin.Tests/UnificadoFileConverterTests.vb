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

End Class
