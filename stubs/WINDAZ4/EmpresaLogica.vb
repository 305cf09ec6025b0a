' Stand-in for WINDAZ4's companies (WINDAZ4.EmpresaLogica): not the real library; written from what
' ELREVO.Importador calls. It runs stored procedure dbo.Empresas_Buscar of RENROVAN000.

Imports System.Data.SqlClient

Public Class EmpresaLogica
    Inherits BaseClass

    ''' <summary>
    ''' The companies (E_EMPRESA, E_LINEA_SUBE, E_LINEA_SUBE_DB, E_SERVIDOR_BD, E_USUARIO_BD,
    ''' E_PASSWORD_BD): the one numbered empresa, or all when empresa is empty. Nothing when the
    ''' query fails, with MessageError saying why.
    ''' </summary>
    Public Function Buscar(empresa As String, transaccion As SqlTransaction) As DataTable
        Dim comando As SqlCommand = Procedimiento("dbo.Empresas_Buscar")
        comando.Parameters.Add("@Empresa", SqlDbType.Int).Value = ObtenerValor(empresa)
        Return oDat.SP(comando, transaccion, "Empresas", _MessageError)
    End Function

End Class
