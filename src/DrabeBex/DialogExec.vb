Namespace DrabeBex
''' <summary>
''' Progress dialog shown modeless while a write, reset or serial job runs. It can be closed only
''' after Complete.
''' </summary>
Public Class DialogExec
    ''' <summary>
    ''' Shows OK or NG, with Code after NG when it is not 0, and lets the user close the dialog.
    ''' </summary>
    Public Sub Complete(Result As ModuleCommon.CheckResult, Code As Integer)
        If Result = ModuleCommon.CheckResult.OK Then
            LabelResult.Text = My.Resources.LogMessages.T_OK
        Else
            LabelResult.Text = My.Resources.LogMessages.T_NG & If(Code = 0, "", String.Format(" ({0})", Code))
        End If
        ButtonClose.Enabled = True
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
