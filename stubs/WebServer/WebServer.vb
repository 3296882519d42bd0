' Stand-in for IIS with its MELTAZO endpoints, and for the licence server. An HTTP server on
' 127.0.0.1 that the program reaches as its proxy (http_proxy). Requests for the licence server's
' host name are always refused: "0". Any other host is IIS: files come from the virtual directories
' of the metabase file (the System.DirectoryServices stand-in's) and the site root, and an XMLA
' Discover POST to a directory's msmdpump.dll or msxisapi.dll is answered from that folder's own
' settings. A directory with Windows authentication (AuthFlags 4) wants credentials.
' Usage: mono WebServer.exe <port> <metabase file> <licence host> [<pid file>]
Imports System.Net
Imports System.Net.Sockets
Imports System.Security
Imports System.Text
Imports System.Threading
Imports System.Xml

Module WebServer
    Private sMetabase, sLicenceHost As String

    Sub Main(ByVal args As String())
        sMetabase = args(1)
        sLicenceHost = args(2).ToLower()
        ' iisreset restarts this server from the pid file: its pid, then its program and arguments.
        If args.Length > 3 Then File.WriteAllText(args(3), Process.GetCurrentProcess().Id & vbLf & GetType(WebServer).Assembly.Location & vbLf & String.Join(vbLf, args))
        Dim oListener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        oListener.Start()
        Console.WriteLine("Web stand-in on 127.0.0.1:" & args(0))
        Do
            Dim oClient As TcpClient = oListener.AcceptTcpClient()
            Dim oThread As New Thread(Sub() Serve(oClient))
            oThread.IsBackground = True
            oThread.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal oClient As TcpClient)
        Try
            Using oClient
                Dim oStream As NetworkStream = oClient.GetStream()
                Dim aRequest As String() = ReadLine(oStream).Split(" "c)
                If aRequest.Length < 3 Then Return
                Dim oHeaders As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim sLine As String = ReadLine(oStream)
                Do While sLine <> ""
                    oHeaders(sLine.Substring(0, sLine.IndexOf(":"))) = sLine.Substring(sLine.IndexOf(":") + 1).Trim()
                    sLine = ReadLine(oStream)
                Loop
                If oHeaders.ContainsKey("Expect") Then Send(oStream, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
                Dim aBody(If(oHeaders.ContainsKey("Content-Length"), CInt(oHeaders("Content-Length")), 0) - 1) As Byte
                Dim iRead As Integer = 0
                Do While iRead < aBody.Length
                    iRead += oStream.Read(aBody, iRead, aBody.Length - iRead)
                Loop
                Dim oUri As New Uri(If(aRequest(1).StartsWith("/"), "http://" & oHeaders("Host") & aRequest(1), aRequest(1)))
                Dim iStatus As Integer = 200
                Dim aReply As Byte() = Answer(aRequest(0), oUri, oHeaders, Encoding.UTF8.GetString(aBody), iStatus)
                Console.WriteLine(aRequest(0) & " " & oUri.ToString() & " " & iStatus)
                ' Reached as a proxy, Mono's client reads Proxy-Connection, not Connection, to know that the reply closes.
                Dim sHeader As String = "HTTP/1.1 " & iStatus & " " & CType(iStatus, HttpStatusCode).ToString() & vbCrLf & _
                    "Content-Length: " & aReply.Length & vbCrLf & "Connection: close" & vbCrLf & "Proxy-Connection: close" & vbCrLf
                If iStatus = 401 Then sHeader &= "WWW-Authenticate: Basic realm=""" & oUri.Host & """" & vbCrLf
                Send(oStream, sHeader & vbCrLf)
                If aRequest(0) <> "HEAD" Then oStream.Write(aReply, 0, aReply.Length)
            End Using
        Catch ex As Exception
            Console.WriteLine("request failed: " & ex.Message)
        End Try
    End Sub

    Private Function ReadLine(ByVal oStream As Stream) As String
        Dim oLine As New StringBuilder
        Dim iChar As Integer = oStream.ReadByte()
        Do While iChar <> -1 AndAlso iChar <> 10
            If iChar <> 13 Then oLine.Append(ChrW(iChar))
            iChar = oStream.ReadByte()
        Loop
        Return oLine.ToString()
    End Function

    Private Sub Send(ByVal oStream As Stream, ByVal sText As String)
        Dim aText As Byte() = Encoding.ASCII.GetBytes(sText)
        oStream.Write(aText, 0, aText.Length)
    End Sub

    Private Function Answer(ByVal sMethod As String, ByVal oUri As Uri, ByVal oHeaders As Dictionary(Of String, String), ByVal sBody As String, ByRef iStatus As Integer) As Byte()
        If oUri.Host.ToLower() = sLicenceHost Then Return Encoding.ASCII.GetBytes("0")

        ' The longest virtual directory that the path starts with, else the site root.
        Dim oMetabase As New XmlDocument
        oMetabase.Load(sMetabase)
        Dim oRoot As XmlElement = oMetabase.SelectSingleNode("/Metabase/Key[@Name='W3SVC']/Key[@Name='1']/Key[@Name='Root']")
        Dim aSegments As String() = Uri.UnescapeDataString(oUri.AbsolutePath).Trim("/"c).Split("/"c)
        Dim oDir As XmlElement = oRoot
        Dim iUsed As Integer = 0
        For Each oKey As XmlElement In oRoot.SelectNodes("Key")
            ' Only the first path segment is matched, and only against keys directly under Root,
            ' while IIS also maps virtual directories nested deeper, such as /a/b.
            If String.Compare(oKey.GetAttribute("Name"), aSegments(0), True) = 0 Then oDir = oKey : iUsed = 1
        Next
        Dim sFolder As String = PropertyOf(oDir, "Path")
        Dim sFile As String = Path.Combine(sFolder.Replace("\", "/"), String.Join("/", aSegments.Skip(iUsed)))

        ' Any Authorization header is let through unchecked, and the challenge sent is Basic,
        ' whereas IIS with Windows authentication asks for Negotiate or NTLM and verifies the
        ' credentials.
        If PropertyOf(oDir, "AuthFlags") = "4" AndAlso Not oHeaders.ContainsKey("Authorization") Then
            iStatus = 401
            Return Encoding.ASCII.GetBytes("401 - Unauthorized: Access is denied due to invalid credentials.")
        End If
        If Not File.Exists(sFile) Then
            iStatus = 404
            Return Encoding.ASCII.GetBytes("404 - File or directory not found.")
        End If
        Dim sName As String = Path.GetFileName(sFile).ToLower()
        ' Any Discover POST to these two files gets a data-source rowset whatever its RequestType,
        ' and other XMLA commands get a fault, whereas msmdpump.dll passes each request on to its
        ' Analysis Services server.
        If sMethod = "POST" AndAlso (sName = "msmdpump.dll" OrElse sName = "msxisapi.dll") Then
            Return Encoding.UTF8.GetBytes(Discover(Path.GetDirectoryName(sFile), sName, sBody))
        End If
        ' Files go out with no Content-Type header, which IIS sets from the file's extension, and
        ' a folder's path gets 404 because File.Exists is false for folders.
        Return File.ReadAllBytes(sFile)
    End Function

    Private Function PropertyOf(ByVal oKey As XmlElement, ByVal sName As String) As String
        Dim oValue As XmlNode = oKey.SelectSingleNode("Property[@Name='" & sName & "']/Value")
        Return If(oValue Is Nothing, "", oValue.InnerText)
    End Function

    ''' <summary>
    ''' DISCOVER_DATASOURCES: msmdpump.dll names the server of its msmdpump.ini; the SDK's
    ''' msxisapi.dll lists the data sources of Config\datasources.xml beside its Isapi folder.
    ''' </summary>
    Private Function Discover(ByVal sFolder As String, ByVal sIsapi As String, ByVal sBody As String) As String
        Dim aSources As New List(Of String())
        Try
            Dim oRequest As New XmlDocument
            oRequest.LoadXml(sBody)
            If oRequest.GetElementsByTagName("Discover").Count = 0 Then Throw New Exception("The request is not an XMLA Discover request.")
            Dim oSettings As New XmlDocument
            If sIsapi = "msmdpump.dll" Then
                oSettings.Load(Path.Combine(sFolder, "msmdpump.ini"))
                aSources.Add({oSettings.SelectSingleNode("ConfigurationSettings/ServerName").InnerText, "Data Source=" & oSettings.SelectSingleNode("ConfigurationSettings/ServerName").InnerText})
            Else
                oSettings.Load(Path.Combine(Path.GetDirectoryName(sFolder), "Config/datasources.xml"))
                For Each oSource As XmlNode In oSettings.SelectNodes("DataSources/DataSource")
                    aSources.Add({oSource.SelectSingleNode("DataSourceName").InnerText, oSource.SelectSingleNode("DataSourceInfo").InnerText})
                Next
            End If
        Catch ex As Exception
            Return Envelope("<soap:Fault><faultcode>XMLAnalysisError</faultcode><faultstring>" & SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>")
        End Try
        Dim oRows As New StringBuilder
        For Each aSource As String() In aSources
            oRows.Append("<row><DataSourceName>" & SecurityElement.Escape(aSource(0)) & "</DataSourceName><DataSourceInfo>" & _
                         SecurityElement.Escape(aSource(1)) & "</DataSourceInfo><ProviderName>" & sIsapi & "</ProviderName></row>")
        Next
        Return Envelope("<DiscoverResponse xmlns=""urn:schemas-microsoft-com:xml-analysis""><return><root xmlns=""urn:schemas-microsoft-com:xml-analysis:rowset"">" & _
                        oRows.ToString() & "</root></return></DiscoverResponse>")
    End Function

    Private Function Envelope(ByVal sBody As String) As String
        Return "<?xml version=""1.0""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" & sBody & "</soap:Body></soap:Envelope>"
    End Function
End Module
