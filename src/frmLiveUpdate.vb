Imports System.IO

Public Class frmLiveUpdate

    ''' <summary>
    ''' Web client, response stream and output file are opened by Download and shared with every
    ''' AsynDownload callback, which closes all three once the stream ends or a read fails.
    ''' </summary>
    Private _oWebClient As Net.WebClient
    Private _oStream As Stream

    Private _oFile As FileStream
    ''' <summary>
    ''' Receive buffer for each asynchronous read; its 8192 bytes are reused on every BeginRead, so
    ''' AsynDownload writes them to _oFile before issuing the next read.
    ''' </summary>
    Private _DataBuffer(8191) As Byte
    ''' <summary>
    ''' Running count of downloaded bytes, reset to zero before each download and passed to
    ''' DisplayBar, which divides it by 1024 to get the bar position.
    ''' </summary>
    Private _iTotalBytes As Integer
    ''' <summary>
    ''' Size reported by the server in SetFileSize; it sets the bar maximum in kilobytes for the
    ''' download and, divided by 1000, again for decompression.
    ''' </summary>
    Private _iContentLength As Long

    ''' <summary>
    ''' Temporary file the download is written to; ContinueInstall decrypts it and deletes it
    ''' afterwards.
    ''' </summary>
    Private _sEncryptedFile As String
    ''' <summary>
    ''' Folder of the running install with any trailing \bin removed; the source of files carried
    ''' over to the new build and the last fallback for locating the old service executable.
    ''' </summary>
    Private _sInstallPath As String
    ''' <summary>
    ''' New build folder, a sibling of the install folder, named from the virtual directory with its
    ''' build suffix removed plus an underscore and the new build number.
    ''' </summary>
    Private _sTargetFolder As String
    Private _sVirtualDir As String

    ''' <summary>
    ''' Key of the chosen IIS web site; btnInstall_Click replaces it with the key stored in
    ''' _oWebSites for the combo box selection, and every metabase path built here starts from it.
    ''' </summary>
    Private sSiteNum As String = "1"

    ''' <summary>
    ''' Lets the download callback, which runs off the UI thread, pass the byte count to DisplayBar
    ''' through Invoke.
    ''' </summary>
    Private Delegate Sub BarInvoker(ByVal KbCount As Integer)
    Public sUpdateUrl As String
    Public sPassword As String
    Public sBuildNumber As String
    Public sVersionNumber As String
    ''' <summary>
    ''' Password captured while GetDisplayConnectionString masks it, so
    ''' GetPasswordedConnectionString can put it back wherever the mask is left unchanged.
    ''' </summary>
    Private sConnectionStringPassword As String = ""

    ''' <summary>
    ''' Maps the zero-based combo box index to the IIS site key; filled in the same order as the
    ''' combo box items so the indices match.
    ''' </summary>
    Private _oWebSites As Hashtable

    ''' <summary>
    ''' The same name is used to uninstall the old service and install the new one.
    ''' </summary>
    Private _sServiceName As String = "RpScheduler"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Fills the site list, shows the stored connection string with its password masked, and
    ''' proposes the folders: the install path from the assembly location, the virtual directory
    ''' from the registry or else the install folder's name, and the target folder derived from
    ''' both. The user may edit all three before installing.
    ''' </summary>
    Private Sub frmLiveUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.lblVersion.Text = "Update to Version Number: " & Me.sVersionNumber & " Build Number: " & Me.sBuildNumber

        Me.PopulateWebSites()

        Dim oReg As New AppRegistry
        Me.txtConnect.Text = GetDisplayConnectionString(oReg.GetRegistryValue("DBConnectionString"))
        Me.txtDatabase.Text = oReg.GetRegistryValue("Database")

        Me._sInstallPath = GetInstallPath()

        Dim sVirtualDirInReg As String = oReg.GetRegistryValue("VirtualDir")
        If sVirtualDirInReg <> "" Then
            Me._sVirtualDir = sVirtualDirInReg
        Else
            Me._sVirtualDir = GetFolderName(Me._sInstallPath)
        End If

        ' Example: install path c:\web\app_120 (GetInstallPath lowercases it), virtual directory
        ' app_120 and build 130 give c:\web plus app plus _130, so the target is c:\web\app_130.
        Me._sTargetFolder = Directory.GetParent(Me._sInstallPath).ToString() & "\" & RemoveBuildNumber(Me._sVirtualDir) & "_" & Me.sBuildNumber

        Me.txtOldFolder.Text = Me._sInstallPath
        Me.txtNewFolder.Text = Me._sTargetFolder
        Me.txtVirtualDir.Text = Me._sVirtualDir

    End Sub

    ''' <summary>
    ''' Rebuilds the string from name=value elements, trimmed and each ending in a semicolon; an
    ''' element that does not split into exactly two parts on '=' is dropped. Example: 'Server=db;
    ''' Pwd=abc' becomes 'Server=db;Pwd=********;' and abc is saved in sConnectionStringPassword.
    ''' </summary>
    Private Function GetDisplayConnectionString(ByVal sConnect As String) As String

        Dim sArray() As String
        Dim sString As String
        Dim i As Integer
        Dim sElement As String
        Dim aElementParts() As String
        Dim sName As String
        Dim sValue As String

        sArray = sConnect.Split(";")
        sString = ""
        For i = 0 To sArray.Length - 1
            sElement = Trim(sArray(i))
            If sElement <> "" Then
                aElementParts = sElement.Split("=")
                If aElementParts.Length = 2 Then
                    sName = aElementParts(0)
                    sValue = aElementParts(1)
                    ' The name test ignores case, but the name keeps its original casing in the
                    ' output.
                    If LCase(sName) = "password" Or LCase(sName) = "pwd" Then
                        Me.sConnectionStringPassword = sValue
                        sString = sString & sName & "=" & "********" & ";"
                    Else
                        sString = sString & sName & "=" & sValue & ";"
                    End If
                End If
            End If
        Next

        Return sString

    End Function

    ''' <summary>
    ''' Reverse of GetDisplayConnectionString with the same two-part filter: a password or pwd
    ''' element whose value is still exactly the eight-asterisk mask gets the saved password back,
    ''' while a value the user typed over the mask is kept as typed.
    ''' </summary>
    Private Function GetPasswordedConnectionString(ByVal sConnect As String) As String

        Dim sArray() As String
        Dim sString As String
        Dim i As Integer
        Dim sElement As String
        Dim aElementParts() As String
        Dim sName As String
        Dim sValue As String

        sArray = sConnect.Split(";")
        sString = ""
        For i = 0 To sArray.Length - 1
            sElement = Trim(sArray(i))
            If sElement <> "" Then
                aElementParts = sElement.Split("=")
                If aElementParts.Length = 2 Then
                    sName = aElementParts(0)
                    sValue = aElementParts(1)
                    If (LCase(sName) = "password" Or LCase(sName) = "pwd") And sValue = "********" Then
                        sString = sString & sName & "=" & Me.sConnectionStringPassword & ";"
                    Else
                        sString = sString & sName & "=" & sValue & ";"
                    End If
                End If
            End If
        Next

        Return sString

    End Function

    Private Sub UpdateAspV2(ByVal sVirtualDirName As String)

        Dim bChange As Boolean
        Dim i As Integer
        Dim oArray As Array
        Dim objDEApp As DirectoryServices.DirectoryEntry
        Dim sTemp As String
        Dim sApp20 As String
        Dim sApp11 As String
        Dim sMachineName As String = System.Environment.MachineName
        Dim sIIsPath As String

        Const sWEB_SERVICES As String = "/W3SVC/"
        Const sRoot As String = "/Root/"

        Dim sWebSvs As String = "/" & sMachineName & sWEB_SERVICES & Me.sSiteNum

        sApp11 = Me.GetAspDotNetPath()("1.1")
        sApp20 = Me.GetAspDotNetPath()("2.0")

        ' If either path is empty there is nothing to replace, so the metabase is left untouched.
        If sApp11 = "" Or sApp20 = "" Then
            Return
        End If

        If sWebSvs = "" Then
            Dim sVID As String = "1"
            sWebSvs = "/" & sMachineName & sWEB_SERVICES & sVID
        Else
            sWebSvs = Replace(sWebSvs, "/LM/W3SVC/", "/" & sMachineName & "/W3SVC/")
        End If

        sIIsPath = "IIS:/" & sWebSvs & sRoot & sVirtualDirName
        objDEApp = New DirectoryServices.DirectoryEntry(sIIsPath)

        oArray = objDEApp.Properties("ScriptMaps").Value

        bChange = False
        For i = 0 To oArray.Length - 1
            sTemp = CStr(oArray.GetValue(i))
            If LCase(sTemp).IndexOf(LCase(sApp11)) <> -1 Then
                Dim sScriptMap As String = oArray(i)
                ' Matching and replacement ignore case, but the whole mapping is lowercased in the
                ' process, not only the replaced part.
                sScriptMap = Replace(LCase(sScriptMap), LCase(sApp11), sApp20)
                oArray(i) = sScriptMap
                bChange = True
            End If
        Next

        ' Writes back only when at least one mapping changed, so an unchanged entry is never
        ' committed.
        If bChange Then
            objDEApp.Properties("ScriptMaps").Value = oArray
            objDEApp.CommitChanges()
        End If

    End Sub

    ''' <summary>
    ''' Scans the subkeys of the ASP.NET key under HKLM and returns the DllFullPath of the first one
    ''' whose name starts with 2.0 and whose file exists on disk; returns an empty string when none
    ''' qualifies.
    ''' </summary>
    Private Function GetAspDotNetPath() As String

        Const sRegPath As String = "SOFTWARE\Microsoft\ASP.NET"
        Dim oRegKey As Microsoft.Win32.RegistryKey
        Dim oRegSubKey As Microsoft.Win32.RegistryKey
        Dim sSubKey() As String
        Dim i As Integer
        Dim sKey As String

        oRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sRegPath, False)
        sSubKey = oRegKey.GetSubKeyNames()

        For i = 0 To sSubKey.Length - 1
            sKey = sSubKey(i)
            If sKey.Substring(0, 3) = "2.0" Then
                oRegSubKey = oRegKey.OpenSubKey(sKey)
                If Not (oRegSubKey.GetValue("DllFullPath") Is Nothing) Then
                    Dim sPath As String = oRegSubKey.GetValue("DllFullPath")
                    If System.IO.File.Exists(sPath) Then
                        Return sPath
                    End If
                End If
            End If
        Next

        Return "" 'Didn't find correct path

    End Function

    ''' <summary>
    ''' Strips a numeric suffix after the first underscore: app_120 gives app, while app_v2 and
    ''' my_app_120 come back unchanged because the text after the first underscore is not numeric.
    ''' </summary>
    Private Function RemoveBuildNumber(ByVal s As String) As String

        Dim i As Integer

        i = s.IndexOf("_")
        If i <> -1 Then
            If IsNumeric(s.Substring(i + 1)) Then
                Return s.Substring(0, i)
            End If
        End If

        Return s

    End Function

    ''' <summary>
    ''' Forces a synchronous repaint so status text set before a long blocking step is visible while
    ''' that step runs.
    ''' </summary>
    Private Sub RepaintForm()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Takes the folders and virtual directory as the user left them, checks each precondition in
    ''' turn (a web site, the old folder, the IIS virtual directory, no existing target folder, a
    ''' working database connection) and stops at the first failure. Only then does it start the
    ''' download, which hands control on to ContinueInstall.
    ''' </summary>
    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click

        Me._sInstallPath = Me.txtOldFolder.Text
        Me._sTargetFolder = Me.txtNewFolder.Text
        Me._sVirtualDir = Me.txtVirtualDir.Text

        Me.sSiteNum = Me._oWebSites.Item(Me.cbWebSite.SelectedIndex)

        If Me.cbWebSite.Items.Count = 0 Then
            MsgBox("No web sites are setup on the web server.")
            Exit Sub
        End If

        If Not Directory.Exists(Me._sInstallPath) Then
            MsgBox("Folder cannot be found: " & Me._sInstallPath)
            Exit Sub
        End If

        If Not Me.VirtualDirExists() Then
            MsgBox("Virtual directory does not exist: " & Me.txtVirtualDir.Text)
            Return
        End If

        ' An existing target folder means this build is already unpacked, so the install refuses
        ' to overwrite it.
        If Directory.Exists(Me._sTargetFolder) Then
            MsgBox("Build " & Me.sBuildNumber & " is already installed in: " & Me._sTargetFolder)
            Exit Sub
        End If

        ' Is the connection good enough
        Dim oSql As New SqlServer
        ' The real password is restored from the masked text before the connection is tested.
        oSql.strConnection = Me.GetPasswordedConnectionString(Me.txtConnect.Text)
        oSql.strDatabase = Me.txtDatabase.Text
        If oSql.TestConnection Then
        Else
            MsgBox("Could not connect to the database.  Please correct the information and try again.")
            Exit Sub
        End If

        ' A separate request learns the download size first, so the progress bar maximum is set
        ' before any bytes arrive.
        Me.SetFileSize()
        _iTotalBytes = 0

        Me.Label1.Text = "Downloading..."
        Me._sEncryptedFile = System.IO.Path.GetTempFileName
        ' Returns at once; the rest of the install continues from the download callback.
        Me.Download(Me.sUpdateUrl, Me._sEncryptedFile)

    End Sub

    ''' <summary>
    ''' Sends a request to the update URL only to read ContentLength and then closes the response.
    ''' On failure it shows the error and leaves _iContentLength and the bar maximum as they were.
    ''' Example: 5,242,880 bytes gives a maximum of 5120.
    ''' </summary>
    Private Sub SetFileSize()
        Dim oHttpReq As System.Net.HttpWebRequest
        Dim oHttpRes As System.Net.HttpWebResponse

        Try
            oHttpReq = System.Net.WebRequest.Create(Me.sUpdateUrl)
            oHttpRes = oHttpReq.GetResponse()
            oHttpRes.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try

        Me._iContentLength = oHttpRes.ContentLength
        Me.ProgressBar1.Maximum = Me._iContentLength \ 1024

    End Sub

    ''' <summary>
    ''' Runs on the UI thread once the download ends and installs in a fixed order: decrypt, unzip
    ''' into the target folder, carry over files, delete temp files, create or update the database,
    ''' replace the service, repoint IIS, refresh the shortcut and record the new build in the
    ''' registry. As the registry is written last, it still names the old build if the method exits
    ''' earlier.
    ''' </summary>
    Public Sub ContinueInstall()
        Dim sDecryptedFile As String

        Dim oReg As AppRegistry
        Dim oLoadSql As SqlServer

        sDecryptedFile = System.IO.Path.GetTempFileName()

        SetControlPropertyValue(Me.Label1, "Text", "Decrypting...")
        RepaintForm()
        ' DecryptFile has already shown the error, so the install just stops before anything is
        ' unpacked.
        If Not Me.DecryptFile(Me.sPassword, Me._sEncryptedFile, sDecryptedFile) Then
            SetControlPropertyValue(Me.Label1, "Text", "")
            Exit Sub
        End If

        SetControlPropertyValue(Me.Label1, "Text", "Decompressing files...")
        Me.Unzip(sDecryptedFile, Me._sTargetFolder)

        ' Copy old files still used from old directory
        Me.CopyOldFile("SvrWorld.ico")
        Me.CopyOldFile("meltazo.udl")
        Me.CopyOldFile("Tree.aspx")
        Me.CopyOldFile("Web.config")
        Me.CopyOldFile("bin\ICSharpCode.SharpZipLib.DLL")
        Me.CopyOldFile("bin\itextsharp.dll")
        Me.CopyOldFile("bin\DBDeploy.dll")
        Me.CopyOldFile("bin\isapi.dll")
        Me.CopyOldFile("bin\isapi64.dll")
        Me.CopyOldFile("bin\RpScheduler.exe")
        Me.CopyOldFile("bin\GalriTra.exe")
        Me.CopyOldFile("bin\RpSchedulerInstall.cmd")
        Me.CopyOldFile("bin\RpSchedulerUninstall.cmd")

        Try
            ' A failure copying custom images is reported but does not stop the install.
            Me.CopyOldFolder("images\custom")
        Catch ex As Exception
            MsgBox("Cold not copy files from images\custom. " & ex.Message)
        End Try

        Try
            SetControlPropertyValue(Me.Label1, "Text", "Deleteing temporary files...")
            RepaintForm()
            If File.Exists(sDecryptedFile) Then
                File.Delete(sDecryptedFile)
            End If
            If File.Exists(Me._sEncryptedFile) Then
                File.Delete(Me._sEncryptedFile)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        SetControlPropertyValue(Me.Label1, "Text", "Updating Database...")
        RepaintForm()

        ' Create database if it doesn't exist and update if it does
        oLoadSql = New SqlServer
        With oLoadSql
            .strConnection = Me.GetPasswordedConnectionString(Me.txtConnect.Text)
            .strDatabase = Me.txtDatabase.Text
            .sInstallPath = Me._sTargetFolder
            .oProgressBar = Me.ProgressBar1
            .CreateDatabase()
        End With

        SetControlPropertyValue(Me.Label1, "Text", "Uninstalling old service...")
        RepaintForm()
        ' The old service is removed first because the new one is installed under the same name.
        Me.UnInstallService()

        SetControlPropertyValue(Me.Label1, "Text", "Installing service...")
        RepaintForm()
        Me.InstallService()

        SetControlPropertyValue(Me.Label1, "Text", "Updating Virtual Directory...")
        RepaintForm()
        Try
            ' A failed repoint is not fatal: the user is told to repoint the directory by hand and
            ' the install goes on.
            Me.ChangeVirtualDirPath(Me._sTargetFolder)
        Catch ex As Exception
            MsgBox("Virtual Directory could not be repointed to the new folder (" & Me._sTargetFolder & "). Please do this manually using IIS Manager." & vbCrLf & ex.Message)
        End Try

        Try
            ' Any failure repointing the msolap directory is ignored and the install goes on.
            Me.ChangeMsOlapDirPath(Me._sTargetFolder & "\msolap")
        Catch ex As Exception

        End Try

        Me.UpdateApplicationSetupLink()

        SetControlPropertyValue(Me.Label1, "Text", "Updating Registry...")
        RepaintForm()
        oReg = New AppRegistry
        oReg.SetRegistryValue("BuildNumber", Me.sBuildNumber)
        oReg.SetRegistryValue("VersionNumber", Me.sVersionNumber)
        ' The stored connection string gets the real password back, not the mask.
        oReg.SetRegistryValue("DBConnectionString", Me.GetPasswordedConnectionString(Me.txtConnect.Text))
        oReg.SetRegistryValue("Database", Me.txtDatabase.Text)

        SetControlPropertyValue(Me.Label1, "Text", "")

        MsgBox("Update is complete!")
        Dim oDel As New CloseDel(AddressOf CloseForm)
        oDel.Invoke()

    End Sub

    ''' <summary>
    ''' Recreates the shortcut in the all-users programs folder so it points at bin\GalriTra.exe in
    ''' the new build, using the new build's icon when the file exists. Any failure, including an
    ''' empty programs folder path, ends the method silently.
    ''' </summary>
    Private Sub UpdateApplicationSetupLink()
        Dim sPath As String
        Dim sFileName As String
        Dim sAppName As String

        Try

            sPath = Me._sTargetFolder & "\SvrWorld.ico"
            sAppName = Me._sTargetFolder & "\bin\GalriTra.exe"

            Dim WshShell = CreateObject("WScript.Shell")

            Dim sCommonPrograms As String = WshShell.SpecialFolders("AllUsersPrograms")
            If sCommonPrograms = "" Then
                Exit Sub
            End If

            ' Shortcuts must be .LNK files...
            sFileName = sCommonPrograms & "\ReportPortal\Application Setup.lnk"

            ' The old shortcut is deleted so the new one is created afresh rather than edited.
            If System.IO.File.Exists(sFileName) Then
                System.IO.File.Delete(sFileName)
            End If

            Dim oLink
            oLink = WshShell.CreateShortcut(sFileName)

            oLink.TargetPath = sAppName
            If System.IO.File.Exists(sPath) Then
                oLink.IconLocation = sPath
            End If

            oLink.Save()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Extracts every file entry under sInstallPath, creating subfolders as needed and skipping any
    ''' entry whose resolved path lies outside that folder. The bar tracks decompressed bytes in
    ''' thousands against the downloaded size and is reset to zero at the end.
    ''' </summary>
    Private Sub Unzip(ByVal sFilePath As String, ByVal sInstallPath As String)
        Dim oEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
        Dim oZip As ICSharpCode.SharpZipLib.Zip.ZipFile
        Dim oStream As Stream
        Dim sFilePath2 As String
        Dim lByteCount As Long
        Dim lDecompressedByteCount As Integer

        If sFilePath = "" Then
            Exit Sub
        End If

        If Not Directory.Exists(sInstallPath) Then
            Directory.CreateDirectory(sInstallPath)
        End If

        Try
            ' The maximum here is in units of 1000 bytes, while the download bar used 1024.
            SetControlPropertyValue(Me.ProgressBar1, "Maximum", CInt(Me._iContentLength / 1000))
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        oZip = New ICSharpCode.SharpZipLib.Zip.ZipFile(sFilePath)

        lDecompressedByteCount = 0

        Try
            For Each oEntry In oZip
                If Not oEntry.IsDirectory Then
                    sFilePath2 = sInstallPath & "\" & oEntry.Name.ToString.Replace("/", "\")
                    ' A name such as ../x would resolve outside the target folder; IsInFolder
                    ' rejects it, so extraction cannot write anywhere else.
                    If Not Me.IsInFolder(sFilePath2, sInstallPath) Then
                        Continue For
                    End If
                    oStream = oZip.GetInputStream(oEntry)
                    Me.MakeFolders(oEntry.Name, sInstallPath)
                    lByteCount = Me.MakeFile(oStream, sFilePath2)
                    oStream.Close()
                    ' Progress only advances while the running total stays below the download
                    ' size, so the value never passes the maximum even though unpacked data
                    ' usually outgrows the download. Example: with 2,000,000 downloaded bytes,
                    ' files totalling 1,900,000 put the bar at 1900; a further 300,000-byte file
                    ' would overshoot and is not counted.
                    If _iContentLength > lDecompressedByteCount + lByteCount Then
                        lDecompressedByteCount += lByteCount
                        SetControlPropertyValue(Me.ProgressBar1, "Value", CInt(lDecompressedByteCount / 1000))
                    End If
                    RepaintForm()
                End If
            Next
        Finally
            ' Closing in Finally releases the archive even when an entry fails.
            oZip.Close()
        End Try
        SetControlPropertyValue(Me.ProgressBar1, "Value", 0)

    End Sub

    ''' <summary>
    ''' Compares full normalized paths, ignoring case, against the folder with exactly one trailing
    ''' separator, so c:\new\app2\x is not counted as inside c:\new\app. A path that GetFullPath
    ''' rejects counts as outside.
    ''' </summary>
    Private Function IsInFolder(ByVal sPath As String, ByVal sFolder As String) As Boolean
        Try
            Dim sBase As String = Path.GetFullPath(sFolder).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Return Path.GetFullPath(sPath).StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates each parent folder of a slash-separated entry name in turn. Example: a/b/c.txt
    ''' creates a and then a\b under sFolderPath; a name without a slash needs no folder, and the
    ''' part after the last slash is never made a folder.
    ''' </summary>
    Private Sub MakeFolders(ByVal sFilePath As String, ByVal sFolderPath As String)

        Dim iSlash As Integer
        Dim sSubFolder As String
        Dim sFolderPath2 As String

        iSlash = sFilePath.IndexOf("/")

        If iSlash = -1 Then
            Exit Sub
        End If

        Do
            sSubFolder = sFilePath.Substring(0, iSlash)
            iSlash = sFilePath.IndexOf("/", iSlash + 1)
            sFolderPath2 = sFolderPath & "\" & sSubFolder.Replace("/", "\")
            If Not Directory.Exists(sFolderPath2) Then
                Directory.CreateDirectory(sFolderPath2)
            End If
        Loop While iSlash <> -1

    End Sub

    ''' <summary>
    ''' Copies the stream into the file in 2048-byte chunks until Read returns zero and returns the
    ''' number of bytes written, which Unzip uses for progress.
    ''' </summary>
    Private Function MakeFile(ByRef oStream As Stream, ByVal sTempFilePath As String) As Long

        Dim oFStream As FileStream
        Dim iReadCount As Integer
        Dim iBufferSize As Integer
        Dim iTotalWrittenCount As Long
        Dim aBuf(2048) As Byte

        oFStream = File.OpenWrite(sTempFilePath)
        iBufferSize = 2048
        iTotalWrittenCount = 0

        Try
            Do
                iReadCount = oStream.Read(aBuf, 0, iBufferSize)
                If iReadCount > 0 Then
                    oFStream.Write(aBuf, 0, iReadCount)
                    iTotalWrittenCount += iReadCount
                End If
            Loop While iReadCount > 0
        Finally
            oFStream.Close()
        End Try

        Return iTotalWrittenCount

    End Function

    ''' <summary>
    ''' Opens the remote stream and output file and starts the first asynchronous read; each
    ''' completion runs AsynDownload, which chains the next read, so the UI thread stays free while
    ''' the file arrives.
    ''' </summary>
    Private Sub Download(ByVal sUrl As String, ByVal sFilePath As String)

        _oWebClient = New Net.WebClient
        _oStream = _oWebClient.OpenRead(sUrl)
        _oFile = New FileStream(sFilePath, FileMode.Create)
        _oStream.BeginRead(_DataBuffer, 0, _DataBuffer.Length, AddressOf AsynDownload, Nothing)

    End Sub

    ''' <summary>
    ''' Runs for each completed read on a worker thread. A zero-byte read marks the end of the
    ''' stream: it closes everything and runs ContinueInstall on the UI thread. Otherwise it appends
    ''' the bytes, updates the bar and queues the next read.
    ''' </summary>
    Private Sub AsynDownload(ByVal ar As IAsyncResult)
        Dim ReadCount As Integer
        Dim varInfo() As Object
        Dim oDel As BarInvoker

        Try
            ReadCount = _oStream.EndRead(ar)
            If ReadCount < 1 Then
                _oStream.Close()
                _oFile.Close()
                _oWebClient.Dispose()
                'ends routine
                SetControlPropertyValue(Me.ProgressBar1, "Value", 0)
                ' Invoke blocks this callback until ContinueInstall returns, so an exception from
                ' the install arrives in the Catch below.
                Me.Invoke(New MethodInvoker(AddressOf Me.ContinueInstall))
                Exit Sub
            End If
            _iTotalBytes += ReadCount
            _oFile.Write(_DataBuffer, 0, ReadCount)
            'the only way for a thread to update the gui thread
            ReDim varInfo(0)
            varInfo(0) = _iTotalBytes
            oDel = New BarInvoker(AddressOf DisplayBar)
            Invoke(oDel, varInfo)
            ' Reusing the buffer is safe here because its contents were written to the file above
            ' and the bar update has finished.
            _oStream.BeginRead(_DataBuffer, 0, _DataBuffer.Length, AddressOf AsynDownload, Nothing)
        Catch ex As Exception
            _oStream.Close()
            _oFile.Close()
            _oWebClient.Dispose()
            ' Mono hands on an error of the install (Invoke) wrapped.
            MsgBox(If(TypeOf ex Is Reflection.TargetInvocationException, ex.InnerException, ex).Message)
        End Try

    End Sub

    ''' <summary>
    ''' Converts bytes to kilobytes and moves the bar only while the value stays below the maximum;
    ''' for example 3,145,728 bytes gives 3072, which is ignored if the maximum is 3072 or less.
    ''' </summary>
    Private Sub DisplayBar(ByVal byteCount As Integer)
        If ProgressBar1.Maximum > byteCount \ 1024 Then
            ProgressBar1.Value = byteCount \ 1024
        End If
    End Sub 'DisplayBar

    ''' <summary>
    ''' Decrypts with RijndaelManaged, using as key the UTF-16 bytes of the password padded with
    ''' asterisks to at least eight characters, and copies the plaintext byte by byte. For example
    ''' abc becomes abc*****, 16 bytes. On any failure it shows the message and returns False.
    ''' </summary>
    Private Function DecryptFile(ByVal sPassword As String, ByVal sOldFilePath As String, ByVal sNewFilePath As String) As Boolean
        Dim oEncryptedFile As FileStream = Nothing
        Dim oDecryptedFile As FileStream = Nothing
        Try
            Dim key() As Byte

            key = New System.Text.UnicodeEncoding().GetBytes(sPassword.PadRight(8, "*"c))
            oEncryptedFile = New FileStream(sOldFilePath, FileMode.Open)
            oDecryptedFile = New FileStream(sNewFilePath, FileMode.Create)
            Dim rijn = New System.Security.Cryptography.RijndaelManaged
            Dim cryptoStream As New Security.Cryptography.CryptoStream(oEncryptedFile, rijn.CreateDecryptor(key, key), Security.Cryptography.CryptoStreamMode.Read)

            Dim ReadValue As Integer = cryptoStream.ReadByte
            Do While ReadValue <> -1
                oDecryptedFile.WriteByte(CByte(ReadValue))
                ReadValue = cryptoStream.ReadByte
            Loop


            ' Closing on success flushes the plaintext before True is returned; the Finally closes
            ' the streams again, which a closed FileStream allows.
            oDecryptedFile.Close()
            cryptoStream.Close()
            oEncryptedFile.Close()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            If oDecryptedFile IsNot Nothing Then oDecryptedFile.Close()
            If oEncryptedFile IsNot Nothing Then oEncryptedFile.Close()
        End Try

    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Folder of the running assembly, lowercased, with a final \bin removed: c:\Web\App\bin gives
    ''' c:\web\app.
    ''' </summary>
    Private Function GetInstallPath() As String

        Dim oAssembly As System.Reflection.Assembly
        oAssembly = System.Reflection.Assembly.GetExecutingAssembly()

        Dim oFileInfo As System.IO.FileInfo
        oFileInfo = New System.IO.FileInfo(oAssembly.Location)

        Dim sLocation As String
        sLocation = oFileInfo.Directory.FullName

        Return System.Text.RegularExpressions.Regex.Replace(sLocation.ToLower, "\\bin$", "")

    End Function

    Private Function GetFolderName(ByVal sFolderPath As String) As String

        Dim oDir As System.IO.DirectoryInfo
        oDir = New System.IO.DirectoryInfo(Me._sInstallPath)

        Return oDir.Name

    End Function

    ''' <summary>
    ''' Metabase path of the chosen virtual directory under the selected site's root, used both for
    ''' the existence check and for repointing.
    ''' </summary>
    Private Function GetIisPath() As String

        Return "IIS://LocalHost/W3SVC/" & Me.sSiteNum & "/Root/" & Me._sVirtualDir

    End Function

    ''' <summary>
    ''' Lists the IIS web server entries, adding each one's display comment to the combo box and
    ''' storing its metabase key at the same index in _oWebSites. Other child entries are skipped,
    ''' so the indices stay contiguous. The first site is preselected.
    ''' </summary>
    Private Sub PopulateWebSites()

        Dim oRoot As System.DirectoryServices.DirectoryEntry
        Dim iSiteNum As Integer
        Dim oWebSite As DirectoryServices.DirectoryEntry
        Dim sName As String
        Dim sComment As String

        oRoot = New System.DirectoryServices.DirectoryEntry("IIS://LocalHost/W3SVC")
        iSiteNum = 0
        Me._oWebSites = New Hashtable

        For Each oWebSite In oRoot.Children
            If oWebSite.SchemaClassName = "IIsWebServer" Then
                sName = oWebSite.Name
                sComment = oWebSite.Properties("ServerComment").Value
                Me.cbWebSite.Items.Add(sComment)
                Me._oWebSites.Item(iSiteNum) = sName
                iSiteNum += 1
            End If
        Next

        If Me.cbWebSite.Items.Count > 0 Then
            Me.cbWebSite.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Any exception from the existence check is reported and counted as not existing.
    ''' </summary>
    Private Function VirtualDirExists() As Boolean

        Dim sPath As String = Me.GetIisPath
        Dim bExists As Boolean

        Try
            bExists = DirectoryServices.DirectoryEntry.Exists(sPath)
        Catch ex As Exception
            MsgBox("Virtual directory cannot be found: " & sPath)
            bExists = False
        End Try

        Return bExists

    End Function

    ''' <summary>
    ''' Repoints the msolap virtual directory under the selected site's root by overwriting its
    ''' first Path value and committing.
    ''' </summary>
    Private Sub ChangeMsOlapDirPath(ByVal sPath As String)

        Dim sVirtualPath As String = "IIS://LocalHost/W3SVC/" & Me.sSiteNum & "/Root/" & "msolap"
        Dim oVirtualDir As New DirectoryServices.DirectoryEntry(sVirtualPath)

        oVirtualDir.Properties("Path").Item(0) = sPath
        oVirtualDir.CommitChanges()

    End Sub

    ''' <summary>
    ''' Repoints the main virtual directory the same way, through the path from GetIisPath.
    ''' </summary>
    Private Sub ChangeVirtualDirPath(ByVal sPath As String)

        Dim sVirtualPath As String = Me.GetIisPath()
        Dim oVirtualDir As New DirectoryServices.DirectoryEntry(sVirtualPath)

        oVirtualDir.Properties("Path").Item(0) = sPath
        oVirtualDir.CommitChanges()

    End Sub

    ''' <summary>
    ''' Copies the top-level files of one folder from the old install into the same relative folder
    ''' of the new build, creating it if needed. Subfolders are not copied, files already in the new
    ''' build are kept, and a missing source folder means nothing to do.
    ''' </summary>
    Private Sub CopyOldFolder(ByVal sFolderName As String)

        Dim oFileInfo As IO.FileInfo
        Dim aFiles() As String
        Dim sOldPath As String
        Dim sNewPath As String
        Dim i As Integer
        Dim sOldFile As String
        Dim sNewFile As String

        sOldPath = _sInstallPath & "\" & sFolderName
        If Not Directory.Exists(sOldPath) Then
            Return
        End If

        sNewPath = _sTargetFolder & "\" & sFolderName
        If Not Directory.Exists(sNewPath) Then
            Directory.CreateDirectory(sNewPath)
        End If

        aFiles = Directory.GetFiles(sOldPath)
        For i = 0 To aFiles.Length - 1
            sOldFile = aFiles(i)
            oFileInfo = New IO.FileInfo(sOldFile)
            sNewFile = sNewPath & "\" & oFileInfo.Name
            If Not File.Exists(sNewFile) Then
                oFileInfo.CopyTo(sNewFile)
            End If
        Next


    End Sub

    ''' <summary>
    ''' Copies one file, given relative to both folders, only when the new build lacks it and the
    ''' old install has it. File.Copy does not create folders, so a bin\ file needs bin to exist in
    ''' the new build or the error message is shown; the install continues either way.
    ''' </summary>
    Private Sub CopyOldFile(ByVal sFileName As String)

        Dim sOldPath As String
        Dim sNewPath As String

        sOldPath = _sInstallPath & "\" & sFileName
        sNewPath = _sTargetFolder & "\" & sFileName

        If File.Exists(sNewPath) Then
            Return
        End If

        If Not File.Exists(sOldPath) Then
            Return
        End If

        Try
            File.Copy(sOldPath, sNewPath)
        Catch ex As Exception
            MsgBox("File cannot be copied from: " & sOldPath & " to: " & sNewPath & vbCrLf & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Installs the service from the new build's bin folder when its executable exists and saves
    ''' that path in the registry so a later update can find it to uninstall. Nothing happens if the
    ''' executable is absent.
    ''' </summary>
    Private Sub InstallService()
        Const sDescription As String = "ReportPortal scheduling service."
        Dim sServicePath As String = Me._sTargetFolder & "\bin\RpScheduler.exe"

        If File.Exists(sServicePath) Then
            Dim oInstaller As New WinServiceInstaller
            Dim sMessage As String = ""
            Try
                sMessage = oInstaller.InstallService(sServicePath, Me._sServiceName, sDescription)
            Catch ex As Exception
                MsgBox("Could not install service. " & vbCrLf & Err.Description & vbCrLf & sMessage)
                Exit Sub
            End Try

            Dim oReg As New AppRegistry()
            oReg.SetRegistryValue("RpServicePath", sServicePath)

        End If

    End Sub

    ''' <summary>
    ''' Finds the executable of the installed service by trying, in order, ImagePath from the
    ''' service's registry key, the path saved by InstallService and the old install's bin folder,
    ''' then uninstalls it. Errors are ignored, so a missing or already removed service does not
    ''' stop the update.
    ''' </summary>
    Private Sub UnInstallService()
        Dim sServicePath As String

        Dim oReg As New AppRegistry
        sServicePath = oReg.GetRegValue("SYSTEM\CurrentControlSet\services\RpScheduler", "ImagePath")
        If Not File.Exists(sServicePath) Then
            Dim sTempServicePath As String = oReg.GetRegistryValue("RpServicePath")
            If sTempServicePath <> "" And File.Exists(sTempServicePath) Then
                sServicePath = sTempServicePath
            Else
                sServicePath = Me._sInstallPath + "\bin\RpScheduler.exe"
            End If
        End If


        If File.Exists(sServicePath) Then
            Dim oInstaller As New WinServiceInstaller
            Try
                oInstaller.UninstallService(sServicePath, Me._sServiceName)
            Catch ex As Exception
            End Try
        End If

    End Sub

    Delegate Sub SetControlValueCallback(ByVal oControl As Control, _
                                         ByVal propName As String, _
                                         ByVal propValue As Object)

    ''' <summary>
    ''' Sets a control property by name from any thread. Off the UI thread it calls itself again
    ''' through the control's Invoke. On the UI thread it uses reflection to set each public
    ''' property whose name matches, ignoring case. A name that matches nothing is silently ignored.
    ''' </summary>
    Private Sub SetControlPropertyValue(ByVal oControl As Control, ByVal propName As String, ByVal propValue As Object)

        If oControl.InvokeRequired Then
            Dim d As New SetControlValueCallback(AddressOf SetControlPropertyValue)
            oControl.Invoke(d, New Object() {oControl, propName, propValue})
        Else
            Dim t As Type = oControl.GetType()
            Dim props As System.Reflection.PropertyInfo() = t.GetProperties()
            For Each p As System.Reflection.PropertyInfo In props
                If p.Name.ToUpper() = propName.ToUpper() Then
                    p.SetValue(oControl, propValue, Nothing)
                End If
            Next
        End If

    End Sub

    Public Delegate Sub CloseDel()

    ''' <summary>
    ''' Closes the form after the completion message, reached through a CloseDel invoked at the end
    ''' of ContinueInstall.
    ''' </summary>
    Private Sub CloseForm()
        Me.Close()
    End Sub


End Class
