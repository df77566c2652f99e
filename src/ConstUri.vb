Namespace GalroRix
Public Class ConstUri

    ''' <summary>
    ''' Read from app settings once by the shared initializer.
    ''' </summary>
    Public Shared URISTRING As String = New ReadAppSettings().ReadappSetting_model().UriString

End Class
End Namespace
