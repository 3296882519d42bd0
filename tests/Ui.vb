' What a user does: opens a form, fills and clicks its controls by name, and answers the message
' boxes (recorded in Messages) and other modal dialogs, from a timer that runs in their loops.
Public Module Ui
    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult
    Public OnDialog As Action(Of Form)
    Private WithEvents oTimer As New Timer With {.Interval = 50}

    Sub Start()
        oTimer.Start()
    End Sub

    Sub Reset()
        Messages.Clear()
        Answer = DialogResult.Yes
        OnDialog = Nothing
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles oTimer.Tick
        For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not oForm.Visible OrElse Not oForm.Modal Then Continue For
            If oForm.GetType().Name = "MessageBoxForm" Then
                SyncLock Messages
                    Messages.Add(CStr(oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oForm)))
                End SyncLock
                oForm.DialogResult = Answer
            ElseIf OnDialog IsNot Nothing Then
                OnDialog(oForm)
            End If
        Next
    End Sub

    Function Open(Of T As Form)(ByVal oForm As T) As T
        oForm.Show()
        Application.DoEvents()
        Return oForm
    End Function

    Function Ctl(Of T As Control)(ByVal oForm As Control, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True)(0), T)
    End Function

    Sub Click(ByVal oForm As Form, ByVal sName As String)
        Ctl(Of Button)(oForm, sName).PerformClick()
        Application.DoEvents()
    End Sub

    Sub SetText(ByVal oForm As Form, ByVal sName As String, ByVal sText As String)
        Ctl(Of Control)(oForm, sName).Text = sText
    End Sub

    ''' <summary>Keeps the message loop running until the condition holds, or fails after some seconds.</summary>
    Sub WaitFor(ByVal fDone As Func(Of Boolean), Optional ByVal iSeconds As Integer = 60)
        Dim dEnd As Date = Now.AddSeconds(iSeconds)
        Do Until fDone()
            If Now > dEnd Then Throw New TimeoutException("waited " & iSeconds & " s; messages: " & String.Join(" | ", Messages))
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Calls a member that the form keeps to itself.</summary>
    Function CallPrivate(ByVal oObject As Object, ByVal sName As String, ParamArray aArgs As Object()) As Object
        Return oObject.GetType().GetMethod(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.FlattenHierarchy).Invoke(oObject, aArgs)
    End Function
End Module
