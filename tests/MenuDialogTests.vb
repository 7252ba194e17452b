''' <summary>
''' The menu's own dialogs: password, port and serial code.
''' </summary>
Public Class MenuDialogTests
    <Fact>
    Sub PasswordIsAskedOnceBeforeTheSwitchSettings()
        Setup("COM1")
        Using menu As New FormMenu
            menu.Show()
            Dim refused As String = Nothing
            Dim opened As Integer = 0
            ' The password dialog stays open after a wrong entry and shows its message, so the
            ' same answer can then type the right password into the same dialog.
            Answer(Of DialogPassword)(Sub(d)
                                          d.TextPassword.Text = "wrong"
                                          d.OK_Button.PerformClick()
                                          refused = d.LabelMessage.Text
                                          d.TextPassword.Text = "secret"
                                          d.OK_Button.PerformClick()
                                      End Sub)
            ' Each Answer runs its own timer, so the settings screen that opens after the password
            ' is handled by this second answer.
            Answer(Of FormSetting)(Sub(f)
                                       opened += 1
                                       f.ButtonClose.PerformClick()
                                   End Sub)
            ' The click returns only after both modal windows have been closed.
            menu.ButtonDIP.PerformClick()
            Assert.Equal("The password is wrong.", refused)
            Assert.Equal(1, opened)

            Answer(Of FormSetting)(Sub(f)
                                       opened += 1
                                       f.ButtonClose.PerformClick()
                                   End Sub)
            ' No password answer is set up here, so the settings screen opening again shows that
            ' the password is not asked a second time.
            menu.ButtonDIP.PerformClick()
            Assert.Equal(2, opened)
        End Using
    End Sub

    <Fact>
    Sub PortIsChosenBeforeAScreenOpensWhenNoneWorks()
        ' GONE.unit exists when the port list is built, so GONE is listed, while Port=NONE names
        ' no unit file and so no port works at the start.
        WriteUnit("GONE", 5, "00 00 00 00", "00 00 00 00")
        Setup("NONE")
        Using menu As New FormMenu
            menu.Show()
            Dim opened As Integer = 0
            ' Cancelling the port chooser means the log screen never opens.
            Answer(Of FormPort)(Sub(p) p.Cancel_Button.PerformClick())
            Answer(Of FormLog)(Sub(f)
                                   opened += 1
                                   f.ButtonClose.PerformClick()
                               End Sub)
            menu.ButtonLog.PerformClick()
            Assert.Equal(0, opened)

            Dim start As String = Nothing, refused As String = Nothing
            Dim listed As New List(Of String)
            Answer(Of FormPort)(Sub(p)
                                    start = p.LabelMessage.Text
                                    listed.AddRange(p.ListPort.Items.Cast(Of String))
                                    ' Deleting the unit file after the list is shown makes GONE
                                    ' fail when it is chosen, and the chooser stays open with its
                                    ' refusal message.
                                    File.Delete(Path.Combine(Folder, "GONE.unit"))
                                    p.ListPort.SelectedItem = "GONE"
                                    p.OK_Button.PerformClick()
                                    refused = p.LabelMessage.Text
                                    p.ListPort.SelectedItem = "COM1"
                                    p.OK_Button.PerformClick()
                                End Sub)
            menu.ButtonLog.PerformClick()
            Assert.Equal("No working port was found. Choose a port first.", start)
            Assert.Contains("COM1", listed)
            Assert.Contains("GONE", listed)
            Assert.Equal("The unit does not answer on this port. Choose another.", refused)
            Assert.Equal(1, opened)
            ' The port that was accepted is written back into the settings file.
            Assert.Contains("Port=COM1", File.ReadAllLines(Path.Combine(Folder, "DrabeBex.ini")))
        End Using
    End Sub

    <Fact>
    Sub SerialCodeIsCheckedThenWritten()
        WriteUnit("T5", 5, "00 00 00 00", "00 00 00 00")
        Setup("T5")
        Using dialog As New DialogSerialCode
            dialog.Show()
            ' An empty entry and one holding a character outside ASCII are both refused with the
            ' same message.
            For Each wrong As String In {"", "AB" & ChrW(&H3042)}
                dialog.TextSerial.Text = wrong
                dialog.ButtonWrite.PerformClick()
                Assert.Equal("Enter 1 to 16 letters, digits or symbols.", dialog.LabelResult.Text)
            Next
            ' A refused entry writes nothing to the unit.
            Assert.DoesNotContain(File.ReadAllLines(Path.Combine(Folder, "T5.unit")), Function(l) l.StartsWith("Serial="))

            dialog.TextSerial.Text = "XY-42"
            dialog.ButtonWrite.PerformClick()
            Pump(Function() dialog.ButtonWrite.Enabled)
            Assert.Equal("OK", dialog.LabelResult.Text)
        End Using
        ' The serial is stored as 16 bytes: the ASCII bytes of "XY-42" followed by eleven zero
        ' bytes.
        Assert.Equal("58 59 2D 34 32 00 00 00 00 00 00 00 00 00 00 00", UnitLine("T5", "Serial"))
    End Sub
End Class
