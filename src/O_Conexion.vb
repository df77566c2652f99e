' Wraps one connection string in a mutable object that the constructor sets and ConnectionString
' can replace at any time.
Namespace GalroRix
Public Class O_Conexion
    Private o_ConnectionString As String = Nothing

    Sub New(ConnectionString As String)
        o_ConnectionString = ConnectionString
    End Sub

    Public Property ConnectionString As String
        Get
            Return o_ConnectionString
        End Get
        Set(value As String)
            o_ConnectionString = value
        End Set
    End Property

End Class
End Namespace
