' Stand-in for WINDAZ4's data access (WINDAZ4.Configuraciones.AccesoDatos): not the real library;
' written from what ELREVO.Importador calls. It runs commands on SQL Server through
' System.Data.SqlClient (for the tests, the stand-in in stubs/SqlServer).

Imports System.Data.SqlClient

Namespace Configuraciones

    Public Class AccesoDatos

        ''' <summary>
        ''' The open connection every command runs on; BaseClass opens it or takes another's.
        ''' </summary>
        Public Property Conexion As SqlConnection

        ''' <summary>
        ''' The exception of the last command that failed; Nothing after one that worked.
        ''' </summary>
        Public Property Excepcion As Exception

        ''' <summary>
        ''' Runs the command (a stored procedure) in the transaction, if any, and returns its first
        ''' result set as a table of that name. On failure it returns Nothing and mensaje holds
        ''' the error; on success mensaje is empty.
        ''' </summary>
        Public Function SP(comando As SqlCommand, transaccion As SqlTransaction, nombreTabla As String, ByRef mensaje As String) As DataTable
            mensaje = String.Empty
            Excepcion = Nothing
            Try
                comando.Transaction = transaccion
                Dim tabla As New DataTable(nombreTabla)
                Using adaptador As New SqlDataAdapter(comando)
                    adaptador.Fill(tabla)
                End Using
                Return tabla
            Catch ex As Exception
                Excepcion = ex
                mensaje = ex.Message
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs the command in the transaction, if any, for its effect. False on failure, with
        ''' mensaje holding the error.
        ''' </summary>
        Public Function SP_Ejecutar(comando As SqlCommand, transaccion As SqlTransaction, ByRef mensaje As String) As Boolean
            mensaje = String.Empty
            Excepcion = Nothing
            Try
                comando.Transaction = transaccion
                comando.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                Excepcion = ex
                mensaje = ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs SQL text on Conexion, as SP_Ejecutar does.
        ''' </summary>
        Public Function Ejecutar(sql As String, transaccion As SqlTransaction, ByRef mensaje As String) As Boolean
            Using comando As New SqlCommand(sql, Conexion)
                Return SP_Ejecutar(comando, transaccion, mensaje)
            End Using
        End Function

    End Class

End Namespace
