Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Base form of the two MELTAZO setup windows: the logon check, the IIS virtual directory and
''' application pool, the MELTAZO endpoint test, the portal settings and the file helpers.
''' </summary>
Public Class MeltazoBase
    Inherits System.Windows.Forms.Form

    Private sMeltazoMsg As String = ""

    ''' <summary>
    ''' A plain user name is a local account.
    ''' </summary>
    Protected Function ValidateLogin(ByVal sUserName As String, ByVal sPassword As String) As Boolean
        Dim aAccount As String() = SplitAccount(sUserName)
        Return New UserHelper().ValidateLogin(aAccount(1), sPassword, If(aAccount(0) = "", ".", aAccount(0)))
    End Function

    ''' <summary>
    ''' The domain ("" for none) and the user of a "DOMAIN\user" name.
    ''' </summary>
    Private Function SplitAccount(ByVal sUserName As String) As String()
        Dim i As Integer = sUserName.IndexOf("\")
        Return {If(i = -1, "", sUserName.Substring(0, i)), sUserName.Substring(i + 1)}
    End Function

    ''' <summary>
    ''' "Win2003" is IIS 6 (NT 5.2) and "Win2008" is IIS 7 and later (NT 6 and up).
    ''' </summary>
    Protected Function GetOSVersion() As String
        Dim oOS As OperatingSystem = Environment.OSVersion
        If oOS.Platform <> PlatformID.Win32NT Then Return oOS.Platform.ToString
        If oOS.Version.Major >= 6 Then Return "Win2008"
        Select Case oOS.Version.Minor
            Case 0
                Return "Win2000"
            Case 1
                Return "WinXP"
            Case Else
                Return "Win2003"
        End Select
    End Function

#Region "IIS"
    Private Function GetIisPath(ByVal sPath As String) As String
        Return "IIS://" & Environment.MachineName & "/W3SVC/" & sPath
    End Function

    Private Function FindOrAdd(ByVal oParent As DirectoryEntry, ByVal sName As String, ByVal sClass As String) As DirectoryEntry
        Try
            Return oParent.Children.Find(sName, sClass)
        Catch ex As Exception
            Return oParent.Children.Add(sName, sClass)
        End Try
    End Function

    ''' <summary>
    ''' Creates the virtual directory under the default web site, or updates it when it exists. The
    ''' ISAPI needs execute access and an application. bPumpHandler maps ".dll" requests to the
    ''' folder's msmdpump.dll, which IIS does not run by itself.
    ''' </summary>
    Protected Sub CreateVirtualDir(ByVal sName As String, ByVal sPath As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bSecurity As Boolean, ByVal bPumpHandler As Boolean, ByVal sOS As String)
        Dim oVDir As DirectoryEntry = FindOrAdd(New DirectoryEntry(GetIisPath("1/Root")), sName, "IIsWebVirtualDir")

        oVDir.Properties("Path")(0) = sPath
        oVDir.Properties("AccessRead")(0) = True
        oVDir.Properties("AccessScript")(0) = True
        oVDir.Properties("AccessExecute")(0) = True
        oVDir.Properties("AppFriendlyName")(0) = sName
        If bPumpHandler Then
            oVDir.Properties("ScriptMaps")(0) = ".dll," & sPath & "\msmdpump.dll,1,GET,POST"
        End If
        ' AuthFlags: 1 anonymous, 4 Windows (NTLM).
        If bSecurity Then
            oVDir.Properties("AuthFlags")(0) = 4
        Else
            oVDir.Properties("AuthFlags")(0) = 1
            oVDir.Properties("AnonymousUserName")(0) = sUserName
            oVDir.Properties("AnonymousUserPass")(0) = sPassword
        End If
        oVDir.CommitChanges()
        oVDir.Invoke("AppCreate", True)
    End Sub

    Protected Sub CreateAppPool(ByVal sOS As String, ByVal sName As String, ByVal bEnable32Bit As Boolean)
        Dim oPool As DirectoryEntry = FindOrAdd(New DirectoryEntry(GetIisPath("AppPools")), sName, "IIsApplicationPool")
        ' Only IIS 7 and later run 32-bit pools on a 64-bit server.
        If sOS = "Win2008" Then
            oPool.Properties("Enable32BitAppOnWin64")(0) = bEnable32Bit
        End If
        oPool.CommitChanges()
    End Sub

    Protected Sub AssignVDirToAppPool(ByVal sVDir As String, ByVal sAppPool As String)
        Dim oVDir As New DirectoryEntry(GetIisPath("1/Root/" & sVDir))
        oVDir.Properties("AppPoolId")(0) = sAppPool
        oVDir.CommitChanges()
    End Sub

    ''' <summary>
    ''' The cboSecurity index of the directory's authentication: 1 for Windows accounts, else 0.
    ''' </summary>
    Protected Function SetSecurity(ByVal sVDir As String) As Integer
        Try
            Dim oVDir As New DirectoryEntry(GetIisPath("1/Root/" & sVDir))
            If (CInt(oVDir.Properties("AuthFlags")(0)) And 4) = 4 Then Return 1
        Catch ex As Exception
        End Try
        Return 0
    End Function
#End Region

#Region "Portal settings"
    ''' <summary>
    ''' Updates the row, or inserts it when the update finds none.
    ''' </summary>
    Private Sub UpdateOrInsert(ByVal sUpdate As String, ByVal sInsert As String, ByVal ParamArray aValues() As Object)
        Dim oConn As New SqlConnection(New Helper().GetConnectionString())
        Dim oCmd As New SqlCommand(sUpdate, oConn)
        For i As Integer = 0 To aValues.Length - 1
            oCmd.Parameters.AddWithValue("@p" & i, aValues(i))
        Next
        oConn.Open()
        Try
            If oCmd.ExecuteNonQuery() = 0 Then
                oCmd.CommandText = sInsert
                oCmd.ExecuteNonQuery()
            End If
        Finally
            oConn.Close()
        End Try
    End Sub

    Protected Sub UpdateSetting(ByVal sParam As String, ByVal sValue As String)
        UpdateOrInsert("UPDATE AppSettings SET ParamValue = @p1 WHERE Param = @p0", _
                       "INSERT INTO AppSettings (Param, ParamValue) VALUES (@p0, @p1)", sParam, sValue)
    End Sub

    Protected Sub UpdateUser(ByVal sUserName As String, ByVal sNtUser As String, ByVal sNtPassword As String)
        UpdateOrInsert("UPDATE AppUser SET NtUserId = @p1, NtPassword = @p2 WHERE UserName = @p0", _
                       "INSERT INTO AppUser (UserName, NtUserId, NtPassword) VALUES (@p0, @p1, @p2)", _
                       sUserName, sNtUser, New Encoder().Encrypt(sNtPassword))
    End Sub

    Protected Sub UpdateConnection(ByVal sName As String, ByVal sConnect As String)
        UpdateOrInsert("UPDATE [Connection] SET ConnectionString = @p1, ConnectionType = 2 WHERE ConnectionName = @p0", _
                       "INSERT INTO [Connection] (ConnectionName, ConnectionString, ConnectionType) VALUES (@p0, @p1, 2)", _
                       sName, New Encoder().Encrypt(sConnect))
    End Sub
#End Region

#Region "MELTAZO test"
    ''' <summary>
    ''' Posts an XMLA Discover request to the URL. True when a Discover response comes back; else
    ''' GetMeltazoMsg tells why.
    ''' </summary>
    Protected Function TestMeltazo(ByVal sURL As String, ByVal sUserName As String, ByVal sPassword As String) As Boolean
        Const sDiscover As String = "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & _
            "<Discover xmlns=""urn:schemas-microsoft-com:xml-analysis""><RequestType>DISCOVER_DATASOURCES</RequestType>" & _
            "<Restrictions/><Properties/></Discover></soap:Body></soap:Envelope>"
        Dim sResponse As String

        sMeltazoMsg = ""
        Try
            Dim oClient As New WebClient
            If sUserName <> "" Then
                Dim aAccount As String() = SplitAccount(sUserName)
                oClient.Credentials = New NetworkCredential(aAccount(1), sPassword, aAccount(0))
            End If
            oClient.Headers.Add("Content-Type", "text/xml")
            oClient.Headers.Add("SOAPAction", """urn:schemas-microsoft-com:xml-analysis:Discover""")
            sResponse = oClient.UploadString(sURL, sDiscover)
        Catch ex As Exception
            sMeltazoMsg = "Cannot connect to MELTAZO service on: " & sURL & vbCrLf & ex.Message
            Return False
        End Try

        If sResponse.IndexOf("DiscoverResponse") <> -1 Then Return True
        Dim iStart As Integer = sResponse.IndexOf("<faultstring>")
        If iStart <> -1 Then
            iStart += "<faultstring>".Length
            sResponse = sResponse.Substring(iStart, sResponse.IndexOf("</faultstring>") - iStart)
        End If
        sMeltazoMsg = "MELTAZO service on " & sURL & " did not answer the Discover request: " & sResponse
        Return False
    End Function

    Protected Function GetMeltazoMsg() As String
        Return sMeltazoMsg
    End Function
#End Region

#Region "Files and connection strings"
    Protected Sub CreateFile(ByVal sText As String, ByVal sPath As String)
        File.WriteAllText(sPath, sText)
    End Sub

    ''' <summary>
    ''' UTF-16 with its byte-order mark, as .udl files are.
    ''' </summary>
    Protected Sub CreateUnicodeFile(ByVal sText As String, ByVal sPath As String)
        File.WriteAllText(sPath, sText, Encoding.Unicode)
    End Sub

    ''' <summary>
    ''' The value of a "name=value" part of the connection string, "" when it has none.
    ''' </summary>
    Protected Function GetConnectionProperty(ByVal sConnect As String, ByVal sName As String) As String
        For Each sPart As String In sConnect.Split(";"c)
            Dim i As Integer = sPart.IndexOf("=")
            If i <> -1 AndAlso String.Compare(sPart.Substring(0, i).Trim, sName, True) = 0 Then
                Return sPart.Substring(i + 1).Trim
            End If
        Next
        Return ""
    End Function

    Protected Function GetServerName(ByVal sConnect As String) As String
        Return GetConnectionProperty(sConnect, "Data Source")
    End Function

    ''' <summary>
    ''' Shows the OLE DB Data Link dialog; "" when it is cancelled.
    ''' </summary>
    Protected Function EditConnectionString(ByVal sConnect As String) As String
        Dim oDataLinks As Object = CreateObject("DataLinks")
        Dim oConn As Object = CreateObject("ADODB.Connection")
        oConn.ConnectionString = sConnect
        If oDataLinks.PromptEdit(oConn) Then
            Return oConn.ConnectionString
        End If
        Return ""
    End Function
#End Region

End Class
