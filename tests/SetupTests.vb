' The "For SQL Server 2000" window (frmGalriTra) and the parts of MeltazoBase it rests on.
Public Class SetupTests
    Private Function OpenSetup(ByVal sDataSource As String) As GalriTra.frmGalriTra
        Dim oForm As GalriTra.frmGalriTra = OpenDataSources()
        ' Selects a data source by its text; First throws if none matches, and DoEvents lets the
        ' selection handlers fill the fields.
        Ctl(Of ListView)(oForm, "ListView1").Items.Cast(Of ListViewItem).First(Function(i) i.Text = sDataSource).Selected = True
        Application.DoEvents()
        Return oForm
    End Function

    Private Function OpenDataSources() As GalriTra.frmGalriTra
        Dim oForm As GalriTra.frmGalriTra = Open(New GalriTra.frmGalriTra)
        ' Tab 1 is made current and its handlers run before the test touches it.
        Ctl(Of TabControl)(oForm, "TabControl1").SelectedIndex = 1
        Application.DoEvents()
        Return oForm
    End Function

    Public Sub SetupCreatesTheVirtualDirectoryAndConnectionAndTestsIt()
        Stubs.Seed.LayFolders(Run.Folder, Run.Portal)
        Dim oForm As GalriTra.frmGalriTra = OpenSetup("Local")
        ' The seeded list holds two data sources.
        Assert.Equal(2, Ctl(Of ListView)(oForm, "ListView1").Items.Count)
        SetText(oForm, "txtPassword", "pw1")
        SetText(oForm, "txtPassword2", "pw1")
        ' The first box asks a question; Ui answers Yes by default, so setup goes on and ends with
        ' the connection test.
        Click(oForm, "btnOK")
        Assert.Equal({"User Name and password cannot be validated. Setup MELTAZO anyway?",
                      "Successfully connected to MELTAZO service on: http://" & Run.Machine & "/MELTAZO2000/msxisapi.dll"}, Messages)
        Assert.False(oForm.Visible, "form closed")
        ' Defaults for Local: the folder under meltazo's Isapi, AuthFlags 1 and the anonymous
        ' Administrator account, with security recorded as off.
        Assert.Equal(Path.Combine(Run.Folder, "meltazo") & "\Isapi", VDirProperty("MELTAZO2000", "Path"))
        Assert.Equal("1", VDirProperty("MELTAZO2000", "AuthFlags"))
        Assert.Equal("Administrator", VDirProperty("MELTAZO2000", "AnonymousUserName"))
        Assert.Equal("False", Sql("SELECT ParamValue FROM AppSettings WHERE Param = 'MeltazoSecurityEnabled'"))
        Assert.Equal("MELTAZO2000/msxisapi.dll", Decrypt(Sql("SELECT ConnectionString FROM [Connection] WHERE ConnectionName = 'MELTAZO2000'")))
    End Sub

    Public Sub NtAccountSetupUsesTheAdminAccountAndIsReadBack()
        Dim oForm As GalriTra.frmGalriTra = OpenSetup("Sales")
        ' Choosing index 1 fills in the stored NT account.
        Ctl(Of ComboBox)(oForm, "cboSecurity").SelectedIndex = 1
        Assert.Equal("PORTAL\reporter", Ctl(Of TextBox)(oForm, "txtUsername").Text)
        Assert.Equal("report$1", Ctl(Of TextBox)(oForm, "txtPassword2").Text)
        Click(oForm, "btnOK")
        Assert.Equal("Successfully connected to MELTAZO service on: http://" & Run.Machine & "/MELTAZO2000/msxisapi.dll", Messages.Last())
        ' The NT choice changes the folder's AuthFlags and turns security on, and a new form reads
        ' index 1 back.
        Assert.Equal("4", VDirProperty("MELTAZO2000", "AuthFlags"))
        Assert.Equal("True", Sql("SELECT ParamValue FROM AppSettings WHERE Param = 'MeltazoSecurityEnabled'"))
        Assert.Equal(1, Ctl(Of ComboBox)(Open(New GalriTra.frmGalriTra), "cboSecurity").SelectedIndex)
    End Sub

    Public Sub SaveFileWritesTheListKeepingTheFirstVersion()
        Stubs.Seed.LayFolders(Run.Folder, Run.Portal)
        Dim sConfig As String = Path.Combine(Run.Folder, "meltazo/Config")
        ' Removed first, so the first save creates it from the seeded file and the second must
        ' leave it alone.
        File.Delete(Path.Combine(sConfig, "datasources_old.xml"))
        Dim sFirst As String = File.ReadAllText(Path.Combine(sConfig, "datasources.xml"))
        ' Each pass adds one entry and saves, growing the list from two to four.
        For iSave As Integer = 1 To 2
            Dim oForm As GalriTra.frmGalriTra = OpenDataSources()
            Click(oForm, "btnAdd")
            Click(oForm, "btnSaveFile")
        Next
        Assert.Equal(sFirst, File.ReadAllText(Path.Combine(sConfig, "datasources_old.xml")))
        Dim oItems As ListView.ListViewItemCollection = Ctl(Of ListView)(Open(New GalriTra.frmGalriTra), "ListView1").Items
        ' A new form reads the file back; sorted server texts show three Local entries and Sales.
        Assert.Equal({"Local", "Local", "Local", "Sales"}, oItems.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).OrderBy(Function(s) s))
    End Sub

    Public Sub SaveFileKeepsMarkupCharactersAsText()
        Stubs.Seed.LayFolders(Run.Folder, Run.Portal)
        Dim oForm As GalriTra.frmGalriTra = OpenSetup("Sales")
        SetText(oForm, "txtDataSource", "R&D <Cubes>")
        SetText(oForm, "txtServerName", "A&B")
        ' SetText raises no KeyUp, so the handler a typed key would fire is called directly to
        ' carry the edit across.
        CallPrivate(oForm, "txtServerName_KeyUp", Nothing, Nothing)
        Click(oForm, "btnSaveFile")
        Dim oItems As IEnumerable(Of ListViewItem) = Ctl(Of ListView)(Open(New GalriTra.frmGalriTra), "ListView1").Items.Cast(Of ListViewItem)
        ' The edited entry comes back with ampersand and angle brackets intact, next to the
        ' untouched Local one.
        Assert.Equal({"A&B | R&D <Cubes>", "Local | Local"}, oItems.Select(Function(i) i.SubItems(1).Text & " | " & i.Text).OrderBy(Function(s) s))
    End Sub

    Public Sub TestRejectsBadServerNamesAndReportsAMissingDirectory()
        Dim oForm As GalriTra.frmGalriTra = Open(New GalriTra.frmGalriTra)
        ' A blank server name is refused and leaves the second tab selected.
        Click(oForm, "btnTest")
        Assert.Equal(1, Ctl(Of TabControl)(oForm, "TabControl1").SelectedIndex)
        SetText(oForm, "txtServerName", "\OLAP")
        Click(oForm, "btnTest")
        SetText(oForm, "txtServerName", "OLAP")
        SetText(oForm, "txtVirtualFolder", "NoSuchDir")
        Click(oForm, "btnTest")
        Assert.Equal({"Server Name is blank.", "Server Name cannot contain '\' character."}, Messages.Take(2))
        ' The third box comes from a real request, so it carries the server's 404 for the missing
        ' folder.
        Assert.True(Messages(2).StartsWith("Cannot connect to MELTAZO service on: http://" & Run.Machine & "/NoSuchDir/msxisapi.dll") AndAlso Messages(2).Contains("404"), Messages(2))
    End Sub

    Public Sub CreateUdlWritesTheEditedConnectionAndCancelWritesNothing()
        Dim sUdl As String = Path.Combine(Run.Folder, "special/Desktop/MeltazoTest.udl")
        File.Delete(sUdl)
        Dim oForm As GalriTra.frmGalriTra = OpenSetup("Local")
        ' The timer hands the UDL dialog to OnDialog, which here cancels it.
        OnDialog = Sub(oDialog) oDialog.DialogResult = DialogResult.Cancel
        Click(oForm, "btnUDL")
        Assert.False(File.Exists(sUdl), "no file after Cancel")
        ' This time the dialog gets a new string and OK; the form takes the server name from its
        ' Data Source part.
        OnDialog = Sub(oDialog)
                       SetText(oDialog, "txtConnect", "Provider=MSOLAP.2;Data Source=Cubes01")
                       oDialog.DialogResult = DialogResult.OK
                   End Sub
        Click(oForm, "btnUDL")
        Assert.Equal("Cubes01", Ctl(Of TextBox)(oForm, "txtServerName").Text)
        Dim aBytes As Byte() = File.ReadAllBytes(sUdl)
        ' FF-FE is the UTF-16 little-endian byte order mark; the text is decoded from byte 2 to
        ' skip it.
        Assert.Equal("FF-FE", BitConverter.ToString(aBytes, 0, 2))
        Assert.Equal("[oledb]" & vbCrLf & "; Everything after this line is an OLE DB initstring" & vbCrLf & "Provider=MSOLAP.2;Data Source=Cubes01",
                     Text.Encoding.Unicode.GetString(aBytes, 2, aBytes.Length - 2))
    End Sub
End Class
