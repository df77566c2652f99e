Namespace GalroRix
''' <summary>
''' Request payload for a report delivery: report id, a date kept as text, content and a list of
''' file entries.
''' </summary>
Public Class PeticionDeliveries
    Sub New()
        ' Starts with an empty list so callers can Add without a Nothing check.
        Me.Fichero = New List(Of String)
    End Sub

    Public Property iD_Report As Integer

    Public Property Fecha As String
    Public Property Content As String

    Public Property Fichero As List(Of String)

    Public Sub New(idReport As Integer, fecha As String, content As String, ficheros As List(Of String))
        Me.Fichero = New List(Of String)
        Me.iD_Report = idReport
        Me.Fecha = fecha
        Me.Content = content
        ' Replaces the list made above with the caller's own list object, which may be Nothing.
        Me.Fichero = ficheros
    End Sub
End Class
End Namespace
