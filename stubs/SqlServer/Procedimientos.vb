' Stand-in for Microsoft SQL Server: not the real product. This file holds the stored procedures it
' serves, each as its own routine over the in-memory tables (the list is in Program.vb's header).

Imports System.Globalization

Friend Module Procedimientos
    ''' <summary>
    ''' Runs a procedure: writes its result sets to w and returns the rows it changed, or -1.
    ''' </summary>
    Friend Delegate Function Procedimiento(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer

    Friend ReadOnly Lista As New Dictionary(Of String, Procedimiento)(StringComparer.OrdinalIgnoreCase) From {
        {"dbo.Empresas_Buscar", AddressOf EmpresasBuscar},
        {"dbo.Parametros_Valor", AddressOf ParametrosValor},
        {"dbo.Parametros_Llevar", AddressOf ParametrosLlevar},
        {"dbo.Log_Insert", AddressOf LogInsertar},
        {"sube.Ventas_Select", AddressOf VentasSelect},
        {"sube.Ventas_Delete", AddressOf VentasDelete},
        {"sube.Ventas_Validate", Function(s, p, w) Validar(s, p, w, "sube.Ventas_Validate", "VentasDetalle")},
        {"sube.VentasKm_Validate", Function(s, p, w) Validar(s, p, w, "sube.VentasKm_Validate", "VentasKm")},
        {"sube.Ventas_Export", AddressOf VentasExport},
        {"sube.Ventas_LimpiarTemporales", AddressOf VentasLimpiarTemporales}}

    ''' <summary>
    ''' The five sales tables; each has a ...Temp twin with the same columns that the bulk copy fills.
    ''' </summary>
    Private ReadOnly TablasVentas As String() = {"Ventas", "VentasDetalle", "VentasKm", "VentasTransacciones", "VentasSecciones"}

    ''' <summary>
    ''' schema.name of a procedure name written as name, schema.name or database.schema.name, with
    ''' or without brackets.
    ''' </summary>
    Friend Function Clave(nombre As String) As String
        Dim partes As String() = nombre.Replace("[", "").Replace("]", "").Split("."c)
        Return If(partes.Length > 1 AndAlso partes(partes.Length - 2) <> "", partes(partes.Length - 2), "dbo") & "." & partes.Last()
    End Function

    ''' <summary>
    ''' The values of the named parameters, failing like SQL Server on a missing or unknown one.
    ''' </summary>
    Private Function Parametros(p As Dictionary(Of String, Object), procedimiento As String, ParamArray nombres As String()) As Object()
        For Each k As String In p.Keys
            If Not nombres.Contains(k, StringComparer.OrdinalIgnoreCase) Then Throw New ErrorSql(8144, String.Format("Procedure or function {0} has too many arguments specified.", procedimiento))
        Next
        Return nombres.Select(Function(n)
                                  If Not p.ContainsKey(n) Then Throw New ErrorSql(201, String.Format("Procedure or function '{0}' expects parameter '{1}', which was not supplied.", procedimiento, n))
                                  Return p(n)
                              End Function).ToArray()
    End Function

    ''' <summary>
    ''' The rows of t that meet the condition, as a new table of the same columns.
    ''' </summary>
    Private Function Filtrar(t As DataTable, condicion As Func(Of DataRow, Boolean)) As DataTable
        Dim resultado As DataTable = t.Clone()
        For Each fila As DataRow In t.Rows
            If condicion(fila) Then resultado.ImportRow(fila)
        Next
        Return resultado
    End Function

    ''' <summary>
    ''' Text equality as the server's collation sees it: case-insensitive, trailing spaces ignored
    ''' (a char(61) parameter arrives padded).
    ''' </summary>
    Private Function Iguales(a As Object, b As Object) As Boolean
        Return String.Compare(Convert.ToString(a).TrimEnd(), Convert.ToString(b).TrimEnd(), StringComparison.OrdinalIgnoreCase) = 0
    End Function

    ''' <summary>
    ''' @Empresa int: that company of dbo.EMPRESAS, or all of them when NULL.
    ''' </summary>
    Private Function EmpresasBuscar(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer
        Dim empresa As Object = Parametros(p, "dbo.Empresas_Buscar", "@Empresa")(0)
        w.Tabla(Filtrar(s.Tabla("dbo.EMPRESAS"), Function(f) empresa Is DBNull.Value OrElse CInt(f("E_EMPRESA")) = CInt(empresa)), &HFF)
        Return -1
    End Function

    ''' <summary>
    ''' @Nombre nvarchar: the row of dbo.PARAMETROS with that P_NOMBRE (none if it does not exist).
    ''' </summary>
    Private Function ParametrosValor(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer
        Dim nombre As Object = Parametros(p, "dbo.Parametros_Valor", "@Nombre")(0)
        w.Tabla(Filtrar(s.Tabla("dbo.PARAMETROS"), Function(f) Iguales(f("P_NOMBRE"), nombre)), &HFF)
        Return -1
    End Function

    ''' <summary>
    ''' @Nombre, @Valor nvarchar: sets P_VALOR of that parameter, adding the row when it is missing.
    ''' </summary>
    Private Function ParametrosLlevar(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer
        Dim valores As Object() = Parametros(p, "dbo.Parametros_Llevar", "@Nombre", "@Valor")
        Dim tabla As DataTable = s.Tabla("dbo.PARAMETROS")
        Dim fila As DataRow = tabla.Rows.Cast(Of DataRow)().FirstOrDefault(Function(f) Iguales(f("P_NOMBRE"), valores(0)))
        If fila Is Nothing Then
            fila = tabla.NewRow()
            fila("P_NOMBRE") = valores(0)
            tabla.Rows.Add(fila)
        End If
        fila("P_VALOR") = valores(1)
        Almacen.Sucio = True
        Return 1
    End Function

    ''' <summary>
    ''' One row of dbo.LOG: each parameter goes to the column of its name without the @ (the
    ''' shipped table has Fecha, Nivel, Logger, Mensaje, Excepcion, Archivo, Empresa); columns not
    ''' given stay NULL.
    ''' </summary>
    Private Function LogInsertar(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer
        Dim tabla As DataTable = s.Tabla("dbo.LOG")
        Dim fila As DataRow = tabla.NewRow()
        For Each par As KeyValuePair(Of String, Object) In p
            Dim columna As String = par.Key.TrimStart("@"c)
            If Not tabla.Columns.Contains(columna) Then Throw New ErrorSql(8145, String.Format("{0} is not a parameter for procedure dbo.Log_Insert.", par.Key))
            fila(columna) = par.Value
        Next
        tabla.Rows.Add(fila)
        Almacen.Sucio = True
        Return 1
    End Function

    ''' <summary>
    ''' @Archivo char(61): the sube.Ventas rows (the exported file headers) of that file.
    ''' </summary>
    Private Function VentasSelect(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer
        Dim archivo As Object = Parametros(p, "sube.Ventas_Select", "@Archivo")(0)
        w.Tabla(Filtrar(s.Tabla("sube.Ventas"), Function(f) Iguales(f("Archivo"), archivo)), &HFF)
        Return -1
    End Function

    ''' <summary>
    ''' @Archivo char(61): deletes the file's rows from the five exported sales tables.
    ''' </summary>
    Private Function VentasDelete(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer
        Dim archivo As Object = Parametros(p, "sube.Ventas_Delete", "@Archivo")(0)
        Dim tablas As DataTable() = TablasVentas.Select(Function(n) s.Tabla("sube." & n)).ToArray()
        Dim borradas As Integer = 0
        For Each tabla As DataTable In tablas
            For Each fila As DataRow In tabla.Rows.Cast(Of DataRow)().Where(Function(f) Iguales(f("Archivo"), archivo)).ToList()
                tabla.Rows.Remove(fila)
                borradas += 1
            Next
        Next
        Almacen.Sucio = True
        Return borradas
    End Function

    ''' <summary>
    ''' No parameters. A row of sube.&lt;nombre&gt;Temp is a duplicate when a row already exported to
    ''' sube.&lt;nombre&gt;, or an earlier row of the temp table, has the same values in every column
    ''' but Archivo and Duplicado: the same record read from another file. Duplicates get
    ''' Duplicado = 1; the result is one row with their count in column Duplicados.
    ''' </summary>
    Private Function Validar(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta, procedimiento As String, nombre As String) As Integer
        Parametros(p, procedimiento)
        Dim temporal As DataTable = s.Tabla("sube." & nombre & "Temp")
        Dim vistas As New HashSet(Of String)(s.Tabla("sube." & nombre).Rows.Cast(Of DataRow)().Select(AddressOf Contenido))
        Dim duplicados As Integer = 0
        For Each fila As DataRow In temporal.Rows
            If Not vistas.Add(Contenido(fila)) Then
                fila("Duplicado") = True
                duplicados += 1
            End If
        Next
        Almacen.Sucio = True
        Dim resultado As New DataTable
        resultado.Columns.Add("Duplicados", GetType(Integer))
        resultado.Rows.Add(duplicados)
        w.Tabla(resultado, &HFF)
        Return -1
    End Function

    Private Function Contenido(fila As DataRow) As String
        Return String.Join("|", fila.Table.Columns.Cast(Of DataColumn)().
                           Where(Function(c) c.ColumnName <> "Archivo" AndAlso c.ColumnName <> "Duplicado").
                           Select(Function(c) Convert.ToString(fila(c), CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' No parameters. Moves the rows of each sube.*Temp table into its exported table (columns by
    ''' name) and empties the temp tables.
    ''' </summary>
    Private Function VentasExport(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer
        Parametros(p, "sube.Ventas_Export")
        Dim pares = TablasVentas.Select(Function(n) New With {.Temporal = s.Tabla("sube." & n & "Temp"), .Final = s.Tabla("sube." & n)}).ToArray()
        Dim movidas As Integer = 0
        For Each par In pares
            For Each fila As DataRow In par.Temporal.Rows
                par.Final.ImportRow(fila)
            Next
            movidas += par.Temporal.Rows.Count
            par.Temporal.Clear()
        Next
        Almacen.Sucio = True
        Return movidas
    End Function

    ''' <summary>
    ''' No parameters. Empties the five sube.*Temp tables.
    ''' </summary>
    Private Function VentasLimpiarTemporales(s As Sesion, p As Dictionary(Of String, Object), w As Respuesta) As Integer
        Parametros(p, "sube.Ventas_LimpiarTemporales")
        Dim temporales As DataTable() = TablasVentas.Select(Function(n) s.Tabla("sube." & n & "Temp")).ToArray()
        Dim borradas As Integer = temporales.Sum(Function(t) t.Rows.Count)
        For Each t As DataTable In temporales
            t.Clear()
        Next
        Almacen.Sucio = True
        Return borradas
    End Function
End Module
