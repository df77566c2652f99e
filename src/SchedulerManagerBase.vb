Option Explicit On
Imports System.Globalization

Namespace GalroRix
''' <summary>
''' Base for console scheduler processes: it holds the process name and help text and offers helpers
''' for logging, console output and argument checks. The logger has to be initialised through
''' inicioLogProceso before the other logging helpers run. A run is bracketed by inicioLogProceso
''' and finLogProceso. The integer constants are the step outcomes; revisaFecha returns two of them.
''' </summary>
Public Class SchedulerManagerBase
    Inherits LoggerHelper

    ''' <summary>
    ''' Outcome codes a process step returns to tell its caller whether to continue, retry, skip to
    ''' the next item or abort.
    ''' </summary>
    Public Const OK_AND_CONTINUE As Integer = 0
    Public Const ERROR_AND_RETRY As Integer = 1
    Public Const ERROR_AND_NEXT As Integer = 2
    Public Const ERROR_AND_ABORT As Integer = 3
    Public Const OK_AND_ABORT As Integer = 4

    Friend nombreProceso As String = ""
    Private textoAyudaParametros As String = ""

    Public Sub New(proceso As String, textoAyudaParametros As String)
        nombreProceso = proceso
        Me.textoAyudaParametros = textoAyudaParametros
    End Sub
    Public Sub imprimirAyuda()
        ' Written to both the log and standard error so the usage text shows up in either place.
        Call LoggerHelper.Error("USO: " & nombreProceso & " " & textoAyudaParametros)
        Console.Error.WriteLine("USO: " & nombreProceso & " " & textoAyudaParametros)
    End Sub

    Public Sub inicioLogProceso(Optional log4NetConfigurationFile As String = "ConfiguracionLog4Net.xml")

        ' Carga el logger y la configuración. El parámetro por defecto puede ser ConfifuracionLog4NetMail.xml para enviar mail
        LoggerHelper.init(log4NetConfigurationFile)

        LoggerHelper.Info("***********************************")
        LoggerHelper.Info("Inicio proceso " & nombreProceso)
    End Sub

    Public Sub finLogProceso()
        LoggerHelper.Info("Fin proceso " & nombreProceso)
        LoggerHelper.Info("***********************************")
    End Sub
    Public Sub imprimeErrorConsola(mensaje As String)
        Console.Error.WriteLine(nombreProceso & ": " & mensaje)
    End Sub

    Public Sub imprimeInfoConsola(mensaje As String)
        Console.WriteLine(nombreProceso & ": " & mensaje)
    End Sub

    Public Sub imprimirErrorParametros(ByVal parametrosRecibidos() As String)
        Dim cadenaParametros = ""
        Dim i As Integer
        ' An empty array has UBound -1, so the loop is skipped and the message ends with nothing
        ' after the colon.
        For i = 0 To UBound(parametrosRecibidos)
            ' Each argument gets a leading space, so {"a","b"} becomes " a b".
            cadenaParametros = cadenaParametros & " " & parametrosRecibidos(i)
        Next
        imprimeErrorConsola("Número de parámetros erróneo: " & cadenaParametros)
        LoggerHelper.Error("Número de parámetros erróneo: " & cadenaParametros)
    End Sub

    ''' <summary>
    ''' Parses with the invariant culture and exact format, eight digits year-month-day by default;
    ''' on failure fecha is set to DateTime.MinValue.
    ''' </summary>
    Public Function revisaFecha(fechaString As String, ByRef fecha As DateTime, Optional formatoFecha As String = "yyyyMMdd") As Integer
        ' Comprobamos si el formato es válido
        If Not DateTime.TryParseExact(fechaString, formatoFecha, CultureInfo.InvariantCulture, DateTimeStyles.None, fecha) Then
            LoggerHelper.Error("Formato de fecha, incorrecto: " & fechaString)
            Console.Error.WriteLine(nombreProceso & ":Formato de fecha incorrecta: " & fechaString)
            imprimirAyuda()
            ' On an invalid date this method logs the end of the process itself before returning
            ' ERROR_AND_ABORT.
            finLogProceso()
            Return ERROR_AND_ABORT
        End If

        Return OK_AND_CONTINUE
    End Function
    Public Function siEnviaNotificaciones(parametro As Object) As Boolean
        ' The call is late-bound on Object: only "y" or "Y" gives True, "yes" gives False, and
        ' Nothing throws.
        If parametro.ToUpper = "Y" Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Function siRecargaTablas(parametro As Object) As Boolean
        If parametro.ToUpper = "Y" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function siDebugMode(parametro As Object) As Boolean
        If parametro.ToUpper = "Y" Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
