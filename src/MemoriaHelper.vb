Imports System.Runtime

Namespace GalroRix
''' <summary>
''' Forces a full garbage collection and, by default, asks for the large object heap to be compacted
''' during it.
''' </summary>
Public Class MemoriaHelper
    Public Shared Sub ejecutaGC(Optional compactarMenoria As Boolean = True)
        Try
            If compactarMenoria Then
                ' CompactOnce applies to the next blocking full collection only, after which the
                ' setting goes back to Default.
                GCSettings.LargeObjectHeapCompactionMode = GCLargeObjectHeapCompactionMode.CompactOnce
            End If
            GC.Collect()
        Catch ex As Exception
            ' The original exception is replaced by a plain Exception with a fixed message.
            Throw New Exception("Error al lanzar GC.")
        End Try
    End Sub
End Class
End Namespace
