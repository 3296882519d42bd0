Imports System, System.Globalization, System.Net, System.Security.Permissions
Imports Microsoft.Win32, System.Runtime.InteropServices

Public Class ComputerInfo
    ''' <summary>
    ''' These public fields are filled once by the constructor and then read by
    ''' FormPoster.LogInstallation as form values.
    ''' </summary>
    Public sMachineName, sUserName, sDomainName, sOSVersion, sVersion As String
    Public sIpAddress As String
    Public sRegisteredOrg, sRegisteredOwner As String
    Public sCulture As String

    ''' <summary>
    ''' Every field is captured at construction time. GetCurrentIp performs a DNS lookup, so a
    ''' failing name resolution makes the constructor throw.
    ''' </summary>
    Public Sub New()
        sMachineName = Environment.MachineName
        sUserName = Environment.UserName
        sDomainName = Environment.UserDomainName
        sOSVersion = Environment.OSVersion.ToString
        sVersion = Environment.Version.ToString
        sIpAddress = GetCurrentIp()
        sRegisteredOrg = GetRegisteredOrg()
        sRegisteredOwner = GetRegisteredOwner()
        sCulture = Globalization.CultureInfo.CurrentUICulture.ToString

        sMachineName = Environment.MachineName
        sUserName = Environment.UserName
        sDomainName = Environment.UserDomainName
        sOSVersion = Environment.OSVersion.ToString
        sVersion = Environment.Version.ToString
        sIpAddress = GetCurrentIp()
        sRegisteredOrg = GetRegisteredOrg()
        sRegisteredOwner = GetRegisteredOwner()
        sCulture = Globalization.CultureInfo.CurrentUICulture.ToString
    End Sub

    ''' <summary>
    ''' Returns True when pointers are 8 bytes, meaning a 64-bit process, or when a 4-byte process
    ''' is reported by Windows as running under WOW64. Any exception during the check yields False.
    ''' </summary>
    Public Function Is64Bit() As Boolean
        Try
            ' Check if we are running on a 64 bit operating system. 
            If IntPtr.Size = 8 OrElse (IntPtr.Size = 4 AndAlso Is32BitProcessOn64BitProcessor()) Then
                Return True
            End If

            ' We are not running in 64 bit environment
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Function Is32BitProcessOn64BitProcessor() As Boolean
        Dim result As Boolean
        ' IsWow64Process writes its answer into result by reference. The call's own success flag
        ' is ignored, so a failed call leaves result False.
        IsWow64Process(Process.GetCurrentProcess().Handle, result)
        Return result
    End Function

    ''' <summary>
    ''' Prefers the machine-wide owner name recorded by Windows. The per-user setup value is read
    ''' only when the first read gives empty or Nothing; GetRegisteredOrg follows the same two-step
    ''' order.
    ''' </summary>
    Private Function GetRegisteredOwner() As String
        Dim sRegOwner As String
        sRegOwner = ReadRegistry("HKEY_LOCAL_MACHINE", "SOFTWARE\Microsoft\Windows NT\CurrentVersion", "RegisteredOwner")
        If sRegOwner = "" Then
            sRegOwner = ReadRegistry("HKEY_CURRENT_USER", "Software\Microsoft\MS Setup (ACME)\User Info", "DefName")
        End If
        Return sRegOwner
    End Function

    Private Function GetRegisteredOrg() As String
        Dim sRegOrg As String
        sRegOrg = ReadRegistry("HKEY_LOCAL_MACHINE", "SOFTWARE\Microsoft\Windows NT\CurrentVersion", "RegisteredOrganization")
        If sRegOrg = "" Then
            sRegOrg = ReadRegistry("HKEY_CURRENT_USER", "Software\Microsoft\MS Setup (ACME)\User Info", "DefCompany")
        End If
        Return sRegOrg
    End Function

    Private Function GetCurrentIp() As String

        ' Resolves the local machine name and returns the first listed address, which may be IPv4
        ' or IPv6 depending on resolver order. Returns "" when the list is empty.
        Dim heipadd As IPHostEntry = Dns.GetHostEntry(Environment.MachineName)
        Dim aryIPa As IPAddress() = heipadd.AddressList
        If aryIPa.Length > 0 Then
            Return aryIPa(0).ToString()
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' sHive must match one of the two handled names exactly. Any other text leaves regKey Nothing,
    ''' and the function returns "".
    ''' </summary>
    Private Function ReadRegistry(ByVal sHive As String, ByVal sSubKey As String, ByVal sKey As String) As String


        Dim regKey As RegistryKey
        Dim sVal As String

        sVal = ""
        regKey = Nothing
        Select Case sHive
            Case "HKEY_LOCAL_MACHINE"
                regKey = registry.LocalMachine.OpenSubKey(sSubKey, False)
            Case "HKEY_CURRENT_USER"
                regKey = Registry.CurrentUser.OpenSubKey(sSubKey, False)
            Case Else
        End Select
        If Not regKey Is Nothing Then
            ' A missing value yields Nothing, which compares equal to "" in the callers' fallback
            ' checks.
            sVal = regKey.GetValue(sKey)
            regKey.Close()
        End If
        Return sVal

    End Function

    Private Declare Auto Function IsWow64Process Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByRef lpSystemInfo As Boolean) As Boolean

End Class
