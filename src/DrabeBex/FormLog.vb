Namespace DrabeBex
''' <summary>
''' Log screen. Reads the fault records of every node or of one channel, lists them in the order
''' read with the chosen record's snapshots, saves the list, and clears the unit's logs.
''' </summary>
Public Class FormLog

    Private WithEvents DevInf As New CollectControl

    ''' <summary>
    ''' True while DevInf has a job running. ButtonClose uses it to stop the job.
    ''' </summary>
    Private ExecFlag As Boolean

    ''' <summary>
    ''' The records listed, row by row.
    ''' </summary>
    Private Records As New List(Of FailRecord)

    ''' <summary>
    ''' Item 0 is every node; items 1 to 8 are the channels CollectControl names for ExecCH 0 to 7.
    ''' </summary>
    Private Sub FormLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ComboChannel.Items.Add(My.Resources.LogMessages.T_All)
        ComboChannel.Items.AddRange(New Object() {"PORT", "CH1", "CH2", "CH3", "CH4", "STBD", "CP", "CS"})
        ComboChannel.SelectedIndex = 0
        ButtonReturned.Visible = AppInfo.ReturnFlag
    End Sub

    Private Sub ComboChannel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboChannel.SelectedIndexChanged
        ButtonEnable(True)
    End Sub

    ''' <summary>
    ''' All runs LogAll over every ACT and RC node (ExecCH -1), a channel the Log job of its node.
    ''' </summary>
    Private Sub ButtonRead_Click(sender As Object, e As EventArgs) Handles ButtonRead.Click
        ExecStart(If(ComboChannel.SelectedIndex = 0, CollectControl.Process.LogAll, CollectControl.Process.Log))
    End Sub

    Private Sub ButtonReturned_Click(sender As Object, e As EventArgs) Handles ButtonReturned.Click
        ExecStart(CollectControl.Process.Returned)
    End Sub

    Private Sub ButtonClear_Click(sender As Object, e As EventArgs) Handles ButtonClear.Click
        If ShowMessage(My.Resources.LogMessages.ClearCheck, True) Then
            ExecStart(CollectControl.Process.Clear)
        End If
    End Sub

    Private Sub ExecStart(Process As CollectControl.Process)
        DevInf.Records = New LogRecords()
        DevInf.ExecProcess = Process
        DevInf.ExecCH = ComboChannel.SelectedIndex - 1
        ProgressLog.Value = 0
        Me.ExecFlag = DevInf.ExecStart(Me)
        If Me.ExecFlag Then
            ButtonEnable(False)
        Else
            ShowMessage(My.Resources.LogMessages.T_ComError, False)
        End If
    End Sub

    ''' <summary>
    ''' Writes the list into a new file in the Output folder, times as IntervalString's fixed-width
    ''' text.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Dim folder As String = AppInfo.OutputFolder & If(AppInfo.OutputFolder.EndsWith("\"), "", "\")
        Try
            CreateFolder(folder)
            Using Wr As New IO.StreamWriter(folder & "Log" & Now.ToString("yyyyMMddHHmmss") & ".txt", False, System.Text.Encoding.GetEncoding("shift_jis"))
                For Idx As Integer = 0 To Records.Count - 1
                    Wr.WriteLine(String.Join(",", RowValues(Idx, True)))
                Next
            End Using
        Catch ex As Exception
            LogEntry(Level.ERR, ex.Message, "FormLog.ButtonSave_Click")
            ShowMessage(My.Resources.LogMessages.T_FileWriteError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Stops a running job before closing, so no event arrives after the form has gone.
    ''' </summary>
    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        If Me.ExecFlag Then
            DevInf.ExecStop()
            Me.ExecFlag = False
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' A record's node name, usage and operation times, and its error code against the record of
    ''' the same node read before it.
    ''' </summary>
    Private Function RowValues(Idx As Integer, Flag As Boolean) As Object()
        Dim rec As FailRecord = Records(Idx)
        Dim pre As FailRecord = Records.Take(Idx).LastOrDefault(Function(r) r.Node = rec.Node)
        Return New Object() {AppInfo.NodeName(rec.Node), FailRecord.IntervalString(rec.UsageTime, Flag), FailRecord.IntervalString(rec.OperationTime, Flag), rec(pre)}
    End Function

    Private Sub ShowRecords(Results As List(Of FailRecord))
        ViewLog.Rows.Clear()
        ViewDetail.DataSource = Nothing
        Records = Results
        For Idx As Integer = 0 To Records.Count - 1
            ViewLog.Rows.Add(RowValues(Idx, False))
        Next
    End Sub

    ''' <summary>
    ''' Shows the chosen record's snapshots with each code beside its text from ErrorCode.txt.
    ''' </summary>
    Private Sub ViewLog_SelectionChanged(sender As Object, e As EventArgs) Handles ViewLog.SelectionChanged
        ViewDetail.DataSource = Nothing
        If ViewLog.CurrentRow Is Nothing Then Exit Sub

        Dim Contents As DataTable = Records(ViewLog.CurrentRow.Index).ContentsTable(SysCode)
        For Each row As DataRow In Contents.Rows
            For Each col As String In {"current", "harf", "one"}
                Dim message As String = LogTools.Instance.ConvertErrorCode(New List(Of String) From {row(col)})(0)
                If message <> row(col) Then row(col) = row(col) & " " & message
            Next
        Next
        ViewDetail.DataSource = Contents
    End Sub

    Private Sub DevInf_Completed(sender As Object, e As CollectControl.CompletedEventArgs) Handles DevInf.Completed
        LogEntry(Level.INF, String.Format("Complete({0})", e.Code.ToString), "FormLog.DevInf_Completed")
        Select Case e.Code
            Case CollectControl.Process.Log, CollectControl.Process.LogAll, CollectControl.Process.Returned
                ShowRecords(e.Results)
            Case CollectControl.Process.Clear
                ShowRecords(New LogRecords())
        End Select
        ProgressLog.Value = ProgressLog.Maximum
        Me.ExecFlag = False
        ButtonEnable(True)
    End Sub

    Private Sub DevInf_Failed(sender As Object, e As CollectControl.FailedEventArgs) Handles DevInf.Failed
        Me.ExecFlag = False
        ButtonEnable(True)
        ShowMessage(e.Message, False)
    End Sub

    Private Sub DevInf_Progress(sender As Object, e As CollectControl.ProgressEventArgs) Handles DevInf.Progress
        ProgressLog.Maximum = e.Total
        ProgressLog.Value = Math.Min(e.Progress, e.Total)
    End Sub

    ''' <summary>
    ''' Returned needs a channel, so it is enabled only when one is chosen.
    ''' </summary>
    Private Sub ButtonEnable(bFlag As Boolean)
        ComboChannel.Enabled = bFlag
        ButtonRead.Enabled = bFlag
        ButtonReturned.Enabled = bFlag AndAlso ComboChannel.SelectedIndex > 0
        ButtonClear.Enabled = bFlag
        ButtonSave.Enabled = bFlag
    End Sub

    ''' <summary>
    ''' Shows an error with OK, or a question with Yes and No; True when Yes or OK was pressed.
    ''' </summary>
    Private Function ShowMessage(Message As String, Question As Boolean) As Boolean
        Using Dialog As New DialogMessage
            Dialog.Text = If(Question, My.Application.Info.Title, My.Resources.LogMessages.T_Error)
            Dialog.TextBox1.Text = Message
            Dialog.Yes_Button.Visible = True
            Dialog.No_Button.Visible = Question
            Dialog.Yes_Button.Text = If(Question, My.Resources.LogMessages.T_Yes, My.Resources.LogMessages.T_OK)
            Dialog.No_Button.Text = My.Resources.LogMessages.T_No
            Return Dialog.ShowDialog() = DialogResult.Yes
        End Using
    End Function

End Class
End Namespace
