Namespace GalroRix
Public Class ConstUri

    Public Shared URISTRING As String = ""

End Class
End Namespace
