' Reads the connected device's configuration when the form loads and lists each setting in the
' ViewSetting grid, showing its operating value and its memory value. The user can then change one
' setting, apply values loaded from a settings file, apply fixed inspection values, initialize the
' device or send a serial code. Each of these hands the shared Results record to DevInf with a
' Process code, calls ExecStart, shows a DialogExec progress window and starts TimerWait. The
' progress window's Complete is called once both the operation has finished (ExecFlag cleared by
' DevInf_Completed) and the timer has fired (WaitFlag set), whichever comes last. Closing that
' window starts a fresh Information read, unless DevInf_Failed set RetryFlag before closing it.
Namespace DrabeBex
Public Class FormSetting

    'DATATYPE
    Private Const TYPE_DIPSW = 0

    ''' <summary>
    ''' Set on the first completed Information read, so the grid rows are added only once; later
    ''' reads only overwrite the value cells.
    ''' </summary>
    Private InitializeFlag As Boolean
    ''' <summary>
    ''' Record from the latest Information read. Its MemoryConfig is edited by the grid, Load and
    ''' Inspec handlers and then sent back to the device. It stays Nothing until the first read
    ''' completes, and the buttons stay disabled until then.
    ''' </summary>
    Private Results As InfoRecord

    ''' <summary>
    ''' Progress window for the current write-type operation. A new one is created for each
    ''' operation, so each FormClosed handler is attached to a different instance.
    ''' </summary>
    Private FormExec As DialogExec

    ''' <summary>
    ''' Declared WithEvents so that DevInf_Completed and DevInf_Failed receive its Completed and
    ''' Failed events.
    ''' </summary>
    Private WithEvents DevInf As New CollectControl

    ''' <summary>
    ''' True from a successful ExecStart until Completed or Failed clears it. TimerWait_Tick and
    ''' ButtonClose_Click check it to decide whether an operation is still running.
    ''' </summary>
    Private ExecFlag As Boolean
    ''' <summary>
    ''' Set when TimerWait fires, so that DevInf_Completed knows the wait is over and must call
    ''' Complete itself.
    ''' </summary>
    Private WaitFlag As Boolean
    ''' <summary>
    ''' Set by DevInf_Failed before it closes the progress window, so that FormExec_FormClosed skips
    ''' the automatic re-read.
    ''' </summary>
    Private RetryFlag As Boolean

    ''' <summary>
    ''' Filled only in debug mode, from a SerialCode.txt file that passes the size and character
    ''' checks. ButtonSerial_Click copies it into Results.
    ''' </summary>
    Private SerialCode As String

    Private Sub FormSetting_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        '変数の初期化
        Results = Nothing
        ' Buttons stay disabled from here until DevInf_Completed handles the first Information
        ' result, because the handlers use Results.
        InitializeFlag = False

        'ボタンの無効化
        ButtonEnable(False)

        'シリアルコードファイルの存在確認
        If AppInfo.DebugFlag Then
            ' The serial code file is looked for only when AppInfo.DebugFlag is set; otherwise
            ' ButtonSerial keeps whatever visibility the designer gave it.
            If System.IO.File.Exists(My.Application.Info.DirectoryPath + "\SerialCode.txt") = True Then
                '存在するときはシリアルコード閲覧
                Dim sResult As Boolean = False
                Try
                    ' Using closes the stream even when a read or decode throws; the exception is
                    ' then logged by the Catch below.
                    Using fs As New System.IO.FileStream(My.Application.Info.DirectoryPath + "\SerialCode.txt", System.IO.FileMode.Open, System.IO.FileAccess.Read)

                        'ファイルサイズが16文字以下のときチェック開始
                        If 16 >= fs.Length Then
                            sResult = True
                            '文字列チェック
                            Dim buffer As Byte() = New Byte(fs.Length - 1) {}
                            ' Reads the whole file into a buffer sized to its length.
                            fs.Read(buffer, 0, fs.Length)
                            For Cou As Integer = 0 To fs.Length - 1 Step 1
                                '32～126以外はNG
                                If 32 > buffer(Cou) Or 126 < buffer(Cou) Then
                                    sResult = False
                                    Exit For
                                End If
                            Next

                            If sResult Then
                                'シリアルコードセッテイング
                                Dim encode As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
                                ' Decoded only after every byte passed the check, so only
                                ' single-byte printable characters reach SerialCode.
                                SerialCode = encode.GetString(buffer, 0, fs.Length)

                            End If
                        End If

                    End Using
                Catch ex As Exception
                    ' Logged only; the form keeps loading and the device read below still starts.
                    LogEntry(Level.ERR, ex.Message, "FormSetting.Load")
                End Try

                'シリアルコードボタンの表示
                ButtonSerial.Visible = sResult
            End If
        End If

        'シリアルNo読み込み時の特殊動作処理
        '書き込み用ボタンの表示
        If (AppInfo.ProcessingFlag And AppInfo.Processing.Inspec) = AppInfo.Processing.Inspec Then
            'Inspecボタンの表示
            ButtonInspec.Visible = True
        End If

        'コントロールの設定
        'データ入力及び初期化
        DevInf.Records = New InfoRecord()
        ' Starts a configuration read into a fresh record. Its result arrives in DevInf_Completed
        ' under Process.Information, where the grid is filled.
        DevInf.ExecProcess = CollectControl.Process.Information
        DevInf.ExecInformation = InfoRecord.TypeDiagnose.Config

        ' Unlike the write handlers, a failed start here shows no error dialog; ExecFlag just
        ' stays False and the buttons stay disabled.
        Me.ExecFlag = DevInf.ExecStart(Me)

    End Sub

    ''' <summary>
    ''' Clicking a cell in the first column edits that row's setting and writes it to the device at
    ''' once, without the Write button.
    ''' </summary>
    Private Sub ViewSetting_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ViewSetting.CellContentClick

        '行小計の取得
        Dim Column As Integer = e.ColumnIndex
        ' RowIndex is -1 for the header row, which the test below excludes.
        Dim Row As Integer = e.RowIndex

        'スイッチ設定値の変更処理
        If 0 = Column AndAlso Row <> -1 Then
            Dim Idx As Integer
            Idx = 0
            ' Row indexes are converted straight to the config enum for the detected system. So
            ' the row order built in DevInf_Completed must match the order of ConfigType (KE4) or
            ' ConfigType_5XG (other systems).
            If SysCode = AppInfo.System.KE4 Then
                Dim Kind As LogTools.ConfigType = Row
                ' Choices that are valid for this one setting, passed to the dialog both as
                ' MemoryList and as SettingList.
                Dim List As List(Of KeyValuePair(Of Integer, String)) = LogTools.ConfigDataList(Kind)
                Using Dialog As New DialogSetting
                    Dialog.ConfigTitle = LogTools.ConfigTitle(Kind)         'Config名の取得
                    Dialog.MemoryList = List                           '設定可能Configの取得
                    ' The dialog starts on the setting's current memory value, decoded from
                    ' Results.MemoryConfig.
                    Dialog.MemoryVal = LogTools.AnalizeConfig(Results.MemoryConfig, Kind)    '現在のConfigの取得
                    Dialog.SettingList = LogTools.ConfigDataList(Kind)
                    'ダイヤログ表示
                    If Not DialogResult.OK = Dialog.ShowDialog() Then
                        'キャンセル時終了
                        Exit Sub
                    End If
                    Idx = Dialog.SettingVal
                End Using

                If IsNothing(Idx) Then
                    '欠損値時終了
                    Exit Sub
                End If

                ' SetConfig returns a new MemoryConfig with only this setting replaced by the
                ' chosen index; the result is stored back into Results before the write.
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, Kind, Idx)

            Else

                ' Same steps as the KE4 branch, using the 5XG enum and the 5XG LogTools routines.
                Dim Kind As LogTools.ConfigType_5XG = Row
                Dim List As List(Of KeyValuePair(Of Integer, String)) = LogTools.ConfigDataList_5XG(Kind)

                Using Dialog As New DialogSetting
                    Dialog.ConfigTitle = LogTools.ConfigTitle_5XG(Kind)         'Config名の取得
                    Dialog.MemoryList = List                           '設定可能Configの取得
                    Dialog.MemoryVal = LogTools.AnalizeConfig_5XG(Results.MemoryConfig, Kind)    '現在のConfigの取得
                    Dialog.SettingList = LogTools.ConfigDataList_5XG(Kind)
                    'ダイヤログ表示
                    If Not DialogResult.OK = Dialog.ShowDialog() Then
                        'キャンセル時終了
                        Exit Sub
                    End If
                    Idx = Dialog.SettingVal
                End Using

                If IsNothing(Idx) Then
                    '欠損値時終了
                    Exit Sub
                End If
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, Kind, Idx)
            End If

            ' Resets the handshake between TimerWait_Tick and DevInf_Completed before the new
            ' operation starts.
            Me.RetryFlag = False
            Me.WaitFlag = False
            'Write=integerの書き込み
            Results.SettingFlag = True
            ' The process code is set both on the record and on DevInf before ExecStart.
            Results.ExecProcess = CollectControl.Process.Setting
            'コントロールの設定
            'データ入力及び初期化
            DevInf.Records = Results
            DevInf.ExecProcess = CollectControl.Process.Setting
            ' If ExecStart returns False, only the error dialog is shown and the buttons stay
            ' enabled; no progress window is opened.
            Me.ExecFlag = DevInf.ExecStart(Me)
            If Not Me.ExecFlag Then
                'エラーダイアログ
                Using Dialog As New DialogMessage
                    Dialog.Text = My.Resources.LogMessages.T_Error
                    Dialog.TextBox1.Text = My.Resources.LogMessages.T_ComError
                    Dialog.Yes_Button.Visible = True
                    Dialog.No_Button.Visible = False
                    Dialog.Yes_Button.Text = My.Resources.LogMessages.T_OK
                    Dialog.ShowDialog()
                End Using
            Else
                FormExec = New DialogExec
                AddHandler FormExec.FormClosed, AddressOf FormExec_FormClosed
                FormExec.StartPosition = FormStartPosition.Manual
                ' Centres the progress window on this form. For example, a form 800 wide at X 100
                ' with a window 300 wide gives X = 400 - 150 + 100 = 350. The halves are Double
                ' values and are rounded when the Point is built.
                FormExec.Location = New Point((Me.Width / 2) - (FormExec.Width / 2) + Me.Location.X, (Me.Height / 2) - (FormExec.Height / 2) + Me.Location.Y)
                FormExec.Show(Me)
                ' TimerWait sets the shortest time the progress window stays open before
                ' TimerWait_Tick may call Complete.
                Me.TimerWait.Enabled = True
                'ボタンの無効化
                ButtonEnable(False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then runs the Initialize process, using the same progress, timer and
    ''' re-read sequence as the setting write.
    ''' </summary>
    Private Sub ButtonInit_Click(sender As Object, e As EventArgs) Handles ButtonInit.Click


        '確認のダイヤログ表示
        Using Dialog As New DialogMessage
            Dialog.Text = My.Application.Info.Title
            Dialog.TextBox1.Text = My.Resources.LogMessages.InitCheck
            Dialog.Yes_Button.Visible = True
            Dialog.No_Button.Visible = True
            Dialog.Yes_Button.Text = My.Resources.LogMessages.T_Yes
            Dialog.No_Button.Text = My.Resources.LogMessages.T_No
            ' Anything other than Yes, including closing the dialog, cancels the action before any
            ' flag or record is touched.
            If DialogResult.Yes <> Dialog.ShowDialog() Then
                Exit Sub
            End If
        End Using

        Me.RetryFlag = False
        Me.WaitFlag = False
        'Write=integerの書き込み
        Results.SettingFlag = True
        ' Results still holds the last read values; only the process code differs from a setting
        ' write.
        Results.ExecProcess = CollectControl.Process.Initialize
        'コントロールの設定
        'データ入力及び初期化
        DevInf.Records = Results
        DevInf.ExecProcess = CollectControl.Process.Initialize
        Me.ExecFlag = DevInf.ExecStart(Me)
        If Not Me.ExecFlag Then
            'エラーダイアログ
            Using Dialog As New DialogMessage
                Dialog.Text = My.Resources.LogMessages.T_Error
                Dialog.TextBox1.Text = My.Resources.LogMessages.T_ComError
                Dialog.Yes_Button.Visible = True
                Dialog.No_Button.Visible = False
                Dialog.Yes_Button.Text = My.Resources.LogMessages.T_OK
                Dialog.ShowDialog()
            End Using
        Else
            FormExec = New DialogExec
            AddHandler FormExec.FormClosed, AddressOf FormExec_FormClosed
            FormExec.StartPosition = FormStartPosition.Manual
            FormExec.Location = New Point((Me.Width / 2) - (FormExec.Width / 2) + Me.Location.X, (Me.Height / 2) - (FormExec.Height / 2) + Me.Location.Y)
            FormExec.Show(Me)
            Me.TimerWait.Enabled = True
            'ボタンの無効化
            ButtonEnable(False)
        End If
    End Sub

    ''' <summary>
    ''' Sends SerialCode to the device with the Serial process. No confirmation is asked; the button
    ''' is shown only when a valid code file was read at load.
    ''' </summary>
    Private Sub ButtonSerial_Click(sender As Object, e As EventArgs) Handles ButtonSerial.Click


        Me.RetryFlag = False
        Me.WaitFlag = False
        'Write=integerの書き込み
        Results.SettingFlag = True
        ' SerialCode is Nothing when no file was read; it is copied as it is.
        Results.SerialCode = SerialCode
        Results.ExecProcess = CollectControl.Process.Serial
        'コントロールの設定
        'データ入力及び初期化
        DevInf.Records = Results
        DevInf.ExecProcess = CollectControl.Process.Serial
        Me.ExecFlag = DevInf.ExecStart(Me)
        If Not Me.ExecFlag Then
            'エラーダイアログ
            Using Dialog As New DialogMessage
                Dialog.Text = My.Resources.LogMessages.T_Error
                Dialog.TextBox1.Text = My.Resources.LogMessages.T_ComError
                Dialog.Yes_Button.Visible = True
                Dialog.No_Button.Visible = False
                Dialog.Yes_Button.Text = My.Resources.LogMessages.T_OK
                Dialog.ShowDialog()
            End Using
        Else
            FormExec = New DialogExec
            AddHandler FormExec.FormClosed, AddressOf FormExec_FormClosed
            FormExec.StartPosition = FormStartPosition.Manual
            FormExec.Location = New Point((Me.Width / 2) - (FormExec.Width / 2) + Me.Location.X, (Me.Height / 2) - (FormExec.Height / 2) + Me.Location.Y)
            FormExec.Show(Me)
            Me.TimerWait.Enabled = True
            'ボタンの無効化
            ButtonEnable(False)
        End If
    End Sub

    ''' <summary>
    ''' Stops an operation that is still in progress before closing, so DevInf is not left running
    ''' for a closed form.
    ''' </summary>
    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click

        'アクセス中の場合中断
        If Me.ExecFlag Then
            'コントロールの停止
            DevInf.ExecStop()
            Me.ExecFlag = False
        End If

        'フォームを閉じる
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs when a progress window closes. It re-reads the configuration, so the grid shows what
    ''' the device now holds and the buttons are re-enabled by DevInf_Completed.
    ''' </summary>
    Private Sub FormExec_FormClosed(sender As Object, e As FormClosedEventArgs)
        ' When the window was closed by DevInf_Failed, RetryFlag is True and no re-read starts.
        If Not RetryFlag Then
            'コントロールの設定
            'データ初期化
            DevInf.Records = New InfoRecord()
            DevInf.ExecProcess = CollectControl.Process.Information
            DevInf.ExecInformation = InfoRecord.TypeDiagnose.Config
            Me.ExecFlag = DevInf.ExecStart(Me)
        End If
    End Sub

    ''' <summary>
    ''' Handles every finished DevInf operation: an Information read fills the grid, and write-type
    ''' operations finish the progress handshake.
    ''' </summary>
    Private Sub DevInf_Completed(sender As Object, e As CollectControl.CompletedEventArgs) Handles DevInf.Completed

        'ログ表示
        LogEntry(Level.INF, String.Format("Complete({0})", e.Code.ToString), "FormSetting.DevInf_Completed")
        ' Information results load the grid; Setting, Initialize and Serial results only signal
        ' the progress window.
        Select Case e.Code
            '完了ログ
            Case CollectControl.Process.Information

                'セッティング表示
                If Not Me.InitializeFlag Then
                    '列の初期化
                    If SysCode = AppInfo.System.KE4 Then
                        '列の初期化
                        Dim Setting As New List(Of String) From {My.Resources.LogMessages.C_ShiftPose,
                                                                 My.Resources.LogMessages.C_ShiftDirect,
                                                                 My.Resources.LogMessages.C_TReady,
                                                                 My.Resources.LogMessages.C_BackingT,
                                                                 My.Resources.LogMessages.C_OngoingT,
                                                                 My.Resources.LogMessages.C_TDirect,
                                                                 My.Resources.LogMessages.C_Engine34,
                                                                 My.Resources.LogMessages.C_BackingS,
                                                                 My.Resources.LogMessages.C_BackingSS,
                                                                 My.Resources.LogMessages.C_OngoingSS,
                                                                 My.Resources.LogMessages.C_OngoingTS}

                        For Each A As String In Setting
                            Me.ViewSetting.Rows.Add()
                            ' The new row is always the last one, so its first cell gets the
                            ' setting's caption.
                            Me.ViewSetting.Rows(Me.ViewSetting.Rows.Count - 1).Cells(0).Value = A
                        Next

                        Me.ViewSetting.Columns("ColumnConfig").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft


                    Else
                        ' Twelve rows for other systems; this order must match ConfigType_5XG and
                        ' the row indexes 0 to 11 used in ButtonSave_Click.
                        Dim Setting As New List(Of String) From {My.Resources.LogMessages.C_IVS,
                                                                 My.Resources.LogMessages.C_NeutralSignal,
                                                                 My.Resources.LogMessages.C_ShiftFeedback,
                                                                 My.Resources.LogMessages.C_ShiftPose,
                                                                 My.Resources.LogMessages.C_TReady,
                                                                 My.Resources.LogMessages.C_BackingT,
                                                                 My.Resources.LogMessages.C_OngoingT,
                                                                 My.Resources.LogMessages.C_Engine34,
                                                                 My.Resources.LogMessages.C_BackingS,
                                                                 My.Resources.LogMessages.C_OngoingVoltOut,
                                                                 My.Resources.LogMessages.C_OngoingPwmOut,
                                                                 My.Resources.LogMessages.C_OngoingAmpOut}

                        For Each A As String In Setting
                            Me.ViewSetting.Rows.Add()
                            Me.ViewSetting.Rows(Me.ViewSetting.Rows.Count - 1).Cells(0).Value = A
                        Next

                        Me.ViewSetting.Columns("ColumnConfig").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    End If

                    ' After this point a later read only overwrites the value columns.
                    Me.InitializeFlag = True
                End If


                'ページの表示
                'Configの取得

                Results = e.Results
                '結果の移動
                Dim Config As DataTable = LogTools.AnalizeConfig(Results.OperateConfig)
                ' Both configs are decoded into tables whose row order matches the grid rows.
                ' Column 1 shows the operating value and column 2 the memory value.
                Dim MemoryConfig As DataTable = LogTools.AnalizeConfig(Results.MemoryConfig)

                ' Each grid row is filled only when the decoded table has a matching row. For
                ' example, with 12 grid rows and an 11-row table, row 11 keeps its old value.
                For Idx As Integer = 0 To Me.ViewSetting.Rows.Count - 1 Step 1

                    If Not Config.Rows.Count <= Idx Then
                        Me.ViewSetting.Rows(Idx).Cells(1).Value = Config.Rows(Idx).Item("value")
                    End If

                    If Not MemoryConfig.Rows.Count <= Idx Then
                        Me.ViewSetting.Rows(Idx).Cells(2).Value = MemoryConfig.Rows(Idx).Item("value")
                    End If

                Next

                'システムの表示
                Me.LabelSystem.Text = String.Format("{0} : {1}", My.Resources.LogMessages.T_System, AppInfo.SystemName(Results.SystemCode))
                'ボタンの有効化
                ButtonEnable(True)
                'セッティングタブの色を通常に戻す
                Me.PanelSetting.BackColor = SystemColors.Control
                'WRITEボタンの無効化
                Me.ButtonWrite.Enabled = False
                ' Write is explicitly disabled again after ButtonEnable(True). It is enabled only
                ' by ButtonLoad_Click, after file values have been merged into MemoryConfig.
                Me.ButtonWrite.BackColor = SystemColors.Control

            ' Reached for each write-type operation; here Results is not replaced with e.Results.
            Case CollectControl.Process.Setting, CollectControl.Process.Initialize, CollectControl.Process.Serial

                '再通信モード
                If Me.WaitFlag Then
                    ' When the timer has already fired, the progress window is waiting for this
                    ' completion, so Complete is called here. Otherwise TimerWait_Tick calls it
                    ' later, after ExecFlag below is cleared.
                    Me.FormExec.Complete(Results.SettingResults, 0)
                End If

        End Select

        'フラグのOFF
        Me.ExecFlag = False

    End Sub

    ''' <summary>
    ''' Reports the failure and clears ExecFlag. When a progress window is open, it closes that
    ''' window in retry mode so that no re-read follows.
    ''' </summary>
    Private Sub DevInf_Failed(sender As Object, e As CollectControl.FailedEventArgs) Handles DevInf.Failed
        '失敗ダイアログ
        MessageBox.Show(e.Message, "Error", MessageBoxButtons.OK)
        Me.ExecFlag = False

        '通信中だった場合再通信
        If Not IsNothing(Me.FormExec) Then
            ' A window that was already closed, or never shown for a failed Information read, is
            ' left alone.
            If Me.FormExec.Visible Then
                'リトライモード
                Me.RetryFlag = True
                Me.FormExec.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' One-shot timer: it disables itself, then marks the wait as over.
    ''' </summary>
    Private Sub TimerWait_Tick(sender As Object, e As EventArgs) Handles TimerWait.Tick
        'タイマーストップ
        Me.TimerWait.Enabled = False
        ' WaitFlag tells DevInf_Completed to call Complete when the operation ends after this
        ' tick.
        Me.WaitFlag = True

        '処理中の場合待ち
        If Not Me.ExecFlag Then
            '終了通知
            Me.FormExec.Complete(Results.SettingResults, 0)
        End If
    End Sub

    ''' <summary>
    ''' After confirmation, writes a fixed set of inspection values into MemoryConfig and sends it
    ''' with the Setting process.
    ''' </summary>
    Private Sub ButtonInspec_Click(sender As Object, e As EventArgs) Handles ButtonInspec.Click
        '確認のダイヤログ表示
        Using Dialog As New DialogMessage
            Dialog.Text = My.Application.Info.Title
            Dialog.TextBox1.Text = My.Resources.LogMessages.InspecCheck
            Dialog.Yes_Button.Visible = True
            Dialog.No_Button.Visible = True
            Dialog.Yes_Button.Text = My.Resources.LogMessages.T_Yes
            Dialog.No_Button.Text = My.Resources.LogMessages.T_No
            If DialogResult.Yes <> Dialog.ShowDialog() Then
                Exit Sub
            End If
        End Using

        Me.RetryFlag = False
        Me.WaitFlag = False

        'Write=integerの書込み情報の作成
        If SysCode = AppInfo.System.KE4 Then
            ' Fixed choice indexes for four KE4 settings; all other settings keep the values from
            ' the last read.
            Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.BackingStroke, 2)
            Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.BackingShift, 7)
            Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.OngoingShift, 7)
            Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.OngoingThrottleStroke, 25)
        Else
            ' For other systems, only NeutralSignal and ShiftFeedback are changed, both to index
            ' 1.
            Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.NeutralSignal, 1)
            Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.ShiftFeedback, 1)
        End If

        'Write=integerの書き込み
        Results.SettingFlag = True
        Results.ExecProcess = CollectControl.Process.Setting

        'コントロールの設定
        'データ入力及び初期化
        DevInf.Records = Results
        DevInf.ExecProcess = CollectControl.Process.Setting
        ' Same start, error and progress sequence as the other write handlers.
        Me.ExecFlag = DevInf.ExecStart(Me)
        If Not Me.ExecFlag Then
            'エラーダイアログ
            Using Dialog As New DialogMessage
                Dialog.Text = My.Resources.LogMessages.T_Error
                Dialog.TextBox1.Text = My.Resources.LogMessages.T_ComError
                Dialog.Yes_Button.Visible = True
                Dialog.No_Button.Visible = False
                Dialog.Yes_Button.Text = My.Resources.LogMessages.T_OK
                Dialog.ShowDialog()
            End Using
        Else
            FormExec = New DialogExec
            AddHandler FormExec.FormClosed, AddressOf FormExec_FormClosed
            FormExec.StartPosition = FormStartPosition.Manual
            FormExec.Location = New Point((Me.Width / 2) - (FormExec.Width / 2) + Me.Location.X, (Me.Height / 2) - (FormExec.Height / 2) + Me.Location.Y)
            FormExec.Show(Me)

            Me.TimerWait.Enabled = True
            'ボタンの無効化
            ButtonEnable(False)
        End If
    End Sub

    ''' <summary>
    ''' Merges saved values into MemoryConfig and shows them, but writes nothing to the device until
    ''' the Write button is used.
    ''' </summary>
    Private Sub ButtonLoad_Click(sender As Object, e As EventArgs) Handles ButtonLoad.Click

        Dim Res As Integer

        'データ読込
        Res = SettingInfo.LoadConfigSettings
        If 0 = Res Then

            'Write=integerの書込み情報の作成
            If SysCode = AppInfo.System.KE4 Then
                ' Every setting of the detected system is replaced, in grid order, with the value
                ' loaded into SettingInfo.
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.ShiftPose, SettingInfo.Ke4Set_ShiftPose)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.ShiftDirect, SettingInfo.Ke4Set_ShiftDirect)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.ThrottleReady, SettingInfo.Ke4Set_TReady)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.BackingThrottle, SettingInfo.Ke4Set_BackingT)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.OngoingThrottle, SettingInfo.Ke4Set_OngoingT)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.ThrottleDirect, SettingInfo.Ke4Set_TDirect)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.Engine34, SettingInfo.Ke4Set_Engine34)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.BackingStroke, SettingInfo.Ke4Set_BackingS)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.BackingShift, SettingInfo.Ke4Set_BackingSS)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.OngoingShift, SettingInfo.Ke4Set_OngoingSS)
                Results.MemoryConfig = LogTools.SetConfig(Results.MemoryConfig, LogTools.ConfigType.OngoingThrottleStroke, SettingInfo.Ke4Set_OngoingTS)
            Else
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.Ivs, SettingInfo.Ke5Set_IVS)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.NeutralSignal, SettingInfo.Ke5Set_NeutralSignal)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.ShiftFeedback, SettingInfo.Ke5Set_ShiftFeedback)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.ShiftPose, SettingInfo.Ke5Set_ShiftPose)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.ThrottleReady, SettingInfo.Ke5Set_TReady)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.BackingThrottle, SettingInfo.Ke5Set_BackingT)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.OngoingThrottle, SettingInfo.Ke5Set_OngoingT)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.Engine34, SettingInfo.Ke5Set_Engine34)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.BackingStroke, SettingInfo.Ke5Set_BackingS)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.OngoingVoltOut, SettingInfo.Ke5Set_OngoingVoltOut)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.OngoingPwmOut, SettingInfo.Ke5Set_OngoingPwmOut)
                Results.MemoryConfig = LogTools.SetConfig_5XG(Results.MemoryConfig, LogTools.ConfigType_5XG.OngoingAmpOut, SettingInfo.Ke5Set_OngoingAmpOut)
            End If

            '結果の移動
            Dim Config As DataTable = LogTools.AnalizeConfig(Results.OperateConfig)
            ' The grid is refreshed the same way as after a read, so column 2 shows the loaded
            ' values before they are written.
            Dim MemoryConfig As DataTable = LogTools.AnalizeConfig(Results.MemoryConfig)

            For Idx As Integer = 0 To Me.ViewSetting.Rows.Count - 1 Step 1

                If Not Config.Rows.Count <= Idx Then
                    Me.ViewSetting.Rows(Idx).Cells(1).Value = Config.Rows(Idx).Item("value")
                End If

                If Not MemoryConfig.Rows.Count <= Idx Then
                    Me.ViewSetting.Rows(Idx).Cells(2).Value = MemoryConfig.Rows(Idx).Item("value")
                End If

            Next

            'セッティングタブの色を変更
            Me.PanelSetting.BackColor = Color.Gold

            'Writeボタンの表示
            Me.ButtonWrite.Enabled = True
            Me.ButtonWrite.BackColor = Color.Gold

        ElseIf Res = 2 Then
            'エラーダイアログ
            Using Dialog As New DialogMessage
                Dialog.Text = My.Resources.LogMessages.T_Error
                Dialog.TextBox1.Text = My.Resources.LogMessages.T_FileReadError
                Dialog.Yes_Button.Visible = True
                Dialog.No_Button.Visible = False
                Dialog.Yes_Button.Text = My.Resources.LogMessages.T_OK
                Dialog.ShowDialog()
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Copies the current memory values into SettingInfo and saves them, without contacting the
    ''' device.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click

        ' The rows of the decoded MemoryConfig follow grid order, and the second item of each row
        ' is taken as the value. So row N maps to the N-th setting in the lists built in
        ' DevInf_Completed.
        Dim Config As DataTable = LogTools.AnalizeConfig(Results.MemoryConfig)

        'データの設定
        If SysCode = AppInfo.System.KE4 Then
            SettingInfo.Ke4Set_ShiftPose = Config.Rows(0).ItemArray(1)
            SettingInfo.Ke4Set_ShiftDirect = Config.Rows(1).ItemArray(1)
            SettingInfo.Ke4Set_TReady = Config.Rows(2).ItemArray(1)
            SettingInfo.Ke4Set_BackingT = Config.Rows(3).ItemArray(1)
            SettingInfo.Ke4Set_OngoingT = Config.Rows(4).ItemArray(1)
            SettingInfo.Ke4Set_TDirect = Config.Rows(5).ItemArray(1)
            SettingInfo.Ke4Set_Engine34 = Config.Rows(6).ItemArray(1)
            SettingInfo.Ke4Set_BackingS = Config.Rows(7).ItemArray(1)
            SettingInfo.Ke4Set_BackingSS = Config.Rows(8).ItemArray(1)
            SettingInfo.Ke4Set_OngoingSS = Config.Rows(9).ItemArray(1)
            SettingInfo.Ke4Set_OngoingTS = Config.Rows(10).ItemArray(1)
        Else

            ' Other systems use the twelve 5XG rows, indexes 0 to 11.
            SettingInfo.Ke5Set_IVS = Config.Rows(0).ItemArray(1)
            SettingInfo.Ke5Set_NeutralSignal = Config.Rows(1).ItemArray(1)
            SettingInfo.Ke5Set_ShiftFeedback = Config.Rows(2).ItemArray(1)
            SettingInfo.Ke5Set_ShiftPose = Config.Rows(3).ItemArray(1)
            SettingInfo.Ke5Set_TReady = Config.Rows(4).ItemArray(1)
            SettingInfo.Ke5Set_BackingT = Config.Rows(5).ItemArray(1)
            SettingInfo.Ke5Set_OngoingT = Config.Rows(6).ItemArray(1)
            SettingInfo.Ke5Set_Engine34 = Config.Rows(7).ItemArray(1)
            SettingInfo.Ke5Set_BackingS = Config.Rows(8).ItemArray(1)
            SettingInfo.Ke5Set_OngoingVoltOut = Config.Rows(9).ItemArray(1)
            SettingInfo.Ke5Set_OngoingPwmOut = Config.Rows(10).ItemArray(1)
            SettingInfo.Ke5Set_OngoingAmpOut = Config.Rows(11).ItemArray(1)

        End If

        '書込み
        If 2 = SettingInfo.SaveConfigSettings Then
            'エラーダイアログ
            Using Dialog As New DialogMessage
                Dialog.Text = My.Resources.LogMessages.T_Error
                Dialog.TextBox1.Text = My.Resources.LogMessages.T_FileWriteError
                Dialog.Yes_Button.Visible = True
                Dialog.No_Button.Visible = False
                Dialog.Yes_Button.Text = My.Resources.LogMessages.T_OK
                Dialog.ShowDialog()
            End Using
        End If

    End Sub


    ''' <summary>
    ''' Asks for confirmation, then writes Results.MemoryConfig to the device with the Setting
    ''' process. This is normally used after ButtonLoad_Click enabled the button.
    ''' </summary>
    Private Sub ButtonWrite_Click(sender As Object, e As EventArgs) Handles ButtonWrite.Click

        '確認のダイヤログ表示
        Using Dialog As New DialogMessage
            Dialog.Text = My.Application.Info.Title
            Dialog.TextBox1.Text = My.Resources.LogMessages.UpdateCheck
            Dialog.Yes_Button.Visible = True
            Dialog.No_Button.Visible = True
            Dialog.Yes_Button.Text = My.Resources.LogMessages.T_Yes
            Dialog.No_Button.Text = My.Resources.LogMessages.T_No
            If DialogResult.Yes <> Dialog.ShowDialog() Then
                Exit Sub
            End If
        End Using

        Me.RetryFlag = False
        Me.WaitFlag = False
        'Write=integerの書込み
        Results.SettingFlag = True
        Results.ExecProcess = CollectControl.Process.Setting

        'コントロールの設定
        'データ入力及び初期化
        DevInf.Records = Results
        DevInf.ExecProcess = CollectControl.Process.Setting
        Me.ExecFlag = DevInf.ExecStart(Me)
        If Not Me.ExecFlag Then
            'エラーダイアログ
            Using Dialog As New DialogMessage
                Dialog.Text = My.Resources.LogMessages.T_Error
                Dialog.TextBox1.Text = My.Resources.LogMessages.T_ComError
                Dialog.Yes_Button.Visible = True
                Dialog.No_Button.Visible = False
                Dialog.Yes_Button.Text = My.Resources.LogMessages.T_OK
                Dialog.ShowDialog()
            End Using
        Else
            FormExec = New DialogExec
            AddHandler FormExec.FormClosed, AddressOf FormExec_FormClosed
            FormExec.StartPosition = FormStartPosition.Manual
            FormExec.Location = New Point((Me.Width / 2) - (FormExec.Width / 2) + Me.Location.X, (Me.Height / 2) - (FormExec.Height / 2) + Me.Location.Y)
            FormExec.Show(Me)
            ' Starts the minimum-display wait; TimerWait_Tick and DevInf_Completed then decide
            ' which of them calls Complete.
            Me.TimerWait.Enabled = True
            'ボタンの無効化
            ButtonEnable(False)
        End If

    End Sub

    ''' <summary>
    ''' ボタンの有効化
    ''' </summary>
    ''' <param name="bFlag"></param>
    Private Sub ButtonEnable(bFlag As Boolean)

        ButtonSerial.Enabled = bFlag
        ButtonInspec.Enabled = bFlag

        '一覧の有効化
        PanelSetting.Enabled = bFlag


        ButtonInit.Enabled = bFlag
        ButtonLoad.Enabled = bFlag
        ButtonSave.Enabled = bFlag
        ButtonWrite.Enabled = bFlag

    End Sub

End Class
End Namespace
