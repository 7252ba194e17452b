Namespace DrabeBex
''' <summary>
''' Writes a serial code typed in the menu to the unit, as the settings screen writes SerialCode.txt.
''' </summary>
Public Class DialogSerialCode
    Private WithEvents DevInf As New CollectControl
    Private ExecFlag As Boolean

    ''' <summary>
    ''' Only 1 to 16 characters of bytes 32 to 126 are sent, the rule SerialCode.txt follows.
    ''' </summary>
    Private Sub ButtonWrite_Click(sender As Object, e As EventArgs) Handles ButtonWrite.Click
        Dim code As String = TextSerial.Text
        If code.Length = 0 OrElse code.Length > 16 OrElse code.Any(Function(c) AscW(c) < 32 OrElse AscW(c) > 126) Then
            LabelResult.Text = My.Resources.LogMessages.T_SerialError
            Exit Sub
        End If

        DevInf.Records = New InfoRecord With {.SettingFlag = True, .SerialCode = code, .ExecProcess = CollectControl.Process.Serial}
        DevInf.ExecProcess = CollectControl.Process.Serial
        Me.ExecFlag = DevInf.ExecStart(Me)
        If Me.ExecFlag Then
            LabelResult.Text = My.Resources.LogMessages.T_Processing
            ButtonWrite.Enabled = False
        Else
            LabelResult.Text = My.Resources.LogMessages.T_ComError
        End If
    End Sub

    Private Sub DevInf_Completed(sender As Object, e As CollectControl.CompletedEventArgs) Handles DevInf.Completed
        If e.Code = CollectControl.Process.Serial Then
            LabelResult.Text = If(CType(e.Results, InfoRecord).SettingResults = CheckResult.OK, My.Resources.LogMessages.T_OK, My.Resources.LogMessages.T_NG)
        End If
        Me.ExecFlag = False
        ButtonWrite.Enabled = True
    End Sub

    Private Sub DevInf_Failed(sender As Object, e As CollectControl.FailedEventArgs) Handles DevInf.Failed
        LabelResult.Text = e.Message
        Me.ExecFlag = False
        ButtonWrite.Enabled = True
    End Sub

    ''' <summary>
    ''' Stops a running job before closing, as the settings screen does.
    ''' </summary>
    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        If Me.ExecFlag Then
            DevInf.ExecStop()
            Me.ExecFlag = False
        End If
        Me.Close()
    End Sub
End Class
End Namespace
