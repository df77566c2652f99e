Namespace GalroRix
''' <summary>
''' Holds one mutable string; the constructor stores its argument as given, and Str reads or
''' replaces it.
''' </summary>
Public Class StringModel
    Private _str As String

    Public Sub New(_str As String)
        Me._str = _str
    End Sub

    Public Property Str() As String
        Get
            Return Me._str
        End Get
        Set(ByVal value As String)
            Me._str = value
        End Set
    End Property
End Class
End Namespace
