Module FuncionesAuxiliares
    Dim Log As NLog.Logger = NLog.LogManager.GetCurrentClassLogger

    ''' <summary>
    ''' Returns True only after the source file has been deleted; any copy or delete error is
    ''' logged and gives False.
    ''' </summary>
    Public Function MoverArchivo(archivo As String, destino As String) As Boolean
        Log.Debug("Inicio mover archivo {0}", archivo)
        Log.Trace("Carpeta de destino: {0}", destino)
        ' A failure to create the folder is only logged; the copy below then throws and the
        ' function returns False.
        If (Not IO.Directory.Exists(destino)) Then
            Try
                IO.Directory.CreateDirectory(destino)
            Catch ex As Exception
                Log.Error(ex, "Error al intentar crear el directorio {0}", destino)
            End Try
        End If

        Dim archivo_destino As String = IO.Path.Combine(destino, IO.Path.GetFileName(archivo))

        Try
            If (IO.File.Exists(archivo_destino)) Then
                'obtengo la fecha de creacion del archivo existente en destino
                Dim old As DateTime = IO.File.GetCreationTime(archivo_destino)
                'obtengo la fecha de creacion del archivo a mover
                Dim recent As DateTime = IO.File.GetCreationTime(archivo)
                'comparo las fechas y si la del archivo a mover es posterior, reemplazo
                If recent > old Then
                    'sobrescribo el destino con el archivo a mover
                    IO.File.Copy(archivo, archivo_destino, True)
                End If
            Else
                IO.File.Copy(archivo, archivo_destino, True)
            End If

            ' Runs in both branches, so the source is removed even when an existing
            ' destination as new or newer was kept.
            IO.File.Delete(archivo)
        Catch ex As Exception
            Log.Error(ex, "Error al intentar mover el archivo {0}", IO.Path.GetFileName(archivo))
            Return False
        End Try
        Log.Debug("Fin mover archivo {0}", archivo)
        Return True
    End Function
End Module
