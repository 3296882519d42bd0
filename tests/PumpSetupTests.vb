' The "For SQL Server 2005 and up" window (frmMeltazo2005): its connections and the pump folder.
Public Class PumpSetupTests
    Private Function OpenPumpSetup() As GalriTra.frmMeltazo2005
        Stubs.Seed.LayFolders(Run.Folder, Run.Portal)
        Stubs.Seed.SeedMetabase(Run.Folder, Run.Portal)
        ' The bundled zips lie beside the program, here the tests' own folder.
        For Each sZip As String In {"isapi.dll", "isapi64.dll"}
            ' Copied with overwrite, so a file left from an earlier test does not stop the copy.
            File.Copy(Path.Combine(Run.Portal, sZip), Path.Combine(Application.StartupPath, sZip), True)
        Next
        Return Open(New GalriTra.frmMeltazo2005)
    End Function

    ''' <summary>
    ''' Fills and submits the form for one virtual folder; the cbo64 index is the version choice,
    ''' and the last message must report a working connection to that folder.
    ''' </summary>
    Private Sub Setup(ByVal oForm As GalriTra.frmMeltazo2005, ByVal sVDir As String, ByVal iVersion As Integer, ByVal bDelete As Boolean)
        Messages.Clear()
        SetText(oForm, "txtVirtualFolder", sVDir)
        Ctl(Of ComboBox)(oForm, "cbo64").SelectedIndex = iVersion
        Ctl(Of CheckBox)(oForm, "chkDelete").Checked = bDelete
        Click(oForm, "btnOK")
        Assert.Equal("Successfully connected to MELTAZO service on: http://" & Run.Machine & "/" & sVDir & "/msmdpump.dll", Messages.Last())
    End Sub

    Private Function PumpFile(ByVal sVDir As String, ByVal sFile As String) As String
        Return File.ReadAllText(Path.Combine(Run.Folder, "wwwroot", sVDir, sFile))
    End Function

    Public Sub ListsTheStoredPumpConnectionsAndChoosingOneFillsItsFields()
        Dim oForm As GalriTra.frmMeltazo2005 = OpenPumpSetup()
        ' One stored pump connection is listed and loaded into the fields, including the saved
        ' account.
        Assert.Equal({"meltazo2014"}, Ctl(Of ComboBox)(oForm, "cboConnection").Items.Cast(Of String))
        Assert.Equal("meltazo2014", Ctl(Of TextBox)(oForm, "txtVirtualFolder").Text)
        Assert.Equal("OLAP01", Ctl(Of TextBox)(oForm, "txtServerName").Text)
        Assert.Equal(1, Ctl(Of ComboBox)(oForm, "cboSecurity").SelectedIndex)
        Assert.Equal("PORTAL\reporter", Ctl(Of TextBox)(oForm, "txtUsername").Text)
        Assert.Equal("report$1", Ctl(Of TextBox)(oForm, "txtPassword2").Text)

        Dim oReg As New GalriTra.AppRegistry
        Dim sConnect As String = oReg.GetRegistryValue("DBConnectionString")
        ' An unreachable port with a two-second timeout makes the next form's load fail at once;
        ' the Finally restores the real string for the other tests.
        oReg.SetRegistryValue("DBConnectionString", "Data Source=127.0.0.1,1;Connect Timeout=2")
        Try
            Open(New GalriTra.frmMeltazo2005)
        Finally
            oReg.SetRegistryValue("DBConnectionString", sConnect)
        End Try
        ' Single also requires that the failure produced exactly one box.
        Assert.True(Messages.Single().StartsWith("SetConnections() error, "), Messages.Single())
    End Sub

    Public Sub SetupLaysThePumpFolderForEachVersionChoice()
        ' Choices 0 and 1 share the mssql olap isapi folder, 2 and 3 the unpacked zips; each
        ' msmdpump.dll's placeholder text names its source.
        Dim aSources As String() = {"mssql/olap/bin/isapi", "mssql/olap/bin/isapi", "pump/isapi.dll", "pump/isapi64.dll"}
        For iVersion As Integer = 0 To 3
            Dim oForm As GalriTra.frmMeltazo2005 = OpenPumpSetup()
            SetText(oForm, "txtServerName", "OLAP0" & iVersion)
            Setup(oForm, "pump" & iVersion, iVersion, False)
            Assert.Equal("placeholder for " & Path.Combine(Run.Folder, aSources(iVersion), "msmdpump.dll"), PumpFile("pump" & iVersion, "msmdpump.dll"))
            Assert.True(PumpFile("pump" & iVersion, "msmdpump.ini").Contains("<ServerName>OLAP0" & iVersion & "</ServerName>"))
            Assert.Equal("4", VDirProperty("pump" & iVersion, "AuthFlags"))
            Assert.True(VDirProperty("pump" & iVersion, "ScriptMaps").StartsWith(".dll,"))
            ' The connection row, named after the folder, holds the pump's relative URL encrypted.
            Assert.Equal("pump" & iVersion & "/msmdpump.dll", Decrypt(Sql("SELECT ConnectionString FROM [Connection] WHERE ConnectionName = 'pump" & iVersion & "'")))
        Next
    End Sub

    Public Sub SetupKeepsAnExistingPumpFolderUnlessAskedToDeleteIt()
        Dim sOld As String = Path.Combine(Run.Folder, "wwwroot/meltazo2014/old.txt")
        For Each bDelete As Boolean In {False, True}
            Dim oForm As GalriTra.frmMeltazo2005 = OpenPumpSetup()
            ' Written on each pass, so both runs start with a file the setup did not lay.
            File.WriteAllText(sOld, "old")
            Setup(oForm, "meltazo2014", 0, bDelete)
            Assert.Equal(Not bDelete, File.Exists(sOld))
            ' Stripping the placeholder prefix and suffix leaves the source path: kept, the dll
            ' still names the existing folder; deleted, it names the isapi folder it was copied
            ' from.
            Assert.Equal(If(bDelete, "mssql/olap/bin/isapi", "wwwroot/meltazo2014"), PumpFile("meltazo2014", "msmdpump.dll").Replace("placeholder for " & Run.Folder & "/", "").Replace("/msmdpump.dll", ""))
        Next
    End Sub

    Public Sub SetupKeepsMarkupCharactersOfTheServerNameAsText()
        Dim oForm As GalriTra.frmMeltazo2005 = OpenPumpSetup()
        SetText(oForm, "txtServerName", "R&D<1>")
        Setup(oForm, "meltazo2014", 0, False)
        ' A new form reads the stored name back unchanged, so ampersand and angle brackets survive
        ' the round trip.
        Assert.Equal("R&D<1>", Ctl(Of TextBox)(Open(New GalriTra.frmMeltazo2005), "txtServerName").Text)
    End Sub

    Public Sub TestConnectsOnTheFirstClickAfterRestartIis()
        Dim oForm As GalriTra.frmMeltazo2005 = OpenPumpSetup()
        Dim sPidFile As String = Environment.GetEnvironmentVariable("WEB_PID_FILE")
        ' The proxy port as four upper-case hex digits, then a zero remote address and state 0A,
        ' as /proc/net/tcp lists a listening socket; port 8080, for one, gives :1F90 00000000:0000
        ' 0A.
        Dim sListening As String = ":" & New Uri(Environment.GetEnvironmentVariable("http_proxy")).Port.ToString("X4") & " 00000000:0000 0A"
        Click(oForm, "btnTest")
        ' Only the first request to a restarted server is at risk, and not every time: three restarts.
        For iRestart As Integer = 1 To 3
            ' The server's process id is the pid file's first line; a new id means the restart
            ' happened.
            Dim sPid As String = File.ReadAllText(sPidFile).Split(CChar(vbLf))(0)
            Click(oForm, "btnRestartIIS")
            ' The new server listens (state 0A), seen without a request, which would warm it up; then a user's pause.
            WaitFor(Function() File.ReadAllText(sPidFile).Split(CChar(vbLf))(0) <> sPid AndAlso File.ReadAllText("/proc/net/tcp").Contains(sListening))
            Threading.Thread.Sleep(3000)
            ' Cleared so the check sees only this click's box.
            Messages.Clear()
            Click(oForm, "btnTest")
            Assert.Equal({"Successfully connected to MELTAZO service on: http://" & Run.Machine & "/meltazo2014/msmdpump.dll"}, Messages)
        Next
    End Sub
End Class
