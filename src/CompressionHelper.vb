Imports System.IO
Imports Ionic.Zlib
Namespace GalroRix
Friend Class CompressionHelper

    ''' <summary>
    ''' 圧
    '''	</summary>
    Public Shared Function DeflateByte(data() As Byte) As Byte()
        ' Null input returns Nothing, not an empty array.
        If data Is Nothing Then
            Return Nothing
        End If
        Using output As New MemoryStream()
            ' DeflateStreamで解凍して下さい↓
            'GZipStreamでは解凍できません。。。
            Using input = New DeflateStream(output, CompressionMode.Compress, CompressionLevel.BestSpeed)
                input.Write(data, 0, data.Length)
            End Using
            ' Reached only after the inner Using disposes the DeflateStream, which flushes its
            ' last compressed block into output.
            Return output.ToArray()
        End Using
    End Function



End Class
End Namespace
