' Holds everything read from one uploaded file before it is saved to the database: header values,
' per-device hardware data, running totals and counters, and the DataTables that receive the rows.
' Callers fill the properties and tables while parsing, then call CrearCierreTurno or
' CrearCierreServicio when a shift or service is still open, which appends a generated
' control-point row to TableFileGpsData. Both methods read the shared header and shift or service
' state, clear the matching start date, and add one to that day's count in RegistrosPorFecha.
' Option Strict Off is what lets Integer properties start from the string "0" and lets the If
' expressions mix Date values with DBNull.Value.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Linq


''' <summary>
''' Clase que almacena los datos extraidos del archivo, para luego
''' ser guardados en la base de datos.
''' </summary>
Public Class FileDataView
    ''' <summary>
    ''' Copied into C_ARCHIVO of every generated row, so it should be set before either closing
    ''' method is called.
    ''' </summary>
    Public Property Archivo As String = String.Empty
    ''' <summary>
    ''' Kept as a string and written as-is into C_FECHA_LIQUIDACION of the generated rows.
    ''' </summary>
    Public Property FechaLiquidacion As String

    ''' <summary>
    ''' Last known position; the closing rows use it as their coordinates, so if no position was
    ''' ever stored they carry 0 and 0.
    ''' </summary>
    Public Property UltimaLatitud As Decimal = Decimal.Zero
    Public Property UltimaLongitud As Decimal = Decimal.Zero
    ''' <summary>
    ''' The string "0" is converted to the Integer 0 at construction, which compiles only because
    ''' Option Strict is Off; the same holds for Legajo and IdArchivo.
    ''' </summary>
    Public Property Interno As Integer = "0"
    Public Property Dominio As String = ""
    Public Property Ramal As String = "0"
    Public Property Empresa As String = "0"
    Public Property Linea As String = "0"
    Public Property Seccion As String = "0"
    Public Property Legajo As Integer = "0"

    ''' <summary>
    ''' Written into C_SECCION of the generated rows, not Seccion.
    ''' </summary>
    Public Property SeccionGps As String = "0"


    Public Property Dispositivo As String = "0"


    Public Property IdArchivo As Integer = "0"

    Public Property Codigo_Seccion As String
    Public Property Codigo_Sentido As String

    Public Property FechaConfiguracion As Nullable(Of Date)

    ''' <summary>
    ''' Columns named C_* are filled by the closing methods, so the table must already exist with
    ''' that schema; NewRow on an unset table throws before any state is changed.
    ''' </summary>
    Public Property TableFileData As DataTable
    Public Property TableFileDetailData As DataTable
    Public Property TableFileTransactionData As DataTable
    Public Property TableFileGpsData As DataTable
    Public Property TableFileResumenData As DataTable
    Public Property TableFileSeccionesData As DataTable

    Public Property TotalImporte As Decimal
    Public Property TotalMontoDescontar As Decimal
    Public Property TotalSaldo As Decimal


    ''' <summary>
    ''' Initialised per instance so callers can add to the list without a null check.
    ''' </summary>
    Public Property CambiosSeccion As IList(Of CambiosSeccion) = New List(Of CambiosSeccion)

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '''
    ''' La linea esta en el registro del vehiculo:
    ''' La seccion esta en el registro de punto de control:
    '''
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Property LineId As String = String.Empty
    Public Property LineMaster As String = String.Empty
    Public Property LineSection As String = String.Empty
    Public Property LineDirection As String = String.Empty

    Public Property Cambio_Lineas As IList(Of Integer) = New List(Of Integer)
    Public Property Cambio_Internos As IList(Of Integer) = New List(Of Integer)

    ''' <summary>
    ''' Set back to False only by CrearCierreServicio; CrearCierreTurno leaves it as it is.
    ''' </summary>
    Public Property ServicioAbierto As Boolean = False

    ''' <summary>
    ''' When set, CrearCierreTurno uses it for the shift start columns and to compute the shift
    ''' length in minutes; it is cleared once that row is built.
    ''' </summary>
    Public Property fechaInicioTurno As Nullable(Of Date) = Nothing
    Public Property cantidadBoletosTurno As Integer = 0
    ''' <summary>
    ''' Amount kept in hundredths; the closing row divides by 100, so 1250 is stored as 12.5.
    ''' </summary>
    Public Property importeBoletosTurno As Decimal = 0
    Public Property kmTurno As Decimal = 0
    Public Property kmTurnoRechazados As Decimal = 0

    ''' <summary>
    ''' Read by CrearCierreTurno for the service start columns and cleared by CrearCierreServicio.
    ''' </summary>
    Public Property fechaInicioServicio As Nullable(Of Date) = Nothing
    Public Property cantidadBoletosServicio As Integer = 0
    Public Property importeBoletosServicio As Decimal = 0
    Public Property kmServicio As Decimal = 0

    Public Property cambioSeccion203 As CambiosSeccion = Nothing
    Public Property valueLongitudUltima203 As Decimal = 0
    Public Property valueLatitudUltima203 As Decimal = 0

    Public Property cantidadTotalRegistros As Integer = 0
    Public Property cantidadRegistrosMonetarios As Integer = 0
    Public Property cantidadRegistrosMonetariosRechazados As Integer = 0
    Public Property cantidadRegistrosPowerUp As Integer = 0
    Public Property cantidadRegistrosError15 As Integer = 0
    Public Property cantidadRegistrosError36 As Integer = 0
    Public Property kmTotales As Integer = 0
    Public Property tieneImportesInvalidos As Boolean = False
    Public Property tieneDistanciasInvalidas As Boolean = False

    ''' <summary>
    ''' One entry per calendar date, found or created by the closing methods and incremented once
    ''' per generated row.
    ''' </summary>
    Public Property RegistrosPorFecha As List(Of RegistrosFecha) = New List(Of RegistrosFecha)

    ''' <summary>
    ''' Evaluated when the instance is constructed, so it records when this object was created
    ''' rather than when the file was written.
    ''' </summary>
    Public Property FechaLectura As Date = Now

    Public Property ultimoRegistro As Nullable(Of Integer)

    ''' <summary>
    ''' Supplied through the only constructor, so every instance carries the value that marks an
    ''' invalid amount.
    ''' </summary>
    Public Property ValorImporteInvalido As Decimal

    Public Property salteaImportesInvalidos As Boolean = False

    Public Property inicioTurnoFicticio As Boolean = False

    Public Property inicioServicioFicticio As Boolean = False

    Public Property mountingKitNumeroSerie As Nullable(Of Long) = Nothing
    Public Property mountingKitProveedor As Nullable(Of Integer) = Nothing
    Public Property mountingKitMarca As Nullable(Of Integer) = Nothing
    Public Property mountingKitModelo As Nullable(Of Integer) = Nothing
    Public Property mountingKitBootVersion As Nullable(Of Integer) = Nothing
    Public Property mountingKitAppVersion As Nullable(Of Integer) = Nothing
    Public Property numeroEOD As Nullable(Of Integer) = Nothing
    Public Property versionHotList As Nullable(Of Integer) = Nothing
    Public Property versionLine As Nullable(Of Integer) = Nothing
    Public Property mountingKitConfigurationVersion As Nullable(Of Integer) = Nothing

    Public Property validadorNumeroSerie As Nullable(Of Long) = Nothing
    Public Property validadorProveedor As Nullable(Of Integer) = Nothing
    Public Property validadorMarca As Nullable(Of Integer) = Nothing
    Public Property validadorModelo As Nullable(Of Integer) = Nothing
    Public Property validadorBootVersion As Nullable(Of Integer) = Nothing
    Public Property validadorAppVersion As Nullable(Of Integer) = Nothing
    Public Property validadorConfigurationVersion As Nullable(Of Integer) = Nothing

    Public Property tecladoNumeroSerie As Nullable(Of Long) = Nothing
    Public Property tecladoProveedor As Nullable(Of Integer) = Nothing
    Public Property tecladoMarca As Nullable(Of Integer) = Nothing
    Public Property tecladoModelo As Nullable(Of Integer) = Nothing
    Public Property tecladoBootVersion As Nullable(Of Integer) = Nothing
    Public Property tecladoAppVersion As Nullable(Of Integer) = Nothing
    Public Property tecladoConfigurationVersion As Nullable(Of Integer) = Nothing

    Public Property lectoGrabadorNumeroSerie As Nullable(Of Long) = Nothing
    Public Property lectoGrabadorProveedor As Nullable(Of Integer) = Nothing
    Public Property lectoGrabadorMarca As Nullable(Of Integer) = Nothing
    Public Property lectoGrabadorModelo As Nullable(Of Integer) = Nothing
    Public Property lectoGrabadorBootVersion As Nullable(Of Integer) = Nothing
    Public Property lectoGrabadorAppVersion As Nullable(Of Integer) = Nothing
    Public Property lectoGrabadorConfigurationVersion As Nullable(Of Integer) = Nothing

    Public Property gpsNumeroSerie As Nullable(Of Long) = Nothing
    Public Property gpsProveedor As Nullable(Of Integer) = Nothing
    Public Property gpsMarca As Nullable(Of Integer) = Nothing
    Public Property gpsModelo As Nullable(Of Integer) = Nothing
    Public Property gpsBootVersion As Nullable(Of Integer) = Nothing
    Public Property gpsAppVersion As Nullable(Of Integer) = Nothing
    Public Property gpsConfigurationVersion As Nullable(Of Integer) = Nothing

    Public Property gprsNumeroSerie As Nullable(Of Long) = Nothing
    Public Property gprsProveedor As Nullable(Of Integer) = Nothing
    Public Property gprsMarca As Nullable(Of Integer) = Nothing
    Public Property gprsModelo As Nullable(Of Integer) = Nothing
    Public Property gprsBootVersion As Nullable(Of Integer) = Nothing
    Public Property gprsAppVersion As Nullable(Of Integer) = Nothing
    Public Property gprsConfigurationVersion As Nullable(Of Integer) = Nothing

    ''' <summary>
    ''' Appends a row of type Cierre_Servicio dated at transactionDateTime, carrying the service
    ''' ticket count and amount, with distance, speed and GPS percentage set to zero. C_ERROR marks
    ''' it as a service start that had no end.
    ''' </summary>
    Public Sub CrearCierreServicio(transactionDateTime As DateTime)
        'agregamos registro de servicio
        Dim row220 As DataRow = Me.TableFileGpsData.NewRow()
        row220("C_ARCHIVO") = Me.Archivo
        row220("C_INTERNO") = Me.Interno
        row220("C_RAMAL") = Me.Ramal
        row220("C_EMPRESA") = Me.Empresa
        row220("C_LINEA") = Me.Linea
        row220("C_DISPOSITIVO") = Me.Dispositivo
        ' The date and HHmmss time are split into two columns; for 14:05:09 the hour column gets
        ' "140509".
        row220("C_FECHA_EVENTO") = transactionDateTime.Date
        row220("C_HORA_EVENTO") = transactionDateTime.ToString("HHmmss")
        ' Records when the row was generated, not when the event happened.
        row220("C_FECHA_BAJADA") = Now
        row220("C_FECHA_LIQUIDACION") = Me.FechaLiquidacion
        row220("C_TIPO_EVENTO") = Registro220.TipoPuntoControl.Cierre_Servicio
        row220("C_LONGITUD") = Me.UltimaLongitud
        row220("C_LATITUD") = Me.UltimaLatitud
        row220("C_DISTANCIA_MTS") = 0
        row220("C_DISTANCIA_KTMS") = 0
        row220("C_VELOCIDAD") = 0
        row220("C_ESTADO") = Registro220.Status.No_Definido
        row220("C_SECCION") = Me.SeccionGps
        row220("C_LEGAJO") = Me.Legajo
        row220("C_BOLETOS") = Me.cantidadBoletosServicio
        row220("C_IMPORTE") = Me.importeBoletosServicio / 100
        ' Round-tripping through the short date string keeps only the date part of the shift
        ' start; both shift columns fall back to DBNull when no shift is open.
        row220("C_FECHA_INICIO_TURNO") = If(Not IsNothing(Me.fechaInicioTurno), Date.Parse(Me.fechaInicioTurno.Value.ToShortDateString()), DBNull.Value)
        row220("C_HORA_INICIO_TURNO") = If(Not IsNothing(Me.fechaInicioTurno), Me.fechaInicioTurno.Value.ToString("HHmmss"), DBNull.Value)
        row220("C_TOTAL_MINUTOS_TURNO") = 0
        row220("C_VELOCIDAD_CALCULADA") = 0
        row220("C_KEY") = 0
        row220("C_DISTANCIA_KTMS_ORI") = 0
        row220("C_USU_MOD") = System.DBNull.Value
        row220("C_FECHA_MOD") = System.DBNull.Value
        row220("C_FECHA_EVENTO_ORIGINAL") = transactionDateTime.Date
        row220("C_HORA_EVENTO_ORIGINAL") = transactionDateTime.ToString("HHmmss")
        row220("C_RECHAZADO_KM") = 0
        ' The service start columns here take the closing timestamp itself, not
        ' fechaInicioServicio.
        row220("C_INICIO_SEVICIO") = transactionDateTime.ToShortDateString()
        row220("C_HORA_INICIO_SEVICIO") = transactionDateTime.ToString("HHmmss")
        row220("C_DUPLICADO") = "N"
        row220("C_PORC_GPS") = 0
        row220("C_ERROR") = Registro220.CodigoError.Inicio_Servicio_Sin_Fin
        ' The service state is cleared before the row is added, so a failure in Rows.Add still
        ' leaves the service marked closed.
        Me.fechaInicioServicio = Nothing
        Me.ServicioAbierto = False
        TableFileGpsData.Rows.Add(row220)

        ' Find-or-create by calendar date; a close at 23:59 and one at 00:01 land on different
        ' entries.
        Dim fechaRegistro As RegistrosFecha = Me.RegistrosPorFecha.Where(Function(x) x.Fecha = transactionDateTime.Date).FirstOrDefault()
        If IsNothing(fechaRegistro) Then
            fechaRegistro = New RegistrosFecha(transactionDateTime.Date())
            Me.RegistrosPorFecha.Add(fechaRegistro)
        End If

        fechaRegistro.Registros += 1

    End Sub

    ''' <summary>
    ''' Appends a row of type Fin_Turno carrying the shift ticket count and amount, with C_ERROR
    ''' marking a shift start that had no end; unlike the service close it fills the shift duration
    ''' and takes the service start from fechaInicioServicio.
    ''' </summary>
    Public Sub CrearCierreTurno(transactionDateTime As DateTime)
        'agregamos registro de fin de turno
        Dim row220 As DataRow = Me.TableFileGpsData.NewRow()
        row220("C_ARCHIVO") = Me.Archivo
        row220("C_INTERNO") = Me.Interno
        row220("C_RAMAL") = Me.Ramal
        row220("C_EMPRESA") = Me.Empresa
        row220("C_LINEA") = Me.Linea
        row220("C_DISPOSITIVO") = Me.Dispositivo
        row220("C_FECHA_EVENTO") = transactionDateTime.Date
        row220("C_HORA_EVENTO") = transactionDateTime.ToString("HHmmss")
        row220("C_FECHA_BAJADA") = Now
        row220("C_FECHA_LIQUIDACION") = Me.FechaLiquidacion
        row220("C_TIPO_EVENTO") = Registro220.TipoPuntoControl.Fin_Turno
        row220("C_LONGITUD") = Me.UltimaLongitud
        row220("C_LATITUD") = Me.UltimaLatitud
        row220("C_DISTANCIA_MTS") = 0
        row220("C_DISTANCIA_KTMS") = 0
        row220("C_VELOCIDAD") = 0
        row220("C_ESTADO") = Registro220.Status.No_Definido
        row220("C_SECCION") = Me.SeccionGps
        row220("C_LEGAJO") = Me.Legajo
        row220("C_BOLETOS") = Me.cantidadBoletosTurno
        row220("C_IMPORTE") = Me.importeBoletosTurno / 100
        row220("C_FECHA_INICIO_TURNO") = If(Not IsNothing(Me.fechaInicioTurno), Date.Parse(Me.fechaInicioTurno.Value.ToShortDateString()), DBNull.Value)
        row220("C_HORA_INICIO_TURNO") = If(Not IsNothing(Me.fechaInicioTurno), Me.fechaInicioTurno.Value.ToString("HHmmss"), DBNull.Value)
        ' TotalMinutes gives a fractional value: a shift starting at 06:00 and closed at 14:30:30
        ' yields 510.5. A close earlier than the start would give a negative number.
        row220("C_TOTAL_MINUTOS_TURNO") = If(Not IsNothing(Me.fechaInicioTurno), transactionDateTime.Subtract(Me.fechaInicioTurno.Value).TotalMinutes, DBNull.Value)
        row220("C_VELOCIDAD_CALCULADA") = 0
        row220("C_KEY") = 0
        row220("C_DISTANCIA_KTMS_ORI") = 0
        row220("C_USU_MOD") = System.DBNull.Value
        row220("C_FECHA_MOD") = System.DBNull.Value
        row220("C_FECHA_EVENTO_ORIGINAL") = transactionDateTime.Date
        row220("C_HORA_EVENTO_ORIGINAL") = transactionDateTime.ToString("HHmmss")
        row220("C_RECHAZADO_KM") = 0
        ' DBNull when no service is open, otherwise the date part and HHmmss time of the service
        ' start.
        row220("C_INICIO_SEVICIO") = If(Not IsNothing(Me.fechaInicioServicio), Date.Parse(Me.fechaInicioServicio.Value.ToShortDateString()), DBNull.Value)
        row220("C_HORA_INICIO_SEVICIO") = If(Not IsNothing(Me.fechaInicioServicio), Me.fechaInicioServicio.Value.ToString("HHmmss"), DBNull.Value)
        row220("C_DUPLICADO") = "N"
        row220("C_PORC_GPS") = 0
        row220("C_ERROR") = Registro220.CodigoError.Inicio_Turno_Sin_Fin
        ' This must stay after the three columns that read fechaInicioTurno, or they would all
        ' become DBNull. The open service is left untouched, so a service can outlive the shift
        ' close.
        Me.fechaInicioTurno = Nothing
        TableFileGpsData.Rows.Add(row220)

        ' Same per-day tally as in CrearCierreServicio, so each generated row counts toward its
        ' event date.
        Dim fechaRegistro As RegistrosFecha = Me.RegistrosPorFecha.Where(Function(x) x.Fecha = transactionDateTime.Date).FirstOrDefault()
        If IsNothing(fechaRegistro) Then
            fechaRegistro = New RegistrosFecha(transactionDateTime.Date())
            Me.RegistrosPorFecha.Add(fechaRegistro)
        End If

        fechaRegistro.Registros += 1


    End Sub

    ''' <summary>
    ''' The only constructor, so an invalid-amount value must be supplied; all other properties take
    ''' their declared defaults.
    ''' </summary>
    Sub New(impoInvalido As Decimal)
        ValorImporteInvalido = impoInvalido
    End Sub

End Class
