' Sends report-delivery requests to a REST API: launching a report send, sending a notification
' and sending an email. Each public entry point builds or takes a PeticionDeliveries and first
' fetches a token from a login route through HttpManager. It then posts the model to its own route
' through GetRespuestaDeliveriesByTokenAsync, which deserializes a successful reply with
' JsonToRespuestaDeliveries. Only the report launch checks that the listed files exist before
' posting. A non-success status yields Nothing, while exceptions reach the caller.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

Namespace GalroRix
Public Class EnviosPortalHelper

#Region "Helpers RestCall"
    Public Shared Function JsonToRespuestaDeliveries(ByVal response As HttpResponseMessage) As RespuestaDeliveries
        Try
            ' The body is read by blocking on Result and then deserialized into
            ' RespuestaDeliveries; any parse error is rethrown unchanged.
            Return JsonConvert.DeserializeObject(response.Content.ReadAsStringAsync().Result, GetType(RespuestaDeliveries))
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region " Métodos para llamar a la api de delibery de simmix"
    Public Shared Async Function LanzarEnvioAsync(ByVal Id_Report As Integer, ByVal Fecha As String, Optional ByVal Fichero As List(Of String) = Nothing, Optional ByVal Content As String = Nothing) As Task(Of RespuestaDeliveries)
        ' A missing file list becomes empty, so the existence check in the model overload runs
        ' zero times instead of failing on Nothing.
        If Fichero Is Nothing Then Fichero = New List(Of String)()
        Return Await LanzarEnvioAsync(New PeticionDeliveries() With {.iD_Report = Id_Report, .Fecha = Fecha, .Fichero = Fichero, .Content = Content})
    End Function

    Public Shared Async Function LanzarEnvioAsync(model As PeticionDeliveries) As Task(Of RespuestaDeliveries)
        Try
            Dim uriString As String = ConstUri.URISTRING
            Dim ruta = "/usuarios/accesoPorUsuarioYPasswordDeli"
            ' The token comes from the login route with no extra arguments and is then reused as
            ' the bearer credential for the send call.
            Dim Token As String = Await HttpManager.Instance.GetObjectAsync(uriString, ruta, Nothing, Nothing)
            ruta = "/deliveries/informes/lanzarEnvio"
            'validar que los ficheros parametrizados en la peticion existen
            For r As Integer = 0 To model.Fichero.Count - 1
                ' Every listed path must exist on local disk; the first missing one aborts the
                ' send before any post is made.
                If Not IO.File.Exists(model.Fichero(r)) Then
                    Throw New IO.FileNotFoundException("Fichero no encontrado: " & model.Fichero(r))
                End If
            Next
            Return Await GetRespuestaDeliveriesByTokenAsync(uriString, ruta, Token, model)
        Catch ex As Exception
            ' This is the only send path that logs the message before rethrowing.
            LoggerHelper.Error(ex.Message)
            Throw
        End Try
    End Function

    Public Async Function EnviarNotificacion(Id_Report As Integer, Fecha As String, Fichero As String) As Task(Of RespuestaDeliveries)
        ' An empty or Nothing file name gives an empty list, and any other value gives a
        ' one-element list.
        Return Await EnviarNotificacion(New PeticionDeliveries() With {.iD_Report = Id_Report, .Fecha = Fecha, .Fichero = If(String.IsNullOrEmpty(Fichero), New List(Of String), New List(Of String) From {Fichero})})

    End Function

    Public Async Function EnviarNotificacion(model As PeticionDeliveries) As Task(Of RespuestaDeliveries)
        Try
            Dim uriString As String = ConstUri.URISTRING
            Dim ruta = "/usuarios/accesoPorUsuarioYPasswordDeli"
            ' This uses the same token step as the report launch, but the files are not checked
            ' before posting.
            Dim Token As String = Await HttpManager.Instance.GetObjectAsync(uriString, ruta, Nothing, Nothing)
            ruta = "/deliveries/simmix360Notifications/enviarNotificacion"
            Dim Respuesta As RespuestaDeliveries = Await GetRespuestaDeliveriesByTokenAsync(uriString, ruta, Token, model)
            Return Respuesta
        Catch ex As Exception
            Throw
        End Try
        Return Nothing
    End Function


    Public Async Function EnviarEmail(Id_Report As Integer, Fecha As String, Fichero As String) As Task(Of RespuestaDeliveries)
        Return Await EnviarEmail(New PeticionDeliveries() With {.iD_Report = Id_Report, .Fecha = Fecha, .Fichero = If(String.IsNullOrEmpty(Fichero), New List(Of String), New List(Of String) From {Fichero})})
    End Function


    Public Async Function EnviarEmail(model As PeticionDeliveries) As Task(Of RespuestaDeliveries)
        Try
            Dim uriString As String = ConstUri.URISTRING
            Dim ruta = "/usuarios/accesoPorUsuarioYPasswordDeli"
            Dim objHttp As New HttpManager
            ' A new HttpManager is created here, whereas the other send paths use the shared
            ' Instance.
            Dim Token As String = Await objHttp.GetObjectAsync(uriString, ruta, Nothing, Nothing)
            ruta = "/deliveries/email/enviarEmail"
            Dim Respuesta As RespuestaDeliveries = Await GetRespuestaDeliveriesByTokenAsync(uriString, ruta, Token, model)
            Return Respuesta
        Catch ex As Exception
            Throw
        End Try
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' The obj argument is serialized as the JSON request body, so any model type can be posted
    ''' with the given bearer token.
    ''' </summary>
    Public Shared Async Function GetRespuestaDeliveriesByTokenAsync(ByVal uriString As String, ByVal ruta As String, ByVal token As String, obj As Object, Optional ByVal timeOut As TimeSpan = Nothing) As Task(Of RespuestaDeliveries)
        Try
            Dim requestHandler As HttpClientHandler = New HttpClientHandler()
            Using client = New HttpClient(requestHandler)
                Dim response As HttpResponseMessage

                ' Nothing for a TimeSpan equals zero, so an omitted or zero timeout becomes 15
                ' minutes; passing 30 seconds keeps 30 seconds.
                If timeOut = Nothing Then
                    client.Timeout = New TimeSpan(0, 0, 15, 0, 0)
                Else
                    client.Timeout = timeOut
                End If
                client.BaseAddress = New System.Uri(uriString)
                client.DefaultRequestHeaders.Accept.Clear()
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", token)
                response = Await client.PostAsJsonAsync(ruta, obj).ConfigureAwait(False)
                ' Only a 2xx status is deserialized; for example, a 404 or 500 falls through and
                ' returns Nothing, so callers must handle a Nothing result.
                If response.IsSuccessStatusCode Then
                    ' Obtiene el resultado 
                    Return JsonToRespuestaDeliveries(response)
                End If
                Return Nothing
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
End Namespace
