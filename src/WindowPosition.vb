Imports System.Windows.Forms
Imports Microsoft.Win32
Namespace GalroRix
''' <summary>
''' Saves and restores a form's window state and normal bounds in the current user's registry under
''' one value, "WindowsPosition". It uses a caller-given key or a default built from the form's
''' namespace and name. The value is stored as five comma-separated integers, and restoring applies
''' it only when exactly five parse. Registry errors are swallowed in both directions.
''' </summary>
Public Class WindowPosition

    Public Shared Sub SaveWindowPosition(ByVal frm As Form, Optional ByVal regKeyName As String = Nothing)
        ' When minimized or maximized, RestoreBounds gives the normal-size rectangle, so that is
        ' what gets saved.
        Dim rc As Rectangle = If(frm.WindowState = FormWindowState.Normal, frm.DesktopBounds, frm.RestoreBounds)
        Dim rk As RegistryKey = Nothing
        If regKeyName Is Nothing Then
            ' Save and restore build the same default path, so they must stay in step.
            regKeyName = "Software\" & frm.GetType.Namespace & "\" & frm.Name
        End If
        Try
            rk = My.Computer.Registry.CurrentUser.OpenSubKey(regKeyName, True)
            If rk Is Nothing Then
                rk = My.Computer.Registry.CurrentUser.CreateSubKey(regKeyName)
            End If
            ' Format is state,left,top,width,height, for example "0,100,50,800,600" for a Normal
            ' window.
            rk.SetValue("WindowsPosition", String.Format("{0},{1},{2},{3},{4}", CInt(frm.WindowState), rc.Left, rc.Top, rc.Width, rc.Height))
            rk.Close()
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Sub RestoreWindowPosition(ByVal frm As Form, Optional ByVal regKeyName As String = Nothing)
        If regKeyName Is Nothing Then
            regKeyName = "Software\" & frm.GetType.Namespace & "\" & frm.Name
        End If
        Try
            Dim rk As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(regKeyName, True)
            Dim strPos As String
            Dim values As List(Of Integer)
            If rk IsNot Nothing Then
                strPos = rk.GetValue("WindowsPosition", String.Empty)
                If Not String.IsNullOrEmpty(strPos) Then
                    ' A non-numeric entry makes Integer.Parse throw; the Catch then leaves the
                    ' form untouched.
                    values = strPos.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Integer.Parse(s)).ToList()
                    If values.Count = 5 Then
                        ' Bounds are set before the state, so a saved Maximized form gets its
                        ' normal bounds first.
                        frm.SetBounds(values(1), values(2), values(3), values(4))
                        frm.WindowState = CType(values(0), FormWindowState)
                    End If
                End If
                rk.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
