' Stand-in for WINDAZ4.EncriptacionLogica: not the real library; only the members
' RENROVANCheckearConcentrador calls. Real AES encryption of whole files with
' System.Security.Cryptography; key and IV are hashes of the text given.
Imports System.Security.Cryptography
Imports System.Text

Public Class EncriptacionLogica

    Public Enum CryptoAction
        ActionEncrypt
        ActionDecrypt
    End Enum

    ' 32 bytes (AES-256 key) from the text.
    Public Function CreateKey(ByVal clave As String) As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(clave))
        End Using
    End Function

    ' 16 bytes (AES block) from the text.
    Public Function CreateIV(ByVal clave As String) As Byte()
        Using md5 As MD5 = MD5.Create()
            Return md5.ComputeHash(Encoding.UTF8.GetBytes(clave))
        End Using
    End Function

    ' The last argument is False at every call site and is not used here.
    Public Sub EncryptOrDecryptFile(ByVal archivoEntrada As String, ByVal archivoSalida As String, ByVal key As Byte(), ByVal iv As Byte(), ByVal accion As CryptoAction, ByVal opcion As Boolean)
        File.WriteAllBytes(archivoSalida, Transformar(archivoEntrada, key, iv, accion))
    End Sub

    ' Gives the result as a reader over memory; the input file is closed on return.
    Public Sub EncryptOrDecryptFile(ByVal archivoEntrada As String, ByRef salida As StreamReader, ByVal key As Byte(), ByVal iv As Byte(), ByVal accion As CryptoAction, ByVal opcion As Boolean)
        salida = New StreamReader(New MemoryStream(Transformar(archivoEntrada, key, iv, accion)))
    End Sub

    Private Function Transformar(ByVal archivoEntrada As String, ByVal key As Byte(), ByVal iv As Byte(), ByVal accion As CryptoAction) As Byte()
        Using aes As Aes = Aes.Create()
            Dim transform As ICryptoTransform = If(accion = CryptoAction.ActionEncrypt, aes.CreateEncryptor(key, iv), aes.CreateDecryptor(key, iv))
            Using salida As New MemoryStream
                Using cs As New CryptoStream(salida, transform, CryptoStreamMode.Write)
                    Dim datos As Byte() = File.ReadAllBytes(archivoEntrada)
                    cs.Write(datos, 0, datos.Length)
                End Using
                Return salida.ToArray
            End Using
        End Using
    End Function
End Class
