Imports System.IO
Imports Ionic.Zlib
Namespace GalroRix
Friend Class DeCompressionHelper
    ''' <summary>
    ''' 解
    '''	</summary>
    Public Shared Function InflateByte(data() As Byte) As Byte()
        If data Is Nothing Then
            Return Nothing
        End If
        Using output As New MemoryStream()
            ' Deflate
            Try
                ' In Decompress mode this stream inflates whatever is written to it and writes the
                ' plain bytes into output, the reverse of CompressionHelper.DeflateByte.
                Using input As New DeflateStream(output, CompressionMode.Decompress, CompressionLevel.BestSpeed)
                    Try
                        input.Write(data, 0, data.Length)
                    Catch ex As Exception
                        Throw
                    End Try

                End Using
                ' Must follow the inner Using, whose disposal finishes inflating; input that is
                ' not raw deflate data throws and is rethrown unchanged.
                Return output.ToArray()
            Catch ex As Exception
                Throw
            End Try

        End Using
    End Function


End Class
End Namespace
