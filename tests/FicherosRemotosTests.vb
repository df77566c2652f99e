Imports Ionic.Zip

Public Class FicherosRemotosTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own folder. The three names
    ''' match the subfolders that the tests later write into.
    ''' </summary>
    Private ReadOnly carpeta As String = CarpetaDelUsuario("sub", "destino", "informes.csv")

    ''' <summary>
    ''' Overwrites any existing file. nombre may carry a subfolder, which must already exist.
    ''' </summary>
    Private Function Fichero(nombre As String, Optional contenido As String = "a;b") As String
        Dim ruta As String = Path.Combine(carpeta, nombre)
        File.WriteAllText(ruta, contenido)
        Return ruta
    End Function

    <Fact>
    Public Sub CopiarFicheroComoElUsuarioYSoloDondePuedeEscribir()
        Dim origen As String = Fichero("origen.txt")
        Dim destino As String = Path.Combine(carpeta, "copia.txt")
        FicherosRemotosHelper.copiarFichero(origen, destino, "localhost", USUARIO, CLAVE_USUARIO, "localhost")
        ' stat -c %U prints the owner, which shows that the copy was made as USUARIO.
        Assert.Equal(USUARIO, Ejecutar("stat", "-c %U " & destino))
        ' The process runs as root, as asserted below, so USUARIO cannot write into this fresh
        ' temp folder. The copy must therefore end in UnauthorizedAccessException and a log line
        ' naming the source.
        Dim deRoot As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim log As String = LogDe(Sub() Assert.Throws(Of UnauthorizedAccessException)(Sub() FicherosRemotosHelper.copiarFichero(origen, Path.Combine(deRoot, "copia.txt"), "localhost", USUARIO, CLAVE_USUARIO, "localhost")))
        Assert.Contains("Error copiando archivo " & origen, log)
        Assert.Equal("root", Environment.UserName)
    End Sub

    <Fact>
    Public Sub ClaveErroneaFallaYSeRegistra()
        Dim log As String = LogDe(Sub() Assert.ThrowsAny(Of Exception)(Sub() FicherosRemotosHelper.copiarFichero(Fichero("a.txt"), Path.Combine(carpeta, "b.txt"), "localhost", USUARIO, "otra", "localhost")))
        Assert.Contains("Error copiando archivo", log)
        Assert.False(File.Exists(Path.Combine(carpeta, "b.txt")))
    End Sub

    <Fact>
    Public Sub MoverYEliminarFichero()
        Dim origen As String = Fichero("mover.txt")
        Dim destino As String = Path.Combine(carpeta, "destino", "movido.txt")
        FicherosRemotosHelper.moverFichero(origen, destino, "localhost", USUARIO, CLAVE_USUARIO, "localhost")
        Assert.False(File.Exists(origen))
        Assert.True(File.Exists(destino))
        Dim otro As String = Fichero("otro.txt")
        ' The target now exists, so moving onto it throws IOException instead of overwriting it.
        Assert.Contains("Error moviendo archivo", LogDe(Sub() Assert.Throws(Of IOException)(Sub() FicherosRemotosHelper.moverFichero(otro, destino, "localhost", USUARIO, CLAVE_USUARIO, "localhost"))))
        FicherosRemotosHelper.eliminarFichero(destino, "", "localhost", USUARIO, CLAVE_USUARIO, "localhost")
        Assert.False(File.Exists(destino))
    End Sub

    <Fact>
    Public Sub ComprimirArchivoConYSinExtension()
        Dim ventas As String = Fichero("ventas.csv", "1;2;3")
        ' Passing .csv replaces that extension with .zip beside the source, and the zip entry
        ' keeps the original file name.
        Assert.Equal(Path.Combine(carpeta, "ventas.zip"), FicherosRemotosHelper.comprimirArchivoRemoto(ventas, "localhost", USUARIO, CLAVE_USUARIO, "localhost", ".csv"))
        Using zip As ZipFile = ZipFile.Read(Path.Combine(carpeta, "ventas.zip"))
            Assert.Equal({"ventas.csv"}, zip.EntryFileNames)
        End Using
        Dim mayo As String = Fichero(Path.Combine("informes.csv", "MAYO.CSV"))
        ' The extension matches regardless of case, and only the file's own extension is replaced,
        ' not the informes.csv folder name. The source file stays intact.
        Assert.Equal(Path.Combine(carpeta, "informes.csv", "MAYO.zip"), FicherosRemotosHelper.comprimirArchivoRemoto(mayo, "localhost", USUARIO, CLAVE_USUARIO, "localhost", ".csv"))
        Assert.Equal("a;b", File.ReadAllText(mayo))
        Dim x As String = Fichero("x.csv")
        ' With no extension argument, .zip is appended to the full file name.
        Assert.Equal(x & ".zip", FicherosRemotosHelper.comprimirArchivoRemoto(x, "localhost", USUARIO, CLAVE_USUARIO, "localhost"))
        Using zip As ZipFile = ZipFile.Read(x & ".zip")
            Assert.Equal({"x.csv"}, zip.EntryFileNames)
        End Using
    End Sub

    <Fact>
    Public Sub ComprimirCarpetaYListarFicheros()
        Fichero("uno.csv")
        Fichero(Path.Combine("sub", "dos.csv"))
        Fichero("tres.txt")
        Dim zipRuta As String = FicherosRemotosHelper.ComprimirArchivosCarpeta(carpeta, "localhost", USUARIO, CLAVE_USUARIO, "localhost")
        Using zip As ZipFile = ZipFile.Read(zipRuta)
            Assert.Contains("uno.csv", zip.EntryFileNames)
            ' Entries keep paths relative to the compressed folder, with a forward slash for
            ' subfolders.
            Assert.Contains("sub/dos.csv", zip.EntryFileNames)
        End Using
        ' Without recursion only the top-level uno.csv matches, and it is returned as a full path.
        Assert.Equal({Path.Combine(carpeta, "uno.csv")}, FicherosRemotosHelper.getFilesRemote(carpeta, False, "localhost", USUARIO, CLAVE_USUARIO, "localhost", "*.csv"))
        Assert.Equal(2, FicherosRemotosHelper.getFilesRemote(carpeta, True, "localhost", USUARIO, CLAVE_USUARIO, "localhost", "*.csv").Length)
        Assert.Equal(3, FicherosRemotosHelper.getFilesRemote(carpeta, True, "localhost", USUARIO, CLAVE_USUARIO, "localhost").Length)
    End Sub

    <Fact>
    Public Sub CrearCarpetaAnidadaYComprobarla()
        Dim nueva As String = Path.Combine(carpeta, "a", "b", "c")
        ' All three missing levels are created in one call, and they are owned by USUARIO.
        FicherosRemotosHelper.createDirectory(nueva, "localhost", USUARIO, CLAVE_USUARIO, "localhost")
        Assert.Equal(USUARIO, Ejecutar("stat", "-c %U " & nueva))
        Assert.True(FicherosRemotosHelper.ChequearSiExisteCarpeta(nueva, "localhost", USUARIO, CLAVE_USUARIO, "localhost"))
        Assert.False(FicherosRemotosHelper.ChequearSiExisteCarpeta(Path.Combine(carpeta, "otra"), "localhost", USUARIO, CLAVE_USUARIO, "localhost"))
        Dim fallida As String = Path.Combine(carpeta, "fallida")
        ' Here a wrong password is only logged: nothing is thrown and no folder is made.
        Assert.Contains("Error al crear el directorio :" & fallida, LogDe(Sub() FicherosRemotosHelper.createDirectory(fallida, "localhost", USUARIO, "otra", "localhost")))
        Assert.False(Directory.Exists(fallida))
    End Sub

    <Fact>
    Public Sub RenombrarPorSftpEnSuCarpetaYAOtra()
        ' Remote paths resolve against the SFTP login directory, so carpeta must sit directly
        ' inside it.
        Dim relativa As String = Path.GetFileName(carpeta)
        Fichero("a.txt")
        FicherosRemotosHelper.renombrarFicheroSFTPRemoto("127.0.0.1", USUARIO, CLAVE_USUARIO, relativa & "/a.txt", relativa & "/b.txt", port:=2222)
        Assert.False(File.Exists(Path.Combine(carpeta, "a.txt")))
        Assert.True(File.Exists(Path.Combine(carpeta, "b.txt")))
        ' In this call the second path is just the new name and the fifth argument is the target
        ' folder, so b.txt moves into destino as c.txt.
        FicherosRemotosHelper.renombrarFicheroSFTPRemoto("127.0.0.1", USUARIO, CLAVE_USUARIO, relativa & "/b.txt", "c.txt", relativa & "/destino", 2222)
        Assert.False(File.Exists(Path.Combine(carpeta, "b.txt")))
        Assert.True(File.Exists(Path.Combine(carpeta, "destino", "c.txt")))
        Dim log As String = LogDe(Sub() Assert.ThrowsAny(Of Exception)(Sub() FicherosRemotosHelper.renombrarFicheroSFTPRemoto("127.0.0.1", USUARIO, CLAVE_USUARIO, relativa & "/no.txt", "d.txt", port:=2222)))
        Assert.Contains("Error renombrando archivo " & relativa & "/no.txt", log)
    End Sub
End Class
