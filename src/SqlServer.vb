' Builds an application database on SQL Server from three script files in the install folder and
' reports progress on a progress bar supplied by the caller. CreateDatabase takes any blank
' connection string or database name from the application registry and checks that the server can
' be reached. It then runs the table script, the data script and the stored-procedure script, in
' that order. Each statement opens its own connection and switches to the target database, and
' statement errors are swallowed so the rest still run.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

Public Class SqlServer
    ''' <summary>
    ''' Shared by every database step. An empty strConnection or strDatabase is filled from the
    ''' registry by CreateDatabase, and an empty sInstallPath means the assembly's folder is used.
    ''' </summary>
    Public strConnection As String, strDatabase As String, sInstallPath As String
    ''' <summary>
    ''' Must be assigned before CreateDatabase runs, because every script step reads or sets it
    ''' without checking it.
    ''' </summary>
    Public oProgressBar As ProgressBar

#Region "Create DB"

    Public Sub New()
        strConnection = ""
        strDatabase = ""
        sInstallPath = ""
    End Sub

    ''' <summary>
    ''' Returns False only when the connection test fails. Past that point the result is True,
    ''' because CreateDB returns True whatever the statements do.
    ''' </summary>
    Public Function CreateDatabase() As Boolean
        Dim oReg As New AppRegistry

        If strConnection = "" Then
            strConnection = oReg.GetRegistryValue("DBConnectionString")
        End If

        If strDatabase = "" Then
            strDatabase = oReg.GetRegistryValue("Database")
        End If

        If TestConnection() = False Then
            MsgBox("Could not connect to the database.  Please correct the information and try again.")
            Return False
        End If

        If CreateDB(strDatabase) = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Opens one connection and closes it again. Any exception while opening, such as a bad server
    ''' or login, yields False.
    ''' </summary>
    Public Function TestConnection() As Boolean
        Dim retVal As Boolean = True
        Dim oConn As New SqlConnection(strConnection)

        Try
            oConn.Open()
        Catch ex As Exception
            retVal = False
        Finally
            oConn.Close()
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' With no explicit path, the folder of the running assembly is used, lowercased and with
    ''' a last "\bin" removed. For example, "C:\Portal\Bin" becomes "c:\portal".
    ''' </summary>
    Private Function GetInstallPath() As String
        If sInstallPath <> "" Then
            Return sInstallPath
        End If

        Dim oAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim oInfo As New System.IO.FileInfo(oAssembly.Location)
        Dim sPath As String = oInfo.Directory.FullName
        Return Regex.Replace(sPath.ToLower, "\\bin$", "")
    End Function

    Private Function CreateDB(ByVal strDBName As String) As Boolean
        ExecuteSqlFile(strDBName, "Tables.sql")
        RunSql(strDBName, "Data.sql")
        ExecuteSqlFile(strDBName, "SP.sql")

        Return True
    End Function

    Private Overloads Sub ExecuteSqlFile(ByVal strDBName As String, ByVal sFilePath As String)
        Dim sSql As String = ReadSql(sFilePath)
        ' Batches are separated by "--". For example, "A---B" splits into "A" and "-B", and the
        ' leftover leading dash is stripped below.
        Dim sBatches() As String = Regex.Split(sSql, "--")
        ' Value is reset to 0 after each file, so with n batches it climbs to n, under the maximum
        ' of n + 2.
        SetProgressBarMax(sBatches.Length + 2)
        For Each sBatch As String In sBatches
            SetProgressBar(oProgressBar.Value + 1)

            If sBatch.StartsWith("-") Then
                sBatch = sBatch.Substring(1)
            End If
            Try
                ExecuteSql(strDBName, sBatch)
            Catch iex As Exception
            End Try
        Next
        SetProgressBar(0)
    End Sub

    ''' <summary>
    ''' Each call opens a fresh connection and switches it to sDatabaseName before executing. Empty
    ''' text is skipped, errors are ignored, and an opened connection is always closed.
    ''' </summary>
    Private Overloads Sub ExecuteSql(ByVal sDatabaseName As String, ByVal Sql As String)
        If Sql = "" Then
            Exit Sub
        End If
        Dim oCon As New SqlConnection(strConnection)
        Dim oCmd As New SqlCommand(Sql, oCon)
        Try
            oCmd.Connection.Open()
            oCmd.Connection.ChangeDatabase(sDatabaseName)

            oCmd.ExecuteNonQuery()
        Catch iex As Exception
            'Do nothing
        Finally
            If oCmd.Connection.State = ConnectionState.Open Then
                oCmd.Connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' On a read failure the message is shown and the exception rethrown, so a missing script
    ''' propagates out of CreateDatabase.
    ''' </summary>
    Private Function ReadSql(ByVal sFileName As String) As String
        Try
            Dim sr As New StreamReader(GetInstallPath() & "\" & sFileName)
            Dim s As String = sr.ReadToEnd()
            sr.Close()
            Return s
        Catch ex As Exception
            MsgBox("ReadSQL: " & ex.Message)
            Throw ex
        End Try
    End Function

    Private Overloads Sub RunSql(ByVal sDBName As String, ByVal Name As String)
        ' Each non-blank line of the file is one whole statement, so a statement here cannot span
        ' lines.
        Dim sr As New StreamReader(GetInstallPath() & "\" & Name)
        Dim sArr As New ArrayList
        While sr.Peek() >= 0
            Dim sContent As String
            sContent = sr.ReadLine()
            If sContent.Trim <> "" Then
                sArr.Add(sContent)
            End If
        End While
        sr.Close()

        SetProgressBarMax(sArr.Count + 2)
        For i As Long = 0 To sArr.Count - 1 Step 1
            SetProgressBar(i)
            Dim sSQL As String = sArr.Item(i)
            ExecuteSql(sDBName, sSQL)
        Next
        SetProgressBar(0)

    End Sub

    Private Sub SetProgressBarMax(ByVal iValue As Integer)
        SetControlPropertyValue(oProgressBar, "Maximum", iValue)
    End Sub

    Private Sub SetProgressBar(ByVal iValue As Integer)
        SetControlPropertyValue(oProgressBar, "Value", iValue)
    End Sub

    Public Delegate Sub SetControlValueCallback(ByVal oControl As Control, ByVal propName As String, ByVal propValue As Object)
    ''' <summary>
    ''' Off the control's UI thread, it calls itself again on that thread through Invoke. On the UI
    ''' thread, it uses reflection to set the property whose name matches propName ignoring case;
    ''' for example, "value" sets Value.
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
#End Region

End Class
