Namespace DrabeBex
Public Class FormMenu
    Private SerialCode As String

    Private Sub FormMenu_Load(sender As Object, e As EventArgs) Handles Me.Load
        Text = String.Format("{0} Ver.{1}", My.Application.Info.Title, My.Application.Info.Version.ToString())
        LabelCopy.Text = My.Application.Info.Copyright

        AppInfo.LoadSettings()
        ' Bit 1 hides the log button, bit 2 hides the DIP button and bit 4 shows the serial
        ' button. For example, a flag of 5 hides the log button and shows the serial button.
        If ((AppInfo.ProcessingFlag And &H1) = 1) Then
            ButtonLog.Visible = False
        End If
        If ((AppInfo.ProcessingFlag And &H2) = 2) Then
            ButtonDIP.Visible = False
        End If
        If ((AppInfo.ProcessingFlag And &H4) = 4) Then
            ButtonSerial.Visible = True
        End If
        ' This runs after LoadSettings because AppInfo.Language is read from the loaded settings.
        My.Application.ChangeUICulture(AppInfo.Language)
    End Sub


    Private Sub ButtonExec_Click(sender As Object, e As EventArgs) Handles ButtonLog.Click, ButtonDIP.Click, ButtonSerial.Click
        Dim ExecResult As Boolean

        ' Bit &H80 records that the password was already accepted, so only the first "dipsw" click
        ' in a run asks for it. A cancelled password dialog leaves the bit clear and exits before
        ' the port check.
        If ((AppInfo.ProcessingFlag And &H80) = 0) AndAlso ((CType(sender, Button).Tag = "dipsw")) Then
            Using InputPass As New DialogPassword
                If InputPass.ShowDialog() <> DialogResult.OK Then
                    Exit Sub
                Else
                    AppInfo.ProcessingFlag = AppInfo.ProcessingFlag Or &H80
                End If
            End Using
        End If

        ExecResult = True
        If (AppInfo.CheckUSBPort("") = False) Then
            ' ポート番号のチェックをする
            Using GetNumber As New FormPort
                ' Only this path sets StartFlag. The Port button opens the same dialog without it.
                GetNumber.StartFlag = True
                GetNumber.PortName = AppInfo.PortNumber
                If GetNumber.ShowDialog() = DialogResult.OK Then
                    AppInfo.PortNumber = GetNumber.PortName
                Else
                    ExecResult = False
                End If
            End Using
        End If
        If (ExecResult = True) Then
            ' Tag is compared as a string. A button whose Tag matches none of these cases opens
            ' nothing.
            Select Case CType(sender, Button).Tag
                Case "log"
                    Using LogWin As New FormLog
                        LogWin.ShowDialog()
                    End Using
                Case "dipsw"
                    Using SetDip As New FormSetting
                        SetDip.ShowDialog()
                    End Using
                Case "serial"
                    Using SerialWin As New DialogSerialCode
                        SerialWin.ShowDialog()
                    End Using
            End Select
        End If
    End Sub

    Private Sub ButtonPort_Click(sender As Object, e As EventArgs) Handles ButtonPort.Click
        ' Cancelling keeps the previous AppInfo.PortNumber.
        Using GetNumber As New FormPort
            GetNumber.PortName = AppInfo.PortNumber
            If GetNumber.ShowDialog() = DialogResult.OK Then
                AppInfo.PortNumber = GetNumber.PortName
            End If
        End Using
    End Sub

    Private Sub ButtonInfo_Click(sender As Object, e As EventArgs) Handles ButtonInfo.Click

    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
