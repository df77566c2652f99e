Imports System.Windows.Forms

''' <summary>
''' Covers assorted shared utilities: SQL text substitution and other string extensions, an
''' encrypt/decrypt round trip, settings loading, saving window bounds in the registry, and forced
''' garbage collection. The settings test changes the process-wide current directory and restores it
''' in Finally.
''' </summary>
Public Class UtilidadesTests
    <Fact>
    Public Sub SustitucionesDeTextoSql()
        ' @a is replaced by the value in quotes with its apostrophe doubled, while @ab is left
        ' alone, so only whole parameter names match.
        Assert.Equal("SELECT * FROM t WHERE a = 'O''Brien' AND b = @ab", "SELECT * FROM t WHERE a = @a AND b = @ab".sustituyeString("a", "O'Brien"))
        ' The $ is copied literally, and Nothing becomes an unquoted NULL.
        Assert.Equal("a = 'US$0.99' AND b = NULL", "a = @a AND b = @b".sustituyeString("a", "US$0.99").sustituyeString("b", Nothing))
        Assert.Equal("x = 1.5", "x = @v".sustituyeDecimal("v", 1.5))
        Assert.Equal("Hola Mundo", "hOLA mundo".ToCamelCase())
        Assert.Null("".ToCamelCase())
        ' Pads on the left with zeros up to the requested width.
        Assert.Equal("00042", StringExtensions.GetXCaracteres("42", 5))
    End Sub

    <Fact>
    Public Sub CifradoIdaYVuelta()
        Dim cifrado As String = EncryptDecryptHelper.EncryptWord("usuario:clave ñ")
        Assert.NotEqual("usuario:clave ñ", cifrado)
        Assert.Equal("usuario:clave ñ", EncryptDecryptHelper.DecryptWord(cifrado))
    End Sub

    <Fact>
    Public Sub AjustesDesdeAppsettingsJsonYSiNoDesdeAppConfig()
        Dim actual As String = Directory.GetCurrentDirectory()
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        File.WriteAllText(Path.Combine(carpeta, "appsettings.json"), "{""Entorno"":""Pruebas"",""UriString"":""http://json/""}")
        Try
            ' ReadAppSettings reads appsettings.json from the current directory, so the test moves
            ' into a temp folder that holds one.
            Directory.SetCurrentDirectory(carpeta)
            Dim ajustes As appSetting_model = New ReadAppSettings().ReadappSetting_model()
            Assert.Equal("Pruebas", ajustes.Entorno)
            Assert.Equal("http://json/", ajustes.UriString)
        Finally
            Directory.SetCurrentDirectory(actual)
        End Try
        Assert.Equal("http://127.0.0.1:8088/", New ReadAppSettings().ReadappSetting_model().UriString)
        Assert.Equal("http://127.0.0.1:8088/", ConstUri.URISTRING)
    End Sub

    <Fact>
    Public Sub PosicionDeVentanaSeGuardaYRecuperaDelRegistro()
        Using ventana As New Form With {.Name = "VentanaPrueba", .StartPosition = FormStartPosition.Manual}
            ventana.SetBounds(40, 50, 320, 240)
            WindowPosition.SaveWindowPosition(ventana, "Software\GalroRixPruebas\Ventana")
            ventana.SetBounds(0, 0, 100, 100)
            WindowPosition.RestoreWindowPosition(ventana, "Software\GalroRixPruebas\Ventana")
            Assert.Equal(New Drawing.Rectangle(40, 50, 320, 240), ventana.Bounds)
            Assert.Equal(FormWindowState.Normal, ventana.WindowState)
        End Using
    End Sub

    <Fact>
    Public Sub RecolectorLiberaLoQueNadieUsa()
        Dim referencia As WeakReference = CrearBasura()
        MemoriaHelper.ejecutaGC()
        Assert.False(referencia.IsAlive)
    End Sub

    ''' <summary>
    ''' NoInlining keeps the array's only reference inside a frame that has already returned. That
    ''' stops the JIT from keeping it alive in the test method, so ejecutaGC can reclaim it.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Function CrearBasura() As WeakReference
        Return New WeakReference(New Byte(100000) {})
    End Function
End Class
