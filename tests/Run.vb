' Where stubs/run laid the run, and what the tests read back from the stand-ins.
Imports System.DirectoryServices

Public Module Run
    ''' <summary>
    ''' Set by stubs/run; without it Folder is Nothing and Path.Combine throws on the next line.
    ''' </summary>
    Public ReadOnly Folder As String = Environment.GetEnvironmentVariable("GALRITRA_RUN")
    Public ReadOnly Portal As String = Path.Combine(Folder, "reportportal")
    Public ReadOnly Machine As String = Environment.MachineName

    Function Sql(ByVal sSql As String) As String
        ' Reads through the program's own Helper.
        Return New GalriTra.Helper().GetSingleSqlValue(sSql)
    End Function

    Function VDirProperty(ByVal sVDir As String, ByVal sName As String) As String
        ' First value of a property of a virtual directory under site 1's root.
        Return CStr(New DirectoryEntry("IIS://localhost/W3SVC/1/Root/" & sVDir).Properties(sName)(0))
    End Function

    Function Decrypt(ByVal sText As String) As String
        Return New GalriTra.Encoder().Decrypt(sText)
    End Function
End Module
