Imports System.IO
Imports log4net
Imports log4net.Config

Namespace GalroRix
''' <summary>
''' Writes the library's log through log4net. init loads the XML configuration file, taken from the
''' program's folder when the path is relative.
''' </summary>
Public Class LoggerHelper
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(LoggerHelper))

    Public Shared Sub init(configFile As String)
        XmlConfigurator.Configure(New FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, configFile)))
    End Sub

    Public Shared Sub Info(mensaje As String)
        log.Info(mensaje)
    End Sub

    Public Shared Sub [Error](mensaje As String)
        log.Error(mensaje)
    End Sub
End Class
End Namespace
