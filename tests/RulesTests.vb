' The classes the setup windows and Live Update rest on, and the calls that have no caller inside the program.
Imports Microsoft.Win32

Public Class RulesTests
    Public Sub EncoderRoundTripsAndLicenceServerRefusesAnOrderNumber()
        Dim oEncoder As New GalriTra.Encoder
        Assert.Equal("", oEncoder.Encrypt(""))
        ' Pins the exact output: 24 characters give 48 hex digits, two per character, and
        ' SetupTests decrypts a row holding this same text.
        Assert.Equal("B2A8BEB9B5ADB495A295A482D2D6EACEE7B4D5CCA0C9E0BF", oEncoder.Encrypt("MELTAZO2000/msxisapi.dll"))
        ' Non-ASCII and slash characters must survive the round trip too.
        Assert.Equal("Zürich ~/\", oEncoder.Decrypt(oEncoder.Encrypt("Zürich ~/\")))
        ' The licence server's refusal returns False and also shows a box to the user.
        Assert.False(New GalriTra.FormPoster().IsValidOrderNumber("RP-1001", Run.Machine))
        Assert.Equal({"Order number is not valid."}, Messages)
    End Sub

    Public Sub SettingsUpdateTheirRowOrInsertIt()
        Dim oForm As New GalriTra.frmGalriTra
        ' Called twice for one user name: the second call must update that row, not add another,
        ' and store the new password encrypted.
        CallPrivate(oForm, "UpdateUser", "guest", "PORTAL\guest", "g1")
        CallPrivate(oForm, "UpdateUser", "guest", "PORTAL\guest2", "g2")
        Assert.Equal("1", Sql("SELECT count(*) FROM AppUser WHERE UserName = 'guest'"))
        Assert.Equal("PORTAL\guest2", Sql("SELECT NtUserId FROM AppUser WHERE UserName = 'guest'"))
        Assert.Equal("g2", Decrypt(Sql("SELECT NtPassword FROM AppUser WHERE UserName = 'guest'")))
    End Sub

    Public Sub AppPoolIsCreatedAndAssigned()
        Stubs.Seed.SeedMetabase(Run.Folder, Run.Portal)
        Dim oForm As New GalriTra.frmMeltazo2005
        ' With its last argument True, the pool must come out with Enable32BitAppOnWin64 set.
        CallPrivate(oForm, "CreateAppPool", "Win2008", "meltazo2014", True)
        CallPrivate(oForm, "AssignVDirToAppPool", "meltazo2014", "meltazo2014")
        Assert.Equal("True", CStr(New System.DirectoryServices.DirectoryEntry("IIS://localhost/W3SVC/AppPools/meltazo2014").Properties("Enable32BitAppOnWin64")(0)))
        Assert.Equal("meltazo2014", VDirProperty("meltazo2014", "AppPoolId"))
    End Sub

    Public Sub ServiceIsInstalledThenReinstalledWithItsDescription()
        Dim sExe As String = Path.Combine(Run.Folder, "svc/TestScheduler.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(sExe))
        File.WriteAllText(sExe, "service")
        Dim oInstaller As New GalriTra.WinServiceInstaller
        Assert.True(oInstaller.InstallService(sExe, "TestScheduler", "First").Contains("successfully installed"))
        ' Installing over an existing service must remove it first and report both steps.
        Dim sOutput As String = oInstaller.InstallService(sExe, "TestScheduler", "Second")
        Assert.True(sOutput.Contains("successfully removed") AndAlso sOutput.Contains("successfully installed"), sOutput)
        Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\TestScheduler")
            ' Registry values read in the order of the expected array: path, state and the second
            ' description.
            Assert.Equal({sExe, "Running", "Second"}, {"ImagePath", "Status", "Description"}.Select(Function(s) CStr(oKey.GetValue(s))))
        End Using
    End Sub

    Public Sub ServiceInstallsWithAnInstallUtilThatWritesMoreThanAPipeHolds()
        Const sAspNet As String = "SOFTWARE\Microsoft\ASP.NET\4.0.30319.0"
        ' InstallUtil's folder as the ASP.NET 4 key records it; the key is repointed at the
        ' wrapper below and restored in the Finally.
        Dim sInstallUtil As String = CStr(Registry.LocalMachine.OpenSubKey(sAspNet).GetValue("Path"))
        Dim sVerbose As String = Path.Combine(Run.Folder, "verbose/InstallUtil.exe")
        Dim sExe As String = Path.Combine(Run.Folder, "svc/VerboseScheduler.exe")
        Directory.CreateDirectory(Path.GetDirectoryName(sVerbose))
        Directory.CreateDirectory(Path.GetDirectoryName(sExe))
        File.WriteAllText(sExe, "service")
        ' InstallUtil's stand-in, started after 200 kB of output, as a verbose installer writes.
        File.WriteAllText(sVerbose, "#!/bin/sh" & vbLf & "head -c 200000 /dev/zero | tr '\0' '.'" & vbLf &
                          "exec mono '" & sInstallUtil & "/InstallUtil.exe' ""$@""" & vbLf)
        ' The wrapper must be executable for the installer to start it.
        Process.Start("chmod", "+x " & sVerbose).WaitForExit()
        Registry.LocalMachine.OpenSubKey(sAspNet, True).SetValue("Path", Path.GetDirectoryName(sVerbose))
        Try
            Dim sOutput As String = ""
            ' A background thread, so a stuck install cannot hang the run; a child blocks once its
            ' output fills an unread pipe.
            Dim oInstall As New Threading.Thread(Sub() sOutput = New GalriTra.WinServiceInstaller().InstallService(sExe, "VerboseScheduler", "Verbose")) With {.IsBackground = True}
            oInstall.Start()
            ' Join's timeout turns a hang into a failure after a minute.
            Assert.True(oInstall.Join(60000), "installed within a minute")
            ' Over 200000 characters means all output was captured, the wrapper's dots included; a
            ' failure shows only the last 200.
            Assert.True(sOutput.Length > 200000 AndAlso sOutput.Contains("successfully installed"), sOutput.Substring(Math.Max(0, sOutput.Length - 200)))
        Finally
            Registry.LocalMachine.OpenSubKey(sAspNet, True).SetValue("Path", sInstallUtil)
        End Try
    End Sub

    Public Sub UninstallArgumentGoesToMsiexecWithoutAWindow()
        Dim oInfo As New ProcessStartInfo("mono", """" & Path.Combine(Run.Portal, "GalriTra.exe") & """ /u=setup.msi") With {.UseShellExecute = False, .RedirectStandardError = True}
        Using oProcess As Process = Process.Start(oInfo)
            ' Read to the end before waiting, so a full stderr pipe cannot keep the child from
            ' exiting.
            Dim sError As String = oProcess.StandardError.ReadToEnd()
            Assert.True(oProcess.WaitForExit(30000), "exited")
            ' msiexec cannot be had here: its start fails, before any window is made.
            Assert.True(sError.Contains("Process.Start") AndAlso sError.Contains("frmConfiguration..ctor") AndAlso Not sError.Contains("InitializeComponent"), sError)
        End Using
    End Sub
End Class
