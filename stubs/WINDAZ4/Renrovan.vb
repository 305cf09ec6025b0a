' Stand-in for WINDAZ4's Renrovan: not the real library; only what 004 calls, written from its callers.
Public Class Renrovan

    ''' <summary>
    ''' True when a process with this name, other than the current one, is running.
    ''' </summary>
    Public Shared Function ProcesoAbierto(nombre As String) As Boolean
        Dim actual As Integer = Process.GetCurrentProcess().Id
        Return Process.GetProcessesByName(nombre).Any(Function(p) p.Id <> actual)
    End Function

End Class
