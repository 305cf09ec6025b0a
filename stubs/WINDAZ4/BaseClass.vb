' Stand-in for WINDAZ4's base of its business classes (WINDAZ4.BaseClass): not the real library;
' written from what ELREVO.Importador calls. It holds one SQL Server connection (System.Data.SqlClient)
' and the transaction calls on it.

Imports System.Data.SqlClient

Public Class BaseClass

    Protected oDat As New Configuraciones.AccesoDatos
    Protected _MessageError As String = String.Empty

    ''' <summary>
    ''' The error of the last call that failed; empty after one that worked.
    ''' </summary>
    Public ReadOnly Property MessageError As String
        Get
            Return _MessageError
        End Get
    End Property

    Public ReadOnly Property Conexion As SqlConnection
        Get
            Return oDat.Conexion
        End Get
    End Property

    ''' <summary>
    ''' The exception of the last command that failed (a SqlException when the server refused it).
    ''' </summary>
    Public ReadOnly Property Excepcion As Exception
        Get
            Return oDat.Excepcion
        End Get
    End Property

    ''' <summary>
    ''' Opens a connection of its own to the database. persistirSeguridad keeps the password in
    ''' Conexion.ConnectionString once open, so that other connections (the log target) can reuse
    ''' it; with seguridadIntegrada the Windows login is used instead of usuario and clave. False
    ''' when the connection cannot be opened, with MessageError saying why.
    ''' </summary>
    Public Function Inicializar(servidor As String, baseDatos As String, usuario As String, clave As String, persistirSeguridad As Boolean, tiempoEspera As Integer, seguridadIntegrada As Boolean) As Boolean
        _MessageError = String.Empty
        Dim cadena As New SqlConnectionStringBuilder With {.DataSource = servidor, .InitialCatalog = baseDatos, .PersistSecurityInfo = persistirSeguridad,
                                                           .ConnectTimeout = tiempoEspera, .IntegratedSecurity = seguridadIntegrada}
        If Not seguridadIntegrada Then
            cadena.UserID = usuario
            cadena.Password = clave
        End If
        Try
            oDat.Conexion = New SqlConnection(cadena.ConnectionString)
            oDat.Conexion.Open()
            Return True
        Catch ex As Exception
            _MessageError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works on a connection another instance opened, so both share its transactions.
    ''' </summary>
    Public Sub InicializarC(conexion As SqlConnection)
        oDat.Conexion = conexion
    End Sub

    ''' <summary>
    ''' The value to give a parameter: Nothing or an empty string is DBNull.
    ''' </summary>
    Protected Function ObtenerValor(valor As Object) As Object
        If valor Is Nothing OrElse (TypeOf valor Is String AndAlso CStr(valor) = String.Empty) Then Return DBNull.Value
        Return valor
    End Function

    ''' <summary>
    ''' A stored procedure command on this connection.
    ''' </summary>
    Protected Function Procedimiento(nombre As String) As SqlCommand
        Return New SqlCommand(nombre, oDat.Conexion) With {.CommandType = CommandType.StoredProcedure}
    End Function

    ''' <summary>
    ''' Nothing when the transaction cannot begin, with MessageError saying why.
    ''' </summary>
    Public Function EmpezarTransaccion(nivel As IsolationLevel) As SqlTransaction
        _MessageError = String.Empty
        Try
            Return oDat.Conexion.BeginTransaction(nivel)
        Catch ex As Exception
            _MessageError = ex.Message
            Return Nothing
        End Try
    End Function

    Public Sub ConfirmarTransaccion(transaccion As SqlTransaction)
        _MessageError = String.Empty
        Try
            transaccion.Commit()
        Catch ex As Exception
            _MessageError = ex.Message
        End Try
    End Sub

    Public Sub CancelarTransaccion(transaccion As SqlTransaction)
        _MessageError = String.Empty
        Try
            transaccion.Rollback()
        Catch ex As Exception
            _MessageError = ex.Message
        End Try
    End Sub

End Class
