' Stand-in for the .NET Framework's InstallUtil.exe: "<exe>" installs the service named after the
' exe (HKLM\SYSTEM\CurrentControlSet\Services\<name>, ImagePath, stopped), "<exe>" /u removes it.
Imports Microsoft.Win32

Module InstallUtil
    Function Main(ByVal args As String()) As Integer
        Dim sExe As String = args(0)
        Dim sName As String = Path.GetFileNameWithoutExtension(sExe.Replace("\", "/"))
        Const sServices As String = "SYSTEM\CurrentControlSet\Services"
        Dim bExists As Boolean = Registry.LocalMachine.OpenSubKey(sServices & "\" & sName) IsNot Nothing
        If args.Length > 1 AndAlso args(1).ToLower() = "/u" Then
            Console.WriteLine("Removing service " & sName & "...")
            If Not bExists Then
                Console.WriteLine("An exception occurred during the uninstallation: The specified service does not exist as an installed service.")
                Return 1
            End If
            Registry.LocalMachine.DeleteSubKeyTree(sServices & "\" & sName)
            Console.WriteLine("Service " & sName & " was successfully removed from the system.")
        Else
            Console.WriteLine("Installing service " & sName & "...")
            If bExists Then
                Console.WriteLine("An exception occurred during the Install phase: The specified service already exists.")
                Return 1
            End If
            Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey(sServices & "\" & sName)
                oKey.SetValue("ImagePath", sExe)
                oKey.SetValue("Status", "Stopped")
                oKey.Flush()
            End Using
            Console.WriteLine("Service " & sName & " has been successfully installed.")
        End If
        Return 0
    End Function
End Module
