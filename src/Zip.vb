Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.BZip2
Imports ICSharpCode.SharpZipLib.Tar

Public Class Zip

    Friend Sub Unzip(ByVal sFilePath As String, ByVal sInstallPath As String)

        ' An empty archive path does nothing.
        If sFilePath = "" Then Exit Sub

        Dim sTempFilePath As String
        Dim oEntryStream As System.IO.Stream
        Dim objZipFile As ZipFile
        Dim objEntry As ZipEntry


        objZipFile = New ZipFile(sFilePath)

        Try
            'Read each file into a stream.
            For Each objEntry In objZipFile
                ' Folder entries are skipped; folders are made from file paths instead.
                If objEntry.IsDirectory Then
                Else
                    sTempFilePath = sInstallPath & "\" & objEntry.Name.ToString().Replace("/", "\")
                    ' Entries whose resolved path falls outside the install folder are skipped.
                    If IsInsideFolder(sTempFilePath, sInstallPath) Then
                        oEntryStream = objZipFile.GetInputStream(objEntry)
                        ' Parent folders must exist before File.Create opens the file.
                        Call MakeFolders(objEntry.Name, sInstallPath)
                        MakeFile(oEntryStream, sTempFilePath)
                        oEntryStream.Close()
                    End If
                End If
            Next
        Finally
            objZipFile.Close()
        End Try

    End Sub

    Private Sub MakeFolders(ByVal sFilePath As String, ByVal sFolderPath As String)
        Dim dwPos As Integer
        Dim sTempPath As String
        Dim sTempFolder As String

        ' Creates each prefix ending before a "/", so "a/b/c.txt" makes "a" then "a\b".
        dwPos = sFilePath.IndexOf("/")
        While dwPos <> -1
            sTempFolder = sFilePath.Substring(0, dwPos)
            dwPos = sFilePath.IndexOf("/", dwPos + 1)
            sTempPath = sFolderPath & "\" & sTempFolder.Replace("/", "\")
            If IO.Directory.Exists(sTempPath) = False AndAlso IsInsideFolder(sTempPath, sFolderPath) Then
                Call System.IO.Directory.CreateDirectory(sTempPath)
            End If
        End While

    End Sub

    Private Function IsInsideFolder(ByVal sPath As String, ByVal sFolderPath As String) As Boolean
        ' GetFullPath resolves ".." parts, and the trailing backslash stops "C:\App2" from
        ' matching a base of "C:\App".
        Dim sBase As String = Path.GetFullPath(sFolderPath & "\")
        If Not sBase.EndsWith(Path.DirectorySeparatorChar) Then sBase &= Path.DirectorySeparatorChar
        Return Path.GetFullPath(sPath).StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function MakeFile(ByRef oStream As System.IO.Stream, ByVal sTempFilePath As String) As Long

        Dim strmFile As System.IO.FileStream
        Dim TotalBytes As Long
        Dim dwBufferSize As Integer
        Dim dwBytesRead As Integer

        strmFile = IO.File.Create(sTempFilePath)
        dwBufferSize = 2048
        Dim Buffer(dwBufferSize) As Byte

        Try
            Do
                dwBytesRead = oStream.Read(Buffer, 0, dwBufferSize)
                ' Read returns 0 only at the end of the entry.
                If (dwBytesRead > 0) Then
                    strmFile.Write(Buffer, 0, dwBytesRead)
                    TotalBytes += dwBytesRead
                Else
                    Exit Do
                End If
            Loop
        Finally
            strmFile.Close()
        End Try

        Return TotalBytes

    End Function


End Class
