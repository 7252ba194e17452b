' Drives one exchange with a unit over a serial port and reports the outcome through the
' Completed, Failed and Progress events. ExecStart opens the port, builds node lists for the
' chosen Process and starts a worker thread in WatchCommand, while the port's DataReceived handler
' only signals that worker. The worker reads bytes through ParseCommand, which assembles frames
' into RecvBuff. It passes each finished frame to Sequence, which checks it against the last
' request and picks the next request through SendCommand. Every run begins with a system request,
' and each node of a multi-node log repeats it, while ExecStop signals the worker to cancel and
' waits for it.
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Threading
Namespace DrabeBex
Public Class CollectControl
    ''' <summary>
    ''' When this is set and InvokeRequired is true, the On methods below post events through
    ''' BeginInvoke; otherwise handlers run on the worker thread. ExecStart overwrites it with its
    ''' argument.
    ''' </summary>
    Public Property SynchronizingObject As ISynchronizeInvoke

    Public Event Completed(sender As Object, e As CompletedEventArgs)
    Public Event Failed(sender As Object, e As FailedEventArgs)
    Public Event Progress(sender As Object, e As ProgressEventArgs)

    ''' <summary>
    ''' Reads the hidden CompletedEvent delegate. When handlers exist and the synchronizing object
    ''' needs marshaling, the event is posted asynchronously, so the worker does not wait for the
    ''' handler. In every other case RaiseEvent runs the handlers on the calling thread.
    ''' </summary>
    Private Sub OnCompleted(e As CompletedEventArgs)
        If Me.CompletedEvent IsNot Nothing AndAlso Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
            Me.SynchronizingObject.BeginInvoke(Me.CompletedEvent, New Object() {Me, e})
        Else
            RaiseEvent Completed(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Same marshaling rule as OnCompleted, for Failed.
    ''' </summary>
    Private Sub OnFailed(e As FailedEventArgs)
        If Me.FailedEvent IsNot Nothing AndAlso Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
            Me.SynchronizingObject.BeginInvoke(Me.FailedEvent, New Object() {Me, e})
        Else
            RaiseEvent Failed(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Same marshaling rule as OnCompleted, for Progress.
    ''' </summary>
    Private Sub OnProgress(e As ProgressEventArgs)
        If Me.ProgressEvent IsNot Nothing AndAlso Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
            Me.SynchronizingObject.BeginInvoke(Me.ProgressEvent, New Object() {Me, e})
        Else
            RaiseEvent Progress(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Receives each accepted data frame through Add, and for Setting and Serial it fills the
    ''' request data through CommandData. Completed hands it back as Results, and its IsNew and
    ''' SystemCode decide how the system reply is checked.
    ''' </summary>
    Property Records As ICommand
    Property ExecProcess As Process
    ''' <summary>
    ''' Selects the target. For Log, 0, 5, 6 and 7 pick an ACT node by name and 1 to 4 pick an RC
    ''' node. For Returned it is sent as the node byte, and a negative value makes Sequence walk
    ''' both node lists in turn.
    ''' </summary>
    Property ExecCH As Integer
    ''' <summary>
    ''' Sent as the single data byte of the Information request.
    ''' </summary>
    Property ExecInformation As Integer

    Public Const INF_TIME As Integer = 1
    Public Const INF_DIPSW As Integer = 2
    Public Const INF_SERIAL As Integer = 3
    Public Const INF_CONNECTED As Integer = 5

    ''' <summary>
    ''' _ExecNodesCU holds ACT node ids and _ExecNodesCH holds RC node ids, both taken from Item3 of
    ''' AppInfo.NodeTypes. _ExecIndexCU and _ExecIndex point at the node being read in each list,
    ''' and the ACT list is drained before the RC list.
    ''' </summary>
    Private _ExecNodesCU As New List(Of Integer)
    Private _ExecNodesCH As New List(Of Integer)
    Private _ExecIndex As Integer
    Private _ExecIndexCU As Integer

    ''' <summary>
    ''' Request command codes. Each response code below is its request code with the high nibble
    ''' set, such as 0x33 to 0xF3, which lets Sequence check log and return replies with RequestCode
    ''' Or &amp;HF0. RES_KEP is a keep-alive with no matching request.
    ''' </summary>
    Private Const REQ_SYS As Byte = &H30
    Private Const REQ_LOG As Byte = &H31
    Private Const REQ_RET As Byte = &H32
    Private Const REQ_SET As Byte = &H33
    Private Const REQ_INF As Byte = &H34
    Private Const REQ_INI As Byte = &H35
    Private Const REQ_CLR As Byte = &H39
    Private Const REQ_SER As Byte = &H3A
    Private Const RES_SYS As Byte = &HF0
    Private Const RES_LOG As Byte = &HF1
    Private Const RES_RET As Byte = &HF2
    Private Const RES_SET As Byte = &HF3
    Private Const RES_INF As Byte = &HF4
    Private Const RES_INI As Byte = &HF5
    Private Const RES_CLR As Byte = &HF9
    Private Const RES_SER As Byte = &HFA
    Private Const RES_KEP As Byte = &HFE

    ''' <summary>
    ''' First data byte of a log or return request: fetch the data, or stop the transfer.
    ''' </summary>
    Private Const COL_GET As Byte = &H0
    Private Const COL_STP As Byte = &H1

    ''' <summary>
    ''' Data lengths written into the low byte of a request's length field; SendCommand sets the
    ''' high byte to 0 in every branch.
    ''' </summary>
    Private Const REQ_SYS_LEN As Short = 0
    Private Const REQ_LOG_LEN As Short = 2
    Private Const REQ_RET_LEN As Short = 3
    Private Const REQ_SET_LEN As Short = 4
    Private Const REQ_INF_LEN As Short = 1
    Private Const REQ_INI_LEN As Short = 0
    Private Const REQ_CLR_LEN As Short = 0
    Private Const REQ_SER_LEN As Short = 16

    ''' <summary>
    ''' Frame layout: a command byte at 0, a two-byte length at 1 and 2 with the low byte first,
    ''' data from 3, then one checksum byte. The checksum is the low byte of the sum of the length
    ''' and data bytes, so a frame with 2 data bytes is 6 bytes long.
    ''' </summary>
    Private Const CMND_OFFSET As Integer = 0
    Private Const LEN_OFFSET As Integer = 1
    Private Const DATA_OFFSET As Integer = 3
    Private Const CMND_SIZE As Integer = 1
    Private Const LEN_SIZE As Integer = 2
    Private Const SUM_SIZE As Integer = 1
    Private Const BYTE_SHIFT As Integer = 8

    ''' <summary>
    ''' True once the system request has gone out for the current node. It is cleared on a timeout
    ''' and between nodes, so the next send repeats the handshake.
    ''' </summary>
    Private SystemFlag As Boolean
    ''' <summary>
    ''' True while ParseCommand is inside a frame. It survives between reads, so a frame split over
    ''' two DataReceived signals is joined.
    ''' </summary>
    Private StartFlag As Boolean
    ''' <summary>
    ''' Progress already earned by finished nodes, out of ProgressTotal, which WatchCommand sets to
    ''' 100.
    ''' </summary>
    Private ProgressNo As Integer
    Private ProgressTotal As Integer
    ''' <summary>
    ''' SeqNo is the next record number expected, SeqTotal is the count announced by the header
    ''' frame, and SeqRate is the progress per keep-alive step.
    ''' </summary>
    Private SeqNo As Integer
    Private SeqTotal As Integer
    Private SeqRate As Single
    Private NodeCount As Integer
    ''' <summary>
    ''' Data length of the frame being received, built from its two length bytes.
    ''' </summary>
    Private CommandLength As Integer
    ''' <summary>
    ''' Set to 1 once a stop request is sent, so an early end frame counts as a cancel rather than a
    ''' sequence error.
    ''' </summary>
    Private CancelMode As Integer

    ''' <summary>
    ''' Why Sequence is called: a fresh request, a finished frame or a stop signal. SendCommand
    ''' treats Cancel as a request to send COL_STP.
    ''' </summary>
    Private Enum Cause
        None
        Request
        Response
        Cancel
        Timeout
    End Enum

    ''' <summary>
    ''' Code of the last request sent; Sequence picks the check for a reply by it.
    ''' </summary>
    Private RequestCode As Byte
    ''' <summary>
    ''' KillExec stops the worker and RecvExec wakes it for received data. ExecStart recreates both
    ''' on each run.
    ''' </summary>
    Private KillExec As AutoResetEvent
    Private RecvExec As AutoResetEvent
    Private WatchThread As Thread
    Private Comm As SerialPort

    ''' <summary>
    ''' Kind of run. Cancel is the code Completed carries when a stopped log or return transfer
    ''' ends.
    ''' </summary>
    Public Enum Process
        Log = 0
        LogAll
        Returned
        Clear
        Setting
        Information
        Initialize
        Serial
        Cancel
    End Enum

    ''' <summary>
    ''' Reasons reported in Failed; Message turns each one into text.
    ''' </summary>
    Public Enum ErrorCodes
        NonResponse = 0
        Invalid
        Differ
        Checksum
        Sequence
        Stopped
        Failure
    End Enum

    Public Class CompletedEventArgs
        Inherits EventArgs

        Private _code As Process
        Private _res As ICommand

        Public ReadOnly Property Code As Process
            Get
                Return _code
            End Get
        End Property

        Public ReadOnly Property Results As ICommand
            Get
                Return _res
            End Get
        End Property

        ''' <summary>
        ''' Results stays Nothing for Clear completions and for cancel completions.
        ''' </summary>
        Sub New(Code As Process, Optional Res As ICommand = Nothing)
            _code = Code
            _res = Res
        End Sub
    End Class

    Public Class FailedEventArgs
        Inherits EventArgs

        Private _code As ErrorCodes

        Public ReadOnly Property Code As ErrorCodes
            Get
                Return _code
            End Get
        End Property

        ''' <summary>
        ''' Failure and any unlisted value fall back to the generic text.
        ''' </summary>
        Public ReadOnly Property Message As String
            Get
                Dim detail As String = ""

                Select Case _code
                    Case ErrorCodes.NonResponse
                        detail = "No response from the unit"
                    Case ErrorCodes.Invalid
                        detail = "Invalid unit"
                    Case ErrorCodes.Differ
                        detail = "The response from the unit is different"
                    Case ErrorCodes.Checksum
                        detail = "Checksum is inconsistent"
                    Case ErrorCodes.Sequence
                        detail = "SeqNo is inconsistent"
                    Case ErrorCodes.Stopped
                        detail = "Communication has been canceled"
                    Case Else
                        detail = "Communication error"
                End Select
                Return detail
            End Get
        End Property

        Sub New(Code As ErrorCodes)
            _code = Code
        End Sub

    End Class

    Public Class ProgressEventArgs
        Inherits EventArgs

        Private _progress As Integer
        Private _total As Integer

        Public ReadOnly Property Progress As Integer
            Get
                Return _progress
            End Get
        End Property

        Public ReadOnly Property Total As Integer
            Get
                Return _total
            End Get
        End Property

        Sub New(value As Integer, Optional base As Integer = 0)
            _progress = value
            _total = base
        End Sub
    End Class

    ''' <summary>
    ''' Returns False without starting a worker when the port cannot be opened. The events are
    ''' replaced first, so a stale signal from an earlier run cannot wake the new worker. The node
    ''' lists are rebuilt from AppInfo.NodeTypes, whose tuple values are read as kind, name and node
    ''' id.
    ''' </summary>
    Public Function ExecStart(SyncObj As Object) As Boolean
        Dim ch As String = ""

        If Not IsNothing(KillExec) Then KillExec.Dispose()
        If Not IsNothing(RecvExec) Then RecvExec.Dispose()
        KillExec = New AutoResetEvent(False)
        RecvExec = New AutoResetEvent(False)

        If Not Open() Then Return False

        SynchronizingObject = SyncObj

        NodeCount = 0
        _ExecNodesCU.Clear()
        _ExecNodesCH.Clear()
        _ExecIndex = 0
        _ExecIndexCU = 0
        ' LogAll collects every RC node and every ACT node; NodeCount is their total and divides
        ' the progress bar.
        If ExecProcess = Process.LogAll Then
            For Each kvp As KeyValuePair(Of Integer, Tuple(Of String, String, Integer)) In ModuleCommon.AppInfo.NodeTypes
                If kvp.Value.Item1 = "RC" Then
                    _ExecNodesCH.Add(kvp.Value.Item3)
                End If
            Next
            For Each kvp As KeyValuePair(Of Integer, Tuple(Of String, String, Integer)) In ModuleCommon.AppInfo.NodeTypes
                If kvp.Value.Item1 = "ACT" Then
                    _ExecNodesCU.Add(kvp.Value.Item3)
                End If
            Next
            NodeCount = _ExecNodesCH.Count + _ExecNodesCU.Count
        Else
            ' A single Log takes the first ACT or RC entry whose name matches ExecCH, so NodeCount
            ' is 1 when one matches. For example, ExecCH 3 looks for the RC entry named CH3.
            If ExecProcess = Process.Log Then
                If ExecCH = 0 _
                    OrElse ExecCH = 5 _
                    OrElse ExecCH = 6 _
                    OrElse ExecCH = 7 Then

                    Select Case ExecCH
                        Case 0 : ch = "PORT"
                        Case 5 : ch = "STBD"
                        Case 6 : ch = "CP"
                        Case Else : ch = "CS"
                    End Select
                    For Each kvp As KeyValuePair(Of Integer, Tuple(Of String, String, Integer)) In ModuleCommon.AppInfo.NodeTypes
                        If kvp.Value.Item1 = "ACT" And kvp.Value.Item2 = ch Then
                            _ExecNodesCU.Add(kvp.Value.Item3)
                            Exit For
                        End If
                    Next
                    NodeCount = _ExecNodesCU.Count
                ElseIf ExecCH = 1 _
                    OrElse ExecCH = 2 _
                    OrElse ExecCH = 3 _
                    OrElse ExecCH = 4 Then

                    Select Case ExecCH
                        Case 1 : ch = "CH1"
                        Case 2 : ch = "CH2"
                        Case 3 : ch = "CH3"
                        Case Else : ch = "CH4"
                    End Select
                    For Each kvp As KeyValuePair(Of Integer, Tuple(Of String, String, Integer)) In ModuleCommon.AppInfo.NodeTypes
                        If kvp.Value.Item1 = "RC" And kvp.Value.Item2 = ch Then
                            _ExecNodesCH.Add(kvp.Value.Item3)
                            Exit For
                        End If
                    Next
                    NodeCount = _ExecNodesCH.Count
                End If
            End If
        End If

        ' The worker owns the port from here, and this method returns at once.
        WatchThread = New Thread(AddressOf WatchCommand)
        WatchThread.Start()

        Return True
    End Function

    ''' <summary>
    ''' Join blocks until the worker ends. Events are posted with BeginInvoke, so calling this from
    ''' the UI thread does not wait on their handlers. The worker's Finally also calls Close, which
    ''' acts only on a port not yet released.
    ''' </summary>
    Public Sub ExecStop()
        ' The worker answers by sending a stop request and keeps running until the run ends by
        ' itself. For Clear the signal is consumed and the exchange goes on, so Join waits for it
        ' to finish.
        KillExec.Set()
        If Not IsNothing(WatchThread) Then WatchThread.Join()

        Close()
    End Sub

    ''' <summary>
    ''' Creates and opens a port only when none exists and a port name is configured. It uses
    ''' AppInfo.Bps with 8 data bits, no parity, one stop bit and no handshake. An existing open
    ''' port is reused, while an existing closed port or a missing name gives False.
    ''' </summary>
    Private Function Open() As Boolean
        Dim IsOpen As Boolean = False

        If IsNothing(Comm) And Not String.IsNullOrEmpty(AppInfo.PortNumber) Then
            ' Starts frame assembly fresh, so bytes left from an earlier run are not joined to the
            ' first reply.
            ClearCommand()
            Comm = New SerialPort

            Comm.PortName = AppInfo.PortNumber
            Comm.BaudRate = AppInfo.Bps
            Comm.DataBits = 8
            Comm.Parity = Parity.None
            Comm.StopBits = StopBits.One
            Comm.Handshake = Handshake.None
            Comm.RtsEnable = False
            AddHandler Comm.DataReceived, AddressOf DataReceived
            Try
                Comm.Open()
                IsOpen = True
            Catch ex As Exception
                LogEntry(Level.ERR, ex.Message, "CollectControl.Open")
                Comm.Dispose()
                Comm = Nothing
            End Try
        ElseIf Not IsNothing(Comm) AndAlso Comm.IsOpen Then
            IsOpen = True
        End If

        Return IsOpen
    End Function

    Private Sub Close()
        ' Setting Comm to Nothing lets Open build a new port on the next run.
        If Not IsNothing(Comm) Then

            Comm.Close()
            Comm.Dispose()
            Comm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Worker loop. Each Sequence call returns the next wait in milliseconds, and 0 means the run
    ''' has ended, either with an event already raised or after a failed write. Every exit,
    ''' including Exit Sub inside Try, runs Finally and closes the port.
    ''' </summary>
    Sub WatchCommand()
        Dim ObjsEvent(1) As WaitHandle
        Dim Timeout As Integer = 3000
        ' The first three timeouts each restart the exchange with a system request, and the fourth
        ' raises NonResponse.
        Dim FailedCount As Integer = 3
        ObjsEvent(0) = KillExec
        ObjsEvent(1) = RecvExec
        Dim Index As Integer
        Dim BeginLoop As Boolean
        Dim Result As Integer

        ' Reset on each run so the first send is the system request.
        CancelMode = 0
        SystemFlag = False
        ProgressTotal = 100
        ProgressNo = 0
        Try
            Timeout = CInt(Sequence(Cause.Request))
            If Timeout = 0 Then Exit Sub
            Do
                ' Index 0 is the stop signal and 1 is received data; WaitTimeout falls through to
                ' Case Else.
                Index = WaitHandle.WaitAny(ObjsEvent, Timeout)
                Select Case Index
                    Case 0
                        Timeout = CInt(Sequence(Cause.Cancel))
                        If Timeout = 0 Then Exit Do
                    Case 1
                        ' The first ParseCommand call reads the port, and later calls continue
                        ' from TempIndex in the same block, so several frames read together are
                        ' each handled before the next wait. The loop ends when the block is used
                        ' up.
                        BeginLoop = True : Result = -1
                        Do While Not Result = 0
                            Result = ParseCommand(BeginLoop)
                            If Result < 0 Then
                                Exit Sub
                            ElseIf Result > 0 Then
                                Timeout = CInt(Sequence(Cause.Response))
                                If Timeout = 0 Then Exit Sub
                            End If
                            BeginLoop = False
                        Loop
                    Case Else
                        If FailedCount <= 0 Then
                            OnFailed(New FailedEventArgs(ErrorCodes.NonResponse))
                            Exit Do
                        Else
                            FailedCount -= 1
                            SystemFlag = False
                            Timeout = CInt(Sequence(Cause.Request))
                            If Timeout = 0 Then Exit Sub
                        End If
                End Select
            Loop
        Catch ex As Exception
            LogEntry(Level.ERR, ex.Message, "CollectControl.WatchCommand")
            OnFailed(New FailedEventArgs(ErrorCodes.Failure))
        Finally
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a SerialPort thread and only signals. An AutoResetEvent merges repeated signals,
    ''' which loses nothing, since the worker reads every waiting byte.
    ''' </summary>
    Private Sub DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
        RecvExec.Set()
    End Sub

    ''' <summary>
    ''' RecvBuff holds the frame being assembled and RecvLength its byte count. TempBuff holds the
    ''' block last read from the port, with TempLength as its size and TempIndex as the next byte to
    ''' examine.
    ''' </summary>
    Public RecvBuff(4096) As Byte
    Public RecvLength As Integer
    Private TempBuff(4096) As Byte
    Private TempLength As Integer
    Private TempIndex As Integer
    Public SystemCode As String

    ''' <summary>
    ''' Returns 1 when a whole frame is in RecvBuff, 0 when the block is used up without completing
    ''' one, and -1 after raising Failed. A partial frame stays in RecvBuff with StartFlag set and
    ''' is finished by a later read.
    ''' </summary>
    Public Function ParseCommand(FirstFlag As Boolean) As Integer
        Dim ch As Byte

        Try
            If FirstFlag Then
                ' Reads at most 4096 bytes; anything more is left in the port's buffer.
                TempLength = Math.Min(Comm.BytesToRead, 4096)
                If TempLength = 0 Then Return 0
                Comm.Read(TempBuff, 0, TempLength)
                TempIndex = 0
            End If

            For temp As Integer = TempIndex To TempLength - 1
                ch = TempBuff(temp)
                TempIndex = temp + 1
                ' Outside a frame, bytes without the high nibble F are skipped. A byte with it
                ' must be a known response code, or the run fails as Invalid.
                If Not StartFlag Then
                    If (ch And &HF0) = &HF0 Then
                        If ch >= RES_SYS And ch <= RES_INI Or ch = RES_CLR Or ch = RES_SER Or ch = RES_KEP Then
                            StartFlag = True
                            RecvBuff(CMND_OFFSET) = ch
                            RecvLength = 1
                        Else
                            OnFailed(New FailedEventArgs(ErrorCodes.Invalid))
                            Return -1
                        End If
                    End If
                    Continue For
                End If

                RecvBuff(RecvLength) = ch : RecvLength += 1
                Select Case RecvLength
                    ' RecvLength 2 means the low length byte was just stored, and 3 means the high
                    ' byte; length bytes 0x10 and 0x01 give 16 + 256 = 272.
                    Case DATA_OFFSET - 1
                        CommandLength = ch
                    Case DATA_OFFSET
                        CommandLength += CInt(ch) << BYTE_SHIFT
                    Case Else
                        ' The frame is complete once the command, length, data and checksum are
                        ' in, so with CommandLength 2 that happens at RecvLength 6. StartFlag is
                        ' cleared before returning, so the next byte is scanned for a new frame.
                        If RecvLength >= DATA_OFFSET + CommandLength + SUM_SIZE Then
                            ClearCommand()
                            Return 1
                        End If
                End Select
            Next
        Catch ex As Exception
            LogEntry(Level.ERR, ex.Message, "CollectControl.ParseCommand")
            OnFailed(New FailedEventArgs(ErrorCodes.Failure))
            ClearCommand()
            Return -1
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Returns the next wait in milliseconds, or 0 once the run has ended. On a response it checks
    ''' the command code against RequestCode and then the checksum. It then sends the next request,
    ''' keeps waiting, or raises Completed or Failed.
    ''' </summary>
    Private Function Sequence(Code As Cause) As Long
        Select Case Code
            Case Cause.Request
                ' Every fresh request starts record counting over; with SystemFlag false this
                ' sends the system request.
                SeqNo = 0 : SeqTotal = 0

                Return SendCommand()
            Case Cause.Response
                LogEntry(Level.DBG, String.Format("{0:X2}:{1:X2}", RecvBuff(CMND_OFFSET), RecvBuff(DATA_OFFSET)), "CollectControl.Sequence")

                Select Case RequestCode
                    Case REQ_SYS
                        If Not RecvBuff(CMND_OFFSET) = RES_SYS Then
                            OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                            Return 0
                        Else
                            Dim sum As Integer
                            Dim tmp As Integer

                            sum = 0
                            ' Sums the two length bytes and the data bytes. The low byte of that
                            ' sum, taken as the first byte BitConverter gives on a little-endian
                            ' machine, must equal the byte after the data.
                            For cnt As Integer = LEN_OFFSET To LEN_OFFSET + LEN_SIZE + CommandLength - 1
                                sum += RecvBuff(cnt)
                            Next
                            tmp = BitConverter.GetBytes(sum).ElementAt(0)
                            If Not tmp = RecvBuff(DATA_OFFSET + CommandLength) Then
                                OnFailed(New FailedEventArgs(ErrorCodes.Checksum))
                                Return 0
                            End If

                            ' The first data byte is the unit's system code and must be a known
                            ' system. A new record takes the code on; an existing record must carry
                            ' the same code, or the reply counts as Differ.
                            If AppInfo.Systems.ContainsKey(RecvBuff(DATA_OFFSET)) Then
                                If Not Records.IsNew Then
                                    If Not Records.SystemCode = RecvBuff(DATA_OFFSET) Then
                                        OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                                        Return 0
                                    End If
                                Else
                                    Records.SystemCode = RecvBuff(DATA_OFFSET)
                                    ModuleCommon.SysCode = RecvBuff(DATA_OFFSET)
                                End If

                                ' With the system checked, SystemFlag is already set, so this
                                ' sends the request for ExecProcess.
                                Return SendCommand()
                            Else
                                OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                                Return 0
                            End If
                        End If
                    Case REQ_LOG, REQ_RET
                        ' A reply to a log or return request carries the request code with the
                        ' high nibble set, such as 0xF1 for 0x31, and a keep-alive may arrive in
                        ' its place.
                        If Not RecvBuff(CMND_OFFSET) = (RequestCode Or &HF0) Then
                            If RecvBuff(CMND_OFFSET) = RES_KEP Then
                                ' A keep-alive with step 0 sets the scale, splitting this node's
                                ' share of 100 into data(1) steps. With 2 nodes and 10 steps, each
                                ' step is worth 5. Returned has no node list and counts as one node.
                                If RecvBuff(DATA_OFFSET) = 0 Then SeqRate = ProgressTotal / Math.Max(NodeCount, 1) / RecvBuff(DATA_OFFSET + 1)

                                OnProgress(New ProgressEventArgs(ProgressNo + RecvBuff(DATA_OFFSET) * SeqRate, ProgressTotal))
                                ' Restarts the reply timeout, so a unit still preparing data does
                                ' not trip the retries.
                                Return 3000
                            Else
                                OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                                Return 0
                            End If
                        Else
                            Dim sum As Integer
                            Dim tmp As Integer

                            sum = 0
                            For cnt As Integer = LEN_OFFSET To LEN_OFFSET + LEN_SIZE + CommandLength - 1
                                sum += RecvBuff(cnt)
                            Next
                            tmp = BitConverter.GetBytes(sum).ElementAt(0)
                            If Not tmp = RecvBuff(DATA_OFFSET + CommandLength) Then
                                OnFailed(New FailedEventArgs(ErrorCodes.Checksum))
                                Return 0
                            End If

                            ' The first data byte is a sequence number: 0 for the header, 0xFF for
                            ' the end frame, and 1 upward for records.
                            Select Case RecvBuff(DATA_OFFSET) 'SeqNo
                                Case COL_GET
                                    If Not SeqNo = 0 Then
                                        OnFailed(New FailedEventArgs(ErrorCodes.Sequence))
                                        Return 0
                                    End If
                                    ' The record count comes from data bytes 4 and 5, high byte
                                    ' first, unlike the length field; 0x01 and 0x02 give 258.
                                    SeqTotal = (CInt(RecvBuff(7)) << BYTE_SHIFT) + RecvBuff(8)
                                    If Me.RequestCode = REQ_LOG Then OnProgress(New ProgressEventArgs(ProgressNo, ProgressTotal))

                                    SeqNo += 1
                                Case &HFF
                                    ' Records run from 1 to SeqTotal and SeqNo ends one past the
                                    ' last, so with SeqTotal 3 a full transfer leaves SeqNo at 4.
                                    ' A lower SeqNo means the unit ended early, which counts as a
                                    ' cancel if a stop was sent and as a sequence error if not.
                                    If SeqNo <= SeqTotal Then
                                        If CancelMode > 0 Then
                                            OnCompleted(New CompletedEventArgs(Process.Cancel))
                                            Return 0
                                        Else
                                            OnFailed(New FailedEventArgs(ErrorCodes.Sequence))
                                            Return 0
                                        End If
                                    Else
                                        ' A negative ExecCH walks the node lists: ACT nodes first,
                                        ' then RC nodes, with each node restarting the system
                                        ' handshake.
                                        If ExecCH < 0 Then
                                            ' The node just finished is counted, so the sum of the
                                            ' index counters is the number of finished nodes.
                                            If _ExecNodesCU.Count > _ExecIndexCU Then _ExecIndexCU += 1 Else _ExecIndex += 1
                                            If _ExecNodesCU.Count > _ExecIndexCU Then
                                                ' With 4 nodes and 1 done this gives 25.
                                                ProgressNo = CInt(ProgressTotal / NodeCount * (_ExecIndex + _ExecIndexCU))
                                                OnProgress(New ProgressEventArgs(ProgressNo, ProgressTotal))
                                                SystemFlag = False : SeqNo = 0 : SeqTotal = 0
                                                Return SendCommand()
                                            ElseIf _ExecNodesCH.Count > _ExecIndex Then
                                                ProgressNo = CInt(ProgressTotal / NodeCount * (_ExecIndex + _ExecIndexCU))
                                                OnProgress(New ProgressEventArgs(ProgressNo, ProgressTotal))
                                                SystemFlag = False : SeqNo = 0 : SeqTotal = 0
                                                Return SendCommand()
                                            End If
                                        End If
                                        ' Reached after the last node, or at once for a single Log
                                        ' or Returned.
                                        OnCompleted(New CompletedEventArgs(ExecProcess, Records))
                                        Return 0
                                    End If
                                Case Else
                                    ' Records must arrive in order, and the first must carry 1,
                                    ' since the header raised SeqNo to 1.
                                    If Not RecvBuff(DATA_OFFSET) = SeqNo Then
                                        OnFailed(New FailedEventArgs(ErrorCodes.Sequence))
                                        Return 0
                                    End If
                                    ' The whole frame, command through checksum, is passed along
                                    ' with its length.
                                    Records.Add(RecvBuff, DATA_OFFSET + CommandLength + SUM_SIZE)
                                    If ExecProcess = Process.Log And RequestCode = REQ_LOG Then OnProgress(New ProgressEventArgs(ProgressNo + SeqNo, ProgressTotal))

                                    SeqNo += 1
                            End Select
                        End If
                    ' Initialize, Setting, Information and Serial each finish on one checked reply
                    ' that is stored in Records, while Clear finishes without storing anything.
                    Case REQ_INI
                        If Not RecvBuff(CMND_OFFSET) = RES_INI Then
                            OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                            Return 0
                        Else
                            Dim sum As Integer
                            Dim tmp As Integer

                            sum = 0
                            For cnt As Integer = LEN_OFFSET To LEN_OFFSET + LEN_SIZE + CommandLength - 1
                                sum += RecvBuff(cnt)
                            Next
                            tmp = BitConverter.GetBytes(sum).ElementAt(0)
                            If Not tmp = RecvBuff(DATA_OFFSET + CommandLength) Then
                                OnFailed(New FailedEventArgs(ErrorCodes.Checksum))
                                Return 0
                            End If

                            Records.Add(RecvBuff, DATA_OFFSET + CommandLength + SUM_SIZE)
                            OnCompleted(New CompletedEventArgs(ExecProcess, Records))
                            Return 0
                        End If
                    Case REQ_CLR
                        If Not RecvBuff(CMND_OFFSET) = RES_CLR Then
                            OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                            Return 0
                        Else
                            Dim sum As Integer
                            Dim tmp As Integer

                            sum = 0
                            For cnt As Integer = LEN_OFFSET To LEN_OFFSET + LEN_SIZE + CommandLength - 1
                                sum += RecvBuff(cnt)
                            Next
                            tmp = BitConverter.GetBytes(sum).ElementAt(0)
                            If Not tmp = RecvBuff(DATA_OFFSET + CommandLength) Then
                                OnFailed(New FailedEventArgs(ErrorCodes.Checksum))
                                Return 0
                            End If

                            OnCompleted(New CompletedEventArgs(ExecProcess))
                            Return 0
                        End If
                    Case REQ_SET
                        If Not RecvBuff(CMND_OFFSET) = RES_SET Then
                            OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                            Return 0
                        Else
                            Dim sum As Integer
                            Dim tmp As Integer

                            sum = 0
                            For cnt As Integer = LEN_OFFSET To LEN_OFFSET + LEN_SIZE + CommandLength - 1
                                sum += RecvBuff(cnt)
                            Next
                            tmp = BitConverter.GetBytes(sum).ElementAt(0)
                            If Not tmp = RecvBuff(DATA_OFFSET + CommandLength) Then
                                OnFailed(New FailedEventArgs(ErrorCodes.Checksum))
                                Return 0
                            End If

                            Records.Add(RecvBuff, DATA_OFFSET + CommandLength + SUM_SIZE)
                            OnCompleted(New CompletedEventArgs(ExecProcess, Records))
                            Return 0
                        End If
                    Case REQ_INF
                        If Not RecvBuff(CMND_OFFSET) = RES_INF Then
                            OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                            Return 0
                        Else
                            Dim sum As Integer
                            Dim tmp As Integer

                            sum = 0
                            For cnt As Integer = LEN_OFFSET To LEN_OFFSET + LEN_SIZE + CommandLength - 1
                                sum += RecvBuff(cnt)
                            Next
                            tmp = BitConverter.GetBytes(sum).ElementAt(0)
                            If Not tmp = RecvBuff(DATA_OFFSET + CommandLength) Then
                                OnFailed(New FailedEventArgs(ErrorCodes.Checksum))
                                Return 0
                            End If

                            Records.Add(RecvBuff, DATA_OFFSET + CommandLength + SUM_SIZE)
                            OnCompleted(New CompletedEventArgs(ExecProcess, Records))
                            Return 0
                        End If
                    Case REQ_SER
                        If Not RecvBuff(CMND_OFFSET) = RES_SER Then
                            OnFailed(New FailedEventArgs(ErrorCodes.Differ))
                            Return 0
                        Else
                            Dim sum As Integer
                            Dim tmp As Integer

                            sum = 0
                            For cnt As Integer = LEN_OFFSET To LEN_OFFSET + LEN_SIZE + CommandLength - 1
                                sum += RecvBuff(cnt)
                            Next
                            tmp = BitConverter.GetBytes(sum).ElementAt(0)
                            If Not tmp = RecvBuff(DATA_OFFSET + CommandLength) Then
                                OnFailed(New FailedEventArgs(ErrorCodes.Checksum))
                                Return 0
                            End If

                            Records.Add(RecvBuff, DATA_OFFSET + CommandLength + SUM_SIZE)
                            OnCompleted(New CompletedEventArgs(ExecProcess, Records))
                            Return 0
                        End If
                End Select
            Case Cause.Cancel
                ' A stop during Clear is ignored: the code falls through to 3000 and the worker
                ' keeps waiting for the reply.
                If ExecProcess = Process.Clear Then Exit Select    'Do not cancel
                CancelMode = 1

                Return SendCommand(Cause.Cancel)
        End Select
        ' Reached after a header or record frame and for an ignored stop, to wait for the next
        ' frame.
        Return 3000
    End Function

    ''' <summary>
    ''' Builds one request frame in dt_buff and writes it. Before a node's system handshake it sends
    ''' the system request whatever Code is; after that, the request follows ExecProcess. index ends
    ''' as the position of the last data byte, or of the high length byte when there is no data, and
    ''' the checksum goes one place past it.
    ''' </summary>
    Private Function SendCommand(Optional Code As Cause = Cause.None) As Long
        Dim dt_buff(255) As Byte
        Dim len As Integer
        Dim index As Integer
        Dim sum As Integer
        Dim result As Long

        If Not SystemFlag Then
            SystemFlag = True
            RequestCode = REQ_SYS : dt_buff(LEN_OFFSET) = REQ_SYS_LEN : dt_buff(LEN_OFFSET + 1) = 0 : index = LEN_OFFSET + LEN_SIZE - 1
        Else
            Select Case ExecProcess
                Case Process.LogAll         'REQ_LOG / REQ_RET
                    ' ACT nodes are read with the log request and their node id; once they are
                    ' used up, RC nodes follow with the return request.
                    If _ExecNodesCU.Count > _ExecIndexCU Then
                        RequestCode = REQ_LOG : dt_buff(LEN_OFFSET) = REQ_LOG_LEN : dt_buff(LEN_OFFSET + 1) = 0
                        dt_buff(DATA_OFFSET) = If(Code = Cause.Cancel, CollectControl.COL_STP, CollectControl.COL_GET)
                        ' The index advances in Sequence when the node's end frame arrives, so a
                        ' resend or a stop addresses the node in progress.
                        dt_buff(DATA_OFFSET + 1) = _ExecNodesCU.Item(_ExecIndexCU)
                        index = DATA_OFFSET + 1
                    Else
                        RequestCode = REQ_RET : dt_buff(LEN_OFFSET) = REQ_RET_LEN : dt_buff(LEN_OFFSET + 1) = 0
                        dt_buff(DATA_OFFSET) = If(Code = Cause.Cancel, CollectControl.COL_STP, CollectControl.COL_GET)
                        dt_buff(DATA_OFFSET + 1) = _ExecNodesCH.Item(_ExecIndex)
                        dt_buff(DATA_OFFSET + 2) = &H0
                        index = DATA_OFFSET + 2
                    End If

                Case Process.Log            'REQ_LOG / REQ_RET
                    ' Same split as in ExecStart for a single Log: channels 0, 5, 6 and 7 use the
                    ' log request, and the others use the return request.
                    If {0, 5, 6, 7}.Contains(ExecCH) Then
                        RequestCode = REQ_LOG : dt_buff(LEN_OFFSET) = REQ_LOG_LEN : dt_buff(LEN_OFFSET + 1) = 0
                        dt_buff(DATA_OFFSET) = If(Code = Cause.Cancel, CollectControl.COL_STP, CollectControl.COL_GET)
                        dt_buff(DATA_OFFSET + 1) = _ExecNodesCU.Item(_ExecIndexCU)
                        index = DATA_OFFSET + 1
                    Else
                        RequestCode = REQ_RET : dt_buff(LEN_OFFSET) = REQ_RET_LEN : dt_buff(LEN_OFFSET + 1) = 0
                        dt_buff(DATA_OFFSET) = If(Code = Cause.Cancel, CollectControl.COL_STP, CollectControl.COL_GET)
                        dt_buff(DATA_OFFSET + 1) = _ExecNodesCH.Item(_ExecIndex)
                        dt_buff(DATA_OFFSET + 2) = &H0
                        index = DATA_OFFSET + 2
                    End If

                Case Process.Returned       'REQ_RET
                    RequestCode = REQ_RET : dt_buff(LEN_OFFSET) = REQ_RET_LEN : dt_buff(LEN_OFFSET + 1) = 0
                    dt_buff(DATA_OFFSET) = If(Code = Cause.Cancel, CollectControl.COL_STP, CollectControl.COL_GET)
                    dt_buff(DATA_OFFSET + 1) = ExecCH
                    ' The third data byte is 1 here and 0 in the return requests sent for a log.
                    dt_buff(DATA_OFFSET + 2) = &H1
                    index = DATA_OFFSET + 2

                Case Process.Initialize     'REQ_INI
                    RequestCode = REQ_INI : dt_buff(LEN_OFFSET) = REQ_INI_LEN : dt_buff(LEN_OFFSET + 1) = 0 : index = LEN_OFFSET + LEN_SIZE - 1

                Case Process.Clear          'REQ_CLR
                    RequestCode = REQ_CLR : dt_buff(LEN_OFFSET) = REQ_CLR_LEN : dt_buff(LEN_OFFSET + 1) = 0 : index = LEN_OFFSET + LEN_SIZE - 1

                Case Process.Setting        'REQ_SET
                    RequestCode = REQ_SET : dt_buff(LEN_OFFSET) = REQ_SET_LEN : dt_buff(LEN_OFFSET + 1) = 0
                    ' Records writes its data from DATA_OFFSET. Its return value plus LEN_SIZE
                    ' must be the position of the last data byte for the frame length and checksum
                    ' to land right.
                    index = Records.CommandData(dt_buff, DATA_OFFSET) + LEN_SIZE

                Case Process.Information    'REQ_INF
                    RequestCode = REQ_INF : dt_buff(LEN_OFFSET) = REQ_INF_LEN : dt_buff(LEN_OFFSET + 1) = 0
                    dt_buff(DATA_OFFSET) = ExecInformation
                    ' Gives a 5-byte frame: command, length 1 and 0, the information byte, and the
                    ' checksum.
                    index = DATA_OFFSET

                Case Process.Serial         'REQ_SER
                    RequestCode = REQ_SER : dt_buff(LEN_OFFSET) = REQ_SER_LEN : dt_buff(LEN_OFFSET + 1) = 0
                    index = Records.CommandData(dt_buff, DATA_OFFSET) + LEN_SIZE

                Case Else
            End Select
        End If

        dt_buff(CMND_OFFSET) = RequestCode
        ' With index 4 for a log request this is 6 bytes.
        len = CMND_SIZE + index + SUM_SIZE
        sum = 0
        For temp As Integer = LEN_OFFSET To index
            sum += dt_buff(temp)
        Next
        dt_buff(CMND_SIZE + index) = sum And &HFF
        LogEntry(Level.DBG, RequestCode.ToString("X2"), "CollectControl.SendCommand")
        Try
            Comm.Write(dt_buff, 0, len)
            ' 3000 is the reply timeout in milliseconds. A failed write raises Failed and leaves 0,
            ' which ends the run.
            result = 3000
        Catch ex As Exception
            LogEntry(Level.ERR, ex.Message, "CollectControl.SendCommand")
            OnFailed(New FailedEventArgs(ErrorCodes.Failure))
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Only drops the in-frame flag; the next frame overwrites RecvBuff from position 0.
    ''' </summary>
    Private Sub ClearCommand()
        StartFlag = False
    End Sub
End Class
End Namespace
