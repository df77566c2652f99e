Imports System.IO
Imports Ionic.Zlib
Namespace GalroRix
Friend Class DeCompressionHelper
    ''' <summary>
    ''' 解
    '''	</summary>
    Public Shared Function InflateByte(str() As Byte) As Byte()
        If str Is Nothing Then
            Return Nothing
        End If
        Using output As New MemoryStream()
            ' Deflate
            Try
                Using input As New DeflateStream(output, CompressionMode.Decompress, CompressionLevel.BestSpeed)
                    Try
                        input.Write(str, 0, str.Length)
                    Catch ex As Exception
                        Dim mess As String = ex.Message
                        Throw
                    End Try

                End Using
                Return output.ToArray()
            Catch ex As Exception
                Dim mess As String = ex.Message
                Throw
            End Try

        End Using
    End Function


End Class
End Namespace
