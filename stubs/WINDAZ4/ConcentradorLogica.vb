' Stand-in for WINDAZ4's SUBE concentrator import (WINDAZ4.Sube.ConcentradorLogica): not the real
' library; written from what ELREVO.Importador calls. It runs stored procedures dbo.Concentrador_*
' of a SUBE database over the dbo.SUBE_CONCENTRADOR_* tables.

Imports System.Data.SqlClient

Namespace Sube

    Public Class ConcentradorLogica
        Inherits BaseClass

        ''' <summary>
        ''' The imported rows of the file; Nothing when the query fails.
        ''' </summary>
        Public Function Traer(archivo As String, transaccion As SqlTransaction) As DataTable
            Dim comando As SqlCommand = Procedimiento("dbo.Concentrador_Traer")
            comando.Parameters.Add("@Archivo", SqlDbType.NVarChar, 100).Value = ObtenerValor(archivo)
            Return oDat.SP(comando, transaccion, "Concentrador", _MessageError)
        End Function

        Public Function Borrar(archivo As String, transaccion As SqlTransaction) As Boolean
            Dim comando As SqlCommand = Procedimiento("dbo.Concentrador_Borrar")
            comando.Parameters.Add("@Archivo", SqlDbType.NVarChar, 100).Value = ObtenerValor(archivo)
            Return oDat.SP_Ejecutar(comando, transaccion, _MessageError)
        End Function

        ''' <summary>
        ''' One row whose column Registros counts the duplicate tickets in the temp tables.
        ''' </summary>
        Public Function BulkValidate(transaccion As SqlTransaction) As DataTable
            Return oDat.SP(Procedimiento("dbo.Concentrador_BulkValidate"), transaccion, "BulkValidate", _MessageError)
        End Function

        Public Function BulkValidateKM(transaccion As SqlTransaction) As DataTable
            Return oDat.SP(Procedimiento("dbo.Concentrador_BulkValidateKM"), transaccion, "BulkValidateKM", _MessageError)
        End Function

        Public Function BulkDelete(transaccion As SqlTransaction) As Boolean
            Return oDat.SP_Ejecutar(Procedimiento("dbo.Concentrador_BulkDelete"), transaccion, _MessageError)
        End Function

        ''' <summary>
        ''' Nothing for archivo and DateTime.MinValue for fecha mean any file and any date.
        ''' </summary>
        Public Function FixDuplicadosImportados(archivo As String, fecha As DateTime, transaccion As SqlTransaction) As Boolean
            Dim comando As SqlCommand = Procedimiento("dbo.Concentrador_FixDuplicadosImportados")
            comando.Parameters.Add("@Archivo", SqlDbType.NVarChar, 100).Value = ObtenerValor(archivo)
            comando.Parameters.Add("@Fecha", SqlDbType.DateTime).Value = If(fecha = DateTime.MinValue, DBNull.Value, CObj(fecha))
            Return oDat.SP_Ejecutar(comando, transaccion, _MessageError)
        End Function

    End Class

End Namespace
