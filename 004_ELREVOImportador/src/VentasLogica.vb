' Wraps the sales stored procedures of the sube schema. Each method builds a stored-procedure
' command on the oDat connection and passes it to oDat. Row-returning procedures go through
' oDat.SP, which yields a named DataTable. The others go through oDat.SP_Ejecutar, which yields a
' Boolean. Every method accepts an optional SqlTransaction and hands it straight to oDat, so a
' caller can run several of these calls in one transaction. _MessageError goes along with every
' call.
Imports WINDAZ4.Configuraciones.AccesoDatos
Imports System.Data.SqlClient

Public Class VentasLogica
    Inherits WINDAZ4.BaseClass

    Public Function Ventas_Select(archivo As String, Optional ByVal transaccion As SqlTransaction = Nothing) As DataTable
        Dim comando As New SqlCommand("sube.Ventas_Select", oDat.Conexion)
        comando.CommandType = CommandType.StoredProcedure
        ' A Char parameter of size 61 is fixed-length, and ADO.NET truncates a longer string to
        ' that size before sending it.
        Dim parametro As New SqlClient.SqlParameter("@Archivo", SqlDbType.Char, 61)
        parametro.Value = ObtenerValor(archivo)
        comando.Parameters.Add(parametro)
        ' The third argument names the returned DataTable, here Ventas.
        Return oDat.SP(comando, transaccion, "Ventas", _MessageError)
    End Function

    Public Function Ventas_Delete(archivo As String, Optional ByVal transaccion As SqlTransaction = Nothing) As Boolean
        Dim comando As New SqlCommand("sube.Ventas_Delete", oDat.Conexion)
        comando.CommandType = CommandType.StoredProcedure
        Dim parametro As New SqlClient.SqlParameter("@Archivo", SqlDbType.Char, 61)
        parametro.Value = ObtenerValor(archivo)
        comando.Parameters.Add(parametro)
        Return oDat.SP_Ejecutar(comando, transaccion, _MessageError)
    End Function

    Public Function Ventas_Validate(Optional ByVal transaccion As SqlTransaction = Nothing) As DataTable
        Dim comando As New SqlCommand("sube.Ventas_Validate", oDat.Conexion)
        comando.CommandType = CommandType.StoredProcedure
        ' Takes no parameters; the result table is named Ventas_Validate.
        Return oDat.SP(comando, transaccion, "Ventas_Validate", _MessageError)
    End Function

    Public Function VentasKm_Validate(Optional ByVal transaccion As SqlTransaction = Nothing) As DataTable
        Dim comando As New SqlCommand("sube.VentasKm_Validate", oDat.Conexion)
        comando.CommandType = CommandType.StoredProcedure
        Return oDat.SP(comando, transaccion, "VentasKm_Validate", _MessageError)
    End Function

    ''' <summary>
    ''' The result is SP_Ejecutar's Boolean, with no rows returned.
    ''' </summary>
    Public Function Ventas_Export(Optional ByVal transaccion As SqlTransaction = Nothing) As Boolean
        Dim comando As New SqlCommand("sube.Ventas_Export", oDat.Conexion)
        comando.CommandType = CommandType.StoredProcedure
        Return oDat.SP_Ejecutar(comando, transaccion, _MessageError)
    End Function

    Public Function Ventas_LimpiarTemporales(Optional ByVal transaccion As SqlTransaction = Nothing) As Boolean
        Dim comando As New SqlCommand("sube.Ventas_LimpiarTemporales", oDat.Conexion)
        comando.CommandType = CommandType.StoredProcedure
        Return oDat.SP_Ejecutar(comando, transaccion, _MessageError)
    End Function
End Class
