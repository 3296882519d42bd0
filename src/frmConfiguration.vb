''' <summary>
''' Start-up menu form of a configuration tool. Started with a /u= argument, it hands off to Windows
''' Installer and ends the process. Otherwise it lets the user open one of two setup forms for a
''' fixed web folder, or check for and launch a live update. The update needs an order number stored
''' encrypted in the application registry, and the same value decides on load whether the update
''' group is shown.
''' </summary>
Public Class frmConfiguration

    Public Shared Sub Main()

        Application.Run(GalriTra.frmConfiguration)

    End Sub

    Public Sub New()

        Dim sConfig As String
        For Each sConfig In System.Environment.GetCommandLineArgs()

            If sConfig.ToLower.StartsWith("/u=") Then

                ' Takes the text between the first and second "=": "/u=Setup.msi" gives
                ' "Setup.msi". The process ends before InitializeComponent, so no form appears.
                Dim sArgs As String = sConfig.Split("=")(1)

                Dim sPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
                Dim ps As New System.Diagnostics.ProcessStartInfo(sPath & "\msiexec.exe", "/i " & sArgs)
                Process.Start(ps)
                Me.Close()
                Application.Exit()
                End
            End If
        Next
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub lnk2000_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnk2000.LinkClicked
        ' Hides this menu while the modal form for the fixed ReportPortal folder is open, and
        ' shows it again when that form closes.
        Visible = False
        Dim oForm As New frmGalriTra("C:\Inetpub\wwwroot\ReportPortal")
        oForm.ShowDialog()
        Visible = True
    End Sub
    Private Sub lkExit_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lkExit.LinkClicked
        Close()
    End Sub
    Private Sub lnk2005_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnk2005.LinkClicked
        ' Follows the same hide, show-modal and restore sequence as the other setup link.
        Visible = False
        Dim oForm As New frmMeltazo2005("C:\Inetpub\wwwroot\ReportPortal")
        oForm.ShowDialog()
        Visible = True
    End Sub
    Private Function GetBuildNumberFromDb() As String
        Dim oDb As New Helper
        ' Fallback source of the installed build number when the registry holds none.
        Dim sSql As String = "SELECT ParamValue FROM AppSettings WHERE Param = 'BuildNumber'"

        Return oDb.GetSingleSqlValue(sSql)
    End Function
    ''' <summary>
    ''' Compares the installed build with the one the update service offers, and opens the
    ''' live-update form only when they differ.
    ''' </summary>
    Private Sub lnkUpdate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkUpdate.LinkClicked
        Dim oEncoder As New Encoder
        Dim oForm As New FormPoster
        Dim oReg As New AppRegistry
        Dim sOrderNumber As String = oEncoder.Decrypt(oReg.GetRegistryValue("OrderNumber"))
        Dim sBuild As String = oReg.GetRegistryValue("BuildNumber")
        Dim sVersion As String = oReg.GetRegistryValue("VersionNumber")

        Dim sResponse As String = ""
        If sOrderNumber <> "" Then
            sResponse = oForm.GetUpdateUrl(sOrderNumber) & ""
        End If

        ' A missing order number or a reply of "0" means no update is allowed.
        If sOrderNumber = "" Or sResponse = "0" Then
            MsgBox("You are not authorized to update the software.")
            Exit Sub
        End If

        Dim sUpdateUrl As String = oForm.RetriveXmlNodeText(sResponse, "UpdateUrl")
        Dim sPassword As String = oForm.RetriveXmlNodeText(sResponse, "Password")
        Dim sBuildNumber As String = oForm.RetriveXmlNodeText(sResponse, "BuildNumber")
        Dim sVersionNumber As String = oForm.RetriveXmlNodeText(sResponse, "VersionNumber")
        ' A reply with neither a version nor a build is treated as error text and shown with the
        ' password cut out of it.
        If Trim(sVersionNumber) = "" And Trim(sBuildNumber) = "" Then
            If sPassword & "" = "" Then
                MsgBox("Unable to connect: " & sResponse)
            Else
                MsgBox("Unable to connect: " & sResponse.Replace(sPassword & "", ""))
            End If
            Exit Sub
        End If

        ' The registry build is used first, with the database as fallback. Surrounding spaces are
        ' ignored in the comparison.
        If sBuild = "" Then
            sBuild = GetBuildNumberFromDb()
        End If
        If Trim(sBuild) = Trim(sBuildNumber) Then
            MsgBox("Your system is up to date!")
            Exit Sub
        End If

        Visible = False

        Dim oFrm = New frmLiveUpdate
        ' The fields are filled before ShowDialog so the values are in place when the form opens.
        oFrm.sPassword = sPassword
        oFrm.sUpdateUrl = sUpdateUrl
        oFrm.sBuildNumber = sBuildNumber
        oFrm.sVersionNumber = sVersionNumber
        oFrm.ShowDialog()

        Visible = True
    End Sub

    ''' <summary>
    ''' Shows the live-update group only when the stored order number decrypts to a non-empty value;
    ''' otherwise the group keeps its designer setting.
    ''' </summary>
    Private Sub frmConfiguration_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oReg As New AppRegistry
        Dim oEncoder As New Encoder
        Dim sOrderNumber As String = oEncoder.Decrypt(oReg.GetRegistryValue("OrderNumber"))
        If sOrderNumber <> "" Then
            gbLiveUpdate.Visible = True
        End If
    End Sub
End Class
