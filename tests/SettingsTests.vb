''' <summary>
''' The settings file through the KERNEL32 stand-in, the log start-up and the menu.
''' </summary>
Public Class SettingsTests
    Private ReadOnly Ini As String = Path.Combine(Folder, "DrabeBex.ini")

    <Fact>
    Sub LoadSettingsReadsEverySection()
        ' Each section is filled so that every AppInfo reader can be checked against one file.
        File.WriteAllLines(Ini, {"[Application Settings]", "Output=D:\out", "Return=1", "Debug=2", "Language=en-US", "Processing=12",
                                 "[System Settings]", "5=KE4,KE4 unit", "6=5XG,5XG unit",
                                 "[Node Settings]", "0=ACT,PORT,0", "1=RC,CH1,1",
                                 "[SA Settings]", "1A=3,SA3", "10=1,SA1",
                                 "[Communication Settings]", "BPS=9600", "Port=COM7",
                                 "[Log Settings]", "Level=2", "Count=4"})
        Assert.True(AppInfo.LoadSettings())
        Assert.Equal("D:\out", AppInfo.OutputFolder)
        Assert.True(AppInfo.ReturnFlag)
        ' Debug=2 leaves DebugFlag False, while other tests enable it with Debug=1.
        Assert.False(AppInfo.DebugFlag)
        Assert.Equal("en-US", AppInfo.Language)
        Assert.Equal(12, AppInfo.ProcessingFlag)
        ' The default indexer returns a system's key; code 9 is not listed and gives an empty
        ' string.
        Assert.Equal("KE4", AppInfo(5))
        Assert.Equal("5XG unit", AppInfo.SystemName(6))
        Assert.Equal("", AppInfo(9))
        Assert.Equal("RC", AppInfo.NodeKey(1))
        Assert.Equal("PORT", AppInfo.NodeName(0))
        ' SA keys are read as hex: "1A=3,SA3" gives number 3 for code 1A, and SA(3) looks the code
        ' up again from its number.
        Assert.Equal(3, AppInfo.SANo(&H1A))
        Assert.Equal("SA3", AppInfo.SAName(&H1A))
        Assert.Equal(&H1A, AppInfo.SA(3))
        Assert.Equal(9600, AppInfo.Bps)
        Assert.Equal("COM7", AppInfo.PortNumber)
        ' Level=2 is read as ERR.
        Assert.Equal(ModuleCommon.Level.ERR, AppInfo.LogLevel)
        Assert.Equal(4, AppInfo.LogCount)

        ' A node entry without its number stops the load.
        File.WriteAllText(Ini, File.ReadAllText(Ini).Replace("1=RC,CH1,1", "1=RC,CH1"))
        Assert.False(AppInfo.LoadSettings())
    End Sub

    <Fact>
    Sub PortNumberWritesPortIntoTheFile()
        Setup("COM1")
        ' Setting PortNumber writes the file at once, and a fresh load reads the new value back.
        AppInfo.PortNumber = "COM9"
        Assert.Contains("Port=COM9", File.ReadAllLines(Ini))
        Assert.True(AppInfo.LoadSettings())
        Assert.Equal("COM9", AppInfo.PortNumber)
    End Sub

    <Fact>
    Sub LogInitializeShiftsAndDeletesOldLogs()
        Dim logs As String = Path.Combine(Folder, "log")
        Directory.CreateDirectory(logs)
        For Each name As String In Directory.GetFiles(logs) : File.Delete(name) : Next
        File.WriteAllText(Path.Combine(logs, "operation.log"), "newest")
        File.WriteAllText(Path.Combine(logs, "operation.log.1"), "older")
        File.WriteAllText(Path.Combine(logs, "operation.log.2"), "oldest")

        ' Setup runs with Count=2, so operation.log becomes .1, .1 becomes .2, and the old .2 is
        ' no longer there.
        Setup("COM1")
        Assert.False(File.Exists(Path.Combine(logs, "operation.log")))
        Assert.Equal("newest", File.ReadAllText(Path.Combine(logs, "operation.log.1")))
        Assert.Equal("older", File.ReadAllText(Path.Combine(logs, "operation.log.2")))

        ' Ten or more: operation.log.10 is moved before operation.log.9 takes its name.
        For i As Integer = 1 To 10 : File.WriteAllText(Path.Combine(logs, "operation.log." & i), i.ToString()) : Next
        AppInfo.LogCount = 11
        ModuleCommon.LogInitialize()
        ' With LogCount 11, file 10 moves to .11 and file 9 to .10.
        Assert.Equal({"10", "9"}, {File.ReadAllText(Path.Combine(logs, "operation.log.11")), File.ReadAllText(Path.Combine(logs, "operation.log.10"))})

        ' A count of 0 removes every log file.
        AppInfo.LogCount = 0
        ModuleCommon.LogInitialize()
        Assert.Empty(Directory.GetFiles(logs))
    End Sub

    <Fact>
    Sub LogEntryWritesLinesFromItsLevelUp()
        Setup("COM1")
        ' At level INF a DBG entry is dropped and an ERR entry is written.
        AppInfo.LogLevel = ModuleCommon.Level.INF
        ModuleCommon.LogEntry(ModuleCommon.Level.DBG, "hidden", "Test")
        ModuleCommon.LogEntry(ModuleCommon.Level.ERR, "shown", "Test")
        Dim lines As String() = File.ReadAllLines(Path.Combine(Folder, "log", "operation.log"))
        Assert.DoesNotContain(lines, Function(l) l.Contains("hidden"))
        ' Each line holds the date, the time with milliseconds, the level, the source and the
        ' message, separated by commas.
        Assert.Matches("^\d{4}/\d\d/\d\d,\d\d:\d\d:\d\d\.\d{3},ERR,Test,shown$", lines.Last())
    End Sub

    <Fact>
    Sub MenuShowsItsCaptionAndTheButtonsProcessingAllows()
        ' Processing=7 hides the log and switch-settings buttons and shows the serial button;
        ' Processing=0 does the opposite.
        Setup("COM1", "Processing=7")
        Using menu As New FormMenu
            menu.Show()
            Assert.Equal("DrabeBex Ver.1.0.0.0", menu.Text)
            Assert.Equal("Copyright © 2026", menu.LabelCopy.Text)
            Assert.NotNull(menu.PictureBox2.Image)
            Assert.False(menu.ButtonLog.Visible)
            Assert.False(menu.ButtonDIP.Visible)
            Assert.True(menu.ButtonSerial.Visible)
        End Using
        Setup("COM1", "Processing=0")
        Using menu As New FormMenu
            menu.Show()
            Assert.True(menu.ButtonLog.Visible)
            Assert.True(menu.ButtonDIP.Visible)
            Assert.False(menu.ButtonSerial.Visible)
        End Using
    End Sub
End Class
