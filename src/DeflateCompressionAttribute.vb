Imports System.Net.Http.Formatting
Imports System.Net.Http
Imports System.Web.Http.Filters
Imports System.Web.Http.Controllers
Imports System.Web


Namespace GalroRix
Public Class DeflateCompressionAttribute
    Inherits ActionFilterAttribute
    Public Overrides Sub OnActionExecuted(ByVal actContext As System.Web.Http.Filters.HttpActionExecutedContext)
        Dim content As Byte()

        Try
            ' With no response there is nothing to compress, and the base filter is skipped too.
            If actContext.Response Is Nothing Then Return
            ' Blocks on Result to read the whole body synchronously before compressing.
            content = If(actContext.Response.Content Is Nothing, Nothing, actContext.Response.Content.ReadAsByteArrayAsync().Result)
            ' A response without content gets an empty, uncompressed body.
            Dim deflated = If(content Is Nothing, New Byte() {}, CompressionHelper.DeflateByte(content))
            actContext.Response.Content = New ByteArrayContent(deflated)
            actContext.Response.Content.Headers.Remove("Content-Type")
            ' Tells the client to inflate the body; the Content-Type is then forced to
            ' application/json whatever the action returned.
            actContext.Response.Content.Headers.Add("Content-encoding", "deflate")
            actContext.Response.Content.Headers.Add("Content-Type", "application/json")
            MyBase.OnActionExecuted(actContext)
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
End Namespace
