''' <summary>
''' Exercises EnviosPortalHelper against the deliveries API with four cases: a launch with two
''' files, a missing file, the notification and email calls, and a bearer token the server never
''' issued. The expected messages echo the report id, date and file count in
''' DeliveriesController.Responder's wording.
''' </summary>
Public Class EnviosPortalTests
    <Fact>
    Public Sub LanzarEnvioConDosFicheros()
        Dim ficheros = {Path.GetTempFileName(), Path.GetTempFileName()}.ToList()
        Dim respuesta As RespuestaDeliveries = EnviosPortalHelper.LanzarEnvioAsync(7, "20240315", ficheros).Result
        Assert.Equal(7, respuesta.ID_Report)
        Assert.True(respuesta.Success)
        Assert.Equal("Recibido el informe 7 del 20240315 con 2 ficheros", respuesta.Message)
    End Sub

    <Fact>
    Public Sub FicheroQueNoExisteSeRegistraYLanza()
        Dim falta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".csv")
        Dim ex As AggregateException = Nothing
        ' Result wraps the async failure in an AggregateException, so the FileNotFoundException is
        ' its inner exception. The missing path must also appear in the log.
        Dim log As String = LogDe(Sub() ex = Assert.Throws(Of AggregateException)(Function() EnviosPortalHelper.LanzarEnvioAsync(7, "20240315", {falta}.ToList()).Result))
        Assert.IsType(Of FileNotFoundException)(ex.InnerException)
        Assert.Contains("Fichero no encontrado: " & falta, log)
    End Sub

    <Fact>
    Public Sub NotificacionYEmailDevuelvenLaRespuesta()
        Dim envios As New EnviosPortalHelper()
        Dim notificacion As RespuestaDeliveries = envios.EnviarNotificacion(8, "20240315", "ventas.csv").Result
        Assert.Equal(8, notificacion.ID_Report)
        ' A single file name gives a count of 1, because Responder counts the entries in Fichero.
        Assert.Equal("Recibido el informe 8 del 20240315 con 1 ficheros", notificacion.Message)
        Assert.Equal("Recibido el informe 9 del 20240316 con 1 ficheros", envios.EnviarEmail(9, "20240316", "ventas.csv").Result.Message)
    End Sub

    <Fact>
    Public Sub TokenNoEmitidoDaNothing()
        Dim peticion As New PeticionDeliveries(7, "20240315", Nothing, New List(Of String))
        ' The controller answers 401 for a token missing from its dictionary. The helper is
        ' expected to return Nothing rather than throw.
        Assert.Null(EnviosPortalHelper.GetRespuestaDeliveriesByTokenAsync(ConstUri.URISTRING, "/deliveries/informes/lanzarEnvio", "inventado", peticion).Result)
    End Sub
End Class
