Namespace GalroRix
''' <summary>
''' Analysis Services takes Windows identities only: logon runs the following connection as the
''' user given, and logout ends that. An empty user keeps the current identity.
''' </summary>
Public Class HerramientasOlap
    Private Shared impersonacion As Impersonator

    Public Shared Sub logon(servidor As String, usuario As String, password As String)
        If usuario <> "" Then impersonacion = Impersonator.Access(servidor, "", usuario, password)
    End Sub

    Public Shared Sub logout()
        If impersonacion IsNot Nothing Then impersonacion.Dispose()
        impersonacion = Nothing
    End Sub
End Class
End Namespace
