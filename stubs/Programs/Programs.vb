' Stand-ins for the Windows programs GalriTra starts, each reached through a script of its name on
' the PATH that stubs/run lays: iisreset (restarts the web stand-in from its pid file, named by
' WEB_PID_FILE), notepad.exe (a plain editor of the file) and IExplore (reports what it was asked
' to open). Usage: mono Programs.exe <program> [arguments]
Module Programs
    Sub Main(ByVal args As String())
        Select Case args(0).ToLower()
            Case "iisreset"
                Dim aLines As String() = File.ReadAllLines(Environment.GetEnvironmentVariable("WEB_PID_FILE"))
                Console.WriteLine("Attempting stop...")
                Try
                    Process.GetProcessById(CInt(aLines(0))).Kill()
                Catch ex As ArgumentException
                End Try
                Threading.Thread.Sleep(500)
                Process.Start("mono", String.Join(" ", aLines.Skip(1).Select(Function(s) """" & s & """")))
                Console.WriteLine("Internet services successfully restarted")
            Case "notepad"
                Dim sFile As String = FindFile(Path.GetDirectoryName(args(1)), Path.GetFileName(args(1)))
                Dim oForm As New Form With {.Text = Path.GetFileName(sFile) & " - Notepad", .Width = 640, .Height = 480}
                Dim txtText As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Both, .Text = File.ReadAllText(sFile)}
                oForm.Controls.Add(txtText)
                AddHandler oForm.FormClosing, Sub() File.WriteAllText(sFile, txtText.Text)
                Application.Run(oForm)
            Case Else
                Console.WriteLine(args(0) & " asked to open: " & String.Join(" ", args.Skip(1)))
        End Select
    End Sub

    ''' <summary>
    ''' Mono passes an unquoted argument through a shell's rules, which drop its backslashes: the
    ''' file is found again by matching the rest of the name against the folders' entries.
    ''' </summary>
    Private Function FindFile(ByVal sFolder As String, ByVal sRest As String) As String
        If File.Exists(Path.Combine(sFolder, sRest)) Then Return Path.Combine(sFolder, sRest)
        For Each sEntry As String In Directory.GetDirectories(sFolder).Where(Function(d) sRest.StartsWith(Path.GetFileName(d)))
            Dim sFile As String = FindFile(sEntry, sRest.Substring(Path.GetFileName(sEntry).Length))
            If sFile IsNot Nothing Then Return sFile
        Next
        Return Nothing
    End Function
End Module
