Namespace DrabeBex
''' <summary>
''' Chooses a new value for one setting. The caller gives the setting's title, its value list with
''' the current value, and the choices; SettingVal is the key of the choice when OK closes it.
''' </summary>
Public Class DialogSetting
    Public Property ConfigTitle As String
    Public Property MemoryList As List(Of KeyValuePair(Of Integer, String))
    Public Property MemoryVal As Integer
    Public Property SettingList As List(Of KeyValuePair(Of Integer, String))
    Public Property SettingVal As Integer

    ''' <summary>
    ''' Shows the text of the current value, "-" when the list has none, and starts the choice on it.
    ''' </summary>
    Private Sub DialogSetting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim n As Integer = MemoryList.FindIndex(Function(kvp As KeyValuePair(Of Integer, String)) kvp.Key = MemoryVal)
        LabelTitle.Text = ConfigTitle
        LabelMemory.Text = String.Format(My.Resources.LogMessages.T_Current, If(n <> -1, MemoryList(n).Value, "-"))
        ComboSetting.Items.AddRange(SettingList.Select(Function(kvp) kvp.Value).ToArray())
        ComboSetting.SelectedIndex = SettingList.FindIndex(Function(kvp As KeyValuePair(Of Integer, String)) kvp.Key = MemoryVal)
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If ComboSetting.SelectedIndex < 0 Then Exit Sub
        SettingVal = SettingList(ComboSetting.SelectedIndex).Key
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
