Namespace DrabeBex
''' <summary>
''' Chooses the serial port. OK closes only when the chosen port passes AppInfo.CheckUSBPort;
''' PortName is then the choice.
''' </summary>
Public Class FormPort
    ''' <summary>
    ''' Set when no working port was found and one must be chosen before a screen opens.
    ''' </summary>
    Public Property StartFlag As Boolean
    Public Property PortName As String

    Private Sub FormPort_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ListPort.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        ListPort.SelectedItem = PortName
        If StartFlag Then LabelMessage.Text = My.Resources.LogMessages.T_PortStart
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If ListPort.SelectedIndex >= 0 AndAlso AppInfo.CheckUSBPort(ListPort.SelectedItem.ToString()) Then
            PortName = ListPort.SelectedItem.ToString()
            Me.DialogResult = DialogResult.OK
        Else
            LabelMessage.Text = My.Resources.LogMessages.T_PortNG
        End If
    End Sub
End Class
End Namespace
