Imports System, System.Collections, System.Text
Imports System.Net, System.IO, System.Web

Public Class FormPoster

    ''' <summary>
    ''' The default endpoint. sQueryString is appended to this URL only for requests that are not
    ''' GET.
    ''' </summary>
    Public sURL As String = "http://www.license-server.example/Installation.asp"
    Public sQueryString As String
    Public sMethod As String = "POST"

    ''' <summary>
    ''' Holds the field name/value pairs that SendData encodes. Hashtable enumeration order is
    ''' unspecified, so field order on the wire is not fixed, and Add throws on a duplicate key.
    ''' </summary>
    Public oForm As New Hashtable

    ''' <summary>
    ''' Returns the response body text, or the exception message if GetResponse fails. Callers
    ''' cannot tell these two cases apart by type.
    ''' </summary>
    Public Function SendData() As String
        Dim Result As String
        Dim oEnumerator As IDictionaryEnumerator
        Dim sFormString As String = ""
        Dim PostData() As Byte
        Dim oEncoding As ASCIIEncoding
        Dim oHttp As HttpUtility = New HttpUtility
        Dim sRequestUrl As String
        Dim sResponse As String
        Dim oRequest As HttpWebRequest
        Dim oResponse As HttpWebResponse
        Dim oStreamReader As StreamReader
        Dim oStream As Stream

        oEnumerator = oForm.GetEnumerator
        Do While oEnumerator.MoveNext
            If sFormString <> "" Then
                sFormString &= "&"
            End If
            ' Builds name=value pairs joined by "&". For example, OrderNumber "A 1" encodes as
            ' OrderNumber=A+1.
            sFormString += oHttp.UrlEncode(oEnumerator.Key) + "=" + oHttp.UrlEncode(oEnumerator.Value)
        Loop

        ' // Create Http Web Request
        oEncoding = New ASCIIEncoding()
        ' The pairs are already URL-encoded, so ASCII bytes cover every character.
        PostData = oEncoding.GetBytes(sFormstring)

        ' // Set request url
        If UCase(sMethod) = "GET" Then
            sRequestUrl = sUrl & "?" & sFormstring
        Else
            sRequestUrl = sUrl & "?" & sQueryString
        End If

        oRequest = HttpWebRequest.Create(sRequestUrl)

        If UCase(sMethod) = "POST" Then
            ' // Set content type
            oRequest.ContentType = "application/x-www-form-urlencoded"
            oRequest.Method = sMethod
            oRequest.ContentLength = PostData.Length

            ' // Write to the request stream
            oStream = oRequest.GetRequestStream()
            oStream.Write(PostData, 0, PostData.Length)
        End If

        Try
            ' Only response failures are caught here. Failures while creating the request or
            ' writing the body propagate to the caller.
            oResponse = oRequest.GetResponse()
        Catch ex As Exception
            Result = ex.Message
            Return Result
        End Try

        oStreamReader = New System.IO.StreamReader(oResponse.GetResponseStream())

        sResponse = oStreamReader.ReadToEnd()

        oStreamReader.Close()
        oResponse.Close()
        oRequest.Abort()

        ' // This is what the web server has returned
        SendData = sResponse
    End Function

    ''' <summary>
    ''' Sends a GET with the order and machine name from a fresh FormPoster. "1" means valid, while
    ''' "0" and "2" show a message and return False. Any other reply, including error text, reaches
    ''' the end without a Return, so the result is False.
    ''' </summary>
    Public Function IsValidOrderNumber(ByVal sOrderNumber As String, ByVal sMachineName As String) As Boolean
        Dim oPost As New FormPoster
        Dim sReply As String

        oPost.sMethod = "GET"
        oPost.oForm.Add("Action", "IsValidOrderNumber")
        oPost.oForm.Add("OrderNumber", sOrderNumber)
        oPost.oForm.Add("MachineName", sMachineName)

        sReply = oPost.SendData()

        Select Case sReply
            Case "0"
                MsgBox("Order number is not valid.")
                Return False
            Case "1"
                Return True
            Case "2"
                MsgBox("Single Server license is unique for one specific server. " & vbNewLine & _
                               "This software has been already installed on another computer." & vbNewLine & _
                               "Please purchase an additional license.")
                Return False
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Posts machine details and the order number on this instance's oForm, with no Action field,
    ''' and discards the reply. ComputerInfo is constructed outside the Try. A second call on the
    ''' same instance fails at the first duplicate Add, and the Catch swallows it.
    ''' </summary>
    Public Sub LogInstallation(ByVal sOrderNumber As String)

        Dim oComputer As New ComputerInfo
        Dim sResult As String


        Try
            oForm.Add("MachineName", oComputer.sMachineName)
            oForm.Add("UserName", oComputer.sUserName)
            oForm.Add("DomainName", oComputer.sDomainName)
            oForm.Add("OSVersion", oComputer.sOSVersion)
            oForm.Add("NetVersion", oComputer.sVersion)
            oForm.Add("IpAddress", oComputer.sIpAddress)
            oForm.Add("RegisteredOrg", oComputer.sRegisteredOrg)
            oForm.Add("RegisteredOwner", oComputer.sRegisteredOwner)
            oForm.Add("Culture", oComputer.sCulture)
            oForm.Add("OrderNumber", sOrderNumber)

            sResult = SendData()
        Catch ex As Exception
            sResult = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Returns the server's raw reply, or an error message, without interpreting it.
    ''' </summary>
    Public Function GetUpdateUrl(ByVal sOrderNumber As String) As String
        Dim oPost As New FormPoster

        oPost.sMethod = "GET"
        oPost.oForm.Add("Action", "GetUpdateUrl4")
        oPost.oForm.Add("OrderNumber", sOrderNumber)

        Return oPost.SendData()
    End Function


    Public Function RetriveXmlNodeText(ByVal sXMLString As String, ByVal sTag As String) As String
        Return RetriveNodeText(sXMLString, "<" + sTag + ">", "</" + sTag + ">")
    End Function

    ' <summary>
    ' // Extract strings from the input string
    ' </summary>
    Private Function RetriveNodeText(ByVal XMLString As String, ByVal StartTag As String, ByVal EndTag As String) As String

        Dim nStrPos As Double
        Dim nEndPos As Integer

        ' InStr is 1-based, and 0 means the start tag is absent.
        nStrPos = InStr(XMLString, StartTag)
        If nStrPos = 0 Then
            Return ""
        End If

        nStrPos += Len(StartTag)

        ' The end tag is searched from the end of the string. For "<a>x</a><a>y</a>" with tag a,
        ' the start is 4 and the end is 13, giving "x</a><a>y". A missing end tag makes the length
        ' negative, and Mid then throws.
        nEndPos = InStrRev(XMLString, EndTag)

        RetriveNodeText = Mid(XMLString, nStrPos, nEndPos - nStrPos)

    End Function

End Class
