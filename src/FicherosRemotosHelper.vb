' Performs file operations on network shares while impersonating another Windows account, and also
' builds ZIP archives and does one SFTP rename. Every method except the SFTP one opens an
' Impersonator from the server, machine name, user and password in a Using block and does its
' System.IO work inside it. The block disposes the Impersonator even when that work throws.
' Failures are logged and rethrown, except in createDirectory, which only logs. createDirectory
' calls ChequearSiExisteCarpeta, and each opens its own impersonation, so they nest.
Imports System.IO
Imports log4net
Imports Renci.SshNet
Imports Ionic.Zip

Namespace GalroRix
Public Module FicherosRemotosHelper

    ''' <summary>
    ''' Copies only when origen exists, and an existing destino is overwritten. A missing source
    ''' returns without error, and so does one the impersonated account cannot see, since
    ''' File.Exists then reports False.
    ''' </summary>
    Public Sub copiarFichero(origen$, destino$, servidorDestino$, usuarioDestino$, contraseñaDestino$, equipoNombre$)
        Try
            Using impersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino, contraseñaDestino)
                If File.Exists(origen) Then
                    File.Copy(origen, destino, True)
                End If
            End Using
        Catch ex As Exception
            LoggerHelper.Error($"Error copiando archivo {origen} al {servidorDestino} en {destino} - {ex.Message}")
            Throw ex
        End Try
    End Sub

    Public Sub moverFichero(origen As String, destino As String, servidorDestino As String, usuarioDestino As String,
                            contraseñaDestino As String, equipoNombre As String)
        Try
            Using impersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino, contraseñaDestino)
                ' Unlike copiarFichero there is no existence check: a missing origen or an
                ' existing destino makes File.Move throw, and the error is logged and rethrown.
                File.Move(origen, destino)
            End Using
        Catch ex As Exception
            LoggerHelper.Error($"Error moviendo archivo {origen} al servidor {servidorDestino} en {destino} - {ex.Message}")
            Throw ex
        End Try
    End Sub

    Public Function comprimirArchivoRemoto(archivo As String, servidorDestino As String, usuarioDestino As String,
                                           contraseñaDestino As String, equipoNombre As String,
                                           Optional extension As String = "") As String
        Try
            ' The ZipFile is created before impersonation starts, but AddFile and Save run under
            ' it, so reading archivo and writing the archive both use the impersonated account;
            ' impersonation ends before the ZipFile is disposed.
            Using zip As New ZipFile
                Using impersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino, contraseñaDestino)
                    ' Example: for archivo ending in data.CSV, extension ".csv" gives data.zip
                    ' beside it, while no extension gives data.CSV.zip.
                    If extension <> "" Then
                        ' An empty in-archive folder puts the entry at the archive root under its
                        ' bare file name, and the else branch does the same.
                        zip.AddFile(archivo, "")
                        ' Only the ending extension, in any case, gives way to ".zip"; a file that
                        ' does not end with it gets ".zip" added.
                        Dim destino As String = If(archivo.EndsWith(extension, StringComparison.OrdinalIgnoreCase), archivo.Remove(archivo.Length - extension.Length), archivo) & ".zip"
                        zip.Save(destino)
                        Return destino
                    Else
                        zip.AddFile(archivo, "")
                        zip.Save(archivo & ".zip")
                        Return archivo & ".zip"
                    End If
                End Using
            End Using
        Catch ex As Exception
            LoggerHelper.Error($"Error comprimiendo archivo {ex.Message}")
            Throw ex
        End Try
    End Function

    Public Function ComprimirArchivosCarpeta(archivo As String, servidorDestino As String, usuarioDestino As String,
                                           contraseñaDestino As String, equipoNombre As String,
                                           Optional extension As String = "") As String
        Try
            Using zip As New ZipFile
                Using impersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino, contraseñaDestino)
                    ' AddDirectory with an empty in-archive path places the folder's contents at
                    ' the archive root. The archive is written beside the folder, so C:\out
                    ' becomes C:\out.zip.
                    zip.AddDirectory(archivo, "")
                    zip.Save(archivo & ".zip")
                    Return archivo & ".zip"
                End Using
            End Using
        Catch ex As Exception
            LoggerHelper.Error($"Error comprimiendo archivo {ex.Message}")
            Throw ex
        End Try
    End Function

    Public Sub renombrarFicheroSFTPRemoto(host As String, username As String, password As String,
                                         sourcefile As String, destinationfile As String,
                                         Optional destinationpath As String = "", Optional port As Integer = 22)
        Try
            ' No impersonation here: the client authenticates to the SFTP server with the given
            ' user and password on port, 22 unless given, and the Using block disposes it even if
            ' the rename throws.
            Using client As New SftpClient(host, port, username, password)
                client.Connect()
                ' With destinationpath the file moves into that folder under its new name.
                client.RenameFile(sourcefile, If(destinationpath = "", destinationfile, destinationpath.TrimEnd("/"c) & "/" & destinationfile))
                client.Disconnect()
            End Using
        Catch ex As Exception
            LoggerHelper.Error($"Error renombrando archivo {sourcefile} a {destinationfile} en {host} - {ex.Message}")
            Throw
        End Try
    End Sub


    Public Sub eliminarFichero(origen As String, destino As String, servidorDestino As String, usuarioDestino As String,
                               contraseñaDestino As String, equipoNombre As String)
        Try
            Using impersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino,
                                                                     contraseñaDestino)
                ' Only origen is deleted, and destino appears only in the log message. File.Delete
                ' does not throw when the file is already gone, so a repeated call still succeeds.
                File.Delete(origen)
            End Using
        Catch ex As Exception
            LoggerHelper.Error(
                $"Error eliminando el archivo {origen} al servidor MSIWEB en {destino} - {ex.Message}")
            Throw ex
        End Try
    End Sub


    Public Function getFilesRemote(directorio As String, incluyeSubcarpeta As Boolean, servidorDestino As String,
                                   usuarioDestino As String, contraseñaDestino As String, equipoNombre As String,
                                   Optional word As String = "") As String()
        Try
            Using impersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino,
                                                                     contraseñaDestino)
                ' word is a search pattern with * and ? wildcards, not a substring, so "*.csv"
                ' matches CSV files, while an empty word lists every file. Results are full paths,
                ' and a missing directorio throws and is rethrown.
                If word = "" Then
                    If incluyeSubcarpeta = True Then
                        Return Directory.GetFiles(directorio, "*", SearchOption.AllDirectories)
                    Else
                        Return Directory.GetFiles(directorio)
                    End If
                Else
                    If incluyeSubcarpeta = True Then
                        Return Directory.GetFiles(directorio, word, SearchOption.AllDirectories)
                    Else
                        Return Directory.GetFiles(directorio, word)
                    End If
                End If
            End Using
        Catch ex As Exception
            LoggerHelper.Error("")
            Throw ex
        End Try
    End Function

    Public Sub createDirectory(directorio As String, servidorDestino As String, usuarioDestino As String,
                               contraseñaDestino As String, equipoNombre As String)
        Try
            Using impersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino,
                                                                     contraseñaDestino)
                ' The existence check and the creation each open a further impersonation nested
                ' inside this one. Errors in this method are only logged, so a caller cannot tell
                ' that creation failed.
                If ChequearSiExisteCarpeta(directorio, servidorDestino, usuarioDestino, contraseñaDestino, equipoNombre) = True Then
                    LoggerHelper.Info(
                        $"El directorio: {directorio} existe en el servidor: {servidorDestino}, por lo que no se ha creado")
                Else
                    Using creationImpersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino,
                                                                             contraseñaDestino)
                        ' CreateDirectory also creates any missing parent folders along the path.
                        Directory.CreateDirectory(directorio)
                        LoggerHelper.Info(
                            $"Se ha creado un directorio con este nombre: {directorio} en este servidor:{servidorDestino}")
                    End Using
                End If

            End Using
        Catch ex As Exception
            LoggerHelper.Error($"Error al crear el directorio :{directorio} en {servidorDestino}")

        End Try
    End Sub

    Public Function ChequearSiExisteCarpeta(directorio As String, servidorDestino As String, usuarioDestino As String,
                               contraseñaDestino As String, equipoNombre As String) As Boolean
        Try
            Using impersonation As Impersonator = Impersonator.Access(servidorDestino, equipoNombre, usuarioDestino,
                                                                     contraseñaDestino)
                ' Dir with FileAttribute.Directory matches folders and also plain files, so a file
                ' at this path counts as an existing folder. Dir also keeps process-wide
                ' enumeration state that later argument-less Dir calls continue from.
                Dim valor = Dir(directorio, FileAttribute.Directory)
                If valor = "" Then
                    LoggerHelper.Info(
                        $"El directorio: {directorio} no existe en el servidor: {servidorDestino} y se crea")
                    Return False

                End If
                LoggerHelper.Info(
                        $"El directorio: {directorio}  existe en el servidor: {servidorDestino}")
                Return True

            End Using
        Catch ex As Exception
            LoggerHelper.Error($"Error al comprobar si existe el directorio")
            Throw ex
        End Try
    End Function

End Module
End Namespace
