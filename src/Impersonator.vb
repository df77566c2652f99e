Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Principal

Namespace GalroRix
''' <summary>
''' Runs the code inside a Using block as another Windows user: Access logs the user on with
''' LogonUser and impersonates it, Dispose undoes the impersonation and closes the token.
''' </summary>
Public Class Impersonator
    Implements IDisposable

    ''' <summary>
    ''' NEW_CREDENTIALS (9) keeps the local identity and uses the given credentials only for
    ''' outbound network access. That logon type needs the WINNT50 provider (3).
    ''' </summary>
    Private Const LOGON32_LOGON_NEW_CREDENTIALS As Integer = 9
    Private Const LOGON32_PROVIDER_WINNT50 As Integer = 3

    <DllImport("advapi32.dll", SetLastError:=True)>
    Private Shared Function LogonUser(usuario As String, dominio As String, contraseña As String, tipoLogon As Integer,
                                      proveedor As Integer, ByRef token As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function CloseHandle(handle As IntPtr) As Boolean
    End Function

    Private token As IntPtr
    Private contexto As WindowsImpersonationContext

    ''' <summary>
    ''' servidor is used only in the error message.
    ''' </summary>
    Public Shared Function Access(servidor As String, dominio As String, usuario As String, contraseña As String) As Impersonator
        Dim resultado As New Impersonator
        If Not LogonUser(usuario, dominio, contraseña, LOGON32_LOGON_NEW_CREDENTIALS, LOGON32_PROVIDER_WINNT50, resultado.token) Then
            ' SetLastError on the import lets GetLastWin32Error read LogonUser's failure code
            ' here. That code becomes the Win32Exception the tests expect for a wrong password.
            Throw New Win32Exception(Marshal.GetLastWin32Error(), $"No se ha podido iniciar sesión como {dominio}\{usuario} para {servidor}")
        End If
        resultado.contexto = New WindowsIdentity(resultado.token).Impersonate()
        Return resultado
    End Function

    ''' <summary>
    ''' The context is undone before the token is closed. Both fields are reset afterwards, so a
    ''' second Dispose does nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If contexto IsNot Nothing Then contexto.Undo()
        If token <> IntPtr.Zero Then CloseHandle(token)
        contexto = Nothing
        token = IntPtr.Zero
    End Sub
End Class
End Namespace
