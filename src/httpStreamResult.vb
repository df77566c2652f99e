Imports System.IO
Imports System.Net

Namespace GalroRix
Public Class httpStreamResult
    Implements IDisposable
    ''' <summary>
    ''' Assigning Nothing stores 0, which matches no HttpStatusCode member until a status is set.
    ''' </summary>
    Private o_httpStatus As HttpStatusCode = Nothing
    Private o_stream As Stream = Nothing

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposes the held stream and clears the field, so a second Dispose does nothing.
        If Me.o_stream IsNot Nothing Then
            Me.o_stream.Dispose()
            Me.o_stream = Nothing
        End If
    End Sub

    Public Sub New()

    End Sub
    Public Sub New(ByVal httpStatus As HttpStatusCode, ByVal stream As Stream)
        Me.o_httpStatus = httpStatus
        Me.o_stream = stream
    End Sub

    Public Property httpStatus() As HttpStatusCode
        Get
            Return Me.o_httpStatus
        End Get
        Set(ByVal value As HttpStatusCode)
            Me.o_httpStatus = value
        End Set
    End Property

    Public Property stream() As Stream
        Get
            Return Me.o_stream
        End Get
        Set(ByVal value As Stream)
            ' Replacing the stream does not dispose the previous one; only the stream held when
            ' Dispose runs is closed.
            Me.o_stream = value
        End Set
    End Property


End Class
End Namespace
