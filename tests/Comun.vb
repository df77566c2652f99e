Imports System.Diagnostics

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Shared values of the test runs: the local test user that .ci/servicios.sh makes, and the log.</summary>
Public Module Comun
    Public Const USUARIO As String = "galroprueba"
    Public Const CLAVE_USUARIO As String = "Prueba.2024"
    Public Const CLAVE_SERVICIO As String = "YOUR_SERVICE_PASSWORD"
    Private logIniciado As Boolean

    ''' <summary>Starts the log through the library's own configuration file, once.</summary>
    Private Sub IniciarLog()
        If Not logIniciado Then LoggerHelper.init("ConfiguracionLog4Net.xml")
        logIniciado = True
    End Sub

    ''' <summary>What the log gained while the action ran.</summary>
    Public Function LogDe(accion As Action) As String
        IniciarLog()
        Dim antes As Integer = TextoLog().Length
        accion()
        Return TextoLog().Substring(antes)
    End Function

    Private Function TextoLog() As String
        Dim fichero As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logs", "GalroRix.log")
        If Not File.Exists(fichero) Then Return ""
        Using lector As New StreamReader(New FileStream(fichero, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Return lector.ReadToEnd()
        End Using
    End Function

    Public Function Ejecutar(programa As String, argumentos As String) As String
        Using proceso As Process = Process.Start(New ProcessStartInfo(programa, argumentos) With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Dim salida As String = proceso.StandardOutput.ReadToEnd()
            proceso.WaitForExit()
            Return salida.Trim()
        End Using
    End Function

    ''' <summary>A new folder in the test user's home, owned by that user.</summary>
    Public Function CarpetaDelUsuario(ParamArray subcarpetas As String()) As String
        Dim carpeta As String = "/home/" & USUARIO & "/prueba-" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(carpeta)
        For Each subcarpeta In subcarpetas
            Directory.CreateDirectory(Path.Combine(carpeta, subcarpeta))
        Next
        Ejecutar("chown", $"-R {USUARIO}:{USUARIO} {carpeta}")
        Return carpeta
    End Function
End Module
