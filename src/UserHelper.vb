''' <summary>
''' Checks a user name, password and domain against Windows through the advapi32 LogonUser call with
''' a network logon. A True result means the credentials were accepted, and the token that comes
''' back is closed at once because only the yes/no answer is used.
''' </summary>
Public Class UserHelper
    Private Const LOGON32_LOGON_INTERACTIVE As Long = 2
    Private Const LOGON32_LOGON_NETWORK As Long = 3
    Private Const LOGON32_PROVIDER_DEFAULT As Long = 0

    Private Const LOGON32_PROVIDER_WINNT50 As Long = 3
    Private Const LOGON32_PROVIDER_WINNT40 As Long = 2
    Private Const LOGON32_PROVIDER_WINNT35 As Long = 1

    Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As [String], _
                 ByVal lpszDomain As [String], ByVal lpszPassword As [String], _
                 ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, _
                 ByRef phToken As IntPtr) As Boolean

    Private Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As IntPtr) As Boolean

    Public Function ValidateLogin(ByVal Username As String, _
            ByVal Password As String, _
            ByVal Domain As String) As Boolean


        ' initialize tokens
        Dim pExistingTokenHandle As IntPtr = New IntPtr(0)


        ' The token handle is closed only on success, since LogonUser hands back a usable token
        ' only when it succeeds.
        If LogonUser(Username, Domain, Password, LOGON32_LOGON_NETWORK, LOGON32_PROVIDER_DEFAULT, pExistingTokenHandle) Then
            CloseHandle(pExistingTokenHandle)
            Return True
        Else
            Return False
        End If
    End Function

End Class
