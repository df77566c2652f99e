Imports System.Configuration
Imports System.Data.Common

Namespace GalroRix
''' <summary>
''' Runs a query and returns its rows as a DataTable. parametros and valores are paired by
''' position and sent as command parameters "@" &amp; name. With no O_Conexion, the connection named
''' "Default" in the program's configuration is opened; its providerName picks the ADO.NET provider.
''' </summary>
Public Class SqlBase
    Const CONEXION_POR_DEFECTO As String = "Default"

    Public Function getDataTable(query As String, parametros As String(), valores As Object(), tableName As String,
                                 toReader As Boolean, conexion As O_Conexion) As DataTable
        Try
            Dim porDefecto As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(CONEXION_POR_DEFECTO)
            Dim factoria As DbProviderFactory = DbProviderFactories.GetFactory(If(porDefecto Is Nothing, "System.Data.SqlClient", porDefecto.ProviderName))
            Using cn As DbConnection = factoria.CreateConnection()
                cn.ConnectionString = If(conexion Is Nothing, porDefecto.ConnectionString, conexion.ConnectionString)
                Using cmd As DbCommand = cn.CreateCommand()
                    cmd.CommandText = query
                    For i As Integer = 0 To parametros.Length - 1
                        Dim parametro As DbParameter = cmd.CreateParameter()
                        parametro.ParameterName = "@" & parametros(i)
                        parametro.Value = valores(i)
                        cmd.Parameters.Add(parametro)
                    Next
                    Dim tabla As New DataTable(tableName)
                    cn.Open()
                    If toReader Then
                        Using lector As DbDataReader = cmd.ExecuteReader()
                            tabla.Load(lector)
                        End Using
                    Else
                        Using adaptador As DbDataAdapter = factoria.CreateDataAdapter()
                            adaptador.SelectCommand = cmd
                            adaptador.Fill(tabla)
                        End Using
                    End If
                    Return tabla
                End Using
            End Using
        Catch ex As Exception
            LoggerHelper.Error("Error ejecutando la consulta " & tableName & ": " & ex.Message)
            Throw
        End Try
    End Function
End Class
End Namespace
