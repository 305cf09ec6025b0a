' Stand-in for Microsoft SQL Server: not the real product. This file holds its data: every table of
' every database in one DataSet, read from and written to a DataSet XML file with its schema.

Imports System.Xml

''' <summary>
''' Tables are named database.schema.table in the DataSet (for example SUBE007.sube.VentasTemp); a
''' database exists when it has at least one table. Callers hold Cerrojo while they use it.
''' </summary>
Friend Module Almacen
    Friend ReadOnly Cerrojo As New Object
    Friend Datos As DataSet
    ''' <summary>
    ''' Set by every change; the next save outside a transaction writes the file.
    ''' </summary>
    Friend Sucio As Boolean
    Private _salida As String
    ''' <summary>
    ''' For each database with an open transaction, its tables as they were at begin.
    ''' </summary>
    Private ReadOnly _copias As New Dictionary(Of String, List(Of DataTable))(StringComparer.OrdinalIgnoreCase)

    Friend Sub Cargar(entrada As String, salida As String)
        Datos = New DataSet()
        Datos.ReadXml(entrada, XmlReadMode.ReadSchema)
        _salida = salida
    End Sub

    Friend Function ExisteBase(base As String) As Boolean
        Return Datos.Tables.Cast(Of DataTable)().Any(Function(t) t.TableName.StartsWith(base & ".", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Finds a table by the name SQL gives it: table, schema.table or database.schema.table, with
    ''' or without brackets; the schema defaults to dbo and the database to the current one.
    ''' </summary>
    Friend Function Tabla(base As String, nombre As String) As DataTable
        Dim partes As String() = nombre.Replace("[", "").Replace("]", "").Split("."c)
        Dim esquema As String = If(partes.Length > 1 AndAlso partes(partes.Length - 2) <> "", partes(partes.Length - 2), "dbo")
        If partes.Length > 2 AndAlso partes(0) <> "" Then base = partes(0)
        Dim completo As String = base & "." & esquema & "." & partes.Last()
        If Datos.Tables.Contains(completo) Then Return Datos.Tables(completo)
        Throw New ErrorSql(208, String.Format("Invalid object name '{0}'.", nombre))
    End Function

    Private Function TablasDe(base As String) As IEnumerable(Of DataTable)
        Return Datos.Tables.Cast(Of DataTable)().Where(Function(t) t.TableName.StartsWith(base & ".", StringComparison.OrdinalIgnoreCase)).ToList()
    End Function

    ''' <summary>
    ''' Keeps a copy of the database's tables. One transaction at a time per database: this
    ''' stand-in has no locks to make a second one wait.
    ''' </summary>
    Friend Sub Comenzar(base As String)
        If _copias.ContainsKey(base) Then Throw New ErrorSql(1205, String.Format("The stand-in allows one transaction at a time on database {0}, and another one is open.", base))
        _copias(base) = TablasDe(base).Select(Function(t) t.Copy()).ToList()
    End Sub

    Friend Sub Confirmar(base As String)
        _copias.Remove(base)
        Guardar()
    End Sub

    ''' <summary>
    ''' Puts back the rows every table of the database had at begin.
    ''' </summary>
    Friend Sub Restaurar(base As String)
        For Each copia As DataTable In _copias(base)
            Dim tabla As DataTable = Datos.Tables(copia.TableName)
            tabla.Clear()
            For Each fila As DataRow In copia.Rows
                tabla.ImportRow(fila)
            Next
        Next
        _copias.Remove(base)
        Sucio = True
    End Sub

    ''' <summary>
    ''' Writes the committed state: a database inside a transaction is written as it was at begin.
    ''' </summary>
    Friend Sub Guardar()
        Dim ds As New DataSet(Datos.DataSetName)
        For Each tabla As DataTable In Datos.Tables
            Dim copia As DataTable = _copias.Values.SelectMany(Function(l) l).FirstOrDefault(Function(t) t.TableName = tabla.TableName)
            ds.Tables.Add(If(copia, tabla).Copy())
        Next
        Using x As XmlWriter = XmlWriter.Create(_salida, New XmlWriterSettings With {.Indent = True})
            x.WriteComment(" Data of the SQL Server stand-in (stubs/SqlServer): a DataSet with its schema, one table per database.schema.table. ")
            ds.WriteXml(x, XmlWriteMode.WriteSchema)
        End Using
        Sucio = False
    End Sub
End Module
