''' <summary>
''' Datos de un binario leído por LectorBinario: la cabecera (tomada del nombre del archivo y del
''' registro 100), los contadores y totales, el estado de turno y servicio que los registros van
''' llevando, y las cinco tablas de TableConfiguration2 que se importan a la base.
''' </summary>
Public Class ArchivoBinario

    'Cabecera
    Public Property Archivo As String = String.Empty
    Public Property Integrador As String = String.Empty
    Public Property IdEmpresa As Short
    Public Property IdConcentrador As Short
    Public Property Interno As Integer
    Public Property Dispositivo As Long
    Public Property Secuencia As Integer
    Public Property FechaLiquidacion As Date
    Public Property VersionApp As String = String.Empty
    Public Property Empresa As Short
    Public Property Linea As Short
    Public Property Legajo As Integer
    Public Property Dominio As String = String.Empty
    Public Property EOD As Integer
    Public Property VersionHotList As Integer
    Public Property VersionLine As Integer
    ''' <summary>
    ''' Se toma al crear el objeto, es decir al leer el archivo.
    ''' </summary>
    Public Property FechaBajada As Date = Now

    'Componentes del equipo
    Public Property MountingKit As New Componente
    Public Property Validador As New Componente
    Public Property Teclado As New Componente
    Public Property LectoGrabador As New Componente
    Public Property Gps As New Componente
    Public Property Gprs As New Componente

    'Contadores y totales
    Public Property UltimoRegistro As Integer
    Public Property Registros As Integer
    Public Property RegistrosMonetarios As Integer
    Public Property RegistrosPowerUp As Integer
    Public Property RegistrosError15 As Integer
    Public Property RegistrosError36 As Integer
    Public Property ImporteTotal As Decimal
    Public Property KmTotales As Decimal

    'Importes
    Public Property MaximoImporteValido As Decimal
    ''' <summary>
    ''' MaximoImporteValido is set only by the constructor. The three flags start False, and nothing
    ''' in this class sets them.
    ''' </summary>
    Public Property SalteaImportesInvalidos As Boolean
    Public Property TieneImportesInvalidos As Boolean
    Public Property TieneDistanciasInvalidas As Boolean

    'Estado de turno, servicio y sección
    Public Property UltimaLatitud As Decimal
    Public Property UltimaLongitud As Decimal
    ''' <summary>
    ''' Nothing here means no turn or service start is pending, and AgregarCierre then writes DBNull
    ''' as the start time. CrearCierreTurno and CrearCierreServicio set these back to Nothing after
    ''' writing their row.
    ''' </summary>
    Public Property UltimoInicioTurno As Date?
    Public Property UltimoInicioServicio As Date?
    Public Property ServicioAbierto As Boolean
    Public Property InicioTurnoFicticio As Boolean
    Public Property InicioServicioFicticio As Boolean
    Public Property IdTurno As Byte?
    Public Property IdServicio As Byte?
    Public Property BoletosTurno As Integer
    Public Property ImporteTurno As Decimal
    Public Property KilometrosTurno As Decimal
    Public Property KilometrosRechazadosTurno As Decimal
    Public Property BoletosServicio As Integer
    Public Property ImporteServicio As Decimal
    Public Property KilometrosServicio As Decimal
    Public Property RamalAbierto As Short?
    Public Property SeccionActual As Short?
    Public Property SentidoActual As Byte?
    Public Property CambioSeccion203 As CambiosSeccion2

    ''' <summary>
    ''' Holds one entry per calendar day, each with a record count. The record readers and
    ''' AgregarCierre look a day up by its date and add it only when it is missing, so no day
    ''' appears twice.
    ''' </summary>
    Public Property RegistrosPorFecha As New List(Of RegistrosFecha2)
    Public Property CambiosSeccion As New List(Of CambiosSeccion2)
    Public Property CambiosLinea As New List(Of Integer)
    Public Property CambiosRamal As New List(Of Integer)
    Public Property CambiosInterno As New List(Of Integer)

    ''' <summary>
    ''' Each instance gets its own empty tables from TableConfiguration2. AgregarCierre fills
    ''' TablaVentasKm by column name, so those names have to exist in the schema that
    ''' CreateTableVentasKm builds.
    ''' </summary>
    Public Property TablaVentas As DataTable = TableConfiguration2.CreateTableVentas()
    Public Property TablaVentasDetalle As DataTable = TableConfiguration2.CreateTableVentasDetalle()
    Public Property TablaVentasKm As DataTable = TableConfiguration2.CreateTableVentasKm()
    Public Property TablaVentasTransacciones As DataTable = TableConfiguration2.CreateTableVentasTransacciones()
    Public Property TablaVentasSecciones As DataTable = TableConfiguration2.CreateTableVentasSecciones()

    Sub New(maximoImporteValido As Decimal)
        Me.MaximoImporteValido = maximoImporteValido
    End Sub

    ''' <summary>
    ''' Agrega el cierre de un servicio que quedó abierto, con la hora dada, y da el servicio por
    ''' cerrado.
    ''' </summary>
    Public Sub CrearCierreServicio(fechaHoraEvento As DateTime)
        AgregarCierre(fechaHoraEvento, Registro220.TipoPuntoControl.Cierre_Servicio, Registro220.CodigoError.Inicio_Servicio_Sin_Fin, BoletosServicio, ImporteServicio)
        ' The start is cleared only after AgregarCierre has run, because that method reads
        ' UltimoInicioServicio for the start time and the minutes. Clearing it first would write
        ' DBNull and 0 instead.
        UltimoInicioServicio = Nothing
        ServicioAbierto = False
    End Sub

    ''' <summary>
    ''' Agrega el fin de un turno que quedó abierto, con la hora dada, y da el turno por cerrado.
    ''' </summary>
    Public Sub CrearCierreTurno(fechaHoraEvento As DateTime)
        ' Only the turn start is cleared here. BoletosTurno, ImporteTurno, IdTurno and
        ' ServicioAbierto keep their values.
        AgregarCierre(fechaHoraEvento, Registro220.TipoPuntoControl.Fin_Turno, Registro220.CodigoError.Inicio_Turno_Sin_Fin, BoletosTurno, ImporteTurno)
        UltimoInicioTurno = Nothing
    End Sub

    ''' <summary>
    ''' Builds one synthetic row in TablaVentasKm for a close that no record supplied. It uses the
    ''' current turn, service, section and position state, then counts the row under the event's day
    ''' like any other record.
    ''' </summary>
    Private Sub AgregarCierre(fechaHoraEvento As DateTime, tipo As Registro220.TipoPuntoControl, errorType As Registro220.CodigoError, boletos As Integer, importe As Decimal)
        Dim fila As DataRow = TablaVentasKm.NewRow()
        fila("Archivo") = Archivo
        ' No source record stands behind this row, so DTSN, speed, distances and signal level are
        ' written as 0.
        fila("DTSN") = 0
        fila("FechaHoraEvento") = fechaHoraEvento
        fila("Linea") = Linea
        fila("TipoEvento") = tipo
        ' Each nullable state value becomes DBNull when it is Nothing. The cast to Object gives
        ' both branches of If a common type.
        fila("Sentido") = If(SentidoActual Is Nothing, DBNull.Value, DirectCast(SentidoActual, Object))
        fila("Interno") = Interno
        fila("Latitud") = UltimaLatitud
        fila("Longitud") = UltimaLongitud
        fila("Velocidad") = 0
        fila("DistanciaMetros") = 0
        fila("DistanciaKmts") = 0
        fila("Estado") = Registro220.Status.No_Definido
        fila("NivelSeñal") = 0
        fila("Ramal") = If(RamalAbierto Is Nothing, DBNull.Value, DirectCast(RamalAbierto, Object))
        fila("Seccion") = If(SeccionActual Is Nothing, DBNull.Value, DirectCast(SeccionActual, Object))
        fila("FechaHoraInicioTurno") = If(UltimoInicioTurno Is Nothing, DBNull.Value, DirectCast(UltimoInicioTurno, Object))
        ' Minutes are computed only for a turn close with a known start, so a start at 10:00 and
        ' an event at 11:30 give 90. Any other case writes DBNull here, while MinutosServicio
        ' below writes 0 instead.
        fila("MinutosTurno") = If(tipo = Registro220.TipoPuntoControl.Fin_Turno AndAlso UltimoInicioTurno IsNot Nothing, fechaHoraEvento.Subtract(UltimoInicioTurno.Value).TotalMinutes, DBNull.Value)
        fila("IdTurno") = If(IdTurno Is Nothing, DBNull.Value, DirectCast(IdTurno, Object))
        fila("FechaHoraInicioServicio") = If(UltimoInicioServicio Is Nothing, DBNull.Value, DirectCast(UltimoInicioServicio, Object))
        fila("MinutosServicio") = If(tipo = Registro220.TipoPuntoControl.Cierre_Servicio AndAlso UltimoInicioServicio IsNot Nothing, fechaHoraEvento.Subtract(UltimoInicioServicio.Value).TotalMinutes, 0)
        fila("IdServicio") = If(IdServicio Is Nothing, DBNull.Value, DirectCast(IdServicio, Object))
        fila("Boletos") = boletos
        ' The running amount is divided by 100 before it is stored, so an ImporteServicio of 12345
        ' is written as 123.45.
        fila("Importe") = importe / 100
        fila("Duplicado") = False
        fila("KmRechazados") = False
        ' The error code names which kind of start had no close, either Inicio_Servicio_Sin_Fin or
        ' Inicio_Turno_Sin_Fin.
        fila("Error") = errorType
        ' The row is added through its value array, so a new row holding the same values goes into
        ' the table and fila itself stays detached.
        TablaVentasKm.Rows.Add(fila.ItemArray)

        Dim registrosFecha As RegistrosFecha2 = RegistrosPorFecha.Where(Function(x) x.Fecha = fechaHoraEvento.Date).FirstOrDefault()
        If IsNothing(registrosFecha) Then
            registrosFecha = New RegistrosFecha2(fechaHoraEvento.Date)
            RegistrosPorFecha.Add(registrosFecha)
        End If
        ' A day seen for the first time gets its entry before the increment, so a close on a day
        ' with no other records still counts once.
        registrosFecha.Registros += 1
    End Sub

End Class

''' <summary>
''' Datos de un componente del equipo (kit de montaje, validador, teclado, lecto-grabador, GPS,
''' GPRS). Lo que el binario no informa queda en Nothing.
''' </summary>
Public Class Componente
    Public Property NumeroSerie As Long?
    Public Property Proveedor As Integer?
    Public Property Marca As Integer?
    Public Property Modelo As Integer?
    Public Property VersionBoot As Integer?
    Public Property VersionApp As Integer?
    Public Property VersionConfig As Integer?
End Class
