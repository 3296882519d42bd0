Imports Microsoft.Win32

Public Class AppRegistry
    ''' <summary>
    ''' sRegKey is the native path under HKEY_LOCAL_MACHINE and is used for writes and the first
    ''' read. sRegKey64 is the same path under the Wow6432Node branch and is only read as a
    ''' fallback.
    ''' </summary>
    Private sRegKey, sRegKey64 As String

    Public Sub New()
        sRegKey = "SOFTWARE\MELTAZO Consulting\ReportPortal"
        sRegKey64 = "SOFTWARE\Wow6432Node\MELTAZO Consulting\ReportPortal"
    End Sub

    ''' <summary>
    ''' Opens the native key for writing and creates it if it is absent, then stores sValue as a
    ''' string value named sKey. Any failure, such as lacking rights to write under
    ''' HKEY_LOCAL_MACHINE, is shown in a message box instead of being thrown.
    ''' </summary>
    Public Sub SetRegistryValue(ByVal sKey As String, ByVal sValue As String)
        Try
            Dim oKey As RegistryKey
            oKey = Registry.LocalMachine.OpenSubKey(sRegKey, True)
            If oKey Is Nothing Then
                oKey = Registry.LocalMachine.CreateSubKey(sRegKey)
            End If
            If Not oKey Is Nothing Then
                oKey.SetValue(sKey, sValue)
                oKey.Close()
            End If
        Catch ex As Exception
            MsgBox("Update registry failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An empty result from the native path falls back to the Wow6432Node path. That happens for a
    ''' missing key, a missing value or an empty value.
    ''' </summary>
    Public Function GetRegistryValue(ByVal sKey As String) As String
        Dim sValue As String
        sValue = GetRegValue(sRegKey, sKey)
        If sValue = "" Then
            sValue = GetRegValue(sRegKey64, sKey)
        End If
        Return sValue
    End Function

    Public Function GetRegValue(ByVal sFolder As String, ByVal sKey As String) As String
        Dim oKey As RegistryKey
        Dim sVal As String

        oKey = Registry.LocalMachine.OpenSubKey(sFolder, False)
        sVal = ""
        If Not oKey Is Nothing Then
            ' GetValue returns Nothing for a missing value, and VB treats Nothing as equal to "",
            ' so the fallback in GetRegistryValue still runs.
            sVal = oKey.GetValue(sKey)
            oKey.Close()
        End If
        Return sVal
    End Function
End Class
