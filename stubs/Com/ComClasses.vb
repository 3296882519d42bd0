' Stand-ins for the COM classes GalriTra creates with CreateObject: WScript.Shell (special folders
' and shortcuts), DataLinks (the OLE DB Data Link dialog) and ADODB.Connection. Laid beside
' GalriTra.exe, where CreateObject finds them by their ProgId. The special folders are folders of
' the run, under the one the environment variable WSH_SPECIAL_FOLDERS names.
Imports System.Runtime.InteropServices

<ProgId("WScript.Shell")>
Public Class WshShell
    Public ReadOnly Property SpecialFolders(ByVal sName As String) As String
        Get
            Dim sFolder As String = Path.Combine(Environment.GetEnvironmentVariable("WSH_SPECIAL_FOLDERS"), sName)
            Directory.CreateDirectory(sFolder)
            Return sFolder
        End Get
    End Property

    Public Function CreateShortcut(ByVal sPath As String) As WshShortcut
        Return New WshShortcut With {.FullName = sPath}
    End Function
End Class

''' <summary>Save writes the shortcut as a text file of its target and icon, in place of a .lnk.</summary>
Public Class WshShortcut
    Public FullName As String
    Public TargetPath As String = ""
    Public IconLocation As String = ""

    Public Sub Save()
        Dim sFile As String = FullName.Replace("\", "/")
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, "TargetPath=" & TargetPath & vbLf & "IconLocation=" & IconLocation & vbLf)
    End Sub
End Class

<ProgId("ADODB.Connection")>
Public Class Connection
    Public ConnectionString As String = ""
End Class

<ProgId("DataLinks")>
Public Class DataLinks
    ''' <summary>Shows the connection string to edit; False when the dialog is cancelled.</summary>
    Public Function PromptEdit(ByRef oConnection As Object) As Boolean
        Dim oForm As New Form With {.Text = "Data Link Properties", .Width = 480, .Height = 140}
        Dim txtConnect As New TextBox With {.Name = "txtConnect", .Text = oConnection.ConnectionString, .Left = 10, .Top = 10, .Width = 440}
        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 290, .Top = 50}
        Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Left = 375, .Top = 50}
        oForm.Controls.AddRange(New Control() {txtConnect, btnOK, btnCancel})
        oForm.AcceptButton = btnOK
        oForm.CancelButton = btnCancel
        If oForm.ShowDialog() <> DialogResult.OK Then Return False
        oConnection.ConnectionString = txtConnect.Text
        Return True
    End Function
End Class
