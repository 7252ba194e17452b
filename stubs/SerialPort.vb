' Stand-in for the serial port and the control unit behind it, compiled into App.exe off Windows
' only (Mono's SerialPort raises no DataReceived on Linux, and this machine has no unit). It acts
' as the cable and the unit together, with only the members the program calls.
'
' The unit behind port NAME keeps its state in NAME.unit beside App.exe, a text file of
' "Key=Value" lines in hexadecimal bytes:
'   System=05                      the unit's system code
'   Running=00 00 00 00            the four setting bytes it runs with
'   Stored=00 00 00 00             the four stored setting bytes
'   Serial=41 42 43 ...            the serial code's sixteen bytes
'   Log=00 10 27 00 00 ...         one log record: its node number, then the record's bytes
' Whatever the unit changes it writes back to the file at once.
Namespace Global.System.IO.Ports
Public Class SerialPort
    Public Event DataReceived As SerialDataReceivedEventHandler

    Public Property PortName As String
    Public Property BaudRate As Integer
    Public Property DataBits As Integer
    Public Property Parity As Parity
    Public Property StopBits As StopBits
    Public Property Handshake As Handshake
    Public Property RtsEnable As Boolean
    Public ReadOnly Property IsOpen As Boolean
        Get
            Return _IsOpen
        End Get
    End Property

    Private _IsOpen As Boolean
    Private ReadOnly Received As New List(Of Byte)
    Private ReadOnly Replies As New List(Of Byte)

    Private SystemCode As Byte
    Private Running As Byte() = New Byte(3) {}
    Private Stored As Byte() = New Byte(3) {}
    Private Serial As Byte() = New Byte(15) {}
    Private Logs As New List(Of Byte())

    Private Shared ReadOnly Property Folder As String
        Get
            Return My.Application.Info.DirectoryPath
        End Get
    End Property

    Private ReadOnly Property UnitFile As String
        Get
            Return Path.Combine(Folder, PortName & ".unit")
        End Get
    End Property

    ''' <summary>
    ''' The names of the .unit files beside App.exe.
    ''' </summary>
    Public Shared Function GetPortNames() As String()
        Return Directory.GetFiles(Folder, "*.unit").Select(Function(f) Path.GetFileNameWithoutExtension(f)).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>
    ''' Connects to the unit of PortName; without its file the port is missing.
    ''' </summary>
    Public Sub Open()
        If Not File.Exists(UnitFile) Then Throw New IOException(String.Format("The port '{0}' does not exist.", PortName))
        Logs.Clear()
        For Each line As String In File.ReadAllLines(UnitFile)
            Dim parts As String() = line.Split("="c)
            If parts.Length <> 2 Then Continue For
            Dim bytes As Byte() = parts(1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(h) Convert.ToByte(h, 16)).ToArray()
            Select Case parts(0).Trim()
                Case "System" : SystemCode = bytes(0)
                Case "Running" : Running = bytes
                Case "Stored" : Stored = bytes
                Case "Serial" : Serial = bytes
                Case "Log" : Logs.Add(bytes)
            End Select
        Next
        Received.Clear()
        Replies.Clear()
        _IsOpen = True
    End Sub

    Public Sub Close()
        _IsOpen = False
    End Sub

    Public Sub Dispose()
        Close()
    End Sub

    Private Sub Save()
        Dim hex As Func(Of IEnumerable(Of Byte), String) = Function(b) String.Join(" ", b.Select(Function(x) x.ToString("X2")))
        Dim lines As New List(Of String) From {"System=" & hex({SystemCode}), "Running=" & hex(Running), "Stored=" & hex(Stored), "Serial=" & hex(Serial)}
        lines.AddRange(Logs.Select(Function(l) "Log=" & hex(l)))
        File.WriteAllLines(UnitFile, lines)
    End Sub

    Public ReadOnly Property BytesToRead As Integer
        Get
            SyncLock Replies
                Return Replies.Count
            End SyncLock
        End Get
    End Property

    Public Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
        SyncLock Replies
            Dim n As Integer = Math.Min(count, Replies.Count)
            Replies.CopyTo(0, buffer, offset, n)
            Replies.RemoveRange(0, n)
            Return n
        End SyncLock
    End Function

    ''' <summary>
    ''' Takes request frames: command, length low, length high, data, and the low byte of the sum of
    ''' the length and data bytes. A byte that starts no request is skipped, and a frame whose sum
    ''' is wrong is dropped. Each request queues its replies and raises DataReceived.
    ''' </summary>
    Public Sub Write(buffer As Byte(), offset As Integer, count As Integer)
        If Not _IsOpen Then Throw New InvalidOperationException("The port is closed.")
        Received.AddRange(buffer.Skip(offset).Take(count))
        Do While Received.Count > 0
            If Not {&H30, &H31, &H32, &H33, &H34, &H35, &H39, &H3A}.Contains(Received(0)) Then
                Received.RemoveAt(0)
                Continue Do
            End If
            If Received.Count < 3 Then Exit Do
            Dim length As Integer = Received(1) + (CInt(Received(2)) << 8)
            If Received.Count < length + 4 Then Exit Do
            Dim frame As Byte() = Received.Take(length + 4).ToArray()
            Received.RemoveRange(0, length + 4)
            If (frame.Skip(1).Take(length + 2).Sum(Function(b) CInt(b)) And &HFF) = frame(length + 3) Then
                Answer(frame(0), frame.Skip(3).Take(length).ToArray())
                RaiseEvent DataReceived(Me, Nothing)
            End If
        Loop
    End Sub

    ''' <summary>
    ''' The unit's answer to one request; each reply code is the request code Or &amp;HF0.
    ''' </summary>
    Private Sub Answer(Command As Byte, Data As Byte())
        Dim code As Byte = Command Or CByte(&HF0)
        Select Case Command
            Case &H30
                Reply(code, SystemCode)
            Case &H34
                If Data(0) = 2 Then
                    Reply(code, {Data(0)}.Concat(Running).Concat(Stored).ToArray())
                Else
                    Reply(code, Data(0))
                End If
            Case &H33
                Stored = Data.Take(4).ToArray()
                Save()
                Reply(code, 0)
            Case &H35
                Stored = New Byte(3) {}
                Save()
                Reply(code, 0)
            Case &H3A
                Serial = Data.Take(16).ToArray()
                Save()
                Reply(code, 0)
            Case &H39
                Logs.Clear()
                Save()
                Reply(code)
            Case &H31, &H32
                ' Data: 0 to fetch or 1 to stop, then the node. A fetch sends the count frame
                ' (sequence 0, the count high byte first in data bytes 4 and 5), one frame per record
                ' (sequence, record number, node, record bytes), then the end frame (sequence &HFF).
                If Data(0) = 0 Then
                    Dim records As List(Of Byte()) = Logs.Where(Function(l) l(0) = Data(1)).ToList()
                    Reply(code, 0, 0, 0, Data(1), CByte(records.Count >> 8), CByte(records.Count And &HFF))
                    For i As Integer = 1 To records.Count
                        Reply(code, New Byte() {CByte(i And &HFF), CByte(i >> 8), CByte(i And &HFF)}.Concat(records(i - 1)).ToArray())
                    Next
                End If
                Reply(code, &HFF)
        End Select
    End Sub

    Private Sub Reply(Code As Byte, ParamArray Data As Byte())
        Dim frame As New List(Of Byte) From {Code, CByte(Data.Length And &HFF), CByte(Data.Length >> 8)}
        frame.AddRange(Data)
        frame.Add(CByte(frame.Skip(1).Sum(Function(b) CInt(b)) And &HFF))
        SyncLock Replies
            Replies.AddRange(frame)
        End SyncLock
    End Sub
End Class
End Namespace
