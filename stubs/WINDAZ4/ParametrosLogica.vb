' Stand-in for WINDAZ4's parameters (WINDAZ4.ParametrosLogica): not the real library; written from
' what ELREVO.Importador calls. It runs stored procedures dbo.Parametros_Valor and
' dbo.Parametros_Llevar of RENROVAN000.

Imports System.Data.SqlClient
Imports System.Globalization

Public Class ParametrosLogica
    Inherits BaseClass

    ''' <summary>
    ''' The parameter's value as tipo says: "N" a Decimal (written with a dot), "L" a Boolean (S or 1
    ''' is True), anything else the text. porDefecto comes back when the parameter does not exist
    ''' or cannot be read, and then MessageError says why. A value that is not a number for "N"
    ''' throws.
    ''' </summary>
    Public Function Valor(nombre As String, tipo As String, porDefecto As Object) As Object
        Dim comando As SqlCommand = Procedimiento("dbo.Parametros_Valor")
        comando.Parameters.Add("@Nombre", SqlDbType.NVarChar, 50).Value = nombre
        Dim tabla As DataTable = oDat.SP(comando, Nothing, "Parametros", _MessageError)
        If tabla Is Nothing Then Return porDefecto
        If tabla.Rows.Count = 0 Then
            _MessageError = String.Format("No existe el parámetro {0}", nombre)
            Return porDefecto
        End If
        Dim texto As String = tabla.Rows(0)("P_VALOR").ToString()
        Select Case tipo
            Case "N"
                Return Decimal.Parse(texto, CultureInfo.InvariantCulture)
            Case "L"
                Return texto = "S" OrElse texto = "1"
            Case Else
                Return texto
        End Select
    End Function

    ''' <summary>
    ''' Stores the value (as text) in the parameter, creating it when missing. False on failure,
    ''' with MessageError saying why.
    ''' </summary>
    Public Function Llevar(nombre As String, valor As Object) As Boolean
        Dim comando As SqlCommand = Procedimiento("dbo.Parametros_Llevar")
        comando.Parameters.Add("@Nombre", SqlDbType.NVarChar, 50).Value = nombre
        comando.Parameters.Add("@Valor", SqlDbType.NVarChar, 255).Value = Convert.ToString(valor, CultureInfo.InvariantCulture)
        Return oDat.SP_Ejecutar(comando, Nothing, _MessageError)
    End Function

End Class
