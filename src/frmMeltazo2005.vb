' Sets up an IIS virtual folder that hosts msmdpump.dll, lets the user pick from existing pump
' connections, and then writes the folder, its msmdpump.ini, the IIS virtual directory and app
' pool, and the portal's stored settings. On load, SetURL and SetConnections fill the URL and the
' connection list. Choosing a connection sets txtVirtualFolder, and that value drives
' GetMeltazoFolder, the URL, the server name read from the ini file, and the security choice and
' credentials. OK runs SaveSettings, which validates the input, builds the folder, writes the ini,
' registers the folder in IIS and tests the URL before it updates the database. Almost every path
' combines txtVirtualFolder.Text with the IIS wwwroot from the registry, so that field must be set
' before any folder work.
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.DirectoryServices
Imports System.ServiceProcess
Imports System.IO
Imports System.Text
Imports System.Xml

Public Class frmMeltazo2005

    Sub New(Optional ByVal sTargetDir As String = "C:\Inetpub\wwwroot\ReportPortal")
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Each setup step has its own Try, so a failure in SetURL still lets SetConnections run and
    ''' the form still opens.
    ''' </summary>
    Private Sub frmMeltazo2005_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Focus()
        ' Setting SelectedIndex raises cboSecurity_SelectedIndexChanged, so SetUser runs here with
        ' whatever folder txtVirtualFolder holds at this point.
        Me.cboSecurity.SelectedIndex = 0
        Me.cbo64.SelectedIndex = 0

        Try
            SetURL()
        Catch ex As Exception
            MsgBox("SetURL() error, " & ex.Message)
        End Try

        Try
            SetConnections()
        Catch ex As Exception
            MsgBox("SetConnections() error, " & ex.Message)
        End Try

    End Sub

    Private Sub cboConnection_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboConnection.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is selected, and there is then no folder name to act
        ' on.
        If cboConnection.SelectedIndex = -1 Then
            Return
        End If
        ' The folder must be set first because ReadServerName and SetSecurity both read it through
        ' GetMeltazoFolder. Setting it also raises TextChanged, which rebuilds the URL.
        txtVirtualFolder.Text = cboConnection.Text
        ReadServerName()
        cboSecurity.SelectedIndex = SetSecurity(txtVirtualFolder.Text)
        ' SetUser is called directly because assigning the same SelectedIndex again raises no
        ' change event, and the credentials must still be reloaded for the new folder.
        SetUser()
    End Sub


    Private Sub SetConnections()
        ' Only rows with ConnectionType 2 are read, and only those whose decoded string contains
        ' msmdpump.dll reach the list.
        Dim sSql As String = "SELECT ConnectionString FROM [Connection] WHERE ConnectionType = 2"
        Dim oHelper As New Helper
        Dim oDr As SqlDataReader = oHelper.GetDataReader(sSql)
        'load
        Dim sConnString As String
        Dim oEncoder As New Encoder
        Do While oDr.Read
            ' Appending "" turns a DBNull column into an empty string before it is decoded.
            sConnString = oEncoder.Decrypt(oDr.GetValue(oDr.GetOrdinal("ConnectionString")) & "")
            If sConnString.IndexOf("msmdpump.dll") <> -1 Then
                ' Lowercasing runs before the replace, so any casing of "/msmdpump.dll" is
                ' stripped, leaving the folder name. For example, "MELTAZO2014/msmdpump.dll" becomes
                ' "meltazo2014". The IndexOf check above is case-sensitive, so only lowercase entries
                ' get this far.
                Me.cboConnection.Items.Add(sConnString.ToLower.Replace("/msmdpump.dll", ""))
            End If
        Loop
        ' If Decrypt throws, the reader is left open here and the message comes from the catch in
        ' the Load handler.
        oDr.Close()

        ' A nonzero Count converts to True. Selecting index 0 raises
        ' cboConnection_SelectedIndexChanged, which fills the folder, server name, security and
        ' credentials for the first entry.
        If Me.cboConnection.Items.Count Then
            Me.cboConnection.SelectedIndex = 0
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' When SaveSettings returns False, the form stays open so the user can correct the input.
        If SaveSettings() Then
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rewrites only msmdpump.ini for the current folder and server name, without touching IIS.
    ''' </summary>
    Private Sub btnSaveFile_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateDatasources()
    End Sub

    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        TestMeltazo()
    End Sub

    Private Sub cboSecurity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSecurity.SelectedIndexChanged
        SetUser()
    End Sub


    ''' <summary>
    ''' Returns "" when wwwroot cannot be found. For example, wwwroot "C:\inetpub\wwwroot" with
    ''' folder "meltazo2014" gives "C:\inetpub\wwwroot\meltazo2014".
    ''' </summary>
    Protected Function GetMeltazoFolder() As String
        Dim sWwwRoot As String = GetWwwRoot()
        If sWwwRoot = "" Then Return ""
        Return sWwwRoot & "\" & txtVirtualFolder.Text
    End Function

    ''' <summary>
    ''' An existing msmdpump.dll marks the folder as already set up. If chkDelete is unchecked, the
    ''' folder is left untouched. If it is checked, the top-level files (not subfolders) are deleted
    ''' first so the copy below, which skips existing files, brings in fresh ones.
    ''' </summary>
    Protected Sub MakeMeltazoFolder()
        Dim sMeltazoFolder As String = GetMeltazoFolder()
        Dim oFile As New FileInfo(sMeltazoFolder & "\msmdpump.dll")
        If oFile.Exists Then
            If Me.chkDelete.Checked Then
                'delete all files
                Dim file As String
                For Each file In Directory.GetFiles(sMeltazoFolder)
                    If System.IO.File.Exists(file) Then
                        Try
                            'Delete the file
                            System.IO.File.Delete(file)
                        Catch ex As Exception
                            ' A locked file stops the whole rebuild, and files deleted before it
                            ' stay deleted.
                            MsgBox("File " & file & " cannot be deleted." & vbCrLf & " Please restart IIS and try again.")
                            Return
                        End Try
                    End If
                Next
            Else
                Return
            End If
        End If

        ' cbo64 index 0 is auto-detect, 1 copies from a local install, 2 unzips the x86 archive
        ' and 3 unzips the x64 archive.
        Select Case cbo64.SelectedIndex
            Case 0
                'Auto Detect
                MakeMeltazoFolder_Auto(sMeltazoFolder)
            Case 1
                'Find msmdpump.dll on this PC
                If Not CopyIsapiFolder(sMeltazoFolder) Then
                    MsgBox("Cannot find msmdpump.dll on this PC.")
                End If
            Case 2
                'x86
                UnzipIsapi("isapi.dll", sMeltazoFolder)
            Case 3
                'x64
                UnzipIsapi("isapi64.dll", sMeltazoFolder)
        End Select

    End Sub

    ''' <summary>
    ''' Prefers the isapi folder of a local install and falls back to the bundled archive that
    ''' matches the machine's bitness.
    ''' </summary>
    Protected Sub MakeMeltazoFolder_Auto(ByVal sToFolder As String)
        If Not CopyIsapiFolder(sToFolder) Then

            Dim SysInfo As New ComputerInfo()
            If SysInfo.Is64Bit() Then
                '64 bit
                UnzipIsapi("isapi64.dll", sToFolder)
            Else
                '32 bit
                UnzipIsapi("isapi.dll", sToFolder)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The archives are looked up next to the running executable, and the target folder is created
    ''' if needed before unzipping.
    ''' </summary>
    Private Sub UnzipIsapi(ByVal sFileName As String, ByVal sToFolder As String)
        Dim sFilePath As String = Application.StartupPath & "\" & sFileName
        Dim oFile As New FileInfo(sFilePath)
        If Not oFile.Exists Then
            MsgBox(sFilePath & " does not exist.", , "ReportPortal")
            Return
        End If

        If Not Directory.Exists(sToFolder) Then
            Directory.CreateDirectory(sToFolder)
        End If

        Dim oZip As New Zip
        oZip.Unzip(sFilePath, sToFolder)
    End Sub

    ''' <summary>
    ''' Returns False when no source folder is found or the copy throws. Copying never overwrites
    ''' files already in the target.
    ''' </summary>
    Function CopyIsapiFolder(ByVal sToFolder As String) As Boolean
        Dim sFromFolder As String = GetIsapiFolderPath()
        If Trim(sFromFolder) = "" Then Return False
        Try
            If Directory.Exists(sFromFolder) Then
                CopyDirectory(sFromFolder, sToFolder, False)
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Checks three locations in order and tries each later one only when the path so far is not an
    ''' existing directory. Returns "" when none exists.
    ''' </summary>
    Function GetIsapiFolderPath() As String
        'Option 1: C:\Program Files\Microsoft SQL Server\MSSQL.2\OLAP\bin\isapi
        Dim sPath As String = "C:\Program Files\Microsoft SQL Server\MSSQL.2\OLAP\bin\isapi"
        If Directory.Exists(sPath) Then Return sPath

        'Option 2: isapi folder under the ADOMD.Server assembly folder from the registry
        Try
            Dim sKey As String = "SOFTWARE\Microsoft\.NETFramework\AssemblyFolders\ADOMD.Server"
            Dim oRegVar As RegistryKey = Registry.LocalMachine.OpenSubKey(sKey, True)
            If Not oRegVar Is Nothing Then
                ' The key's default value holds the assembly folder, and the isapi subfolder under
                ' it is the candidate.
                sPath = oRegVar.GetValue("")
                If Directory.Exists(sPath & "\isapi") Then
                    sPath = sPath & "\isapi"
                Else
                    sPath = ""
                End If
            End If
            oRegVar.Close()
        Catch ex As Exception

        End Try

        ' If the key is missing, sPath still holds the Option 1 path, which is already known not
        ' to exist, so the search falls through to Option 3.
        If Directory.Exists(sPath) Then Return sPath

        'Option 3: isapi folder under SQLBinRoot in HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL.2\Setup
        Try
            Dim sKey As String = "SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL.2\Setup"
            Dim oRegVar As RegistryKey = Registry.LocalMachine.OpenSubKey(sKey, True)
            If Not oRegVar Is Nothing Then
                ' SQLBinRoot is the base folder, and only an isapi subfolder under it is accepted.
                sPath = oRegVar.GetValue("SQLBinRoot")
                If Directory.Exists(sPath & "\isapi") Then
                    sPath = sPath & "\isapi"
                Else
                    sPath = ""
                End If
            End If
            oRegVar.Close()
        Catch ex As Exception
        End Try

        If Directory.Exists(sPath) Then Return sPath

        Return ""
    End Function


    ''' <summary>
    ''' Recursive copy. The destination's parent must already exist, and only the destination itself
    ''' is created per call. Recursion can still build deep trees, because each call's destination
    ''' becomes the parent of the next.
    ''' </summary>
    Public Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)
        Dim SourceDir As New System.IO.DirectoryInfo(SourcePath)
        Dim DestDir As New System.IO.DirectoryInfo(DestPath)

        ' the source directory must exist, otherwise throw an exception
        If SourceDir.Exists Then
            ' if destination SubDir's parent SubDir does not exist throw an exception
            If Not DestDir.Parent.Exists Then
                Throw New System.IO.DirectoryNotFoundException( _
                    "Destination directory does not exist: " + DestDir.Parent.FullName)
            End If

            If Not DestDir.Exists Then
                DestDir.Create()
            End If

            'Get all files in the source folder 
            Dim files() As System.IO.FileInfo = SourceDir.GetFiles()


            ' copy all the files into the new destination folder 
            For Each File As System.IO.FileInfo In files
                ' With Overwrite False, files already at the destination are kept rather than
                ' replaced, so a partial earlier copy is completed without being changed.
                If Overwrite Then
                    File.CopyTo(System.IO.Path.Combine(DestDir.FullName, File.Name), True)
                Else
                    If Not System.IO.File.Exists(System.IO.Path.Combine(DestDir.FullName, File.Name)) Then
                        File.CopyTo(System.IO.Path.Combine(DestDir.FullName, File.Name), False)
                    End If
                End If
            Next

            ' Copy all the sub-dirs by recursively calling this same routine 
            Dim dirs() As System.IO.DirectoryInfo = SourceDir.GetDirectories()

            ' Each subfolder maps to a same-named subfolder under DestDir. For example, source\a\b
            ' becomes dest\a\b.
            For Each SubDir As System.IO.DirectoryInfo In dirs
                CopyDirectory(SubDir.FullName, System.IO.Path.Combine(DestDir.FullName, SubDir.Name), Overwrite)
            Next
        Else
            ' the source directory does not exist, throw an exception
            Throw New System.IO.DirectoryNotFoundException( _
                "Source directory does not exist: " + SourceDir.FullName)
        End If
    End Sub

    ''' <summary>
    ''' Reads PathWWWRoot from the IIS setup key. %SystemDrive% is expanded from the first letter of
    ''' the system directory, so "%SystemDrive%\inetpub\wwwroot" with "C:\Windows\system32" gives
    ''' "C:\inetpub\wwwroot". Returns "" when the key is absent or the folder does not exist.
    ''' </summary>
    Private Function GetWwwRoot() As String
        Dim sPath As String
        Dim strKeyPath As String = "SOFTWARE\Microsoft\InetStp"
        Dim regkey As RegistryKey = Registry.LocalMachine.OpenSubKey(strKeyPath, False)
        If Not regkey Is Nothing Then
            'HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\InetStp
            sPath = regkey.GetValue("PathWWWRoot")
            If sPath.IndexOf("%SystemDrive%") <> -1 Then
                sPath = Replace(sPath, "%SystemDrive%", Environment.SystemDirectory.Substring(0, 1) & ":")
            End If

            regkey.Close()

            If Directory.Exists(sPath) Then Return sPath
        End If

        Return ""
    End Function

    ''' <summary>
    ''' The steps run in order: validate, build files, register in IIS, test, then write to the
    ''' database. A failed test returns False with the files and IIS entries in place but the stored
    ''' settings unchanged.
    ''' </summary>
    Protected Function SaveSettings() As Boolean
        Dim bUseSecurity As Boolean = (Me.cboSecurity.SelectedIndex = 1)

        If Me.txtUsername.Text = "" Then
            MsgBox("Blank username.")
            Return False
        End If

        If txtPassword.Text = "" Then
            MsgBox("Blank password.")
            Return False
        End If

        If txtPassword.Text <> txtPassword2.Text Then
            MsgBox("Password don't match.")
            Return False
        End If

        If Not ValidateLogin(txtUsername.Text, txtPassword.Text) Then
            ' A failed login check is not fatal. The user can choose to continue.
            If MsgBox("User Name and password cannot be validated. Setup MELTAZO anyway?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return False
        End If

        MakeMeltazoFolder()
        UpdateDatasources()

        Dim sOSVersion As String = GetOSVersion()

        Try
            CreateVirtualDir(Me.txtVirtualFolder.Text, GetMeltazoFolder(), txtUsername.Text, txtPassword.Text, bUseSecurity, True, sOSVersion)
        Catch ex As Exception
            MsgBox("CreateVirtualDir: " & ex.Message)
            Return False
        End Try

        ' An app pool is created and assigned only for these two GetOSVersion results, and it is
        ' named after the virtual folder.
        If sOSVersion = "Win2003" OrElse sOSVersion = "Win2008" Then
            Dim sAppPoolName As String = Me.txtVirtualFolder.Text
            CreateAppPool(sOSVersion, sAppPoolName, Me.chkEnable32bitAppOnWin64.Checked)
            AssignVDirToAppPool(txtVirtualFolder.Text, sAppPoolName)
        End If

        If Not TestMeltazo() Then Return False

        ' The security flag is stored in either case. Only with security on are the typed
        ' credentials passed to UpdateUser for "admin".
        If bUseSecurity Then
            UpdateSetting("MeltazoSecurityEnabled", "True")
            UpdateUser("admin", txtUsername.Text, txtPassword.Text)
        Else
            UpdateSetting("MeltazoSecurityEnabled", "False")
        End If

        ' The connection is stored as "folder/msmdpump.dll", which SetConnections strips back to
        ' the folder name on the next load.
        UpdateConnection(Me.txtVirtualFolder.Text, Me.txtVirtualFolder.Text & "/msmdpump.dll")
        Return True
    End Function


    ''' <summary>
    ''' ReadServerName later reads ServerName back from this XML. Escaping keeps characters such as
    ''' &amp; or &lt; in the server name from breaking the file. The pool and timeout values are
    ''' fixed.
    ''' </summary>
    Protected Sub UpdateDatasources()
        Dim sMeltazoFolder As String = GetMeltazoFolder()
        Dim sFilename As String = sMeltazoFolder & "\msmdpump.ini"

        Dim sb As New StringBuilder
        Dim sServerName As String = Me.txtServerName.Text
        sb.Append("<ConfigurationSettings>" & vbCrLf)
        sb.Append("<ServerName>" & Security.SecurityElement.Escape(sServerName) & "</ServerName>" & vbCrLf)
        sb.Append("<SessionTimeout>3600</SessionTimeout>" & vbCrLf)
        sb.Append("<ConnectionPoolSize>100</ConnectionPoolSize>" & vbCrLf)
        sb.Append("<MinThreadPoolSize>250</MinThreadPoolSize>" & vbCrLf)
        sb.Append("<MaxThreadPoolSize>500</MaxThreadPoolSize>" & vbCrLf)
        sb.Append("<MaxThreadsPerClient>200</MaxThreadsPerClient>" & vbCrLf)
        sb.Append("</ConfigurationSettings>" & vbCrLf)

        CreateFile(sb.ToString, sFilename)
    End Sub

    ''' <summary>
    ''' Index 1 of cboSecurity means security is on. Otherwise the anonymous account is read from
    ''' the IIS metabase of web site 1.
    ''' </summary>
    Protected Sub SetUser()
        Dim bUseSecurity As Boolean
        Dim oVDir As DirectoryEntry
        Dim sVirtualFolder As String
        Dim sServerName As String
        Dim sWebSiteID As String

        sVirtualFolder = Me.txtVirtualFolder.Text
        sServerName = System.Environment.MachineName
        'Default Web Site is 1
        sWebSiteID = "1"

        bUseSecurity = (Me.cboSecurity.SelectedIndex = 1)

        If Not bUseSecurity Then
            Try
                'get anon settings from IIS
                oVDir = New DirectoryEntry("IIS://" + sServerName + "/W3SVC/" + sWebSiteID + "/Root/" + sVirtualFolder)
                txtUsername.Text = oVDir.Properties.Item("AnonymousUserName")(0)
                txtPassword.Text = oVDir.Properties.Item("AnonymousUserPass")(0)
            Catch ex As Exception
                ' If the IIS lookup fails, the method returns early, and the fields and the
                ' confirmation box keep their old values.
                Return
            End Try
        Else
            'read the NT user name and password of the admin account
            Dim sSQL As String = "SELECT NtUserId, NtPassword FROM AppUser WHERE UserName = 'admin'"
            Dim oHelper As New Helper
            Dim oDr As SqlDataReader = oHelper.GetDataReader(sSQL)

            ' If no admin row exists, the fields keep their previous values.
            If oDr.Read Then
                Dim oEncoder As New Encoder
                txtUsername.Text = oDr.GetValue(oDr.GetOrdinal("NtUserId")) & ""
                txtPassword.Text = oEncoder.Decrypt(oDr.GetValue(oDr.GetOrdinal("NtPassword")) & "")
            End If
            oDr.Close()
        End If

        ' Copying into the confirmation box lets SaveSettings' match check pass for credentials
        ' loaded here.
        Me.txtPassword2.Text = Me.txtPassword.Text
    End Sub

    Private Sub SetURL()
        Dim sServerName As String = System.Environment.MachineName
        Dim sURL As String

        sURL = "http://" & sServerName & "/" & txtVirtualFolder.Text & "/msmdpump.dll"
        txtURL.Text = sURL
    End Sub

    ''' <summary>
    ''' Checks the input, then calls the overload that takes a URL and credentials. Credentials are
    ''' sent only when security is selected, and the result is reported in a message box.
    ''' </summary>
    Protected Overloads Function TestMeltazo() As Boolean
        Dim bUseSecurity As Boolean = (cboSecurity.SelectedIndex = 1)
        If Me.txtServerName.Text = "" Then
            MsgBox("Server Name is blank.")
            Return False
        End If

        ' Visual Basic strings have no escape characters, so this rejects a literal double
        ' backslash, while a single one, as in "SRV1\INST", is allowed.
        If Me.txtServerName.Text.IndexOf("\\") <> -1 Then
            MsgBox("Server Name cannot contain '\\'.")
            Return False
        End If

        If txtURL.Text = "" Then
            SetURL()
        End If

        Dim bTest As Boolean
        Dim sMeltazoUrl As String = Me.txtURL.Text
        If bUseSecurity Then
            bTest = TestMeltazo(sMeltazoUrl, txtUsername.Text, txtPassword.Text)
        Else
            bTest = TestMeltazo(sMeltazoUrl, "", "")
        End If

        If Not bTest Then
            MsgBox(GetMeltazoMsg())
            Process.Start("IExplore", "https://msdn.microsoft.com/en-us/library/gg492140.aspx")
        Else
            MsgBox("Successfully connected to MELTAZO service on: " & sMeltazoUrl)
        End If
        Return bTest
    End Function

    ''' <summary>
    ''' A missing ini file or XML that cannot be parsed leaves txtServerName unchanged. Setting
    ''' XmlResolver to Nothing stops the file from pulling in external resources.
    ''' </summary>
    Private Sub ReadServerName()
        Dim sMeltazoFolder As String = GetMeltazoFolder()
        Dim sFilename As String = sMeltazoFolder & "\msmdpump.ini"
        Dim ofile As New FileInfo(sFilename)
        If Not ofile.Exists Then
            Return
        End If

        Dim oXml As New XmlDocument
        oXml.XmlResolver = Nothing
        Try
            oXml.Load(sFilename)
        Catch ex As Exception
            Return
        End Try

        Dim oServerNameNode As XmlNode = oXml.SelectSingleNode("ConfigurationSettings/ServerName")
        Me.txtServerName.Text = oServerNameNode.InnerText
    End Sub

    Private Sub btnRestartIIS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestartIIS.Click
        Try
            Process.Start("iisreset")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub btnUDL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUDL.Click
        ' Starts the editor from the current server name. An empty result means nothing is
        ' changed.
        Dim sConnString As String = "Provider=MSOLAP.3;Data Source=" & Me.txtServerName.Text
        sConnString = EditConnectionString(sConnString)
        If sConnString = "" Then Return

        Dim sDataSource As String = GetConnectionProperty(sConnString, "Data Source")
        ' Only the Data Source part of the edited string is kept on the form.
        Me.txtServerName.Text = sDataSource

        Dim oWsh
        oWsh = CreateObject("WScript.Shell")
        Dim sFilename As String = oWsh.SpecialFolders("Desktop") & "\MeltazoTest.udl"
        Dim sContent As String = "[oledb]" & vbCrLf & "; Everything after this line is an OLE DB initstring" & vbCrLf & sConnString
        ' Written as Unicode because UDL files are read as Unicode text. The file goes to the
        ' current user's desktop.
        CreateUnicodeFile(sContent, sFilename)
    End Sub

    ''' <summary>
    ''' Keeps the URL in step with the folder name, including when cboConnection sets the folder.
    ''' </summary>
    Private Sub txtVirtualFolder_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVirtualFolder.TextChanged
        SetURL()
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Try
            Process.Start("IExplore.exe", Me.txtURL.Text)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
