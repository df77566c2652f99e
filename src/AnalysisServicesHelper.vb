' Runs Analysis Services jobs through AMO, with each shared method opening its own Server
' connection from a host and catalog, doing one task and disposing the connection in Finally.
' procesarDatabase fully reprocesses a whole database, procesarCube refreshes each dimension of
' one cube before loading the cube's data, and obtenerFechaUltimoProcesoCubo reads when a cube was
' last processed. Every method calls HerramientasOlap.logon before connecting and
' HerramientasOlap.logout in Finally, so the logout runs on success and failure alike. Errors are
' logged with the connection string and rethrown with a bare Throw, which keeps the original stack
' trace.
Imports log4net
Imports Microsoft.AnalysisServices
Imports Ionic.Zip


Namespace GalroRix
Public Class AnalysisServicesHelper

    Public Shared Sub procesarDatabase(server$, database$)
        Dim olapServer As Microsoft.AnalysisServices.Server = New Microsoft.AnalysisServices.Server()
        Dim connectionString$ = $"Provider=MSOLAP;Data Source={server};Initial Catalog={database}"
        Try
            HerramientasOlap.logon(server, "", "")
            olapServer.Connect(connectionString)

            ' FindByName returns Nothing for an unknown database name, which makes this line
            ' throw; that exception is logged and rethrown like any other.
            olapServer.Databases.FindByName(database).Process(ProcessType.ProcessFull)
            olapServer.Dispose()
        Catch ex As Exception
            LoggerHelper.Error("Conectando a: " & connectionString & vbCrLf & ex.Message)
            Throw
        Finally
            olapServer.Dispose()
            HerramientasOlap.logon(server, "", "")
            HerramientasOlap.logout()

        End Try
    End Sub

    Public Shared Sub procesarCube(server$, database$, cube$, Optional usuario$ = "", Optional password$ = "")
        Dim olapServer As Microsoft.AnalysisServices.Server = New Microsoft.AnalysisServices.Server()
        Dim connectionString$ = $"Provider=MSOLAP;Data Source={server};Initial Catalog={database}"
        Try
            HerramientasOlap.logon(server, usuario, password)
            olapServer.Connect(connectionString)

            Dim db As Microsoft.AnalysisServices.Database = olapServer.Databases.FindByName(database)

            ' Dimensions are updated first so that the cube's data load in the next step sees
            ' their current members.
            For Each dimension As CubeDimension In db.Cubes(cube).Dimensions
                dimension.Dimension.Process(ProcessType.ProcessUpdate)
            Next
            db.Cubes(cube).Process(ProcessType.ProcessData)
        Catch ex As Exception
            LoggerHelper.Error("Conectando a: " & connectionString & vbCrLf & ex.Message)
            Throw
        Finally
            olapServer.Dispose()
            HerramientasOlap.logout()

        End Try
    End Sub

    Public Shared Function obtenerFechaUltimoProcesoCubo(server$, database$, cube$) As Date
        Dim olapServer As Microsoft.AnalysisServices.Server = New Microsoft.AnalysisServices.Server()
        Dim connectionString$ = $"Provider=MSOLAP;Data Source={server};Initial Catalog={database}"
        Try
            HerramientasOlap.logon(server, "", "")
            olapServer.Connect(connectionString)

            Dim fecha As Date = olapServer.Databases.FindByName(database).Cubes(cube).LastProcessed

            Return fecha
        Catch ex As Exception
            LoggerHelper.Error("Conectando a: " & connectionString & vbCrLf & ex.Message)
            Throw
        Finally
            olapServer.Dispose()
            HerramientasOlap.logout()

        End Try
    End Function

End Class
End Namespace
