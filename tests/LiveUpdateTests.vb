' Live Update (frmLiveUpdate), opened behind the licence check as frmConfiguration opens it.
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports Microsoft.Win32

Public Class LiveUpdateTests
    ''' <summary>
    ''' Named after build 101, as the form names its proposed new folder; OpenLiveUpdate deletes it,
    ''' so only the refusal case that creates it meets an existing one.
    ''' </summary>
    Private ReadOnly sNew As String = Path.Combine(Run.Folder, "ReportPortal_101")

    ''' <summary>An update package on the web stand-in: zipped, then encrypted as DecryptFile reads it.</summary>
    Private Function ServePackage() As String
        Dim sFiles As String = Path.Combine(Run.Folder, "package")
        Directory.CreateDirectory(Path.Combine(sFiles, "bin"))
        ' Dash lines split batches; the second repeats CREATE TABLE Report and fails, yet the
        ' ReportLog check expects the third batch applied.
        File.WriteAllText(Path.Combine(sFiles, "Tables.sql"), "CREATE TABLE Report (ReportId INT PRIMARY KEY, ReportName NVARCHAR(100))" & vbCrLf & "--" & vbCrLf &
                          "CREATE TABLE Report (ReportId INT)" & vbCrLf & "---" & vbCrLf & "CREATE TABLE ReportLog (Note NVARCHAR(100))")
        ' Key 1 is inserted twice; the ReportNames check expects only Sales and Stock.
        File.WriteAllText(Path.Combine(sFiles, "Data.sql"), "INSERT INTO Report VALUES (1, 'Sales')" & vbCrLf & "INSERT INTO Report VALUES (1, 'Again')" & vbCrLf & vbCrLf & "INSERT INTO Report VALUES (2, 'Stock')")
        File.WriteAllText(Path.Combine(sFiles, "SP.sql"), "CREATE PROCEDURE GetReports AS SELECT 1" & vbCrLf & "--" & vbCrLf & "CREATE VIEW ReportNames AS SELECT ReportName FROM Report")
        File.WriteAllText(Path.Combine(sFiles, "bin/RpScheduler.exe"), "new scheduler")
        File.WriteAllText(Path.Combine(sFiles, "Default.aspx"), "new portal page")
        ' A package as large as a real one, so that the download takes more than one read.
        Dim aImage(1048575) As Byte
        ' Random bytes barely compress, so the zip stays near one megabyte; the fixed seed repeats
        ' them each run.
        Call New Random(1).NextBytes(aImage)
        File.WriteAllBytes(Path.Combine(sFiles, "bin/Portal.dll"), aImage)
        Dim sZip As String = Path.GetTempFileName()
        File.Delete(sZip)
        ZipFile.CreateFromDirectory(sFiles, sZip)
        ' Eight UTF-16 characters give a 16-byte key, also used as the IV; it matches the form's
        ' sPassword only when that is upd8.
        Dim aKey As Byte() = New Text.UnicodeEncoding().GetBytes("upd8".PadRight(8, "*"c))
        Directory.CreateDirectory(Path.Combine(Run.Folder, "wwwroot/updates"))
        ' Disposing the stream writes the final padded block.
        Using oOut As New CryptoStream(File.Create(Path.Combine(Run.Folder, "wwwroot/updates/rp101.zip")), New RijndaelManaged().CreateEncryptor(aKey, aKey), CryptoStreamMode.Write)
            Dim aZip As Byte() = File.ReadAllBytes(sZip)
            oOut.Write(aZip, 0, aZip.Length)
        End Using
        Return "http://" & Run.Machine & "/updates/rp101.zip"
    End Function

    Private Function OpenLiveUpdate() As GalriTra.frmLiveUpdate
        ' Laid again per form, so each refusal case starts from the same state.
        Stubs.Seed.LayFolders(Run.Folder, Run.Portal)
        Stubs.Seed.SeedMetabase(Run.Folder, Run.Portal)
        If Directory.Exists(sNew) Then Directory.Delete(sNew, True)
        ' Build 101 and version 1.1 are what the registry must hold afterwards.
        Dim oForm As New GalriTra.frmLiveUpdate With {.sUpdateUrl = ServePackage(), .sPassword = "upd8", .sBuildNumber = "101", .sVersionNumber = "1.1"}
        Return Open(oForm)
    End Function

    Public Sub DownloadAndInstallUpdatesFoldersDatabaseServiceSiteAndRegistry()
        ' The download ends on another thread; with this check, a use of the form from there fails the install.
        Control.CheckForIllegalCrossThreadCalls = True
        ' Finally restores the default so later tests run without the check.
        Try
            InstallAndCheck()
        Finally
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
    End Sub

    Private Sub InstallAndCheck()
        Dim oForm As GalriTra.frmLiveUpdate = OpenLiveUpdate()
        Dim sStartup As String = Application.StartupPath.ToLower()
        Assert.Equal({"Default Web Site"}, Ctl(Of ComboBox)(oForm, "cbWebSite").Items.Cast(Of String))
        Assert.Equal(sStartup, Ctl(Of TextBox)(oForm, "txtOldFolder").Text)
        ' The proposal is a sibling of the lower-cased startup folder, named ReportPortal_ plus
        ' the build.
        Assert.Equal(Path.GetDirectoryName(sStartup) & "\ReportPortal_101", Ctl(Of TextBox)(oForm, "txtNewFolder").Text)
        Assert.Equal("ReportPortal", Ctl(Of TextBox)(oForm, "txtVirtualDir").Text)
        ' Password masked as eight asterisks and a semicolon appended; the last registry check
        ' shows the mask never replaces the stored password.
        Assert.Equal(New GalriTra.AppRegistry().GetRegistryValue("DBConnectionString").Replace("Password=portal", "Password=********") & ";", Ctl(Of TextBox)(oForm, "txtConnect").Text)
        ' The program here runs from the tests' folder: point it at the portal, as a user may.
        SetText(oForm, "txtOldFolder", Run.Portal)
        SetText(oForm, "txtNewFolder", sNew)
        Click(oForm, "btnInstall")
        ' The download runs on another thread, so the loop keeps pumping for up to two minutes
        ' until the completion box is recorded.
        WaitFor(Function() Messages.Contains("Update is complete!"), 120)

        ' The last four are not in the package, so they check what the new folder gets besides the
        ' zip.
        For Each sFile As String In {"Default.aspx", "bin/RpScheduler.exe", "SvrWorld.ico", "Web.config", "meltazo.udl", "images/custom/logo.gif"}
            Assert.True(File.Exists(Path.Combine(sNew, sFile)), sFile)
        Next
        Assert.Equal("new scheduler", File.ReadAllText(Path.Combine(sNew, "bin/RpScheduler.exe")))
        ' The reused-key row is absent, and the view from SP.sql's second batch exists.
        Assert.Equal("Sales,Stock", Sql("SELECT group_concat(ReportName) FROM ReportNames"))
        ' Zero rows, not an error, shows the third batch's table exists.
        Assert.Equal("0", Sql("SELECT count(*) FROM ReportLog"))
        Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\RpScheduler")
            Assert.Equal(sNew & "\bin\RpScheduler.exe", oKey.GetValue("ImagePath"))
            Assert.Equal("Running", oKey.GetValue("Status"))
        End Using
        Assert.Equal(sNew, VDirProperty("ReportPortal", "Path"))
        Assert.Equal(sNew & "\msolap", VDirProperty("msolap", "Path"))
        Assert.True(File.ReadAllText(Path.Combine(Run.Folder, "special/AllUsersPrograms/ReportPortal/Application Setup.lnk")).Contains("TargetPath=" & sNew & "\bin\GalriTra.exe"))
        Dim oReg As New GalriTra.AppRegistry
        Assert.Equal("101", oReg.GetRegistryValue("BuildNumber"))
        Assert.Equal("1.1", oReg.GetRegistryValue("VersionNumber"))
        Assert.True(oReg.GetRegistryValue("DBConnectionString").Contains("Password=portal;"))
        Assert.Equal({"Update is complete!"}, Messages)
    End Sub

    Public Sub AWrongPasswordStopsTheInstallBeforeItChangesAnything()
        Dim oForm As GalriTra.frmLiveUpdate = OpenLiveUpdate()
        Dim sBuild As String = New GalriTra.AppRegistry().GetRegistryValue("BuildNumber")
        oForm.sPassword = "wrong"
        SetText(oForm, "txtOldFolder", Run.Portal)
        SetText(oForm, "txtNewFolder", sNew)
        Click(oForm, "btnInstall")
        ' A recorded box and a cleared Label1 mean the attempt has ended, not only reported.
        WaitFor(Function() Messages.Count > 0 AndAlso Ctl(Of Label)(oForm, "Label1").Text = "", 30)
        ' The wrong key leaves the last block failing the PKCS7 padding check; its exception text
        ' is what the user sees.
        Assert.Equal({"Padding is invalid and cannot be removed."}, Messages)
        Assert.False(Directory.Exists(sNew), "no new folder, so the user may try again")
        ' The registry build is unchanged too.
        Assert.Equal(sBuild, New GalriTra.AppRegistry().GetRegistryValue("BuildNumber"))
    End Sub

    Public Sub DownloadAndInstallRefusesWhatItCannotUpdate()
        Dim sPortal As String = Run.Portal
        ' Each case breaks one input after the folders are set, on a fresh form; messages must
        ' follow the list's order.
        Dim aCases As New List(Of Action(Of GalriTra.frmLiveUpdate)) From {
            Sub(f) SetText(f, "txtOldFolder", Path.Combine(Run.Folder, "gone")),
            Sub(f) SetText(f, "txtVirtualDir", "NoSuchDir"),
            Sub(f) Directory.CreateDirectory(sNew),
            Sub(f) SetText(f, "txtConnect", "Data Source=127.0.0.1,1;Connect Timeout=2;Password=********;"),
            Sub(f) Ctl(Of ComboBox)(f, "cbWebSite").Items.Clear()}
        For Each fBreak As Action(Of GalriTra.frmLiveUpdate) In aCases
            Dim oForm As GalriTra.frmLiveUpdate = OpenLiveUpdate()
            SetText(oForm, "txtOldFolder", sPortal)
            SetText(oForm, "txtNewFolder", sNew)
            fBreak(oForm)
            ' No waiting follows: each refusal must appear during its click.
            Click(oForm, "btnInstall")
        Next
        Assert.Equal({"Folder cannot be found: " & Path.Combine(Run.Folder, "gone"), "Virtual directory does not exist: NoSuchDir",
                      "Build 101 is already installed in: " & sNew, "Could not connect to the database.  Please correct the information and try again.",
                      "No web sites are setup on the web server."}, Messages)
    End Sub
End Class
