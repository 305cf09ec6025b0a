Imports System.IO

Module Logeo
    ' Appends a dated line to RENROVANCheckearConcentrador.log beside the program.
    Friend Sub Logear(ByVal texto As String)
        File.AppendAllText(Path.Combine(Application.StartupPath, "RENROVANCheckearConcentrador.log"), _
                           Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & texto & Environment.NewLine)
    End Sub
End Module
