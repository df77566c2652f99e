' Controllers of the stand-in site (see Aplicacion.vb).
Imports System.Collections.Concurrent
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http

Namespace ServicioDatos
''' <summary>The data service: runs the decrypted SQL through SqlBase, reads files, answers URLs.</summary>
Public Class QuerysController
    Inherits ApiController

    <HttpPost, DeflateCompression>
    Public Function MyReader(peticion As WebDs.o_VarMyReader) As HttpResponseMessage
        Return Leer(peticion)
    End Function

    <HttpPost, DeflateCompression>
    Public Function MyReaderEstatistics(peticion As WebDs.o_VarMyReader) As HttpResponseMessage
        Return Leer(peticion)
    End Function

    <HttpPost, DeflateCompression>
    Public Function GetFile(peticion As WebDs.o_VarGetFile) As HttpResponseMessage
        Return Fichero(peticion)
    End Function

    <HttpPost, DeflateCompression>
    Public Function GetIcono(peticion As WebDs.o_VarGetFile) As HttpResponseMessage
        Return Fichero(peticion)
    End Function

    <HttpPost, DeflateCompression>
    Public Function GetUriConection(peticion As WebDs.o_RequestUrl) As HttpResponseMessage
        If Not ClaveValida(peticion.password) Then Return Request.CreateErrorResponse(HttpStatusCode.Forbidden, "Contraseña incorrecta")
        Dim url As String = ConfigurationManager.AppSettings("Url." & EncryptDecryptHelper.DecryptWord(peticion.applicationName))
        Return Request.CreateResponse(HttpStatusCode.OK, New WebDs.o_ResponseUrl With {.errorExist = url Is Nothing, .url = url})
    End Function

    Private Function Leer(peticion As WebDs.o_VarMyReader) As HttpResponseMessage
        If Not ClaveValida(peticion.password) Then Return Request.CreateErrorResponse(HttpStatusCode.Forbidden, "Contraseña incorrecta")
        Dim datos As New DataSet
        datos.Tables.Add(New SqlBase().getDataTable(EncryptDecryptHelper.DecryptWord(peticion.sql), {}, {}, peticion.tableName, peticion.toReader, Nothing))
        Return Request.CreateResponse(HttpStatusCode.OK, datos)
    End Function

    Private Function Fichero(peticion As WebDs.o_VarGetFile) As HttpResponseMessage
        If Not ClaveValida(peticion.password) Then Return Request.CreateErrorResponse(HttpStatusCode.Forbidden, "Contraseña incorrecta")
        Dim ruta As String = EncryptDecryptHelper.DecryptWord(peticion.filePath)
        If Not File.Exists(ruta) Then Return Request.CreateErrorResponse(HttpStatusCode.NotFound, "No existe " & ruta)
        Return New HttpResponseMessage(HttpStatusCode.OK) With {.Content = New ByteArrayContent(File.ReadAllBytes(ruta))}
    End Function

    Private Shared Function ClaveValida(password As String) As Boolean
        Return EncryptDecryptHelper.DecryptWord(password) = ConfigurationManager.AppSettings("ServicePassword")
    End Function
End Class

''' <summary>The deliveries API: issues tokens and answers what each posted request holds.</summary>
Public Class DeliveriesController
    Inherits ApiController

    Private Shared ReadOnly tokens As New ConcurrentDictionary(Of String, Date)

    <HttpPost>
    Public Function Token() As String
        Dim nuevo As String = Guid.NewGuid().ToString("N")
        tokens(nuevo) = Date.Now
        Return nuevo
    End Function

    <HttpPost>
    Public Function lanzarEnvio(peticion As PeticionDeliveries) As HttpResponseMessage
        Return Responder(peticion)
    End Function

    <HttpPost>
    Public Function enviarNotificacion(peticion As PeticionDeliveries) As HttpResponseMessage
        Return Responder(peticion)
    End Function

    <HttpPost>
    Public Function enviarEmail(peticion As PeticionDeliveries) As HttpResponseMessage
        Return Responder(peticion)
    End Function

    Private Function Responder(peticion As PeticionDeliveries) As HttpResponseMessage
        Dim autorizacion = Request.Headers.Authorization
        If autorizacion Is Nothing OrElse autorizacion.Scheme <> "Bearer" OrElse Not tokens.ContainsKey(autorizacion.Parameter) Then
            Return Request.CreateResponse(HttpStatusCode.Unauthorized)
        End If
        Dim ficheros As Integer = If(peticion.Fichero Is Nothing, 0, peticion.Fichero.Count)
        Return Request.CreateResponse(HttpStatusCode.OK, New RespuestaDeliveries With {
            .ID_Report = peticion.iD_Report,
            .Message = $"Recibido el informe {peticion.iD_Report} del {peticion.Fecha} con {ficheros} ficheros"})
    End Function
End Class
End Namespace
