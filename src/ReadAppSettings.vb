Imports Newtonsoft.Json

Namespace GalroRix
''' <summary>
''' Loads the environment, platform, product and URI settings from appsettings.json in the current
''' working directory. When that file is absent, it reads the same four keys from the application's
''' configuration appSettings instead.
''' </summary>
Public Class ReadAppSettings
    Public Function ReadappSetting_model() As appSetting_model
        Try
            ' Relative to the process working directory, which can differ from the executable's
            ' folder.
            Dim fileName As String = IO.Directory.GetCurrentDirectory & "/appsettings.json"
            Dim data = New appSetting_model

            If (IO.File.Exists(fileName)) Then
                Using r As IO.StreamReader = New IO.StreamReader(fileName)
                    ' The deserialized object replaces the default instance, so fields absent from
                    ' the JSON stay Nothing.
                    data = JsonConvert.DeserializeObject(Of appSetting_model)(r.ReadToEnd())
                End Using
            Else
                ' A key missing from the configuration yields Nothing.
                data.Entorno = System.Configuration.ConfigurationManager.AppSettings("Entorno")
                data.Plataforma = System.Configuration.ConfigurationManager.AppSettings("Plataforma")
                data.Producto = System.Configuration.ConfigurationManager.AppSettings("Producto")
                data.UriString = System.Configuration.ConfigurationManager.AppSettings("UriString")
            End If
            Return data
        Catch ex As Exception
            ' Rethrows without wrapping, keeping the original stack trace.
            Throw
        End Try

    End Function

End Class

Public Class appSetting_model
    Public Entorno As String
    Public Plataforma As String
    Public Producto As String
    Public UriString As String
End Class
End Namespace
