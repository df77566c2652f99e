Imports System.Xml.Linq

''' <summary>
''' These tests run AnalysisServicesHelper against Data Source localhost and database Ventas, and
''' read process times back through it.
''' </summary>
Public Class AnalysisServicesTests
    <Fact>
    Public Sub ProcesarCuboProcesaSusDimensionesYDejaLaFecha()
        Dim antes As Date = AnalysisServicesHelper.obtenerFechaUltimoProcesoCubo("localhost", "Ventas", "Ventas")
        ' The 20 ms pause makes the new process time strictly later than the one just read, even
        ' with a coarse clock.
        Threading.Thread.Sleep(20)
        AnalysisServicesHelper.procesarCube("localhost", "Ventas", "Ventas")
        Dim despues As Date = AnalysisServicesHelper.obtenerFechaUltimoProcesoCubo("localhost", "Ventas", "Ventas")
        Assert.True(despues > antes)
        ' The test reads the XML file directly because dimension times are only visible there.
        ' Processing the cube must stamp each dimension after antes and no later than the cube's
        ' own time.
        Dim cubo As XElement = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AnalysisServices.xml")).Descendants("cube").First(Function(c) c.@nombre = "Ventas")
        Assert.All(cubo.Elements("dimension"), Sub(d) Assert.True(Date.Parse(d.@ultimoProceso) <= despues AndAlso Date.Parse(d.@ultimoProceso) > antes))
    End Sub

    <Fact>
    Public Sub ProcesarDatabaseProcesaCadaCubo()
        Dim antes As Date = Date.Now
        AnalysisServicesHelper.procesarDatabase("localhost", "Ventas")
        ' Here no pause is taken, so >= is the check: processing the database must restamp every
        ' cube, both Ventas and Stock.
        Assert.True(AnalysisServicesHelper.obtenerFechaUltimoProcesoCubo("localhost", "Ventas", "Ventas") >= antes)
        Assert.True(AnalysisServicesHelper.obtenerFechaUltimoProcesoCubo("localhost", "Ventas", "Stock") >= antes)
    End Sub

    <Fact>
    Public Sub DatabaseOCuboDesconocidoSeRegistraConLaConexion()
        ' Even when the database is unknown, the connection string built from server and catalog
        ' must reach the log.
        Dim log As String = LogDe(Sub() Assert.ThrowsAny(Of Exception)(Sub() AnalysisServicesHelper.procesarDatabase("localhost", "NoExiste")))
        Assert.Contains("Conectando a: Provider=MSOLAP;Data Source=localhost;Initial Catalog=NoExiste", log)
        log = LogDe(Sub() Assert.ThrowsAny(Of Exception)(Function() AnalysisServicesHelper.obtenerFechaUltimoProcesoCubo("localhost", "Ventas", "NoExiste")))
        Assert.Contains("Conectando a: Provider=MSOLAP;Data Source=localhost;Initial Catalog=Ventas", log)
    End Sub

    <Fact>
    Public Sub UsuarioConClaveProcesaYConClaveErroneaNoConecta()
        Dim antes As Date = AnalysisServicesHelper.obtenerFechaUltimoProcesoCubo("localhost", "Ventas", "Stock")
        Threading.Thread.Sleep(20)
        ' Given a user and password, processing runs under that logon and must still update the
        ' time.
        AnalysisServicesHelper.procesarCube("localhost", "Ventas", "Stock", USUARIO, CLAVE_USUARIO)
        Assert.True(AnalysisServicesHelper.obtenerFechaUltimoProcesoCubo("localhost", "Ventas", "Stock") > antes)
        ' A wrong password must surface as a Win32Exception, the type Impersonator.Access throws
        ' when LogonUser fails. The connection line must still be logged.
        Dim log As String = LogDe(Sub() Assert.ThrowsAny(Of ComponentModel.Win32Exception)(Sub() AnalysisServicesHelper.procesarCube("localhost", "Ventas", "Ventas", USUARIO, "otra")))
        Assert.Contains("Conectando a: Provider=MSOLAP;Data Source=localhost;Initial Catalog=Ventas", log)
    End Sub
End Class
