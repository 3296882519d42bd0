' Configures a MELTAZO server install through a Windows form: the install folder is found from a
' COM class registration in the registry, data source entries are loaded from
' Config\datasources.xml into ListView1, edited there, and written back as XML with a one-time
' backup. ListView1 is the shared state, with columns 0 to 3 holding name, server, description and
' URL, while txtDataSource and txtServerName mirror the selected row in both directions. Saving
' validates the credentials, rewrites the data sources, creates an IIS virtual directory (plus an
' app pool on two OS values), tests the connection and then stores the security settings. On load,
' the folder check runs first, then the URL, the data sources, the security choice and finally the
' credentials.
Imports System.Text
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml
Imports System.DirectoryServices

Public Class frmGalriTra
    Inherits MeltazoBase

    Sub New(Optional ByVal sTargetDir As String = "C:\Inetpub\wwwroot\ReportPortal")
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Closing early when the folder is missing avoids building every later path from an empty
    ''' folder.
    ''' </summary>
    Private Sub frmGalriTra_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sMeltazoFolder As String

        '''''''''''''''''''''''
        'Check if MELTAZO Exists
        sMeltazoFolder = GetMeltazoFolder()

        ' An empty folder means the MELTAZO server is not registered, and every later file path
        ' depends on this folder.
        If sMeltazoFolder = "" Then
            MsgBox("MELTAZO SDK 1.1 is not installed.")
            Me.Close()
            Exit Sub
        End If

        Call SetURL()
        Me.Focus()

        ReadDatasources()
        ' SetSecurity's result becomes the combo index, and index 1 is read everywhere else as
        ' security enabled. Changing the index may already run SetUser through
        ' cboSecurity_SelectedIndexChanged, and the explicit call below covers the case where the
        ' index did not change.
        cboSecurity.SelectedIndex = SetSecurity(txtVirtualFolder.Text)

        SetUser()

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' SaveSettings returns False on any validation failure, a declined prompt, a virtual
        ' directory error or a failed connection test, so the form stays open for correction.
        If SaveSettings() Then
            Me.Close()
        Else
            'Do nothing, returns to form
        End If
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        SelectItem()
    End Sub

    Private Sub btnViewFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewFile.Click

        Dim sDataSourcesPath As String
        Dim sMeltazoFolder As String

        sMeltazoFolder = GetMeltazoFolder()
        sDataSourcesPath = sMeltazoFolder & "\Config\datasources.xml"

        ' The file URL opens the XML in whatever program the shell associates with it.
        System.Diagnostics.Process.Start("file://" & sDataSourcesPath)
    End Sub

    Private Sub btnEditFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditFile.Click

        Dim sDataSourcesPath As String
        Dim sMeltazoFolder As String

        sMeltazoFolder = GetMeltazoFolder()
        sDataSourcesPath = sMeltazoFolder & "\Config\datasources.xml"

        ' Notepad receives the data sources path as its argument.
        System.Diagnostics.Process.Start("notepad.exe ", sDataSourcesPath)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnSaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveFile.Click

        UpdateDatasources()

    End Sub

    ''' <summary>
    ''' Each keystroke copies both text boxes into the selected row, so ListView1 stays current
    ''' without a separate apply step.
    ''' </summary>
    Private Sub txtDataSource_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDataSource.KeyUp
        UpdateSelectedItem()
    End Sub

    Private Sub txtServerName_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtServerName.KeyUp
        UpdateSelectedItem()
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' Four elements (0 to 3), one per list view column: name, server, description, URL.
        Dim sCol(3) As String
        Dim lstItem As ListViewItem

        ' A new row defaults to a data source and server both named Local, pointing at the
        ' localhost MELTAZO path.
        sCol(0) = "Local"
        sCol(1) = "Local"
        sCol(2) = ""
        sCol(3) = "http://localhost/meltazo/msxisapi.dll"

        lstItem = New ListViewItem(sCol)
        ListView1.Items.Add(lstItem)
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' Make sure an entry is selected.
        If ListView1.SelectedItems.Count <> 1 Then Return

        ' Remove the currently selected line.
        ListView1.SelectedItems(0).Remove()
    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        TestMeltazo()
    End Sub

    Private Sub cboSecurity_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSecurity.SelectedIndexChanged
        SetUser()
    End Sub
#Region "Methods"
    ''' <summary>
    ''' Only the name and server columns are editable this way; description and URL come solely from
    ''' the loaded file or the Add defaults.
    ''' </summary>
    Private Sub UpdateSelectedItem()
        Dim items As ListViewItem.ListViewSubItemCollection

        ' Make sure an entry is selected.
        If ListView1.SelectedItems.Count <> 1 Then Return

        items = ListView1.SelectedItems(0).SubItems

        items(0).Text = txtDataSource.Text
        items(1).Text = txtServerName.Text

    End Sub

    ''' <summary>
    ''' This is the reverse of UpdateSelectedItem: the selected row fills the text boxes, whose
    ''' KeyUp handlers then write edits back to that same row.
    ''' </summary>
    Private Sub SelectItem()

        Dim items As ListViewItem.ListViewSubItemCollection

        ' Make sure an entry is selected.
        If ListView1.SelectedItems.Count <> 1 Then Return

        items = ListView1.SelectedItems(0).SubItems

        txtDataSource.Text = items(0).Text
        txtServerName.Text = items(1).Text

    End Sub

    Protected Function SaveSettings() As Boolean
        Dim sMeltazoFolder As String
        Dim sIsapi As String
        Dim bSecurity As Boolean
        Dim sOS As String

        sMeltazoFolder = GetMeltazoFolder()
        sIsapi = sMeltazoFolder & "\Isapi"

        ' Index 1 of cboSecurity means security enabled, and this flag controls the credentials
        ' sent and the settings written below.
        bSecurity = (cboSecurity.SelectedIndex = 1)

        ''''''''''''''''''''''
        'Validation/messages
        If txtUsername.Text = "" Then
            MsgBox("Blank username.")
            Return (False)
        End If

        If txtPassword.Text = "" Then
            MsgBox("Blank password.")
            Return (False)
        End If

        If txtPassword.Text <> txtPassword2.Text Then
            MsgBox("Passwords don't match.")
            Return (False)
        End If

        ' A failed login check only warns; the user can choose to continue with setup anyway.
        If ValidateLogin(txtUsername.Text, txtPassword.Text) = False Then
            If MsgBox("User Name and password cannot be validated. Setup MELTAZO anyway?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Return (False)
            End If
        End If

        ''''''''''''''''''''''''''''''''''
        'Configure Datasources and folder
        UpdateDatasources()
        ' The data source file has already been rewritten at this point, so a later failure still
        ' leaves the new XML on disk.
        sOS = GetOSVersion()

        Try
            ' The virtual directory points at the Isapi subfolder of the install. Any exception
            ' aborts the save with the message shown.
            CreateVirtualDir(txtVirtualFolder.Text, sIsapi, txtUsername.Text, txtPassword.Text, bSecurity, False, sOS)
        Catch ex As Exception
            MsgBox("CreateVirtualDir: " & ex.Message)
            Return (False)
        End Try

        'Assign App Pool
        If sOS = "Win2003" OrElse sOS = "Win2008" Then
            Dim sAppPool As String

            sAppPool = txtVirtualFolder.Text

            CreateAppPool(sOS, sAppPool, chkEnable32bitAppOnWin64.Checked)
            AssignVDirToAppPool(txtVirtualFolder.Text, sAppPool)
        End If

        '''''''''''''''''
        'Test MELTAZO Connection
        If TestMeltazo() = False Then
            ' The test runs after the IIS changes, so a failure leaves the virtual directory in
            ' place but skips the security settings and connection update.
            Return (False)
        End If

        ''''''''''''''''''''''''''''''''
        'Update MELTAZO security settings
        If bSecurity = True Then
            UpdateSetting("MeltazoSecurityEnabled", "True")
            UpdateUser("admin", txtUsername.Text, txtPassword.Text)
        Else
            UpdateSetting("MeltazoSecurityEnabled", "False")
        End If

        ' The stored path is relative to the web root, e.g. "MELTAZO2000/msxisapi.dll".
        UpdateConnection(txtVirtualFolder.Text, txtVirtualFolder.Text & "/msxisapi.dll")

        Return (True)
    End Function

    Protected Sub UpdateDatasources()
        Dim i As Integer
        Dim sMeltazoFolder As String = GetMeltazoFolder()
        Dim sDataSourcesPath As String = sMeltazoFolder & "\Config\datasources.xml"
        Dim sDataSourcesPathOld As String = sMeltazoFolder & "\Config\datasources_old.xml"
        Dim fDatasources As New FileInfo(sDataSourcesPath)
        Dim fDatasourcesOld As New FileInfo(sDataSourcesPathOld)
        Dim oDatasources As New StringBuilder
        Dim items As ListViewItem.ListViewSubItemCollection
        Dim sDataSource, sDescription, sServer, sURL, sConnect As String

        ' The backup is copied only when datasources_old.xml does not exist yet, so it keeps the
        ' first file seen and is never refreshed. Copy errors, such as no current file, are
        ' ignored.
        If fDatasourcesOld.Exists = False Then
            Try
                fDatasources.CopyTo(sDataSourcesPathOld, False)
            Catch ex As Exception

            End Try
        End If


        oDatasources.Append("<?xml version=""1.0"" ?>" & vbCrLf)
        ' The root attributes are fixed values, so any other root attributes in the existing file
        ' are not carried over.
        oDatasources.Append("<DataSources UnnamedSessionsTimeout=""300"" NamedSessionsTimeout=""3600"" MaxRequestSize=""128"" AllowInsecureTransport=""1"" EnableNagleAlgorithm=""1"">" & vbCrLf)

        For i = 0 To ListView1.Items.Count - 1
            items = ListView1.Items(i).SubItems
            sDataSource = items(0).Text
            sServer = items(1).Text
            sDescription = items(2).Text
            sURL = items(3).Text
            ' The connection string is rebuilt from the server column; for example, server SRV1
            ' gives "Provider=MSOLAP.2;Data Source=SRV1".
            sConnect = "Provider=MSOLAP.2;Data Source=" & sServer
            oDatasources.Append(GetDataSource(sDataSource, sDescription, sURL, sConnect) & vbCrLf)
        Next

        oDatasources.Append("</DataSources>" & vbCrLf)
        CreateFile(oDatasources.ToString, sDataSourcesPath)
    End Sub

    ''' <summary>
    ''' Builds one DataSource element as text. The four caller values are escaped with
    ''' SecurityElement.Escape, so a name like A&amp;B is written as A&amp;amp;B, while the provider
    ''' name, provider types and authentication mode are fixed.
    ''' </summary>
    Protected Function GetDataSource(ByVal sDataSourceName As String, ByVal sDataSourceDescription As String, ByVal sDataSourceURL As String, ByVal sConnect As String) As String

        Dim sDSN As String

        sDSN = "<DataSource>" & vbCrLf & _
               vbTab & "<DataSourceName>" & Security.SecurityElement.Escape(sDataSourceName) & "</DataSourceName>" & vbCrLf & _
               vbTab & "<DataSourceDescription>" & Security.SecurityElement.Escape(sDataSourceDescription) & "</DataSourceDescription>" & vbCrLf & _
               vbTab & "<URL>" & Security.SecurityElement.Escape(sDataSourceURL) & "</URL>" & vbCrLf & _
               vbTab & "<DataSourceInfo>" & Security.SecurityElement.Escape(sConnect) & "</DataSourceInfo>" & vbCrLf & _
               vbTab & "<ProviderName>Microsoft XML for Analysis</ProviderName>" & vbCrLf & _
               vbTab & "<ProviderType>" & vbCrLf & _
               vbTab & vbTab & "<TDP/>" & vbCrLf & _
               vbTab & vbTab & "<MDP/>" & vbCrLf & _
               vbTab & vbTab & "<DMP/>" & vbCrLf & _
               vbTab & "</ProviderType>" & vbCrLf & _
               vbTab & "<AuthenticationMode>Unauthenticated</AuthenticationMode>" & vbCrLf & _
               "</DataSource>" & vbCrLf & vbCrLf

        Return (sDSN)
    End Function

    Protected Function GetMeltazoFolder() As String
        Dim reg As RegistryKey
        Dim sFolder As String

        ' The default value of this key is the full path of the registered MELTAZO server file, and
        ' the folder returned is that file's directory. It returns an empty string if the key is
        ' absent under both hives or the file no longer exists.
        reg = Registry.ClassesRoot.OpenSubKey("CLSID\{9AB5B80A-EC0E-4789-9467-780AF8F12802}\InprocServer32", False)
        ' On Win64 the registration may exist only under Wow6432Node, so that key is tried when
        ' the normal one is absent.
        If reg Is Nothing Then
            'On Win64, check if MELTAZO is registered with 32-bit CLSID.
            reg = Registry.ClassesRoot.OpenSubKey("Wow6432Node\CLSID\{9AB5B80A-EC0E-4789-9467-780AF8F12802}\InprocServer32", False)
        End If

        If reg IsNot Nothing Then
            ' The empty name reads the key's default value, the registered file path.
            sFolder = reg.GetValue("")
            reg.Close()
            'get folder
            Dim fFolder As New FileInfo(sFolder)
            If fFolder.Exists Then
                ' Only the directory is returned; for example, a default value of D:\Srv\x.dll
                ' yields D:\Srv.
                Return (fFolder.Directory.FullName)
            End If
        End If
        Return ("")
    End Function

    ''' <summary>
    ''' Fills the credential boxes from one of two sources: the IIS anonymous account when security
    ''' is off, or the stored admin row when it is on.
    ''' </summary>
    Protected Sub SetUser()
        Dim sVDir, sMachineName, sServerInstance As String
        Dim bSecurity As Boolean

        sVDir = txtVirtualFolder.Text
        sMachineName = Environment.MachineName
        sServerInstance = "1"

        Dim oVDir As DirectoryEntry
        Try

            oVDir = New DirectoryEntry("IIS://" & sMachineName & "/W3SVC/" & sServerInstance & "/Root/" & sVDir)
        Catch ex As Exception
            Exit Sub
        End Try

        bSecurity = (cboSecurity.SelectedIndex = 1)
        If bSecurity = False Then

            Try
                txtUsername.Text = oVDir.Properties("AnonymousUserName")(0)
                txtPassword.Text = oVDir.Properties("AnonymousUserPass")(0)
            Catch ex As Exception
                ' Exiting here skips the copy into txtPassword2, so the confirmation box keeps its
                ' previous text.
                Exit Sub
            End Try


        Else

            Dim oDr As SqlClient.SqlDataReader
            Dim sqlQuery As String
            Dim oHelper As Helper
            Dim oPass As Encoder

            sqlQuery = "SELECT NtUserId, NtPassword FROM AppUser WHERE UserName = 'admin'"

            oHelper = New Helper
            oDr = oHelper.GetDataReader(sqlQuery)

            ' Only the first matching row is read. With no row, the text boxes keep whatever they
            ' already held.
            If oDr.Read = True Then
                oPass = New Encoder
                txtUsername.Text = oDr.GetValue(oDr.GetOrdinal("NtUserId")) & ""
                ' Appending "" turns a DBNull column into an empty string before it reaches
                ' Decrypt.
                txtPassword.Text = oPass.Decrypt(oDr.GetValue(oDr.GetOrdinal("NtPassword")) & "")
            End If
            oDr.Close()
        End If

        ' Copying into the confirmation box lets SaveSettings' match check pass without retyping.
        txtPassword2.Text = txtPassword.Text
    End Sub

    Private Sub SetURL()
        Dim sMachineName, sVDir, sURL As String
        sMachineName = Environment.MachineName
        sVDir = txtVirtualFolder.Text
        sURL = "http://" & sMachineName & "/" & sVDir & "/msxisapi.dll"
        txtURL.Text = sURL
    End Sub

    ''' <summary>
    ''' Checks the server name, then calls the three-argument overload with the URL, passing
    ''' credentials only when security is on, and reports the result in a message box.
    ''' </summary>
    Protected Overloads Function TestMeltazo() As Boolean
        Dim sServer, sURL As String
        Dim bValid As Boolean
        Dim bSecurity As Boolean
        bSecurity = (cboSecurity.SelectedIndex = 1)

        sServer = txtServerName.Text
        If sServer = "" Then
            MsgBox("Server Name is blank.")
            TabControl1.SelectTab(tabDataSources)
            Return (False)
        End If

        ' Only the first character is checked, so a backslash later in the name passes.
        If sServer.Substring(0, 1) = "\" Then
            MsgBox("Server Name cannot contain '\' character.", , "ReportPortal")
            Return (False)
        End If

        If txtURL.Text = "" Then
            ' Rebuilds the URL if the user cleared the box.
            Call SetURL()
        End If


        '''''''''''''''''''''''''''''
        'get MELTAZO Url here
        sURL = txtURL.Text

        If bSecurity = True Then
            bValid = TestMeltazo(sURL, txtUsername.Text, txtPassword.Text)
        Else
            bValid = TestMeltazo(sURL, "", "")
        End If

        If bValid = False Then
            ' The failure text comes from GetMeltazoMsg, not from this method.
            MsgBox(GetMeltazoMsg())
        Else
            MsgBox("Successfully connected to MELTAZO service on: " & sURL)
        End If
        Return (bValid)
    End Function

    Private Sub ReadDatasources()
        Dim sMeltazoFolder As String
        Dim sDataSourcesPath As String
        Dim xmlDoc As XmlDocument

        'get datasources.xml path
        sMeltazoFolder = GetMeltazoFolder()
        sDataSourcesPath = sMeltazoFolder & "\Config\datasources.xml"

        xmlDoc = New XmlDocument
        Try
            ' A missing or malformed file leaves the list empty with no message.
            xmlDoc.Load(sDataSourcesPath)
        Catch ex As Exception
            Exit Sub
        End Try

        ' The relative XPath matches DataSource children of the DataSources root element.
        Dim sQuery As String = "DataSources/DataSource"
        Dim nodes As XmlNodeList = xmlDoc.SelectNodes(sQuery)

        Dim node As XmlNode
        Dim sDataSource, sDescription, sUrl, sConnect, sServer As String
        For Each node In nodes
            ' The null-conditional reads give Nothing for a missing child element. The connection
            ' string gets "" appended so GetServerName always receives a string.
            sDataSource = node.SelectSingleNode("DataSourceName")?.InnerText
            sConnect = node.SelectSingleNode("DataSourceInfo")?.InnerText & ""
            sServer = GetServerName(sConnect)
            sDescription = node.SelectSingleNode("DataSourceDescription")?.InnerText
            sUrl = node.SelectSingleNode("URL")?.InnerText

            Dim sCol(3) As String
            Dim lstItem As ListViewItem

            sCol(0) = sDataSource
            sCol(1) = sServer
            sCol(2) = sDescription
            sCol(3) = sUrl

            lstItem = New ListViewItem(sCol)
            ' Rows are appended without clearing first, so this relies on being called once, at
            ' load.
            ListView1.Items.Add(lstItem)
        Next node
    End Sub

    Private Sub btnRestartIIS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestartIIS.Click
        Try
            ' iisreset restarts the IIS services; a failure to launch it is shown as a message.
            System.Diagnostics.Process.Start("iisreset")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub btnUDL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUDL.Click
        Dim sUDL As String
        Dim sUDLFile As String
        Dim oShell As Object
        Dim sConnect, sServerName As String

        sConnect = "Provider=MSOLAP.2;Data Source=" & txtServerName.Text
        ' An empty string back from the editor is treated as a cancel.
        sConnect = EditConnectionString(sConnect)
        If sConnect = "" Then
            Exit Sub
        Else
            ' Only the Data Source property is copied back, so other edited properties reach the
            ' UDL file but not the server box.
            sServerName = GetConnectionProperty(sConnect, "Data Source")
            txtServerName.Text = sServerName

            oShell = CreateObject("WScript.Shell")
            ' SpecialFolders("Desktop") gives the current user's desktop path, and the UDL file is
            ' written there.
            sUDLFile = oShell.SpecialFolders("Desktop") & "\MeltazoTest.udl"

            'The UDL file text has to be Unicode
            sUDL = "[oledb]" & vbCrLf & "; Everything after this line is an OLE DB initstring" & vbCrLf & sConnect
            ' The UDL layout is the [oledb] header line, a comment line, and then the connection
            ' string.
            CreateUnicodeFile(sUDL, sUDLFile)
        End If
    End Sub

    Private Sub txtVirtualFolder_TextChanged( _
    ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtVirtualFolder.TextChanged
        Call SetURL()
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click

        Try
            ' The URL from txtURL opens in Internet Explorer, and launch errors are shown rather
            ' than raised.
            System.Diagnostics.Process.Start("IExplore.exe", txtURL.Text)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub
#End Region
End Class
