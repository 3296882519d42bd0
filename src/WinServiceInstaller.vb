' Installs or removes a .NET Windows service by running the framework's InstallUtil tool, and
' starts or stops it through ServiceController. InstallService first removes any service already
' registered under the same name, then installs and starts it, and then writes its description
' into the service's registry key. The returned text is InstallUtil's collected console output.
' InstallUtil is found under the ASP.NET 4.0 folder recorded in the registry, and each command
' runs hidden with a time limit.
Imports System.ServiceProcess
Imports System.IO
Imports System.Diagnostics

Imports Microsoft.Win32

Public Class WinServiceInstaller
    ''' <summary>
    ''' When the name is already registered, the uninstall output comes first in the returned text,
    ''' followed by the install output.
    ''' </summary>
    Public Function InstallService(ByVal sServiceExe As String, ByVal sServiceName As String, ByVal sDescription As String) As String
        Dim sResults As String = ""
        If IsServiceInstalled(sServiceName) Then
            sResults += UninstallService(sServiceExe, sServiceName)
        End If
        sResults += InstService(sServiceExe, sServiceName)
        UpdateServiceDescription(sServiceName, sDescription)

        Return sResults
    End Function
    Public Function UninstallService(ByVal sServiceExe As String, ByVal sServiceName As String) As String
        Dim sDotNetPath As String = GetDotNetPath()
        Dim sInstallUtil As String = sDotNetPath & "\InstallUtil.exe"
        If Not File.Exists(sInstallUtil) Then
            Throw New System.Exception("File does not exist: " & sInstallUtil)
        End If
        If Not File.Exists(sServiceExe) Then
            Throw New System.Exception("File does not exist: " & sServiceExe)
        End If

        Dim sResults As String
        ' The service is stopped, and the code waits for it, before InstallUtil /u runs.
        StopService(sServiceName)
        sResults = RunDosCommand(sInstallUtil, """" & sServiceExe & """ /u")

        Return sResults
    End Function

#Region "Service Management"
    Private Function IsServiceInstalled(ByVal sServiceName As String) As Boolean
        Try
            Dim serviceController As System.ServiceProcess.ServiceController
            serviceController = New System.ServiceProcess.ServiceController(sServiceName)
            Dim real_status As String = ""
            ' Constructing a ServiceController does not check the name, but reading Status does
            ' and throws when no such service exists; that exception is what turns into False.
            If serviceController.Status = System.ServiceProcess.ServiceControllerStatus.Running Then
                real_status = "Running"
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub UpdateServiceDescription(ByVal sServiceName As String, ByVal sDescription As String)
        Try
            Dim oKey As RegistryKey
            ' Opens the service's key under HKLM\System\CurrentControlSet\Services for writing. A
            ' missing key also lands in the empty catch, leaving the description unset.
            oKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("System").OpenSubKey("CurrentControlSet").OpenSubKey("Services").OpenSubKey(sServiceName, True)
            oKey.SetValue("Description", sDescription)
        Catch ex As Exception
            'Probably doesn't have permission to the key
        End Try
    End Sub

    Private Function InstService(ByVal sServiceExe As String, ByVal sServiceName As String) As String
        Dim sDotNetPath As String = GetDotNetPath()
        Dim sInstallUtil As String = sDotNetPath & "\InstallUtil.exe"
        If Not File.Exists(sInstallUtil) Then
            Throw New System.Exception("File does not exist: " & sInstallUtil)
        End If
        If Not File.Exists(sServiceExe) Then
            Throw New System.Exception("File does not exist: " & sServiceExe)
        End If

        ' The executable path is quoted so a path with spaces reaches InstallUtil as one argument.
        ' The service is then started without waiting for Running.
        Dim sResults As String = RunDosCommand(sInstallUtil, """" & sServiceExe & """")
        StartService(sServiceName)

        Return sResults
    End Function

    Private Sub StopService(ByVal sServiceName As String)
        Dim serviceController As System.ServiceProcess.ServiceController
        serviceController = New System.ServiceProcess.ServiceController(sServiceName)
        ' Only a service that accepts stop requests is stopped. WaitForStatus has no timeout here,
        ' so this blocks until Stopped is reached.
        If serviceController.CanStop Then
            serviceController.Stop()
            serviceController.WaitForStatus(ServiceControllerStatus.Stopped)
        End If
    End Sub

    Private Sub StartService(ByVal sServiceName As String)
        Dim serviceController As System.ServiceProcess.ServiceController
        serviceController = New System.ServiceProcess.ServiceController(sServiceName)
        serviceController.Start()
    End Sub
#End Region

#Region "CMD Execution"
    Private Function RunDosCommand(ByVal sFilePath As String, Optional ByVal sArguments As String = "") As String

        Dim iSeconds As Integer = 600 'we'll wait 10 minutes
        Dim p As Process
        p = New Process()
        p.StartInfo.UseShellExecute = False
        p.StartInfo.RedirectStandardOutput = True
        p.StartInfo.FileName = sFilePath
        p.StartInfo.Arguments = sArguments
        p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        p.StartInfo.CreateNoWindow = True

        p.Start()
        ' The output is read while the command runs, so a full pipe never blocks it.
        Dim oOutput As Threading.Tasks.Task(Of String) = p.StandardOutput.ReadToEndAsync()
        Try
            ' Waits up to 600 seconds. A process still running after that is killed, and an
            ' exception is raised.
            p.WaitForExit(iSeconds * 1000)

            If Not p.HasExited Then
                p.Kill()
                Throw New Exception("Command execution exceded 1 minute. " & sFilePath)
            End If

            Dim sCmdOutput As String = oOutput.Result

            ' A non-zero exit code counts as an error only when the tool printed nothing;
            ' otherwise its output is returned to the caller.
            If p.ExitCode <> 0 And sCmdOutput = "" Then
                Throw New Exception("Non-zero Exit Code: " & p.ExitCode & ". " & sFilePath)
            End If

            Return sCmdOutput
        Finally
            p.Close()
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns the Path of the first ASP.NET subkey whose name begins with "4.0" and whose folder
    ''' exists. When none matches it returns "", so the InstallUtil path becomes "\InstallUtil.exe"
    ''' and the callers' existence check throws.
    ''' </summary>
    Private Function GetDotNetPath() As String
        Dim sBase As String = "SOFTWARE\Microsoft\ASP.NET"
        Dim oAspNetKey As RegistryKey = Registry.LocalMachine.OpenSubKey(sBase, False)
        Dim aVersions As String() = oAspNetKey.GetSubKeyNames()
        'Since the .NET account may be on a user account, we need to get the path info from the registry
        For i As Integer = 0 To aVersions.Length - 1
            Dim sVersion As String = aVersions(i)
            If sVersion.Substring(0, 3) = "4.0" Then
                Dim oVersionKey As RegistryKey = oAspNetKey.OpenSubKey(sVersion)
                If Not oVersionKey.GetValue("Path") Is Nothing Then
                    Dim sNetFrameworkPath As String = oVersionKey.GetValue("Path")
                    If Directory.Exists(sNetFrameworkPath) Then
                        Return sNetFrameworkPath
                    End If
                End If
            End If
        Next
        Return ""
    End Function
End Class
