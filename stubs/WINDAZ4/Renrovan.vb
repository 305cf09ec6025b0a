' Stand-in for WINDAZ4's Renrovan: not the real library; only what 004 calls, written from its callers.
Public Class Renrovan

    ''' <summary>
    ''' True when a process with this name, other than the current one, is running.
    ''' </summary>
    Public Shared Function ProcesoAbierto(nombre As String) As Boolean
        Dim actual As Integer = Process.GetCurrentProcess().Id
        For Each p As Process In Process.GetProcesses()
            Try
                If p.Id <> actual AndAlso String.Equals(NombrePrograma(p), nombre, StringComparison.OrdinalIgnoreCase) Then Return True
            Catch ex As Exception
                ' The process ended while it was being read.
            End Try
        Next
        Return False
    End Function

    ''' <summary>
    ''' Under Mono another program's ProcessName is the runtime's (mono-sgen), so its name is taken
    ''' from the first .exe of its command line, as Mono does for the current process.
    ''' </summary>
    Private Shared Function NombrePrograma(p As Process) As String
        Dim lineaComando As String = Path.Combine("/proc", p.Id.ToString(), "cmdline")
        If p.ProcessName.StartsWith("mono", StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(lineaComando) Then
            Dim exe As String = File.ReadAllText(lineaComando).Split(ChrW(0)).FirstOrDefault(Function(a) a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
            If exe IsNot Nothing Then Return Path.GetFileNameWithoutExtension(exe)
        End If
        Return p.ProcessName
    End Function

End Class
