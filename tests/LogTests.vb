''' <summary>
''' The log screen's jobs through the unit stand-in, and the rules of the fault records.
''' </summary>
Public Class LogTests
    ''' <summary>
    ''' Record A is an ACT record with 125 usage and 60 operation minutes and error 1A in its
    ''' current snapshot only; the log lists it as "2 h 05 min", "1 h 00 min", "1A".
    ''' </summary>
    Private ReadOnly A As Byte() = Record(True, 125, 60, {&H1A}, {}, {})
    ''' <summary>
    ''' Record B has 185 and 90 minutes ("3 h 05 min", "1 h 30 min"), errors 1A and 23 now, and 1A
    ''' in the half snapshot, so 23 is the code that is new.
    ''' </summary>
    Private ReadOnly B As Byte() = Record(True, 185, 90, {&H1A, &H23}, {&H1A}, {})
    ''' <summary>
    ''' Record C is an RC record (32-byte header and snapshots, 128 bytes in all) with error 05.
    ''' </summary>
    Private ReadOnly C As Byte() = Record(False, 30, 15, {&H5}, {}, {})
    ''' <summary>
    ''' Record D has no error bytes in any snapshot, so its error code shows as "-".
    ''' </summary>
    Private ReadOnly D As Byte() = Record(True, 10, 5, {}, {}, {})

    ''' <summary>
    ''' Unit L1: two records of PORT (node 0), one of CH1 (node 1) and one of STBD (node 5).
    ''' </summary>
    Private Function Open(ParamArray Extra As String()) As FormLog
        ' Node numbers map to names through the [Node Settings] that Setup writes: 0 is PORT, 1 is
        ' CH1 and 5 is STBD; system byte 5 is the KE4 entry.
        WriteUnit("L1", 5, "00 00 00 00", "00 00 00 00", Tuple.Create(0, A), Tuple.Create(0, B), Tuple.Create(1, C), Tuple.Create(5, D))
        ' Setup comes after WriteUnit because Port=L1 names this unit file; any extra lines such
        ' as "Return=1" land in [Application Settings].
        Setup("L1", Extra)
        Dim form As New FormLog
        form.Show()
        Return form
    End Function

    ''' <summary>
    ''' Clicks ButtonRead, or the given button, for the chosen channel, then pumps until ButtonRead
    ''' is enabled again, which marks the end of the job; it returns every grid row as its cells'
    ''' text.
    ''' </summary>
    Private Function Read(form As FormLog, Channel As Integer, Optional Button As Button = Nothing) As String()()
        form.ComboChannel.SelectedIndex = Channel
        CType(If(Button, form.ButtonRead), Button).PerformClick()
        Pump(Function() form.ButtonRead.Enabled)
        Return form.ViewLog.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)).ToArray()).ToArray()
    End Function

    ''' <summary>
    ''' A record frame as the unit sends it: reply code, length, sequence, record number, node, bytes.
    ''' </summary>
    Private Function Frame(Act As Boolean, Node As Byte, Data As Byte()) As Byte()
        Dim body As Byte() = New Byte() {1, 0, 1, Node}.Concat(Data).ToArray()
        ' The head holds the reply code, CU for ACT and CH for RC, then the body length low byte
        ' first; for a 227-byte ACT record the body is 231 bytes, so the head is CU, 231, 0.
        Dim head As Byte() = {If(Act, ModuleCommon.DataType.CU, ModuleCommon.DataType.CH), CByte(body.Length And &HFF), CByte(body.Length >> 8)}
        ' The closing checksum is the low byte of the sum of the two length bytes and the body;
        ' the reply code is left out of it.
        Return head.Concat(body).Concat({CByte(head.Skip(1).Concat(body).Sum(Function(x) CInt(x)) And &HFF)}).ToArray()
    End Function

    Private Function Create(Act As Boolean, Node As Byte, Data As Byte()) As FailRecord
        Dim raw As Byte() = Frame(Act, Node, Data)
        ' Create builds the record from the whole raw frame and its length; the tests further down
        ' expect a FailRecordRC for a CH frame and a FailRecordACT for a CU frame.
        Return FailRecord.Create(raw, raw.Length)
    End Function

    <Fact>
    Sub AllListsEveryNodesRecordsWithDetailAndSave()
        Using form As FormLog = Open()
            Dim rows As String()() = Read(form, 0)
            ' Rows keep the order shown here: the two PORT records, then STBD, then CH1.
            Assert.Equal({"PORT", "2 h 05 min", "1 h 00 min", "1A"}, rows(0))
            Assert.Equal({"PORT", "3 h 05 min", "1 h 30 min", "23..."}, rows(1))
            Assert.Equal({"STBD", "-"}, {rows(2)(0), rows(2)(3)})
            Assert.Equal({"CH1", "05"}, {rows(3)(0), rows(3)(3)})
            Assert.Equal(4, rows.Length)
            Assert.Equal(100, form.ProgressLog.Value)

            ' Selecting row 1 (record B) fills ViewDetail with one row for each error position and
            ' one column for each of the three snapshots.
            form.ViewLog.CurrentCell = form.ViewLog.Rows(1).Cells(0)
            Dim detail As DataTable = form.ViewDetail.DataSource
            ' Only the first detail row carries the "Error code" label; a snapshot with no code at
            ' that position shows "-".
            Assert.Equal({"Error code", "1A Overheat", "1A Overheat", "-"}, detail.Rows(0).ItemArray)
            Assert.Equal({"", "23 Low voltage", "-", "-"}, detail.Rows(1).ItemArray)

            ' The Output folder that Setup writes is "./Output", so it resolves against the
            ' current directory, and the test removes it first so that only one file can be there.
            Dim output As String = Path.GetFullPath("Output")
            If Directory.Exists(output) Then Directory.Delete(output, True)
            form.ButtonSave.PerformClick()
            Dim lines As String() = File.ReadAllLines(Directory.GetFiles(output).Single())
            ' The saved file uses the padded form of the minutes, 11 characters wide, the same as
            ' IntervalString(125, True).
            Assert.Equal("PORT,       2:05,       1:00,1A", lines(0))
            Assert.Equal(4, lines.Length)
            Assert.DoesNotContain(Directory.GetDirectories("."), Function(d) d.EndsWith("\"))
        End Using
    End Sub

    <Fact>
    Sub OneChannelReadsOnlyItsNode()
        Using form As FormLog = Open()
            ' Channel index 0 means all nodes, and index n stands for node n - 1: index 2 gives
            ' CH1 (node 1), index 3 gives CH2, which has no records, and index 6 gives STBD (node
            ' 5).
            Assert.Equal({"CH1"}, Read(form, 2).Select(Function(r) r(0)))
            Assert.Empty(Read(form, 3))
            Assert.Equal(4, Read(form, 0).Length)
            Assert.Equal({"STBD"}, Read(form, 6).Select(Function(r) r(0)))
        End Using
    End Sub

    <Fact>
    Sub ReturnedReadsTheChosenChannelWhenAllowed()
        Using form As FormLog = Open()
            ' With no Return line in the settings the returned-read button stays hidden.
            Assert.False(form.ButtonReturned.Visible)
        End Using
        Using form As FormLog = Open("Return=1")
            Assert.True(form.ButtonReturned.Visible)
            form.ComboChannel.SelectedIndex = 0
            ' The button is disabled while All (index 0) is chosen; reading through it on channel
            ' 1 lists both PORT records.
            Assert.False(form.ButtonReturned.Enabled)
            Assert.Equal({"PORT", "PORT"}, Read(form, 1, form.ButtonReturned).Select(Function(r) r(0)))
        End Using
    End Sub

    <Fact>
    Sub ClearEmptiesTheUnitAfterAsking()
        Using form As FormLog = Open()
            Read(form, 0)
            form.ViewLog.CurrentCell = form.ViewLog.Rows(1).Cells(0)
            ' The answer is set up before the click because the click shows a modal dialog and
            ' blocks; answering No must leave all four Log lines in the unit file.
            Answer(Of DialogMessage)(Sub(d) d.No_Button.PerformClick())
            form.ButtonClear.PerformClick()
            Assert.Equal(4, File.ReadAllLines(Path.Combine(Folder, "L1.unit")).Count(Function(l) l.StartsWith("Log=")))

            Answer(Of DialogMessage)(Sub(d) d.Yes_Button.PerformClick())
            form.ButtonClear.PerformClick()
            ' The clear runs as a job, so the test waits for ButtonRead before it checks that the
            ' grid, the detail and the file's Log lines are all empty.
            Pump(Function() form.ButtonRead.Enabled)
            Assert.Equal(0, form.ViewLog.Rows.Count)
            Assert.Null(form.ViewDetail.DataSource)
            Assert.DoesNotContain(File.ReadAllLines(Path.Combine(Folder, "L1.unit")), Function(l) l.StartsWith("Log="))
            Assert.Empty(Read(form, 0))
        End Using
    End Sub

    <Fact>
    Sub ErrorCodeShowsTheCodeThatIsNew()
        Setup("COM1")
        ' The indexer takes the previous record; Nothing means there is none, so only the half
        ' snapshot is compared.
        Assert.Equal("-", Create(True, 0, D)(Nothing))
        Assert.Equal("1A", Create(True, 0, A)(Nothing))
        ' Several: the first not in the half snapshot, else the first not in the previous record.
        Assert.Equal("23...", Create(True, 0, B)(Nothing))
        ' Both snapshots hold 1A and 23, so nothing is new against the half snapshot and the first
        ' code, 1A, is shown; against record A as the previous record, 23 is new.
        Dim both As FailRecord = Create(True, 0, Record(True, 0, 0, {&H1A, &H23}, {&H1A, &H23}, {}))
        Assert.Equal("1A...", both(Nothing))
        Assert.Equal("23...", both(Create(True, 0, A)))
    End Sub

    <Fact>
    Sub RecordsReadErrorsFromTheSnapshotsInUse()
        Setup("COM1")
        ' In an RC record the snapshots start at 32, 64 and 96, so filling bytes 64 to 95 with FF
        ' marks the half snapshot as unused, and it shows "-" even though it was given 08.
        Dim unused As Byte() = Record(False, 0, 0, {&H7}, {&H8}, {&H9})
        For i As Integer = &H40 To &H5F : unused(i) = &HFF : Next
        Dim rc As FailRecord = Create(False, 1, unused)
        Assert.IsType(Of FailRecordRC)(rc)
        Dim table As DataTable = rc.ContentsTable(5)
        Assert.Equal({"Error code", "07", "-", "09"}, table.Rows(0).ItemArray)
        Assert.Equal(1, table.Rows.Count)

        ' Error columns follow the snapshot with the most codes: the half snapshot has three
        ' codes, so there are three rows, and row 2 shows only 03.
        Dim act As FailRecord = Create(True, 0, Record(True, 1, 2, {}, {&H1, &H2, &H3}, {&H4}))
        Assert.IsType(Of FailRecordACT)(act)
        table = act.ContentsTable(5)
        Assert.Equal(3, table.Rows.Count)
        Assert.Equal({"", "-", "03", "-"}, table.Rows(2).ItemArray)
        Assert.Equal(235, act.RowSize)
        ' An ACT record built with no data yields an empty table rather than failing.
        Assert.Equal(0, New FailRecordACT().ContentsTable(5).Rows.Count)
    End Sub

    <Fact>
    Sub ValuesConvertToTheirUnits()
        ' Minutes 125 give 2 h 05 min; the True flag gives the 11-character H:MM form, and the
        ' all-ones value FFFFFFFF prints as "--".
        Assert.Equal("2 h 05 min", FailRecord.IntervalString(125))
        Assert.Equal("       2:05", FailRecord.IntervalString(125, True))
        Assert.Equal("--", FailRecord.IntervalString(&HFFFFFFFFL))
        ' Each converter takes a pair of raw bytes; these lines fix the text that is expected for
        ' given pairs.
        Assert.Equal({"5.00", "2.50", "0.00"}, {FailRecord.ValueString(&HF, &HFF), FailRecord.ValueString(8, 0), FailRecord.ValueString(&H80, 0)})
        Assert.Equal("23.30", FailRecord.PowerString(3, &HE8))
        Assert.Equal("82.51", FailRecord.MoterAmpereString(&HF, &HFF))
        Assert.Equal("25", FailRecord.ThermistorVoltageString(8, 0))
        Assert.Equal("2.00", FailRecord.VcanAmpereString(&HF, &HFF))
    End Sub
End Class
