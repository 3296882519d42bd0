Imports Microsoft.Win32

Public Class StartTests
    ''' <summary>
    ''' Each test gets a new instance from the runner, so this field is fresh per test.
    ''' </summary>
    Private ReadOnly oReg As New GalriTra.AppRegistry

    Public Sub LiveUpdateGroupShowsOnlyWithAnOrderNumber()
        Dim sOrder As String = oReg.GetRegistryValue("OrderNumber")
        ' With the seeded order number the group shows; cleared, it hides; the Finally puts the
        ' number back.
        Assert.True(Ctl(Of GroupBox)(Open(New GalriTra.frmConfiguration), "gbLiveUpdate").Visible)
        oReg.SetRegistryValue("OrderNumber", "")
        Try
            Assert.False(Ctl(Of GroupBox)(Open(New GalriTra.frmConfiguration), "gbLiveUpdate").Visible)
        Finally
            oReg.SetRegistryValue("OrderNumber", sOrder)
        End Try
    End Sub

    Public Sub BuildNumberFromTheDatabaseMayBeNull()
        Dim oHelper As New GalriTra.Helper
        oHelper.ExecuteSQL("UPDATE AppSettings SET ParamValue = NULL WHERE Param = 'BuildNumber'")
        Try
            ' A NULL build must come back as an empty string, not an error; 100 is then written
            ' back.
            Assert.Equal("", CallPrivate(New GalriTra.frmConfiguration, "GetBuildNumberFromDb"))
        Finally
            oHelper.ExecuteSQL("UPDATE AppSettings SET ParamValue = '100' WHERE Param = 'BuildNumber'")
        End Try
    End Sub

    Public Sub CheckForUpdateIsRefusedWithoutOrderNumberAndOnLicenceServersNo()
        Dim sOrder As String = oReg.GetRegistryValue("OrderNumber")
        Dim oForm As GalriTra.frmConfiguration = Open(New GalriTra.frmConfiguration)
        ' The first call keeps the order number, which the licence server refuses; the second runs
        ' with none; both must show the same refusal.
        CallPrivate(oForm, "lnkUpdate_LinkClicked", Nothing, Nothing)
        oReg.SetRegistryValue("OrderNumber", "")
        Try
            CallPrivate(oForm, "lnkUpdate_LinkClicked", Nothing, Nothing)
        Finally
            oReg.SetRegistryValue("OrderNumber", sOrder)
        End Try
        Assert.Equal({"You are not authorized to update the software.", "You are not authorized to update the software."}, Messages)
    End Sub
End Class
