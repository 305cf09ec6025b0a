''' <summary>
''' Arma binarios de prueba registro por registro: cada función devuelve los bytes de un registro
''' con los campos que los lectores usan (big-endian, fechas empaquetadas en días desde 2003 y
''' segundos del día) y el resto en cero.
''' </summary>
Public Module BinFile

    Public Const NombreEjemplo As String = "abc_0001_001_00042_0000012345_00001_20261201_083000_01.02.bin"
    Public ReadOnly Dia As New Date(2026, 12, 1)

    Public Function Nuevo(tipo As Integer, version As Integer, largo As Integer) As Byte()
        Dim r(largo - 1) As Byte
        r(0) = CByte(tipo)
        r(1) = CByte(version)
        Return r
    End Function

    Public Sub Poner(r As Byte(), offset As Integer, valor As Long, largo As Integer)
        For i = 0 To largo - 1
            r(offset + i) = CByte((valor >> (8 * (largo - 1 - i))) And &HFF)
        Next
    End Sub

    Public Sub PonerFecha(r As Byte(), offset As Integer, fecha As Date)
        Dim dias As Long = (fecha.Date - New Date(2003, 1, 1)).Days + 1
        Poner(r, offset, (dias << 17) Or CLng(fecha.TimeOfDay.TotalSeconds), 4)
    End Sub

    ''' <summary>Cabecera, versión 4: fecha, función 1 (validador) y número de serie.</summary>
    Public Function R100(fecha As Date, Optional dispositivo As Integer = 12345) As Byte()
        Dim r = Nuevo(100, 4, 102)
        PonerFecha(r, 4, fecha)
        r(18) = 1
        Poner(r, 20, dispositivo, 4)
        Return r
    End Function

    ''' <summary>Apertura de línea, ramal, sección y sentido (registro 203).</summary>
    Public Function R203(fecha As Date, dtsn As Integer, ramal As Integer, linea As Integer, seccion As Integer, sentido As Integer) As Byte()
        Dim r = Nuevo(203, 1, 44)
        Poner(r, 2, dtsn, 4)
        PonerFecha(r, 6, fecha)
        Poner(r, 36, ramal, 2)
        Poner(r, 38, linea, 2)
        r(40) = CByte(seccion)
        r(41) = CByte(sentido)
        Return r
    End Function

    ''' <summary>Venta de boleto (registro 22, versión 6); el importe va en centavos.</summary>
    Public Function R22(fecha As Date, dtsn As Integer, importeCentavos As Integer) As Byte()
        Dim r = Nuevo(22, 6, 146)
        Poner(r, 2, dtsn, 4)
        PonerFecha(r, 6, fecha)
        Poner(r, 66, importeCentavos, 4)
        Poner(r, 70, importeCentavos, 4)
        Return r
    End Function

    ''' <summary>Cambio de sección (registro 175, versión 3).</summary>
    Public Function R175(fecha As Date, dtsn As Integer, seccion As Integer) As Byte()
        Dim r = Nuevo(175, 3, 28)
        Poner(r, 2, dtsn, 4)
        PonerFecha(r, 6, fecha)
        Poner(r, 16, seccion, 2)
        Return r
    End Function

    ''' <summary>Punto de control GPS (registro 220, versión 4): 5 inicio de turno, 6 fin de turno,
    ''' 7 inicio de servicio, 8 cierre de servicio.</summary>
    Public Function R220(fecha As Date, dtsn As Integer, tipo As Integer, distanciaMetros As Integer) As Byte()
        Dim r = Nuevo(220, 4, 46)
        Poner(r, 2, dtsn, 4)
        PonerFecha(r, 6, fecha)
        r(16) = CByte(tipo)
        r(17) = 255
        Poner(r, 20, 42, 4)
        Poner(r, 28, -58381592, 4)
        Poner(r, 32, -34603722, 4)
        Poner(r, 38, distanciaMetros, 4)
        Return r
    End Function

    ''' <summary>Fin de comunicación (registro 99, versión 1).</summary>
    Public Function R99(fecha As Date) As Byte()
        Dim r = Nuevo(99, 1, 30)
        PonerFecha(r, 2, fecha)
        Return r
    End Function

    ''' <summary>
    ''' Un día de trabajo: cabecera, línea 5 ramal 51 sección 2, turno y servicio, dos boletos de
    ''' 150,00 y 200,00, cambio a la sección 3, cierre de servicio y fin de turno con 12,34 km, y
    ''' el 99 final.
    ''' </summary>
    Public Function Ejemplo() As Byte()()
        Return {R100(Dia.AddHours(8)),
                R203(Dia.AddHours(8.1), 1, 51, 5, 2, 1),
                R220(Dia.AddHours(8.2), 2, 5, 0),
                R220(Dia.AddHours(8.3), 3, 7, 0),
                R22(Dia.AddHours(8.4), 4, 15000),
                R22(Dia.AddHours(8.5), 5, 20000),
                R175(Dia.AddHours(8.6), 6, 3),
                R220(Dia.AddHours(9), 7, 8, 12340),
                R220(Dia.AddHours(9.1), 8, 6, 12340),
                R99(Dia.AddHours(9.2))}
    End Function

    Public Function Escribir(ruta As String, ParamArray registros()() As Byte) As String
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(ruta))
        IO.File.WriteAllBytes(ruta, registros.SelectMany(Function(r) r).ToArray())
        Return ruta
    End Function

    ''' <summary>Escribe el ejemplo con su nombre en una carpeta temporal nueva.</summary>
    Public Function EscribirEjemplo() As String
        Return Escribir(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"), NombreEjemplo), Ejemplo())
    End Function

End Module
