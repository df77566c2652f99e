' Stand-in for the remote data service and the deliveries API that the library calls: a small
' ASP.NET Web API site, hosted here by nginx and fastcgi-mono-server4. It loads the library's own
' BasicAuthMessageHandler and DeflateCompressionAttribute and does the work from its input.
Imports System.Net.Http
Imports System.Web
Imports System.Web.Http
Imports System.Web.Http.Dispatcher
Imports System.Web.Http.WebHost
Imports System.Web.Routing
Imports System.Web.SessionState

Namespace ServicioDatos
Public Class Aplicacion
    Inherits System.Web.HttpApplication

    Protected Sub Application_Start()
        LoggerHelper.init(Server.MapPath("~/bin/ConfiguracionLog4Net.xml"))
        GlobalConfiguration.Configure(AddressOf Registrar)
    End Sub

    Private Shared Sub Registrar(config As HttpConfiguration)
        ' Only these routes pass through the Basic credentials check, as a per-route handler.
        Dim autenticado As HttpMessageHandler = HttpClientFactory.CreatePipeline(New HttpControllerDispatcher(config), {New BasicAuthMessageHandler()})
        config.Routes.MapHttpRoute("Querys", "Querys/{action}", New With {.controller = "Querys"}, Nothing, autenticado)
        config.Routes.MapHttpRoute("Token", "usuarios/accesoPorUsuarioYPasswordDeli", New With {.controller = "Deliveries", .action = "Token"}, Nothing, autenticado)
        config.Routes.MapHttpRoute("Deliveries", "deliveries/{grupo}/{action}", New With {.controller = "Deliveries"})
        ' Every request carries an ASP.NET session, as on a host that turns sessions on for all.
        For Each ruta As Route In RouteTable.Routes.OfType(Of Route)()
            ruta.RouteHandler = New ConSesion()
        Next
    End Sub

    Private Class ConSesion
        Implements IRouteHandler
        Public Function GetHttpHandler(contexto As RequestContext) As IHttpHandler Implements IRouteHandler.GetHttpHandler
            Return New ManejadorConSesion(contexto.RouteData)
        End Function
    End Class

    Private Class ManejadorConSesion
        Inherits HttpControllerHandler
        Implements IRequiresSessionState
        Public Sub New(datos As RouteData)
            MyBase.New(datos)
        End Sub
    End Class
End Class
End Namespace
