Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks.Task

Namespace GalroRix
''' <summary>
''' Guards Web API requests with HTTP Basic authentication and lets a request through in one of two
''' ways. The first is an existing ASP.NET session whose user is already authenticated. The second
''' is an Authorization header whose base64 payload, once passed through
''' EncryptDecryptHelper.DecryptWord, splits into a user and password equal to the two constants. On
''' a match, PutPrincipal sets a role-less principal on both the thread and the HttpContext before
''' the request goes on down the pipeline. A failed check returns 401 with a Basic challenge, and an
''' unexpected exception returns 401 without one.
''' </summary>
Public Class BasicAuthMessageHandler
    Inherits DelegatingHandler
    Friend Const USERHTTP As String = "<HTTP_USER>"
    Friend Const PASSWORDHTTP As String = "<HTTP_PASSWORD>"

    Protected Overrides Function SendAsync(request As HttpRequestMessage, cancellationToken As CancellationToken) As Task(Of HttpResponseMessage)
        Try
            Dim header As HttpRequestHeaders = request.Headers
            ' A missing session, user or identity makes the nullable test False, so the request
            ' falls through to the header check.
            If System.Web.HttpContext.Current?.Session IsNot Nothing AndAlso System.Web.HttpContext.Current.User?.Identity?.IsAuthenticated Then Return MyBase.SendAsync(request, cancellationToken)
            If header.Authorization IsNot Nothing AndAlso header.Authorization.Scheme = "Basic" Then
                ' An invalid base64 parameter or a Nothing one throws here, and the outer Catch
                ' turns that into a 401 with no challenge header.
                Dim credentials As String = Encoding.UTF8.GetString(Convert.FromBase64String(header.Authorization.Parameter))
                Dim user = ""
                Dim password = ""
                Try
                    credentials = EncryptDecryptHelper.DecryptWord(credentials)
                    ' Splits at the first colon, so "a:b:c" gives user "a" and password "b:c";
                    ' with no colon IndexOf is -1, Substring throws, and user and password stay
                    ' empty.
                    user = credentials.Substring(0, credentials.IndexOf(":"c))
                    password = credentials.Substring(credentials.IndexOf(":"c) + 1)
                Catch ex As Exception
                    Call LoggerHelper.Error("Excepción: " & ex.Message)
                End Try
                If user = USERHTTP AndAlso password = PASSWORDHTTP Then
                    ' No roles are given, so role checks on this principal fail.
                    Dim principal = New GenericPrincipal(New GenericIdentity(user), Nothing)
                    PutPrincipal(principal)
                    Return MyBase.SendAsync(request, cancellationToken)
                End If
            End If

            Dim unauthorized = New HttpResponseMessage(HttpStatusCode.Unauthorized) With {.RequestMessage = request}
            unauthorized.Headers.WwwAuthenticate.Add(New AuthenticationHeaderValue("Basic"))
            Return Task.FromResult(unauthorized)
        Catch ex As Exception
            Call LoggerHelper.Error("Excepción: " & ex.Message)
            Return Task.FromResult(New HttpResponseMessage(HttpStatusCode.Unauthorized) With {.RequestMessage = request})
        End Try


    End Function

    ''' <summary>
    ''' Sets both principals so code that reads Thread.CurrentPrincipal and code that reads
    ''' HttpContext.User see the same identity; outside ASP.NET only the thread is set.
    ''' </summary>
    Private Sub PutPrincipal(principal As IPrincipal)
        Thread.CurrentPrincipal = principal
        If System.Web.HttpContext.Current IsNot Nothing Then System.Web.HttpContext.Current.User = principal
    End Sub
End Class
End Namespace
