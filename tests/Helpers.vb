Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the folder of App.exe, a DrabeBex.ini and unit files written there, and
''' ways to let a form run and to answer the modal dialogs it opens.
''' </summary>
Module Helpers
    Public ReadOnly Folder As String = Path.GetDirectoryName(GetType(Config).Assembly.Location)

    ''' <summary>
    ''' Writes DrabeBex.ini with two systems, all eight nodes, and Port naming the given unit, then
    ''' loads it. Extra lines go into [Application Settings].
    ''' </summary>
    Public Sub Setup(Port As String, ParamArray Extra As String())
        File.WriteAllLines(Path.Combine(Folder, "DrabeBex.ini"), {
            "[Application Settings]", "Output=./Output", "Password=secret"}.Concat(Extra).Concat({
            "[System Settings]", "5=KE4,KE4 unit", "6=5XG,5XG unit",
            "[Node Settings]", "0=ACT,PORT,0", "1=RC,CH1,1", "2=RC,CH2,2", "3=RC,CH3,3", "4=RC,CH4,4", "5=ACT,STBD,5", "6=ACT,CP,6", "7=ACT,CS,7",
            "[Communication Settings]", "Port=" & Port,
            "[Log Settings]", "Level=0", "Count=2"}))
        Assert.True(AppInfo.LoadSettings())
    End Sub

    ''' <summary>
    ''' An ACT record's bytes (227) or an RC record's (128): usage and operation minutes, then three
    ''' snapshots whose first bytes are the given error numbers.
    ''' </summary>
    Public Function Record(Act As Boolean, Usage As Integer, Operation As Integer, Current As Byte(), Harf As Byte(), One As Byte()) As Byte()
        Dim header As Integer = If(Act, &H26, &H20)
        Dim size As Integer = If(Act, &H3F, &H20)
        Dim data(header + size * 3 - 1) As Byte
        BitConverter.GetBytes(Usage).CopyTo(data, 0)
        BitConverter.GetBytes(Operation).CopyTo(data, 4)
        Current.CopyTo(data, header)
        Harf.CopyTo(data, header + size)
        One.CopyTo(data, header + size * 2)
        Return data
    End Function

    ''' <summary>
    ''' Writes NAME.unit with the system code, running and stored setting bytes, and log records
    ''' (node, record bytes).
    ''' </summary>
    Public Sub WriteUnit(Name As String, System As Byte, Running As String, Stored As String, ParamArray Logs As Tuple(Of Integer, Byte())())
        Dim lines As New List(Of String) From {"System=" & System.ToString("X2"), "Running=" & Running, "Stored=" & Stored}
        lines.AddRange(Logs.Select(Function(l) "Log=" & String.Join(" ", {CByte(l.Item1)}.Concat(l.Item2).Select(Function(b) b.ToString("X2")))))
        File.WriteAllLines(Path.Combine(Folder, Name & ".unit"), lines)
    End Sub

    Public Function UnitLine(Name As String, Key As String) As String
        Return File.ReadAllLines(Path.Combine(Folder, Name & ".unit")).First(Function(l) l.StartsWith(Key & "=")).Substring(Key.Length + 1)
    End Function

    ''' <summary>
    ''' Lets the forms run until the condition holds; fails after ten seconds.
    ''' </summary>
    Public Sub Pump(Condition As Func(Of Boolean))
        Dim limit As DateTime = Now.AddSeconds(10)
        Do Until Condition()
            Assert.True(Now < limit, "timed out")
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Answers the next modal form of type T that opens in the next ten seconds, from inside the
    ''' modal loop that shows it.
    ''' </summary>
    Public Sub Answer(Of T As Form)(Action As Action(Of T))
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        Dim limit As DateTime = Now.AddSeconds(10)
        AddHandler timer.Tick, Sub()
                                   Dim open As T = Application.OpenForms.OfType(Of T)().LastOrDefault(Function(f) f.Visible AndAlso f.Modal)
                                   If Now > limit Then timer.Stop()
                                   If open Is Nothing Then Exit Sub
                                   timer.Stop()
                                   Action(open)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Answers the next file dialog with the given file.
    ''' </summary>
    Public Sub AnswerFile(FileName As String)
        Answer(Of Form)(Sub(dialog)
                            Dim controls As IEnumerable(Of Control) = dialog.Controls.Cast(Of Control)()
                            controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                            controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
                        End Sub)
    End Sub

    ''' <summary>
    ''' Calls a form's private event handler.
    ''' </summary>
    Public Sub Handler(Target As Object, Name As String, Optional e As EventArgs = Nothing)
        Target.GetType().GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {Target, If(e, EventArgs.Empty)})
    End Sub
End Module
