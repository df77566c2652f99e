Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json

Namespace GalroRix
''' <summary>
''' Client of the data service. Relative routes go to ConstUri.URISTRING. Every request posts its
''' object as JSON with the Basic credentials that BasicAuthMessageHandler checks; comprimido asks
''' for a deflated answer, which is inflated here. A timeout of Nothing means 15 minutes.
''' </summary>
Public Class HttpManager
    ''' <summary>
    ''' One shared instance is enough because Enviar builds a new HttpClient on each call, so the
    ''' instance holds no state.
    ''' </summary>
    Public Shared ReadOnly Property Instance As New HttpManager

    ''' <summary>
    ''' Blocking on Result means a failure in Enviar reaches the caller wrapped in an
    ''' AggregateException. The body is read as UTF-8 JSON and parsed into a DataSet.
    ''' </summary>
    Public Function GetDataSet(ruta As String, obj As Object, comprimido As Boolean, Optional timeOut As TimeSpan = Nothing) As DataSet
        Using resultado As httpStreamResult = Enviar(ConstUri.URISTRING, ruta, obj, comprimido, timeOut).Result
            Return JsonConvert.DeserializeObject(Of DataSet)(New StreamReader(resultado.stream, Encoding.UTF8).ReadToEnd())
        End Using
    End Function

    ''' <summary>
    ''' The stream is not disposed here, so the caller owns it. It is a MemoryStream that is already
    ''' filled, so it outlives the disposed HttpClient.
    ''' </summary>
    Public Function GetStream(ruta As String, obj As Object, comprimido As Boolean, Optional timeOut As TimeSpan = Nothing) As Stream
        Return Enviar(ConstUri.URISTRING, ruta, obj, comprimido, timeOut).Result.stream
    End Function

    ''' <summary>
    ''' The route is fixed, and the body comes back as raw text. GetObjectAsync, by contrast, parses
    ''' it as a JSON string.
    ''' </summary>
    Public Function GetUriConection(obj As Object, comprimido As Boolean, Optional timeOut As TimeSpan = Nothing) As String
        Using resultado As httpStreamResult = Enviar(ConstUri.URISTRING, "Querys/GetUriConection", obj, comprimido, timeOut).Result
            Return New StreamReader(resultado.stream, Encoding.UTF8).ReadToEnd()
        End Using
    End Function

    ''' <summary>
    ''' Takes any base URI and never asks for compression.
    ''' </summary>
    Public Async Function GetObjectAsync(uriString As String, ruta As String, obj As Object, Optional timeOut As TimeSpan = Nothing) As Task(Of String)
        Using resultado As httpStreamResult = Await Enviar(uriString, ruta, obj, False, timeOut).ConfigureAwait(False)
            Return JsonConvert.DeserializeObject(Of String)(New StreamReader(resultado.stream, Encoding.UTF8).ReadToEnd())
        End Using
    End Function

    Private Async Function Enviar(uriString As String, ruta As String, obj As Object, comprimido As Boolean, timeOut As TimeSpan) As Task(Of httpStreamResult)
        Try
            Using client As New HttpClient()
                ' Nothing for a TimeSpan is TimeSpan.Zero, so an explicit zero timeout also
                ' becomes 15 minutes.
                client.Timeout = If(timeOut = Nothing, New TimeSpan(0, 0, 15, 0, 0), timeOut)
                client.BaseAddress = New Uri(uriString)
                ' The USERHTTP:PASSWORDHTTP pair goes through EncryptWord first, and the Base64 of
                ' that encrypted text's UTF-8 bytes becomes the Basic parameter.
                Dim credenciales As String = EncryptDecryptHelper.EncryptWord(BasicAuthMessageHandler.USERHTTP & ":" & BasicAuthMessageHandler.PASSWORDHTTP)
                client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(credenciales)))
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                ' Inflation further down is keyed on this same flag, not on the response's
                ' Content-Encoding header.
                If comprimido Then client.DefaultRequestHeaders.AcceptEncoding.Add(New StringWithQualityHeaderValue("deflate"))
                Dim response As HttpResponseMessage = Await client.PostAsJsonAsync(ruta, obj).ConfigureAwait(False)
                ' A non-2xx status throws HttpRequestException, which is caught below, logged and
                ' rethrown.
                response.EnsureSuccessStatusCode()
                Dim datos As Byte() = Await response.Content.ReadAsByteArrayAsync().ConfigureAwait(False)
                If comprimido Then datos = DeCompressionHelper.InflateByte(datos)
                ' The whole body is buffered in memory so the result stays readable after the
                ' Using block disposes the client.
                Return New httpStreamResult(response.StatusCode, New MemoryStream(datos))
            End Using
        Catch ex As Exception
            ' The log line joins the base URI and the route with no separator, then rethrows with
            ' the original stack.
            LoggerHelper.Error($"Error llamando a {uriString}{ruta}: {ex.Message}")
            Throw
        End Try
    End Function
End Class
End Namespace
