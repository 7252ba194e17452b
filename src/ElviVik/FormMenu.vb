' Drives the main menu. On load it reads the application settings, shows or hides the LOG, DIP and
' SERIAL buttons from bits of AppInfo.ProcessingFlag, and applies the stored UI language. The
' three action buttons share one click handler. That handler may ask for a password, may ask for a
' port, and then opens the dialog chosen by the clicked button's Tag. The PORT button edits
' AppInfo.PortNumber directly. LoadSettings must run before the flag bits and the language are
' read.
Imports DrabeBex
Imports DrabeBex.ModuleCommon

Namespace ElviVik
Public Class FormMenu

    Private SerialCode As String

    '========================================================================================
    'メニュー画面
    '----------------------------------------------------------------------------------------
    'フォームロード
    '----------------------------------------------------------------------------------------
    'Language変更
    'Serial状態のSetup前に更新がかかりシリアル入力が不正にならない様に修正
    '----------------------------------------------------------------------------------------
    Private Sub FormMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'フォームタイトルの設定
        Me.Text = String.Format("{0} Ver.{1}", My.Application.Info.Title, My.Application.Info.Version.ToString())
        Me.LabelCopy.Text = My.Application.Info.Copyright

        'アプリケーション設定読込
        AppInfo.LoadSettings()

        '共有ディレクトリ未設定なので非表示
        If (AppInfo.ProcessingFlag And 1) = 1 Then
            ' Each flag bit is tested on its own, so a flag of 3 hides both LOG and DIP.
            Me.ButtonLog.Visible = False
        End If

        'DIPを使わないので非表示
        If (AppInfo.ProcessingFlag And 2) = 2 Then
            Me.ButtonDIP.Visible = False
        End If

        'Q16と違って設定は設定画面の後に実施
        If (AppInfo.ProcessingFlag And 4) = 4 Then
            ' This check only turns the button on. With bit 4 clear, the button keeps the
            ' visibility the designer gave it.
            Me.ButtonSerial.Visible = True
        End If

        '表示言語設定(選択リストより再選択)
        My.Application.ChangeUICulture(AppInfo.Language)

    End Sub

    '========================================================================================
    'SETTINGボタンクリック
    'LOGボタンクリック
    'COMポート選択
    '----------------------------------------------------------------------------------------
    'DILSW設定ファイル名の変更
    'Serial状態のPort前Setup前に更新がかかりシリアル入力が不正にならない様に修正
    'Serial状態にもかかわらずPort0表示に修正(USBでは必要な情報)
    '----------------------------------------------------------------------------------------
    Private Sub ButtonExec_Click(sender As Object, e As EventArgs) Handles _
        ButtonLog.Click, ButtonDIP.Click, ButtonSerial.Click

        'シリアル入力が無ければPWINPUT (2022.9.5 シリアル入力時は不要)
        'パスワード入力後設定時は常にスルー(2022.9.15 Q26は常時)
        If ((AppInfo.ProcessingFlag And 128) = 0) AndAlso (CType(sender, Button).Tag = "dipsw") Then

            ' Only the dipsw button gets here, and only while bit 128 is clear. Setting that bit
            ' after OK lets later DIP clicks skip the password while the flag keeps it.
            Using dialog As New DialogPassword

                'パスワード入力
                If (dialog.ShowDialog() <> DialogResult.OK) Then
                    'キャンセル
                    Exit Sub
                End If
                'OKならスルー
                AppInfo.ProcessingFlag = AppInfo.ProcessingFlag Or 128

            End Using

        End If

        'PORTの設定があるか
        Dim bContinue As Boolean = True

        ' If CheckUSBPort returns False, the port dialog opens in start mode with the current port
        ' preselected. Cancelling it clears bContinue, so no action dialog opens.
        If AppInfo.CheckUSBPort("") = False Then

            Using dialog As New FormPort

                dialog.StartFlag = True
                dialog.PortName = AppInfo.PortNumber

                If dialog.ShowDialog() = DialogResult.OK Then
                    'ポート番号保持
                    AppInfo.PortNumber = dialog.PortName
                Else
                    bContinue = False
                End If
            End Using
        End If

        If bContinue Then

            ' Tag is compared with exact strings. A button whose Tag matches none of the three
            ' cases does nothing here.
            Select Case CType(sender, Button).Tag

                'DIPモードの場合、LOG画面表示
                Case "log"

                    Using dialog As New FormLog
                        dialog.ShowDialog()
                    End Using

                'DIPモードの場合、Dip SW設定表示
                Case "dipsw"

                    ' A new FormSetting is made on each pass. A Retry result disposes it and opens
                    ' a fresh one, and any other result leaves the loop.
                    Do While (True)

                        Using dialog As New FormSetting

                            'DIPモードの場合、Dip SW設定表示(再選択の場合継続)
                            If DialogResult.Retry = dialog.ShowDialog() Then
                                Continue Do
                            End If

                        End Using

                        Exit Do
                    Loop

                'SERIALモード場合、SERAI入力画面表示
                Case "serial"

                    Using dialog As New DialogSerialCode

                        'SERIALモード場合、SERAI入力画面表示
                        dialog.ShowDialog()

                    End Using

            End Select

        End If

    End Sub

    '========================================================================================
    'PORTボタンクリック
    '----------------------------------------------------------------------------------------
    'Serial状態にもかかわらずPort0表示に修正(USBでは必要な情報)
    '----------------------------------------------------------------------------------------
    Private Sub ButtonPort_Click(sender As Object, e As EventArgs) Handles ButtonPort.Click

        ' Unlike the check in ButtonExec_Click, StartFlag is not set here. A cancelled dialog
        ' leaves PortNumber unchanged.
        Using dialog As New FormPort

            dialog.PortName = AppInfo.PortNumber

            If dialog.ShowDialog() = DialogResult.OK Then
                AppInfo.PortNumber = dialog.PortName
            End If

        End Using

    End Sub

    Private Sub ButtonInfo_Click(sender As Object, e As EventArgs) Handles ButtonInfo.Click
    End Sub

    '========================================================================================
    'EXITボタンクリック
    '----------------------------------------------------------------------------------------
    'フォームクローズ
    '----------------------------------------------------------------------------------------
    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        ' Close raises FormClosing and FormClosed before the form is disposed.
        Me.Close()
    End Sub

End Class
End Namespace
