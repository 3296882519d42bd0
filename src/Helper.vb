Imports System.Data.SqlClient, System.IO, System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class Helper

    ''' <summary>
    ''' Reads meltazo.udl and returns the line after the first line starting with ";", with the OLE
    ''' DB provider clause removed so SqlConnection accepts it. An empty result falls back to the
    ''' registry value DBConnectionString.
    ''' </summary>
    Protected Friend Function GetConnectionString() As String
        Dim sConn As String
        Dim sFileName As String
        Dim oReader As StreamReader
        Dim sLine As String
        Dim bIsFirstLine As Boolean

        sConn = ""
        sFileName = Application.StartupPath
        ' A trailing \bin is stripped, so ...\App\bin looks for ...\App\meltazo.udl.
        sFileName = Regex.Replace(sFileName, "\\bin$", "") & "\meltazo.udl"
        If File.Exists(sFileName) Then
            Try
                oReader = New StreamReader(sFileName)
                sLine = oReader.ReadLine
                bIsFirstLine = False
                Do While Not sLine Is Nothing
                    If bIsFirstLine Then
                        sConn = sLine
                        Exit Do
                    End If
                    ' An empty line before the ";" line makes Substring throw. The empty Catch
                    ' swallows this, leaving sConn empty so the registry fallback is used.
                    If sLine.Substring(0, 1) = ";" Then
                        bIsFirstLine = True
                    End If
                    sLine = oReader.ReadLine
                Loop
                oReader.Close()
            Catch ex As Exception

            End Try
            sConn = sConn.Replace("Provider=SQLOLEDB.1;", "")
        End If
        If sConn = "" Then
            Dim oReg As New AppRegistry
            sConn = oReg.GetRegistryValue("DBConnectionString")
        End If
        Return sConn
    End Function


    ''' <summary>
    ''' The connection stays open for the reader's lifetime. CommandBehavior.CloseConnection closes
    ''' it when the caller closes the reader, so callers must close it. Failures rethrow with the
    ''' SQL text appended.
    ''' </summary>
    Public Function GetDataReader(ByVal sSql As String) As SqlDataReader
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand

        oConn = New SqlConnection(GetConnectionString)
        oConn.Open()
        oCmd = New Data.SqlClient.SqlCommand(sSql, oConn)
        Try
            Return oCmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            oConn.Close()
            Throw New Exception(ex.Message + "; SQL: " + sSql)
        End Try
    End Function

    ''' <summary>
    ''' Errors are shown in a message box instead of being thrown. Finally closes the connection
    ''' whenever it reached the Open state.
    ''' </summary>
    Public Sub ExecuteSQL(ByVal sSql As String)
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand

        oConn = New SqlConnection(GetConnectionString)
        oCmd = New Data.SqlClient.SqlCommand(sSql, oConn)
        Try
            oCmd.Connection.Open()
            oCmd.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox("ExecuteSQL: " & ex.Message)
        Finally
            If oCmd.Connection.State = ConnectionState.Open Then
                oCmd.Connection.Close()
            End If
        End Try
    End Sub

    Public Function GetSingleSqlValue(ByVal sSql As String) As String
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand
        Dim sResult As String

        oConn = New SqlConnection(GetConnectionString)
        oCmd = New Data.SqlClient.SqlCommand(sSql, oConn)
        oConn.Open()
        Try
            ' Appending "" turns a Nothing or DBNull scalar into an empty string.
            sResult = oCmd.ExecuteScalar & ""
        Catch ex As Exception
            oConn.Close()
            Throw New Exception(ex.Message + "; SQL: " + sSql)
        End Try
        oConn.Close()
        Return sResult
    End Function

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a SQL string literal. For example, it's
    ''' becomes it''s, and empty or Nothing input gives "".
    ''' </summary>
    Public Function PadQuotes(ByVal bodyString As String) As String

        ' // Find single Quotes in the string and double it as escape character

        Dim sNewString As String = ""
        Dim n As Integer

        For n = 1 To Len(bodyString)
            sNewString &= Mid(bodyString, n, 1)
            If Mid(bodyString, n, 1) = "'" Then
                sNewString &= Mid(bodyString, n, 1)
            End If
        Next

        Return sNewString

    End Function

End Class
