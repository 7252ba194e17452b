''' <summary>
''' The switch-settings screen's jobs through the unit stand-in, the rules of the two setting
''' layouts, and CollectControl's error paths.
''' </summary>
Public Class SettingScreenTests
    ''' <summary>
    ''' Opening starts a settings read; ButtonInit being enabled again marks its end.
    ''' </summary>
    Private Function Open() As FormSetting
        Dim form As New FormSetting
        form.Show()
        Pump(Function() form.ButtonInit.Enabled)
        Return form
    End Function

    ''' <summary>
    ''' Waits for the progress dialog's result, closes it, and waits for the settings read again.
    ''' </summary>
    Private Sub Finish(form As FormSetting)
        ' The progress dialog enables ButtonClose once its job has ended; after it closes, the
        ' screen reads the settings again, so the test waits for ButtonInit once more.
        Dim exec As DialogExec = Nothing
        Pump(Function()
                 exec = Application.OpenForms.OfType(Of DialogExec)().FirstOrDefault()
                 Return exec IsNot Nothing AndAlso exec.ButtonClose.Enabled
             End Function)
        Assert.Equal("OK", exec.LabelResult.Text)
        exec.ButtonClose.PerformClick()
        Pump(Function() form.ButtonInit.Enabled)
    End Sub

    <Fact>
    Sub GridShowsRunningAndStoredValuesOfEitherLayout()
        ' Running and stored bytes differ only in byte 0 (02 against 04, shown as 2 s against 4 s)
        ' and byte 1, which sets row 7 (100 % against 60 %).
        WriteUnit("T5", 5, "02 02 55 0A", "04 00 55 0A")
        Setup("T5")
        Using form As FormSetting = Open()
            Dim rows As DataGridViewRowCollection = form.ViewSetting.Rows
            Assert.Equal(11, rows.Count)
            Assert.Equal({"Shift pause", "2 s", "4 s"}, {rows(0).Cells(0).Value, rows(0).Cells(1).Value, rows(0).Cells(2).Value})
            Assert.Equal({"100 %", "60 %"}, {rows(7).Cells(1).Value, rows(7).Cells(2).Value})
            Assert.Equal("System : KE4 unit", form.LabelSystem.Text)
            ' Writing stays disabled until a settings file has been loaded.
            Assert.False(form.ButtonWrite.Enabled)
        End Using
        ' System 6 uses the other layout, with 12 rows; running byte 0 of 80 shows IVS as Invalid,
        ' and the stored 00 shows it as Valid.
        WriteUnit("T6", 6, "80 00 00 00", "00 00 00 00")
        Setup("T6")
        Using form As FormSetting = Open()
            Assert.Equal(12, form.ViewSetting.Rows.Count)
            Assert.Equal({"IVS", "Invalid", "Valid"}, {form.ViewSetting.Rows(0).Cells(0).Value, form.ViewSetting.Rows(0).Cells(1).Value, form.ViewSetting.Rows(0).Cells(2).Value})
        End Using
    End Sub

    <Fact>
    Sub ChoosingAValueWritesItAtOnce()
        WriteUnit("T5", 5, "02 02 55 0A", "02 02 55 0A")
        Setup("T5")
        Using form As FormSetting = Open()
            Dim current As String = Nothing
            ' The choice dialog shows the value the unit is using now; picking entry 0 writes it
            ' at once.
            Answer(Of DialogSetting)(Sub(d)
                                         current = d.LabelMemory.Text
                                         d.ComboSetting.SelectedIndex = 0
                                         d.OK_Button.PerformClick()
                                     End Sub)
            ' The grid's private click handler is called through reflection for column 0, row 7.
            Handler(form, "ViewSetting_CellContentClick", New DataGridViewCellEventArgs(0, 7))
            Finish(form)
            Assert.Equal("Current: 100 %", current)
            ' Only stored byte 1 changes, from 02 to 00, and the running value stays at 100 %.
            Assert.Equal("02 00 55 0A", UnitLine("T5", "Stored"))
            Assert.Equal("60 %", form.ViewSetting.Rows(7).Cells(2).Value)
            Assert.Equal("100 %", form.ViewSetting.Rows(7).Cells(1).Value)
        End Using
    End Sub

    <Fact>
    Sub InitializeClearsTheStoredSettings()
        WriteUnit("T5", 5, "02 02 55 0A", "02 02 55 0A")
        Setup("T5")
        Using form As FormSetting = Open()
            Answer(Of DialogMessage)(Sub(d) d.Yes_Button.PerformClick())
            form.ButtonInit.PerformClick()
            Finish(form)
            ' Initializing writes four zero bytes, and row 8 then shows "34 mm".
            Assert.Equal("00 00 00 00", UnitLine("T5", "Stored"))
            Assert.Equal("34 mm", form.ViewSetting.Rows(8).Cells(2).Value)
        End Using
    End Sub

    <Fact>
    Sub InspecWritesTheInspectionValues()
        WriteUnit("T5", 5, "02 02 55 0A", "02 02 55 0A")
        ' Processing=8 makes the inspection button visible; its write sets stored bytes 2 and 3 to
        ' 77 and 19.
        Setup("T5", "Processing=8")
        Using form As FormSetting = Open()
            Assert.True(form.ButtonInspec.Visible)
            Answer(Of DialogMessage)(Sub(d) d.Yes_Button.PerformClick())
            form.ButtonInspec.PerformClick()
            Finish(form)
            Assert.Equal("02 02 77 19", UnitLine("T5", "Stored"))
        End Using
    End Sub

    <Fact>
    Sub SavedSettingsLoadAndWriteBack()
        ' The saved file is deleted first so that Save has to create it; the empty file holds only
        ' its section header.
        Dim saved As String = Path.Combine(Folder, "ConfigSettings", "saved.ini")
        Dim empty As String = Path.Combine(Folder, "ConfigSettings", "empty.ini")
        WriteUnit("T5", 5, "02 02 55 0A", "02 02 55 0A")
        Setup("T5")
        File.Delete(saved)
        File.WriteAllText(empty, "[Config Settings]" & vbLf)
        Using form As FormSetting = Open()
            AnswerFile(saved)
            form.ButtonSave.PerformClick()
        End Using
        Assert.Contains("Ke4Set_OngoingTS=10", File.ReadAllLines(saved))

        ' Stored is zeroed so that loading the saved file visibly changes row 7 from 60 % to 100
        ' %.
        WriteUnit("T5", 5, "02 02 55 0A", "00 00 00 00")
        Using form As FormSetting = Open()
            ' After an earlier job whose second has passed, the write's dialog still waits its own.
            Answer(Of DialogMessage)(Sub(d) d.Yes_Button.PerformClick())
            form.ButtonInit.PerformClick()
            Finish(form)
            Dim message As String = Nothing
            ' A file with no keys is refused with a message, and writing stays disabled.
            AnswerFile(empty)
            Answer(Of DialogMessage)(Sub(d)
                                         message = d.TextBox1.Text
                                         d.Yes_Button.PerformClick()
                                     End Sub)
            form.ButtonLoad.PerformClick()
            Assert.Equal("The file cannot be read.", message)
            Assert.False(form.ButtonWrite.Enabled)

            Assert.Equal("60 %", form.ViewSetting.Rows(7).Cells(2).Value)
            AnswerFile(saved)
            form.ButtonLoad.PerformClick()
            Assert.Equal("100 %", form.ViewSetting.Rows(7).Cells(2).Value)
            Assert.True(form.ButtonWrite.Enabled)
            Answer(Of DialogMessage)(Sub(d) d.Yes_Button.PerformClick())
            ' The stopwatch checks that the write's progress dialog takes at least 900 ms, even
            ' right after the earlier initialize.
            Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
            form.ButtonWrite.PerformClick()
            Pump(Function() Application.OpenForms.OfType(Of DialogExec)().Single().ButtonClose.Enabled)
            Assert.InRange(watch.ElapsedMilliseconds, 900, 10000)
            Finish(form)
        End Using
        ' Writing the loaded values puts the unit's stored bytes back to 02 02 55 0A.
        Assert.Equal("02 02 55 0A", UnitLine("T5", "Stored"))
    End Sub

    <Fact>
    Sub SerialCodeFileIsWrittenInDebugMode()
        Dim code As String = Path.Combine(Folder, "SerialCode.txt")
        WriteUnit("T5", 5, "02 02 55 0A", "02 02 55 0A")
        Try
            ' A code holding a tab keeps the serial button hidden even with Debug=1; "SN-0001"
            ' shows it.
            File.WriteAllText(code, "SN" & vbTab)
            Setup("T5", "Debug=1")
            Using form As FormSetting = Open()
                Assert.False(form.ButtonSerial.Visible)
            End Using

            File.WriteAllText(code, "SN-0001")
            Using form As FormSetting = Open()
                Assert.True(form.ButtonSerial.Visible)
                form.ButtonSerial.PerformClick()
                Finish(form)
            End Using
            ' The code is written as its ASCII bytes followed by zero bytes, 16 bytes in all.
            Assert.Equal("53 4E 2D 30 30 30 31 00 00 00 00 00 00 00 00 00", UnitLine("T5", "Serial"))
        Finally
            File.Delete(code)
        End Try
    End Sub

    <Fact>
    Sub LayoutsReadBackEveryValueTheyWrite()
        ' Keys 0 to 3 are the four setting bytes; the last assert checks that SetConfig returns a
        ' new dictionary and leaves this one unchanged.
        Dim zero As New Dictionary(Of Integer, Byte) From {{0, 0}, {1, 0}, {2, 0}, {3, 0}}
        For Each t As LogTools.ConfigType In [Enum].GetValues(GetType(LogTools.ConfigType))
            ' For each item, writing 1 must read back as 1 and must change exactly one of the four
            ' bytes from zero.
            Dim written As Dictionary(Of Integer, Byte) = LogTools.SetConfig(zero, t, 1)
            Assert.Equal(1, LogTools.AnalizeConfig(written, t))
            Assert.Equal(1, written.Values.Sum(Function(b) If(b = 0, 0, 1)))
        Next
        For Each t As LogTools.ConfigType_5XG In [Enum].GetValues(GetType(LogTools.ConfigType_5XG))
            Dim written As Dictionary(Of Integer, Byte) = LogTools.SetConfig_5XG(zero, t, 1)
            ' Items of the 5XG layout are read back through their ConfigType cast.
            Assert.Equal(1, LogTools.AnalizeConfig_5XG(written, CType(t, LogTools.ConfigType)))
        Next
        Assert.All(zero.Values, Sub(b) Assert.Equal(0, b))
    End Sub

    <Fact>
    Sub LayoutsShowTheTextOfEachRawValue()
        Dim config As New Dictionary(Of Integer, Byte) From {{0, &H5}, {1, &HC3}, {2, &H7F}, {3, &H18}}
        ' SysCode picks the layout: 5 gives the KE4 rows and 6 gives the 5XG rows.
        ModuleCommon.SysCode = 5
        Dim table As DataTable = LogTools.AnalizeConfig(config)
        Assert.Equal({"4 s", "PUSH", "1 s", "Nonlinear 2"}, table.Rows.Cast(Of DataRow).Take(4).Select(Function(r) r("value")))
        Assert.Equal({"38 mm", "-", "-"}, table.Rows.Cast(Of DataRow).Skip(8).Select(Function(r) r("value")))
        ' The raw column shows the byte in decimal: byte 3, &H18, shows as "24".
        Assert.Equal("24", table.Rows(10)("raw"))

        ModuleCommon.SysCode = 6
        table = LogTools.AnalizeConfig(config)
        Assert.Equal(12, table.Rows.Count)
        Assert.Equal({"IVS", "Valid"}, {table.Rows(0)("item"), table.Rows(0)("value")})
        Assert.Equal({"Forward current output", "24", "Lo:5.0mA / Hi:20.5mA"}, table.Rows(11).ItemArray)
        Assert.Equal("-", table.Rows(9)("value"))

        ModuleCommon.SysCode = 5
        ' Changing only byte 3 to 25 changes row 10 to "76.0 mm".
        config(3) = 25
        Assert.Equal("76.0 mm", LogTools.AnalizeConfig(config).Rows(10)("value"))
    End Sub

    <Fact>
    Sub CollectControlRefusesUnknownUnitsAndMissingPorts()
        ' Failures come back through the Failed event, so each case pumps until a code has
        ' arrived.
        Dim control As New CollectControl
        Dim failed As CollectControl.ErrorCodes? = Nothing
        AddHandler control.Failed, Sub(s, e) failed = e.Code
        control.ExecProcess = CollectControl.Process.Information
        control.ExecInformation = InfoRecord.TypeDiagnose.Config

        ' System code 9 has no entry in [System Settings], so the run ends with Differ.
        WriteUnit("T9", 9, "00 00 00 00", "00 00 00 00")
        Setup("T9")
        control.Records = New InfoRecord()
        Assert.True(control.ExecStart(Nothing))
        Pump(Function() failed.HasValue)
        Assert.Equal(CollectControl.ErrorCodes.Differ, failed)

        WriteUnit("T5", 5, "00 00 00 00", "00 00 00 00")
        Setup("T5")
        failed = Nothing
        ' The unit reports system 5 while the records expect 6, which also gives Differ.
        control.Records = New InfoRecord With {.SystemCode = 6}
        Assert.True(control.ExecStart(Nothing))
        Pump(Function() failed.HasValue)
        Assert.Equal(CollectControl.ErrorCodes.Differ, failed)

        ' A write that fails, as on a lost port (here the unit cannot store the change), ends the
        ' run with Failed.
        failed = Nothing
        control.ExecProcess = CollectControl.Process.Initialize
        control.Records = New InfoRecord()
        Using File.Open(Path.Combine(Folder, "T5.unit"), FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.True(control.ExecStart(Nothing))
            Pump(Function() failed.HasValue)
        End Using
        Assert.Equal(CollectControl.ErrorCodes.Failure, failed)

        Setup("NONE")
        ' With a port that has no unit, ExecStart returns False at once and no run starts.
        Assert.False(control.ExecStart(Nothing))
    End Sub
End Class
