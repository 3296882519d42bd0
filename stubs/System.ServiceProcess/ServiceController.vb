' Stand-in for the Windows service manager (System.ServiceProcess.ServiceController). A service
' exists when HKLM\SYSTEM\CurrentControlSet\Services\<name> does, as InstallUtil leaves it; its
' state is the key's Status value. Each change is flushed at once, since InstallUtil works on the
' same keys from another process. Only the members GalriTra calls.
Imports Microsoft.Win32

Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController
        Private ReadOnly sName As String

        Public Sub New(ByVal name As String)
            sName = name
        End Sub

        Private Function OpenKey(ByVal bWritable As Boolean) As RegistryKey
            Dim oKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & sName, bWritable)
            If oKey Is Nothing Then Throw New InvalidOperationException("Service " & sName & " was not found on computer '.'.")
            Return oKey
        End Function

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Using oKey As RegistryKey = OpenKey(False)
                    Return CType([Enum].Parse(GetType(ServiceControllerStatus), CStr(oKey.GetValue("Status", "Stopped"))), ServiceControllerStatus)
                End Using
            End Get
        End Property

        Public ReadOnly Property CanStop As Boolean
            Get
                Return Status = ServiceControllerStatus.Running
            End Get
        End Property

        ''' <summary>
        ''' Start and Stop only write the Status value, so no service code runs and the state
        ''' changes at once, with no StartPending or StopPending step, unlike the Windows service
        ''' manager.
        ''' </summary>
        Private Sub SetStatus(ByVal eStatus As ServiceControllerStatus)
            Using oKey As RegistryKey = OpenKey(True)
                oKey.SetValue("Status", eStatus.ToString())
                oKey.Flush()
            End Using
        End Sub

        Public Sub [Stop]()
            If Not CanStop Then Throw New InvalidOperationException("Cannot stop " & sName & " service on computer '.'.")
            SetStatus(ServiceControllerStatus.Stopped)
        End Sub

        Public Sub Start()
            If Status = ServiceControllerStatus.Running Then Throw New InvalidOperationException("An instance of the service is already running.")
            SetStatus(ServiceControllerStatus.Running)
        End Sub

        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus)
            Do Until Status = desiredStatus
                Threading.Thread.Sleep(250)
            Loop
        End Sub
    End Class
End Namespace
