Namespace DrabeBex
''' <summary>
''' Asked before the switch settings. OK closes only when the entry matches the Password key of
''' [Application Settings].
''' </summary>
Public Class DialogPassword
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim buff As New Text.StringBuilder(256)
        Config.GetPrivateProfileString("Application Settings", "Password", "", buff, buff.Capacity, Config.IniFilePath)
        If buff.Length > 0 AndAlso TextPassword.Text = buff.ToString() Then
            Me.DialogResult = DialogResult.OK
        Else
            LabelMessage.Text = My.Resources.LogMessages.T_PasswordError
            TextPassword.Clear()
        End If
    End Sub
End Class
End Namespace
