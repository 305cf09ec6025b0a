' Collects the decoded SUBE binary-file data for one company in memory and loads it into SQL
' Server in a single transaction. There are two parallel paths. AgregarArchivo(FileDataView) feeds
' Importar, which writes the dbo.SUBE_CONCENTRADOR_*_TEMP tables through ConcentradorLogica.
' AgregarArchivo(ArchivoBinario) feeds Importar2, which writes the sube.Ventas*Temp tables through
' VentasLogica. Each import opens a transaction, optionally truncates the temp tables, deletes
' already-loaded files when reimporting, bulk copies the accumulated rows, runs the duplicate
' checks and final step, commits, then moves the files to the imported folder. A False return
' cancels the transaction, sets MessageError and keeps the accumulated files and rows.
Imports System.Data.SqlClient
Imports SubeConvertBin
Imports WINDAZ4.Sube

''' <summary>
''' One instance per company number, which can be linked to several SUBE codes through AgregarCodigo
''' and TieneCodigo.
''' </summary>
Public NotInheritable Class DatosEmpresa
  Private Log As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()
  ''' <summary>
  ''' The constructor replaces this default instance with the caller's object. Its connection is
  ''' then shared with LogicaVentas, so both paths run over the same connection.
  ''' </summary>
  Public Property oNeg As New ConcentradorLogica
  ''' <summary>
  ''' Only usable after the constructor calls InicializarC with oNeg's connection.
  ''' </summary>
  Public Property LogicaVentas As New VentasLogica
  Private _MessageError As String
  ''' <summary>
  ''' Reset to empty at the start of each import and filled on every path that returns False. It is
  ''' not touched when the validation results only report duplicate counts.
  ''' </summary>
  Public ReadOnly Property MessageError As String
    Get
      Return _MessageError
    End Get
  End Property
  Private _CantidadImportados As Integer
  ''' <summary>
  ''' Counts the files moved in the latest import call. It stays 0 when there is nothing to import,
  ''' when the import fails, and in Importar2 when NoExportar is set.
  ''' </summary>
  Public ReadOnly Property CantidadImportados As Integer
    Get
      Return _CantidadImportados
    End Get
  End Property
  Public Property Empresa As Integer
  ''' <summary>
  ''' Plain list, so adding the same code twice keeps both entries; TieneCodigo answers the same
  ''' either way.
  ''' </summary>
  Private Property CodigosSube As New List(Of Integer)
  ''' <summary>
  ''' The six Concentrador* tables hold the rows of every file added since the last successful
  ''' Importar. They must exist before AgregarArchivo merges into them, which the constructor
  ''' ensures.
  ''' </summary>
  Private Property Concentrador As DataTable
  Private Property ConcentradorDetalle As DataTable
  Private Property ConcentradorKm As DataTable
  Private Property ConcentradorResumen As DataTable
  Private Property ConcentradorTransacciones As DataTable
  Private Property ConcentradorSecciones As DataTable
  ''' <summary>
  ''' File names relative to pathPendientes. Importar combines each name with that folder to move
  ''' the file, and matches it against the C_ARCHIVO column when dropping rows.
  ''' </summary>
  Private Property listaArchivos As New List(Of String)
  ''' <summary>
  ''' Same role as listaArchivos for the Ventas path. Names are matched against the Archivo column
  ''' in Importar2.
  ''' </summary>
  Public Property ListaArchivos2 As New List(Of String)
  'Nuevas tablas de Ventas
  Public Property TablaVentas As DataTable
  ''' <summary>
  ''' The Ventas tables are recreated by LimpiarDataTables2, so references taken from these public
  ''' properties go stale after a successful Importar2.
  ''' </summary>
  Public Property TablaVentasDetalle As DataTable
  Public Property TablaVentasKm As DataTable
  Public Property TablaVentasTransacciones As DataTable
  Public Property TablaVentasSecciones As DataTable

  ''' <summary>
  ''' Both table sets are created here so either AgregarArchivo overload can merge right away. The
  ''' first SUBE code is registered, and LogicaVentas is bound to the connection of the passed
  ''' ConcentradorLogica.
  ''' </summary>
  Public Sub New(ByVal emp As Integer, ByVal cod As Integer, ByVal neg As ConcentradorLogica)
    Empresa = emp
    CodigosSube.Add(cod)
    oNeg = neg
    LogicaVentas.InicializarC(oNeg.Conexion)
    Call LimpiarDataTables()
    Call LimpiarDataTables2()
    _CantidadImportados = 0
  End Sub

  ''' <summary>
  ''' Links another SUBE code to this company, so rows for several codes can share one import.
  ''' </summary>
  Public Sub AgregarCodigo(cod As Integer)
    CodigosSube.Add(cod)
  End Sub

  ''' <summary>
  ''' Linear search of the code list, which callers can use to decide which instance a file belongs
  ''' to.
  ''' </summary>
  Public Function TieneCodigo(cod As Integer) As Boolean
    Return CodigosSube.Contains(cod)
  End Function

  ''' <summary>
  ''' Records the file name and appends each decoded table to its accumulated counterpart.
  ''' DataTable.Merge appends rows, or updates existing ones when the tables define a matching
  ''' primary key.
  ''' </summary>
  Public Sub AgregarArchivo(fileData As SubeConvertBin.FileDataView)
    listaArchivos.Add(fileData.Archivo)
    Concentrador.Merge(fileData.TableFileData)
    ConcentradorDetalle.Merge(fileData.TableFileDetailData)
    ConcentradorKm.Merge(fileData.TableFileGpsData)
    ConcentradorResumen.Merge(fileData.TableFileResumenData)
    ConcentradorTransacciones.Merge(fileData.TableFileTransactionData)
    ConcentradorSecciones.Merge(fileData.TableFileSeccionesData)
  End Sub

  ''' <summary>
  ''' Ventas counterpart of the other overload. It fills the tables that only Importar2 reads.
  ''' </summary>
  Public Sub AgregarArchivo(fileData As SubeConvertBin.ArchivoBinario)
    _ListaArchivos2.Add(fileData.Archivo)
    _TablaVentas.Merge(fileData.TablaVentas)
    _TablaVentasDetalle.Merge(fileData.TablaVentasDetalle)
    _TablaVentasKm.Merge(fileData.TablaVentasKm)
    _TablaVentasTransacciones.Merge(fileData.TablaVentasTransacciones)
    _TablaVentasSecciones.Merge(fileData.TablaVentasSecciones)

  End Sub

  ''' <summary>
  ''' Runs the whole concentrator import. The steps are: truncate temp tables, optionally delete
  ''' reimported files, bulk copy six tables, validate duplicates and run BulkDelete unless
  ''' NoExportar is set, commit, optionally run the duplicate fix, and move the files. Every failure
  ''' before the commit cancels the transaction and returns False with MessageError set. The list
  ''' and tables are then left as they were, so a later call retries the same files.
  ''' </summary>
  Public Function Importar(ByVal pathPendientes As String, ByVal pathImportados As String, ByVal reimportaBinarios As Boolean, frm As frmPrincipal) As Boolean
    _MessageError = String.Empty
    _CantidadImportados = 0
    'Verificar que haya algún archivo para importar
    If listaArchivos.Count = 0 Then
      ' Nothing was added, so no transaction is opened and the call counts as a success.
      Return True
    End If
    Log.Info("Inicio importación empresa {0}", _Empresa)
    frm.SetAccion(String.Format("Procesando empresa {0}", _Empresa))
    Dim sqlTrans As SqlTransaction
    ' Every database step up to ConfirmarTransaccion runs in this transaction, so a failure at any
    ' point rolls back the truncates, deletes and inserts together.
    sqlTrans = oNeg.EmpezarTransaccion(IsolationLevel.ReadCommitted)
    ' With NoLimpiarTemp set, rows left in the temp tables by an earlier run are kept and mixed
    ' with the new ones.
    If GlobalVars.NoLimpiarTemp = False Then
      Log.Debug("Limpiando temporales")
      frm.SetAccion(String.Format("Procesando empresa {0} - Limpiando temporales", _Empresa))
      ' LimpiarTemp sets MessageError itself, so only the transaction needs cancelling here.
      If LimpiarTemp(sqlTrans) = False Then
        oNeg.CancelarTransaccion(sqlTrans)
        Return False
      End If
      Log.Debug("Limpiar temporales OK")
    Else
      Log.Debug("No se limpian las temporales antes de importar por configuración de parámetro")
    End If
    Log.Debug("Borrando archivos a reimportar")
    frm.SetAccion(String.Format("Procesando empresa {0} - Borrando archivos a reimportar", _Empresa))
    Try
      ' Files whose delete failed are collected first and removed after the loop, because
      ' listaArchivos cannot change while it is being enumerated.
      Dim listaABorrar As New List(Of String)
      For Each archivo As String In listaArchivos
        ' A delete runs only when reimportaBinarios is set and the file already has rows in the
        ' database. A failed delete is logged, the loop goes on, and the file and its rows are
        ' dropped from the list and tables afterwards.
        If reimportaBinarios AndAlso oNeg.Traer(archivo, sqlTrans).Rows.Count > 0 Then
          Log.Debug("Borrando binario {0} de la base de datos", archivo)
          If oNeg.Borrar(archivo, sqlTrans) = False Then
            Log.Error("Error al intentar borrar el binario {0} de la base de datos - {1}", archivo, oNeg.MessageError)
            listaABorrar.Add(archivo)
          End If
        End If
      Next
      ' Dropping a file here keeps its rows out of the bulk copy and keeps it in the pending
      ' folder, since only names still in listaArchivos are moved later.
      For Each item In listaABorrar
        listaArchivos.Remove(item)
        For Each t As DataTable In {Concentrador, ConcentradorDetalle, ConcentradorKm, ConcentradorResumen, ConcentradorTransacciones, ConcentradorSecciones}
          ' ToList takes a snapshot before removing rows, because removing from Rows during
          ' enumeration would break the enumerator. String.Equals(Object) matches only string
          ' cells with exactly the same text. For example, with item "a.bin" a row with C_ARCHIVO
          ' "a.bin" is removed, while "A.bin" or a DBNull cell is kept.
          For Each fila In t.Rows.Cast(Of DataRow).Where(Function(f) item.Equals(f("C_ARCHIVO"))).ToList()
            t.Rows.Remove(fila)
          Next
        Next
      Next
    Catch ex As Exception
      Log.[Error](ex)
      ' Prefers oNeg's own error text when it has one, since the exception may only be a
      ' consequence of it.
      _MessageError = String.Format("Error al intentar borrar los binarios a reimportar - {0}", If(String.IsNullOrEmpty(oNeg.MessageError), ex.Message, oNeg.MessageError))
      oNeg.CancelarTransaccion(sqlTrans)
      Return False
    End Try
    ' Passing sqlTrans makes the bulk copy part of the import transaction, so committed batches
    ' are still undone by CancelarTransaccion.
    Dim bulk As New SqlBulkCopy(oNeg.Conexion, SqlBulkCopyOptions.[Default], sqlTrans)
    ' Rows go to the server in batches of 5000. For example, 12,000 rows are sent as 5000, 5000
    ' and 2000.
    bulk.BatchSize = 5000
    ' Holds the table being written so that the catch can name the step that failed.
    Dim tabla As String = String.Empty
    Try
      tabla = "SUBE_CONCENTRADOR_TEMP"
      Log.Debug("Insert en SUBE_CONCENTRADOR_TEMP")
      ' The same SqlBulkCopy is reused for all six tables. Its mappings persist between writes, so
      ' each ArmarMapping method clears them and rebuilds them for the next table before its
      ' WriteToServer.
      ArmarMappingConcentrador(bulk.ColumnMappings)
      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en SUBE_CONCENTRADOR_TEMP", Empresa))
      bulk.DestinationTableName = "dbo.SUBE_CONCENTRADOR_TEMP"
      bulk.WriteToServer(Concentrador)
      Log.Trace("Insert en SUBE_CONCENTRADOR_TEMP OK")
      tabla = "SUBE_CONCENTRADOR_RESUMEN_TEMP"
      Log.Debug("Insert en SUBE_CONCENTRADOR_RESUMEN_TEMP")
      ArmarMappingResumen(bulk.ColumnMappings)
      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en SUBE_CONCENTRADOR_RESUMEN_TEMP", Empresa))
      bulk.DestinationTableName = "dbo.SUBE_CONCENTRADOR_RESUMEN_TEMP"
      bulk.WriteToServer(ConcentradorResumen)
      Log.Trace("Insert en SUBE_CONCENTRADOR_RESUMEN_TEMP OK")
      tabla = "SUBE_CONCENTRADOR_TRANSACCIONES_TEMP"
      Log.Debug("Insert en SUBE_CONCENTRADOR_TRANSACCIONES_TEMP")
      ArmarMappingTransacciones(bulk.ColumnMappings)
      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en SUBE_CONCENTRADOR_TRANSACCIONES_TEMP", Empresa))
      bulk.DestinationTableName = "dbo.SUBE_CONCENTRADOR_TRANSACCIONES_TEMP"
      bulk.WriteToServer(ConcentradorTransacciones)
      Log.Trace("Insert en SUBE_CONCENTRADOR_TRANSACCIONES_TEMP OK")
      tabla = "SUBE_CONCENTRADOR_KM_TEMP"
      Log.Debug("Insert en SUBE_CONCENTRADOR_KM_TEMP")
      ArmarMappingKm(bulk.ColumnMappings)
      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en SUBE_CONCENTRADOR_KM_TEMP", Empresa))
      bulk.DestinationTableName = "dbo.SUBE_CONCENTRADOR_KM_TEMP"
      bulk.WriteToServer(ConcentradorKm)
      Log.Trace("Insert en SUBE_CONCENTRADOR_KM_TEMP OK")
      tabla = "SUBE_CONCENTRADOR_SECCIONES_TEMP"
      Log.Debug("Insert en SUBE_CONCENTRADOR_SECCIONES_TEMP")
      ArmarMappingSecciones(bulk.ColumnMappings)
      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en SUBE_CONCENTRADOR_SECCIONES_TEMP", Empresa))
      bulk.DestinationTableName = "dbo.SUBE_CONCENTRADOR_SECCIONES_TEMP"
      bulk.WriteToServer(ConcentradorSecciones)
      Log.Trace("Insert en SUBE_CONCENTRADOR_SECCIONES_TEMP OK")
      tabla = "SUBE_CONCENTRADOR_DETALLE_TEMP"
      Log.Debug("Insert en SUBE_CONCENTRADOR_DETALLE_TEMP")
      ArmarMappingDetalle(bulk.ColumnMappings)
      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en SUBE_CONCENTRADOR_DETALLE_TEMP", Empresa))
      bulk.DestinationTableName = "dbo.SUBE_CONCENTRADOR_DETALLE_TEMP"
      bulk.WriteToServer(ConcentradorDetalle)
      Log.Trace("Insert en SUBE_CONCENTRADOR_DETALLE_TEMP OK")
    Catch ex As Exception
      ' Cancelled before logging. The Finally still closes the bulk copy after the Return False
      ' below.
      oNeg.CancelarTransaccion(sqlTrans)
      ' D3 pads the company number to three digits. For example, 7 becomes "007", which gives
      ' RENROVAN007.
      Log.[Error](ex, "Error al intentar insertar datos en RENROVAN{0}..{1}", Empresa.ToString("D3"), tabla)
      _MessageError = String.Format("Error al intentar insertar datos en empresa RENROVAN{0}..{1} - {2}", Empresa.ToString("D3"), tabla, ex.Message)
      Return False
    Finally
      bulk.Close()
    End Try
    ' With NoExportar set, the validations and BulkDelete are skipped, but the temp inserts are
    ' still committed and the files are still moved.
    If GlobalVars.NoExportar = False Then
      Log.Info("Inicio validar boletos duplicados bulk")
      frm.SetAccion(String.Format("Procesando empresa {0} - Validar boletos duplicados bulk", Empresa))
      Dim tablaValidar As DataTable = oNeg.BulkValidate(sqlTrans)
      ' Failure is detected through a non-empty oNeg.MessageError rather than through the returned
      ' table.
      If String.IsNullOrEmpty(oNeg.MessageError) = False Then
        Log.Error("Error en validar boletos duplicados bulk - {0}", oNeg.MessageError)
        _MessageError = String.Format("Error en validar boletos duplicados bulk - {0}", oNeg.MessageError)
        oNeg.CancelarTransaccion(sqlTrans)
        Return False
      End If
      If tablaValidar.Rows.Count > 0 Then
        ' Only the first row's Registros value is read. A positive count is logged and does not
        ' stop the import.
        Dim duplicados As Integer = Integer.Parse(CStr(tablaValidar.Rows(0)("Registros")))
        If duplicados > 0 Then
          Log.Info("Validar boletos duplicados bulk - Empresa: {0} - Cantidad de Registros: {1}", Empresa, duplicados)
        End If
      End If
      Log.Info("Validar boletos duplicados bulk OK")
      Log.Info("Inicio validar Km duplicados bulk")
      frm.SetAccion(String.Format("Procesando empresa {0} - Validar Km duplicados bulk", Empresa))
      Dim tablaValidarKm As DataTable
      tablaValidarKm = oNeg.BulkValidateKM(sqlTrans)
      If String.IsNullOrEmpty(oNeg.MessageError) = False Then
        Log.Error("Error en validar Km duplicados bulk - {0}", oNeg.MessageError)
        _MessageError = String.Format("Error en validar Km duplicados bulk - {0}", oNeg.MessageError)
        oNeg.CancelarTransaccion(sqlTrans)
        Return False
      End If
      If tablaValidarKm.Rows.Count > 0 Then
        Dim duplicados As Integer = Integer.Parse(CStr(tablaValidarKm.Rows(0)("Registros")))
        If duplicados > 0 Then
          Log.Info("Validar Km duplicados bulk - Empresa: {0} - Cantidad de Registros: {1}", Empresa, duplicados)
        End If
      End If
      Log.Info("Validar Km duplicados bulk OK")
      Log.Info("Inicio bulk delete")
      frm.SetAccion(String.Format("Procesando empresa {0} - Bulk delete", Empresa))
      ' Last step inside the transaction. Its failure rolls back everything done so far in this
      ' call.
      If oNeg.BulkDelete(sqlTrans) = False Then
        Log.Error("Error al intentar el bulk delete - {0}", oNeg.MessageError)
        _MessageError = String.Format("Error al intentar el bulk delete - {0}", oNeg.MessageError)
        ' Excepcion is cast to SqlException to log the server error fields: number, severity
        ' class, state, procedure and line.
        If oNeg.Excepcion IsNot Nothing Then
          Dim ex As SqlException = CType(oNeg.Excepcion, SqlException)
          Log.Error("Exception: Cod: {0} | Class: {1} | Data: {2} | LineN: {3} | Number {4} | SP: {5} | Source: {6} | State: {7} | Trace: {8}",
                    ex.ErrorCode, ex.Class, ex.Data, ex.LineNumber, ex.Number, ex.Procedure, ex.Source, ex.State, ex.StackTrace)
        End If
        oNeg.CancelarTransaccion(sqlTrans)
        Return False
      End If
      Log.Info("Bulk delete OK - Se importaron {0} archivos", listaArchivos.Count)
    End If
    ' After the commit, nothing below can undo the database changes.
    oNeg.ConfirmarTransaccion(sqlTrans)
    If GlobalVars.CorreFixDuplicadosLiquidados Then
      frm.SetAccion(String.Format("Procesando empresa {0} - Corriendo Fix de Binarios Duplicados Liquidados", Empresa))
      ' Runs after the commit and outside the transaction. A failure is only logged and does not
      ' change the True result.
      If oNeg.FixDuplicadosImportados(Nothing, DateTime.MinValue, Nothing) = False Then
        Log.Error("Error al intentar el Fix de Binarios Duplicados Liquidados- {0}", oNeg.MessageError)
      End If
    End If

    frm.SetAccion(String.Format("Procesando empresa {0} - Moviendo archivos importados", Empresa))
    ' Each remaining name is moved from pathPendientes to pathImportados and counted. Files
    ' removed after a failed delete stay pending.
    For Each archivo As String In listaArchivos
      FuncionesAuxiliares.MoverArchivo(IO.Path.Combine(pathPendientes, archivo), pathImportados)
      _CantidadImportados += 1
    Next
    ' Clearing the list and recreating the tables after success keeps the next import from loading
    ' the same files again.
    listaArchivos.Clear()
    LimpiarDataTables()
    Return True
  End Function

  ''' <summary>
  ''' Ventas counterpart of Importar, driven by VentasLogica with the same order of steps and the
  ''' same rollback on each failure. It differs in three ways. No column mappings are set, the batch
  ''' size is 10000, and with NoExportar set the files are neither moved nor counted, though the
  ''' temp inserts are still committed.
  ''' </summary>
  Public Function Importar2(ByVal pathPendientes As String, ByVal pathImportados As String, ByVal reimportaBinarios As Boolean, frm As frmPrincipal) As Boolean
    _MessageError = String.Empty
    _CantidadImportados = 0
    'Verificar que haya algún archivo para importar
    If _ListaArchivos2.Count = 0 Then
      ' Nothing was added, so no transaction is opened and the call counts as a success.
      Return True
    End If
    Log.Info("Inicio importación empresa {0}", _Empresa)
    frm.SetAccion(String.Format("Procesando empresa {0}", _Empresa))
    Dim sqlTrans As SqlTransaction
    ' The transaction comes from VentasLogica, whose connection is the one taken from oNeg in the
    ' constructor.
    sqlTrans = LogicaVentas.EmpezarTransaccion(IsolationLevel.ReadCommitted)
    If GlobalVars.NoLimpiarTemp = False Then
      Log.Debug("Limpiando temporales")
      frm.SetAccion(String.Format("Procesando empresa {0} - Limpiando temporales", _Empresa))
      If LimpiarTemp2(sqlTrans) = False Then
        LogicaVentas.CancelarTransaccion(sqlTrans)
        Return False
      End If
      Log.Debug("Limpiar temporales OK")
    Else
      Log.Debug("No se limpian las temporales antes de importar por configuración de parámetro")
    End If
    Log.Debug("Borrando archivos a reimportar")
    frm.SetAccion(String.Format("Procesando empresa {0} - Borrando archivos a reimportar", _Empresa))
    Try
      Dim listaABorrar As New List(Of String)
      For Each archivo As String In _ListaArchivos2
        ' A file is deleted only when reimportaBinarios is set and Ventas_Select finds rows for
        ' it. A failed delete drops the file from this import instead of stopping it.
        If reimportaBinarios AndAlso LogicaVentas.Ventas_Select(archivo, sqlTrans).Rows.Count > 0 Then
          Log.Debug("Borrando binario {0} de la base de datos", archivo)
          If LogicaVentas.Ventas_Delete(archivo, sqlTrans) = False Then
            Log.Error("Error al intentar borrar el binario {0} de la base de datos - {1}", archivo, LogicaVentas.MessageError)
            listaABorrar.Add(archivo)
          End If
        End If
      Next
      For Each item In listaABorrar
        _ListaArchivos2.Remove(item)
        For Each t As DataTable In {_TablaVentas, _TablaVentasDetalle, _TablaVentasKm, _TablaVentasTransacciones, _TablaVentasSecciones}
          ' Same snapshot-then-remove pattern as in Importar, matched on the Archivo column. A
          ' non-string or DBNull cell never equals the file name.
          For Each fila In t.Rows.Cast(Of DataRow).Where(Function(f) item.Equals(f("Archivo"))).ToList()
            t.Rows.Remove(fila)
          Next
        Next
      Next
    Catch ex As Exception
      Log.[Error](ex)
      _MessageError = String.Format("Error al intentar borrar los binarios a reimportar - {0}", If(String.IsNullOrEmpty(LogicaVentas.MessageError), ex.Message, LogicaVentas.MessageError))
      LogicaVentas.CancelarTransaccion(sqlTrans)
      Return False
    End Try
    ' Enlisted in the import transaction, so rows written here are rolled back by
    ' CancelarTransaccion.
    Dim bulk As New SqlBulkCopy(LogicaVentas.Conexion, SqlBulkCopyOptions.[Default], sqlTrans)
    ' Rows are sent in batches of 10000. For example, 25,000 rows go as 10000, 10000 and 5000.
    bulk.BatchSize = 10000
    Dim tabla As String = String.Empty
    Try
      ' With no mappings, SqlBulkCopy maps source columns to destination columns by position. The
      ' column order from TableConfiguration2 must therefore match each sube.*Temp table. For
      ' example, the first DataTable column fills the first table column.
      tabla = "sube.VentasTemp"
      Log.Debug("Insert en sube.VentasTemp")
      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en sube.VentasTemp", Empresa))
      bulk.DestinationTableName = "sube.VentasTemp"
      bulk.WriteToServer(_TablaVentas)
      Log.Trace("Insert en sube.VentasTemp OK")

      tabla = "sube.VentasDetalleTemp"
      Log.Debug("Insert en sube.VentasDetalleTemp")

      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en sube.VentasDetalleTemp", Empresa))
      bulk.DestinationTableName = "sube.VentasDetalleTemp"
      bulk.WriteToServer(_TablaVentasDetalle)
      Log.Trace("Insert en sube.VentasDetalleTemp OK")

      tabla = "sube.VentasTransaccionesTemp"
      Log.Debug("Insert en sube.VentasTransaccionesTemp")

      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en sube.VentasTransaccionesTemp", Empresa))
      bulk.DestinationTableName = "sube.VentasTransaccionesTemp"
      bulk.WriteToServer(_TablaVentasTransacciones)
      Log.Trace("Insert en sube.VentasTransaccionesTemp OK")

      tabla = "sube.VentasKmTemp"
      Log.Debug("Insert en sube.VentasKmTemp")

      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en sube.VentasKmTemp", Empresa))
      bulk.DestinationTableName = "sube.VentasKmTemp"
      bulk.WriteToServer(_TablaVentasKm)
      Log.Trace("Insert en sube.VentasKmTemp OK")

      tabla = "sube.VentasSeccionesTemp"
      Log.Debug("Insert en sube.VentasSeccionesTemp")

      frm.SetAccion(String.Format("Procesando empresa {0} - Insert en sube.VentasSeccionesTemp", Empresa))
      bulk.DestinationTableName = "sube.VentasSeccionesTemp"
      bulk.WriteToServer(_TablaVentasSecciones)
      Log.Trace("Insert en sube.VentasSeccionesTemp OK")

    Catch ex As Exception
      LogicaVentas.CancelarTransaccion(sqlTrans)
      Log.[Error](ex, "Error al intentar insertar datos en RENROVAN{0}..{1}", Empresa.ToString("D3"), tabla)
      _MessageError = String.Format("Error al intentar insertar datos en empresa RENROVAN{0}.{1} - {2}", Empresa.ToString("D3"), tabla, ex.Message)
      Return False
    Finally
      bulk.Close()
    End Try
    ' Ventas_Validate and VentasKm_Validate report their count in a column named Duplicados. A
    ' positive count is only logged.
    If GlobalVars.NoExportar = False Then
      Log.Info("Inicio validar boletos duplicados bulk")
      frm.SetAccion(String.Format("Procesando empresa {0} - Validar boletos duplicados bulk", Empresa))
      Dim tablaValidar As DataTable = LogicaVentas.Ventas_Validate(sqlTrans)
      ' Failure is detected through a non-empty LogicaVentas.MessageError rather than through the
      ' returned table.
      If String.IsNullOrEmpty(LogicaVentas.MessageError) = False Then
        Log.Error("Error en validar boletos duplicados bulk - {0}", LogicaVentas.MessageError)
        _MessageError = String.Format("Error en validar boletos duplicados bulk - {0}", LogicaVentas.MessageError)
        LogicaVentas.CancelarTransaccion(sqlTrans)
        Return False
      End If
      If tablaValidar.Rows.Count > 0 Then
        Dim duplicados As Integer = Integer.Parse(CStr(tablaValidar.Rows(0)("Duplicados")))
        If duplicados > 0 Then
          Log.Info("Validar boletos duplicados bulk - Empresa: {0} - Cantidad de Registros: {1}", Empresa, duplicados)
        End If
      End If
      Log.Info("Validar boletos duplicados bulk OK")
      Log.Info("Inicio validar Km duplicados bulk")
      frm.SetAccion(String.Format("Procesando empresa {0} - Validar Km duplicados bulk", Empresa))
      Dim tablaValidarKm As DataTable
      tablaValidarKm = LogicaVentas.VentasKm_Validate(sqlTrans)
      If String.IsNullOrEmpty(LogicaVentas.MessageError) = False Then
        Log.Error("Error en validar Km duplicados bulk - {0}", LogicaVentas.MessageError)
        _MessageError = String.Format("Error en validar Km duplicados bulk - {0}", LogicaVentas.MessageError)
        LogicaVentas.CancelarTransaccion(sqlTrans)
        Return False
      End If
      If tablaValidarKm.Rows.Count > 0 Then
        Dim duplicados As Integer = Integer.Parse(CStr(tablaValidarKm.Rows(0)("Duplicados")))
        If duplicados > 0 Then
          Log.Info("Validar Km duplicados bulk - Empresa: {0} - Cantidad de Registros: {1}", Empresa, duplicados)
        End If
      End If
      Log.Info("Validar Km duplicados bulk OK")
      Log.Info("Inicio bulk delete")
      frm.SetAccion(String.Format("Procesando empresa {0} - Bulk delete", Empresa))
      ' Ventas_Export is the step logged as the bulk delete. Its failure cancels the transaction
      ' before anything is committed.
      If LogicaVentas.Ventas_Export(sqlTrans) = False Then
        Log.Error("Error al intentar el bulk delete - {0}", LogicaVentas.MessageError)
        _MessageError = String.Format("Error al intentar el bulk delete - {0}", LogicaVentas.MessageError)
        If LogicaVentas.Excepcion IsNot Nothing Then
          Dim ex As SqlException = CType(LogicaVentas.Excepcion, SqlException)
          Log.Error("Exception: Cod: {0} | Class: {1} | Data: {2} | LineN: {3} | Number {4} | SP: {5} | Source: {6} | State: {7} | Trace: {8}",
                    ex.ErrorCode, ex.Class, ex.Data, ex.LineNumber, ex.Number, ex.Procedure, ex.Source, ex.State, ex.StackTrace)
        End If
        LogicaVentas.CancelarTransaccion(sqlTrans)
        Return False
      End If
      Log.Info("Bulk delete OK - Se importaron {0} archivos", _ListaArchivos2.Count)
    End If
    ' After the commit, the file moves below cannot undo the database changes.
    LogicaVentas.ConfirmarTransaccion(sqlTrans)

    ' With NoExportar set the files stay in pathPendientes, yet the list is still cleared below,
    ' so a new instance or new AgregarArchivo calls are needed to load them again.
    If GlobalVars.NoExportar = False Then
      frm.SetAccion(String.Format("Procesando empresa {0} - Moviendo archivos importados", Empresa))
      For Each archivo As String In _ListaArchivos2
        FuncionesAuxiliares.MoverArchivo(IO.Path.Combine(pathPendientes, archivo), pathImportados)
        _CantidadImportados += 1
      Next
    End If
    ' Resets the Ventas state after success so the next batch starts empty.
    _ListaArchivos2.Clear()
    LimpiarDataTables2()
    Return True
  End Function

  ''' <summary>
  ''' Each table is replaced by a new empty one with the schema from TableConfiguration, not just
  ''' cleared. This gives both the constructor and a successful Importar a fresh set to merge into.
  ''' </summary>
  Private Sub LimpiarDataTables()
    Concentrador = TableConfiguration.CreateTableFileData()
    ConcentradorDetalle = TableConfiguration.CreateTableFileDetailData()
    ConcentradorKm = TableConfiguration.CreateTableFileGpsData()
    ConcentradorResumen = TableConfiguration.CreateTableFileResumenData()
    ConcentradorTransacciones = TableConfiguration.CreateTableFileTransactionData()
    ConcentradorSecciones = TableConfiguration.CreateTableFileSeccionData()
  End Sub

  ''' <summary>
  ''' Replaces the Ventas tables with new empty ones from TableConfiguration2, which fixes their
  ''' column order for the positional bulk copy in Importar2.
  ''' </summary>
  Private Sub LimpiarDataTables2()
    _TablaVentas = TableConfiguration2.CreateTableVentas()
    _TablaVentasDetalle = TableConfiguration2.CreateTableVentasDetalle()
    _TablaVentasKm = TableConfiguration2.CreateTableVentasKm()
    _TablaVentasTransacciones = TableConfiguration2.CreateTableVentasTransacciones()
    _TablaVentasSecciones = TableConfiguration2.CreateTableVentasSecciones()
  End Sub

  ''' <summary>
  ''' Truncates the six concentrator temp tables inside the given transaction and returns False at
  ''' the first failure. Tables truncated before the failure are restored when the caller cancels
  ''' the transaction, since SQL Server rolls back TRUNCATE with its transaction.
  ''' </summary>
  Private Function LimpiarTemp(transaccion As SqlTransaction) As Boolean
    Dim errorMessage As String = String.Empty
    ' Bound to oNeg's connection so the statements run on the same connection as the transaction
    ' passed in.
    Dim dbProceso As New WINDAZ4.Configuraciones.AccesoDatos
    dbProceso.Conexion = oNeg.Conexion
    Log.Trace("Limpiando SUBE_CONCENTRADOR_TEMP")
    ' Reports failure through its return value with the reason in errorMessage, which is copied
    ' into MessageError.
    If dbProceso.Ejecutar("TRUNCATE TABLE dbo.SUBE_CONCENTRADOR_TEMP", transaccion, errorMessage) = False Then
      Log.[Error]("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      _MessageError = String.Format("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      Return False
    End If

    Log.Trace("Limpiando SUBE_CONCENTRADOR_RESUMEN_TEMP")
    If dbProceso.Ejecutar("TRUNCATE TABLE dbo.SUBE_CONCENTRADOR_RESUMEN_TEMP", transaccion, errorMessage) = False Then
      Log.[Error]("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      _MessageError = String.Format("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      Return False
    End If
    Log.Trace("Limpiando SUBE_CONCENTRADOR_TRANSACCIONES_TEMP")
    If dbProceso.Ejecutar("TRUNCATE TABLE dbo.SUBE_CONCENTRADOR_TRANSACCIONES_TEMP", transaccion, errorMessage) = False Then
      Log.[Error]("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      _MessageError = String.Format("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      Return False
    End If

    Log.Trace("Limpiando SUBE_CONCENTRADOR_KM_TEMP")
    If dbProceso.Ejecutar("TRUNCATE TABLE dbo.SUBE_CONCENTRADOR_KM_TEMP", transaccion, errorMessage) = False Then
      Log.[Error]("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      _MessageError = String.Format("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      Return False
    End If
    Log.Trace("Limpiando SUBE_CONCENTRADOR_SECCIONES_TEMP")
    If dbProceso.Ejecutar("TRUNCATE TABLE dbo.SUBE_CONCENTRADOR_SECCIONES_TEMP", transaccion, errorMessage) = False Then
      Log.[Error]("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      _MessageError = String.Format("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      Return False
    End If
    Log.Trace("Limpiando SUBE_CONCENTRADOR_DETALLE_TEMP")
    If dbProceso.Ejecutar("TRUNCATE TABLE dbo.SUBE_CONCENTRADOR_DETALLE_TEMP", transaccion, errorMessage) = False Then
      Log.[Error]("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      _MessageError = String.Format("No se puede limpiar la tabla SUBE_CONCENTRADOR_TEMP - {0}", errorMessage)
      Return False
    End If
    Log.Trace("Limpieza terminada")
    Return True
  End Function

  ''' <summary>
  ''' Delegates the whole Ventas temp cleanup to Ventas_LimpiarTemporales inside the caller's
  ''' transaction, and copies its error text into MessageError on failure.
  ''' </summary>
  Private Function LimpiarTemp2(transaccion As SqlTransaction) As Boolean
    If LogicaVentas.Ventas_LimpiarTemporales(transaccion) = False Then
      Log.Error("No se pueden limpiar las tablas temporales - {0}", LogicaVentas.MessageError)
      _MessageError = String.Format("No se pueden limpiar las tablas temporales - {0}", LogicaVentas.MessageError)
      Return False
    End If
    Log.Trace("Limpieza terminada")
    Return True
  End Function
  'arma los mapeos de cada columna del adapterbulk
  Private Sub ArmarMappingConcentrador(mapping As SqlBulkCopyColumnMappingCollection)
    ' Maps DataTable columns to SUBE_CONCENTRADOR_TEMP columns by name, so a column not listed is
    ' not copied. A listed name missing on either side makes WriteToServer fail.
    With mapping
      .Clear()
      .Add("C_ARCHIVO", "C_ARCHIVO")
      .Add("C_ID", "C_ID")
      .Add("C_INTERNO", "C_INTERNO")
      .Add("C_RAMAL", "C_RAMAL")
      .Add("C_EMPRESA", "C_EMPRESA")
      .Add("C_LINEA", "C_LINEA")
      .Add("C_DISPOSITIVO", "C_DISPOSITIVO")
      .Add("C_FECHA_BAJADA", "C_FECHA_BAJADA")
      .Add("C_FECHA_LIQUIDACION", "C_FECHA_LIQUIDACION")
      .Add("C_USUARIO", "C_USUARIO")
      .Add("C_OPERADOR", "C_OPERADOR")
      .Add("C_LEGAJO", "C_LEGAJO")
      .Add("C_REGISTROS", "C_REGISTROS")
      .Add("C_REGISTROS_MONETARIOS", "C_REGISTROS_MONETARIOS")
      .Add("C_REGISTROS_POWERUP", "C_REGISTROS_POWERUP")
      .Add("C_REGISTROS_ERROR_15", "C_REGISTROS_ERROR_15")
      .Add("C_REGISTROS_ERROR_36", "C_REGISTROS_ERROR_36")
      .Add("C_IMPORTETOTAL", "C_IMPORTETOTAL")
      .Add("C_CANTIDADBOLETOS", "C_CANTIDADBOLETOS")
      .Add("C_ID_BINARIO", "C_ID_BINARIO")
      .Add("C_LIQUIDADO", "C_LIQUIDADO")
      .Add("C_KM_TOTALES", "C_KM_TOTALES")
      .Add("C_KM_PRODUCTIVOS", "C_KM_PRODUCTIVOS")
      .Add("C_DOMINIO", "C_DOMINIO")
      .Add("C_MK_NUMERO_SERIE", "C_MK_NUMERO_SERIE")
      .Add("C_MK_PROVEEDOR", "C_MK_PROVEEDOR")
      .Add("C_MK_MARCA", "C_MK_MARCA")
      .Add("C_MK_MODELO", "C_MK_MODELO")
      .Add("C_MK_VERSION_BOOT", "C_MK_VERSION_BOOT")
      .Add("C_MK_VERSION_APP", "C_MK_VERSION_APP")
      .Add("C_MK_VERSION_CONFIG", "C_MK_VERSION_CONFIG")
      .Add("C_EOD", "C_EOD")
      .Add("C_VERSION_HOTLIST", "C_VERSION_HOTLIST")
      .Add("C_VERSION_LINE", "C_VERSION_LINE")
      .Add("C_VALIDADOR_MARCA", "C_VALIDADOR_MARCA")
      .Add("C_VALIDADOR_MODELO", "C_VALIDADOR_MODELO")
      .Add("C_VALIDADOR_VERSION_BOOT", "C_VALIDADOR_VERSION_BOOT")
      .Add("C_VALIDADOR_VERSION_APP", "C_VALIDADOR_VERSION_APP")
      .Add("C_VALIDADOR_VERSION_CONFIG", "C_VALIDADOR_VERSION_CONFIG")
      .Add("C_VALIDADOR_NUMERO_SERIE", "C_VALIDADOR_NUMERO_SERIE")
      .Add("C_TECLADO_MARCA", "C_TECLADO_MARCA")
      .Add("C_TECLADO_MODELO", "C_TECLADO_MODELO")
      .Add("C_TECLADO_VERSION_BOOT", "C_TECLADO_VERSION_BOOT")
      .Add("C_TECLADO_VERSION_APP", "C_TECLADO_VERSION_APP")
      .Add("C_TECLADO_VERSION_CONFIG", "C_TECLADO_VERSION_CONFIG")
      .Add("C_TECLADO_NUMERO_SERIE", "C_TECLADO_NUMERO_SERIE")
      .Add("C_LECTOGRABADOR_MARCA", "C_LECTOGRABADOR_MARCA")
      .Add("C_LECTOGRABADOR_MODELO", "C_LECTOGRABADOR_MODELO")
      .Add("C_LECTOGRABADOR_VERSION_BOOT", "C_LECTOGRABADOR_VERSION_BOOT")
      .Add("C_LECTOGRABADOR_VERSION_APP", "C_LECTOGRABADOR_VERSION_APP")
      .Add("C_LECTOGRABADOR_VERSION_CONFIG", "C_LECTOGRABADOR_VERSION_CONFIG")
      .Add("C_LECTOGRABADOR_NUMERO_SERIE", "C_LECTOGRABADOR_NUMERO_SERIE")
      .Add("C_GPS_MARCA", "C_GPS_MARCA")
      .Add("C_GPS_MODELO", "C_GPS_MODELO")
      .Add("C_GPS_VERSION_BOOT", "C_GPS_VERSION_BOOT")
      .Add("C_GPS_VERSION_APP", "C_GPS_VERSION_APP")
      .Add("C_GPS_VERSION_CONFIG", "C_GPS_VERSION_CONFIG")
      .Add("C_GPS_NUMERO_SERIE", "C_GPS_NUMERO_SERIE")
      .Add("C_GPRS_MARCA", "C_GPRS_MARCA")
      .Add("C_GPRS_MODELO", "C_GPRS_MODELO")
      .Add("C_GPRS_VERSION_BOOT", "C_GPRS_VERSION_BOOT")
      .Add("C_GPRS_VERSION_APP", "C_GPRS_VERSION_APP")
      .Add("C_GPRS_VERSION_CONFIG", "C_GPRS_VERSION_CONFIG")
      .Add("C_GPRS_NUMERO_SERIE", "C_GPRS_NUMERO_SERIE")
    End With
  End Sub

  ''' <summary>
  ''' Name mappings for SUBE_CONCENTRADOR_RESUMEN_TEMP. Clear is required because the mapping
  ''' collection still holds the previous table's entries.
  ''' </summary>
  Private Sub ArmarMappingResumen(mapping As SqlBulkCopyColumnMappingCollection)
    With mapping
      .Clear()
      .Add("C_ARCHIVO", "C_ARCHIVO")
      .Add("C_DISPOSITIVO", "C_DISPOSITIVO")
      .Add("C_FECHA", "C_FECHA")
      .Add("C_REGISTROS", "C_REGISTROS")
      .Add("C_REGISTROS_MONETARIOS", "C_REGISTROS_MONETARIOS")
      .Add("C_REGISTROS_POWERUP", "C_REGISTROS_POWERUP")
      .Add("C_REGISTROS_ERROR_15", "C_REGISTROS_ERROR_15")
      .Add("C_REGISTROS_ERROR_36", "C_REGISTROS_ERROR_36")
    End With
  End Sub
  ''' <summary>
  ''' Name mappings for SUBE_CONCENTRADOR_TRANSACCIONES_TEMP. Clear drops the resumen mappings set
  ''' just before.
  ''' </summary>
  Private Sub ArmarMappingTransacciones(mapping As SqlBulkCopyColumnMappingCollection)
    With mapping
      .Clear()
      .Add("C_ARCHIVO", "C_ARCHIVO")
      .Add("C_DISPOSITIVO", "C_DISPOSITIVO")
      .Add("C_FECHA_LIQUIDACION", "C_FECHA_LIQUIDACION")
      .Add("C_INTERNO", "C_INTERNO")
      .Add("C_RAMAL", "C_RAMAL")
      .Add("C_EMPRESA", "C_EMPRESA")
      .Add("C_LINEA", "C_LINEA")
      .Add("C_FECHA_EVENTO", "C_FECHA_EVENTO")
      .Add("C_HORA_EVENTO", "C_HORA_EVENTO")
      .Add("C_TIPO_TRANSACCION", "C_TIPO_TRANSACCION")
      .Add("C_ERROR_TRANSACCION", "C_ERROR_TRANSACCION")
      .Add("C_TARJETA_INTERNO", "C_TARJETA_INTERNO")
      .Add("C_TARJETA_EXTERNO", "C_TARJETA_EXTERNO")
      .Add("C_LATITUD", "C_LATITUD")
      .Add("C_LONGITUD", "C_LONGITUD")
      .Add("C_FECHA_ANTERIOR", "C_FECHA_ANTERIOR")
      .Add("C_FECHA_POSTERIOR", "C_FECHA_POSTERIOR")

    End With
  End Sub

  ''' <summary>
  ''' Name mappings for SUBE_CONCENTRADOR_KM_TEMP. The names must match the column names exactly as
  ''' spelled in both the DataTable and the destination table.
  ''' </summary>
  Private Sub ArmarMappingKm(mapping As SqlBulkCopyColumnMappingCollection)
    With mapping
      .Clear()
      .Add("C_ARCHIVO", "C_ARCHIVO")
      .Add("C_INTERNO", "C_INTERNO")
      .Add("C_RAMAL", "C_RAMAL")
      .Add("C_EMPRESA", "C_EMPRESA")
      .Add("C_LINEA", "C_LINEA")
      .Add("C_DISPOSITIVO", "C_DISPOSITIVO")
      .Add("C_FECHA_EVENTO", "C_FECHA_EVENTO")
      .Add("C_HORA_EVENTO", "C_HORA_EVENTO")
      .Add("C_FECHA_BAJADA", "C_FECHA_BAJADA")
      .Add("C_FECHA_LIQUIDACION", "C_FECHA_LIQUIDACION")
      .Add("C_TIPO_EVENTO", "C_TIPO_EVENTO")
      .Add("C_LONGITUD", "C_LONGITUD")
      .Add("C_LATITUD", "C_LATITUD")
      .Add("C_DISTANCIA_MTS", "C_DISTANCIA_MTS")
      .Add("C_DISTANCIA_KTMS", "C_DISTANCIA_KTMS")
      .Add("C_VELOCIDAD", "C_VELOCIDAD")
      .Add("C_ESTADO", "C_ESTADO")
      .Add("C_SECCION", "C_SECCION")
      .Add("C_LEGAJO", "C_LEGAJO")
      .Add("C_BOLETOS", "C_BOLETOS")
      .Add("C_IMPORTE", "C_IMPORTE")
      .Add("C_FECHA_INICIO_TURNO", "C_FECHA_INICIO_TURNO")
      .Add("C_HORA_INICIO_TURNO", "C_HORA_INICIO_TURNO")
      .Add("C_TOTAL_MINUTOS_TURNO", "C_TOTAL_MINUTOS_TURNO")
      .Add("C_VELOCIDAD_CALCULADA", "C_VELOCIDAD_CALCULADA")
      .Add("C_KEY", "C_KEY")
      .Add("C_DISTANCIA_KTMS_ORI", "C_DISTANCIA_KTMS_ORI")
      .Add("C_USU_MOD", "C_USU_MOD")
      .Add("C_FECHA_MOD", "C_FECHA_MOD")
      .Add("C_FECHA_EVENTO_ORIGINAL", "C_FECHA_EVENTO_ORIGINAL")
      .Add("C_HORA_EVENTO_ORIGINAL", "C_HORA_EVENTO_ORIGINAL")
      .Add("C_RECHAZADO_KM", "C_RECHAZADO_KM")
      .Add("C_INICIO_SEVICIO", "C_INICIO_SEVICIO")
      .Add("C_HORA_INICIO_SEVICIO", "C_HORA_INICIO_SEVICIO")
      .Add("C_DUPLICADO", "C_DUPLICADO")
      .Add("C_PORC_GPS", "C_PORC_GPS")
      .Add("C_ERROR", "C_ERROR")
      .Add("C_SENTIDO", "C_SENTIDO")

    End With
  End Sub
  'SUBE_CONCENTRADOR_SECCIONES
  Private Sub ArmarMappingSecciones(mapping As SqlBulkCopyColumnMappingCollection)
    ' Name mappings for SUBE_CONCENTRADOR_SECCIONES_TEMP, cleared first like the others.
    With mapping
      .Clear()
      .Add("C_ARCHIVO", "C_ARCHIVO")
      .Add("C_INTERNO", "C_INTERNO")
      .Add("C_RAMAL", "C_RAMAL")
      .Add("C_EMPRESA", "C_EMPRESA")
      .Add("C_LINEA", "C_LINEA")
      .Add("C_DISPOSITIVO", "C_DISPOSITIVO")
      .Add("C_LEGAJO", "C_LEGAJO")
      .Add("C_FECHA_EVENTO", "C_FECHA_EVENTO")
      .Add("C_HORA_EVENTO", "C_HORA_EVENTO")
      .Add("C_SECCION", "C_SECCION")
      .Add("C_LONGITUD", "C_LONGITUD")
      .Add("C_LATITUD", "C_LATITUD")
      .Add("C_KEY", "C_KEY")
      .Add("C_SENTIDO", "C_SENTIDO")
      .Add("C_FECHA_INICIO_SERVICIO", "C_FECHA_INICIO_SERVICIO")
      .Add("C_HORA_INICIO_SERVICIO", "C_HORA_INICIO_SERVICIO")
    End With
  End Sub

  ''' <summary>
  ''' Name mappings for SUBE_CONCENTRADOR_DETALLE_TEMP, the last table written by Importar. Its C_
  ''' columns copy the file header fields into each detail row next to the D_ event fields.
  ''' </summary>
  Private Sub ArmarMappingDetalle(mapping As SqlBulkCopyColumnMappingCollection)
    With mapping
      .Clear()
      .Add("C_ARCHIVO", "C_ARCHIVO")
      .Add("C_ID", "C_ID")
      .Add("C_INTERNO", "C_INTERNO")
      .Add("C_RAMAL", "C_RAMAL")
      .Add("C_EMPRESA", "C_EMPRESA")
      .Add("C_LINEA", "C_LINEA")
      .Add("D_FECHA_EVENTO", "D_FECHA_EVENTO")
      .Add("D_HORA_EVENTO", "D_HORA_EVENTO")
      .Add("D_NUMERO_EVENTO", "D_NUMERO_EVENTO")
      .Add("D_TIPO_TRANSACCION", "D_TIPO_TRANSACCION")
      .Add("D_IMPORTE_TARIFA", "D_IMPORTE_TARIFA")
      .Add("D_TARJETA_INTERNO", "D_TARJETA_INTERNO")
      .Add("D_TRANSACCION_TARJETA", "D_TRANSACCION_TARJETA")
      .Add("D_MONTO_DESCONTAR", "D_MONTO_DESCONTAR")
      .Add("D_SALDO", "D_SALDO")
      .Add("D_TARJETA_EXTERNO", "D_TARJETA_EXTERNO")
      .Add("D_LINE_CODE", "D_LINE_CODE")
      .Add("D_SECTION", "D_SECTION")
      .Add("D_QTYTRIP", "D_QTYTRIP")
      .Add("D_DUPLICADO", "D_DUPLICADO")
      .Add("D_LIQUIDADO", "D_LIQUIDADO")
      .Add("C_KEY", "C_KEY")
      .Add("D_IMPORTE_ORIGINAL", "D_IMPORTE_ORIGINAL")
      .Add("D_IMPORTE_DESCUENTO", "D_IMPORTE_DESCUENTO")
      .Add("D_APPID", "D_APPID")
      .Add("D_APPID_USER", "D_APPID_USER")
      .Add("C_LEGAJO_REAL", "C_LEGAJO_REAL")
      .Add("D_SECCION", "D_SECCION")
      .Add("D_CHECKIN", "D_CHECKIN")
      .Add("D_CHECKOUT", "D_CHECKOUT")
      .Add("C_FECHA_BAJADA", "C_FECHA_BAJADA")
      .Add("C_FECHA_LIQUIDACION", "C_FECHA_LIQUIDACION")
      .Add("C_DISPOSITIVO", "C_DISPOSITIVO")
      .Add("C_ID_BINARIO", "C_ID_BINARIO")
      .Add("C_LIQUIDADO", "C_LIQUIDADO")
      .Add("C_LEGAJO", "C_LEGAJO")
      .Add("D_FECHA_EVENTO_ORIGINAL", "D_FECHA_EVENTO_ORIGINAL")
      .Add("D_HORA_EVENTO_ORIGINAL", "D_HORA_EVENTO_ORIGINAL")
      .Add("C_SECCION", "C_SECCION")

      .Add("C_SENTIDO", "C_SENTIDO")
      .Add("C_LATITUD", "C_LATITUD")
      .Add("C_LONGITUD", "C_LONGITUD")
      .Add("C_NUMERO_VIAJE", "C_NUMERO_VIAJE")

    End With
  End Sub
End Class
