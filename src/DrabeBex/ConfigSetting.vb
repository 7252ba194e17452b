Namespace DrabeBex
''' <summary>
''' Setting values that the settings screen saves to and loads from an ini file in the
''' ConfigSettings folder, one key per value under [Config Settings]. Ke4Set_* are the KE4 layout's
''' fields, Ke5Set_* the 5XG layout's; SysCode decides which family a file takes.
''' </summary>
Public Class ConfigSetting
    Inherits Config

    Private Const SECTION As String = "Config Settings"

    Public Property Ke4Set_ShiftPose As Integer
    Public Property Ke4Set_ShiftDirect As Integer
    Public Property Ke4Set_TReady As Integer
    Public Property Ke4Set_BackingT As Integer
    Public Property Ke4Set_OngoingT As Integer
    Public Property Ke4Set_TDirect As Integer
    Public Property Ke4Set_Engine34 As Integer
    Public Property Ke4Set_BackingS As Integer
    Public Property Ke4Set_BackingSS As Integer
    Public Property Ke4Set_OngoingSS As Integer
    Public Property Ke4Set_OngoingTS As Integer

    Public Property Ke5Set_IVS As Integer
    Public Property Ke5Set_NeutralSignal As Integer
    Public Property Ke5Set_ShiftFeedback As Integer
    Public Property Ke5Set_ShiftPose As Integer
    Public Property Ke5Set_TReady As Integer
    Public Property Ke5Set_BackingT As Integer
    Public Property Ke5Set_OngoingT As Integer
    Public Property Ke5Set_Engine34 As Integer
    Public Property Ke5Set_BackingS As Integer
    Public Property Ke5Set_OngoingVoltOut As Integer
    Public Property Ke5Set_OngoingPwmOut As Integer
    Public Property Ke5Set_OngoingAmpOut As Integer

    ''' <summary>
    ''' The names of the values of the connected unit's layout.
    ''' </summary>
    Private Function ValueNames() As IEnumerable(Of String)
        Dim prefix As String = If(SysCode = ApplicationConfig.System.KE4, "Ke4Set_", "Ke5Set_")
        Return From p In Me.GetType().GetProperties() Where p.Name.StartsWith(prefix) Select p.Name
    End Function

    ''' <summary>
    ''' The ini file the user chooses in the ConfigSettings folder, or Nothing when cancelled.
    ''' </summary>
    Private Function ChooseFile(Dialog As FileDialog) As String
        Using Dialog
            Dialog.InitialDirectory = My.Application.Info.DirectoryPath & If(Microsoft.VisualBasic.Right(My.Application.Info.DirectoryPath, 1) = "\", "", "\") & "ConfigSettings"
            Dialog.Filter = "ini (*.ini)|*.ini"
            Dialog.DefaultExt = "ini"
            Return If(Dialog.ShowDialog() = DialogResult.OK, Dialog.FileName, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Returns 0 when loaded, 1 when the user cancels and 2 when the file lacks a value of the
    ''' layout. Nothing changes unless every value was read.
    ''' </summary>
    Public Overrides Function LoadConfigSettings() As Integer
        Dim file As String = ChooseFile(New OpenFileDialog)
        If file Is Nothing Then Return 1

        Dim values As New Dictionary(Of String, Integer)
        For Each name As String In ValueNames()
            values(name) = Config.GetPrivateProfileInt(SECTION, name, -1, file)
            If values(name) < 0 Then Return 2
        Next
        For Each name As String In values.Keys
            CallByName(Me, name, CallType.Let, values(name))
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Returns 0 when saved, 1 when the user cancels and 2 when the file cannot be written.
    ''' </summary>
    Public Overrides Function SaveConfigSettings() As Integer
        Dim file As String = ChooseFile(New SaveFileDialog)
        If file Is Nothing Then Return 1

        For Each name As String In ValueNames()
            If Config.WritePrivateProfileString(SECTION, name, CallByName(Me, name, CallType.Get).ToString(), file) = 0 Then Return 2
        Next
        Return 0
    End Function
End Class
End Namespace
