Namespace GalroRix
''' <summary>
''' Delivery response holding a report id, a success flag that starts True, and a message.
''' </summary>
Public Class RespuestaDeliveries
    Sub New()
        Me.Success = True
    End Sub

    Public Property ID_Report As Integer

    Public Property Success As Boolean

    Public Property Message As String
End Class
End Namespace
