' Stand-in for RARNET's Decompressor: not the real library; it hands the work on to the SharpCompress package.
Imports SharpCompress.Archives
Imports SharpCompress.Archives.Rar
Imports SharpCompress.Common

Public Class Decompressor

    Private ReadOnly archivo As String

    Public Sub New(archivo As String)
        Me.archivo = archivo
    End Sub

    ''' <summary>
    ''' Extracts every file of the archive into the folder, keeping the archive's subfolders and
    ''' overwriting files of the same name. Errors are thrown to the caller.
    ''' </summary>
    Public Function UnPackAll(carpeta As String) As Boolean
        Using rar As RarArchive = RarArchive.Open(archivo)
            For Each entrada As RarArchiveEntry In rar.Entries
                If Not entrada.IsDirectory Then
                    entrada.WriteToDirectory(carpeta, New ExtractionOptions With {.ExtractFullPath = True, .Overwrite = True})
                End If
            Next
        End Using
        Return True
    End Function

End Class
