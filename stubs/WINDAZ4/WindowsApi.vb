' Stand-in for WINDAZ4's WindowsApi: not the real library; there is no window flashing here, so FlashWindow does nothing.
Public Class WindowsApi

    Public Shared Sub FlashWindow(ventana As IntPtr, titulo As Boolean, bandeja As Boolean, veces As Integer)
    End Sub

End Class
