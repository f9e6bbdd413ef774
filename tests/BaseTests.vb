''' <summary>
''' The "Mod Base" group: every job that talks to the base unit over the serial link, against
''' the base stand-in.
''' </summary>
Public Class BaseTests

    ''' <summary>
    ''' The regex lets any lines fall between the logged requests, so it checks only the order in
    ''' which the program asks the base for ping, version, totals and the other start-up values, not
    ''' that they come one after another.
    ''' </summary>
    <Fact>
    Public Sub ConnectsAndReadsTheBase()
        Using bench As New Bench()
            bench.WaitConnected()
            ' TrimEnd drops trailing spaces and NUL characters from the firmware text, so the
            ' check does not depend on how the reply is padded.
            Assert.Equal("Printer firmware version : MOD1 - 1.0.23", bench.Text("lblBaseVer").TrimEnd(" "c, ChrW(0)))
            Assert.Equal("Total Shirts :  0", bench.Text("lblTotalShirts"))
            Assert.Equal("Total Layers :  0", bench.Text("lblTotalLayers"))
            Assert.Equal("Manual", bench.Text("cboAHDmode"))
            Assert.Equal(40D, bench.Ctl(Of NumericUpDown)("numAHDgap").Value)
            Assert.Equal("Manual 2 Pass", bench.Text("cboPass"))
            Assert.Equal("8 hours", bench.Text("cboAutoClean"))
            Assert.Matches("got 8 ping(.|\n)*got 5 version(.|\n)*got 140(.|\n)*got 53(.|\n)*got 62(.|\n)*got 31(.|\n)*got 117(.|\n)*got 150(.|\n)*got 148", bench.BaseLog())
            ' A late reply of several bytes, come in whole while the program waits for one byte, is read.
            Using link As New FileStream(Path.Combine(bench.Work, "base.pty"), FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
                link.Write(New Byte() {2, 140, 5, 0, 9, 0, 100}, 0, 7)
            End Using
            ' The shirt total turns to 5 only if the whole multi-byte reply was read and applied,
            ' not just its first byte.
            bench.WaitFor("the late totals", Function() bench.Text("lblTotalShirts") = "Total Shirts :  5")
        End Using
    End Sub

    <Fact>
    Public Sub LosesContactAndReconnects()
        Using bench As New Bench()
            bench.WaitConnected()
            ' SuspendBase sends SIGSTOP through kill, so the port stays open but nothing answers;
            ' the program must notice the missing replies.
            bench.SuspendBase(True)
            bench.WaitFor("lost contact", Function() bench.Text("lblPrinterStatus") = "Printer Status : Lost contact with printer")
            bench.SuspendBase(False)
            bench.StopLink()
            bench.WaitFor("Reconnect", Function() bench.Text("cmdStart") = "Reconnect")
            Assert.Equal("Printer Status : Disconnected", bench.Text("lblPrinterStatus"))
            bench.StartBase()
            bench.Click("cmdStart")
            bench.WaitFor("connected again", Function() bench.Text("cmdStart") = "Start" And bench.Text("lblBaseVer").StartsWith("Printer firmware version : MOD1"))
        End Using
    End Sub

    <Fact>
    Public Sub ShowsEachStatusAndLogsItOncePerChange()
        Using bench As New Bench()
            bench.WaitConnected()
            bench.Inject(210)
            bench.WaitFor("obstruction", Function() bench.Text("lblPrinterStatus") = "Printer Status : Platen Obstruction")
            bench.Inject(210)
            ' Injecting 210 a second time repeats the same status; the 15-second wait leaves time
            ' for another poll to come round.
            bench.WaitFor("the second poll", Function() Bench.Count(bench.BaseLog(), "reply 210") = 2, 15)
            bench.Inject(209)
            bench.WaitFor("hourly tick", Function() bench.Text("lblPrinterStatus") = "Printer Status : Hourly Tick", 15)
            ' Count takes the length the log loses when the text is removed, divided by the text's
            ' length: two hits of an 18-character text in 100 characters leave 64, and (100 - 64)
            ' \ 18 = 2. A count of 1 shows that the repeated status was not logged again.
            Assert.Equal(1, Bench.Count(bench.LogText(), "Platen Obstruction"))
            Assert.Contains(" - Hourly Tick ", bench.LogText())
        End Using
    End Sub

    <Fact>
    Public Sub StartSendsRemoteStart()
        Using bench As New Bench()
            bench.WaitConnected()
            ' Click uses PerformClick for buttons, which does nothing while a button is disabled,
            ' so this also shows that Start is enabled once connected.
            bench.Click("cmdStart")
            bench.WaitFor("moving", Function() bench.Text("lblPrinterStatus") = "Printer Status : Moving...")
            Assert.Contains("got 30 remote start", bench.BaseLog())
            Assert.Contains("Remote Start", bench.LogText())
            ' While the platen moves, the commands are held back.
            Assert.False(bench.Ctl(Of ComboBox)("cboAHDmode").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub SetsAndReadsBackAHDModeAndGap()
        Using bench As New Bench()
            bench.WaitConnected()
            ' Setting SelectedIndex raises the change handler as a user's pick does.
            bench.Ctl(Of ComboBox)("cboAHDmode").SelectedIndex = 1
            bench.WaitFor("the mode acknowledged", Function() bench.BaseLog().Contains("got 56 AHD mode"))
            bench.Click("lblAHDmode")
            ' Clicking the label asks the base again; the start-up read was the first "got 53", so
            ' 2 means one more.
            bench.WaitFor("the mode read back", Function() Bench.Count(bench.BaseLog(), "got 53") = 2)
            bench.WaitFor("the mode shown", Function() bench.Text("cboAHDmode") = "Semi-Automatic")
            bench.Ctl(Of NumericUpDown)("numAHDgap").Value = 48
            bench.Ctl(Of NumericUpDown)("numAHDgap").Value = 50
            ' Two quick gap changes followed by three quiet seconds with nothing sent show that
            ' the gap is sent after a delay, not on each change.
            bench.Pump(3)
            Assert.DoesNotContain("got 61", bench.BaseLog())
            bench.WaitFor("the gap sent", Function() bench.BaseLog().Contains("got 61 50 206 AHD gap"), 10)
            ' Only the last value reaches the base; the 48 in between is never sent.
            Assert.DoesNotContain("got 61 48", bench.BaseLog())
            bench.Click("lblAHDgap")
            bench.WaitFor("the gap read back", Function() Bench.Count(bench.BaseLog(), "got 62") = 2)
        End Using
    End Sub

    <Fact>
    Public Sub AutoLevelsAndTestsAHD()
        Using bench As New Bench()
            bench.WaitConnected()
            bench.Click("cmdAutoLevel")
            bench.WaitFor("height adjustment", Function() bench.Text("lblPrinterStatus") = "Printer Status : Platen height adjustment")
            Assert.Contains("got 60 auto-level", bench.BaseLog())
            bench.Click("cmdTestAHD")
            bench.WaitFor("the beam test", Function() bench.BaseLog().Contains("got 63"))
            ' Seen holds each modal box as its title, ": " and its string fields, so StartsWith
            ' matches the title.
            Assert.Contains(bench.Seen, Function(box) box.StartsWith("Measure Beam Spacing: "))
            Assert.Contains("User ran Test AHD.", bench.LogText())
        End Using
    End Sub

    <Fact>
    Public Sub SetsPassModes()
        Using bench As New Bench()
            bench.WaitConnected()
            Dim pass As ComboBox = bench.Ctl(Of ComboBox)("cboPass")
            pass.SelectedIndex = 1
            bench.WaitBaseGot("got 33 pass mode")
            pass.SelectedIndex = 2
            bench.WaitBaseGot("got 88 pass mode")
            ' Only the pick at index 2 shows the pass time; going back to index 0 hides it again.
            Assert.True(bench.Ctl(Of NumericUpDown)("numPassTime").Visible)
            pass.SelectedIndex = 0
            bench.WaitBaseGot("got 86 pass mode")
            Assert.False(bench.Ctl(Of NumericUpDown)("numPassTime").Visible)
            bench.Click("lblPass")
            bench.WaitFor("the mode read back", Function() Bench.Count(bench.BaseLog(), "got 31") = 2)
        End Using
    End Sub

    <Fact>
    Public Sub SetsAutoCleanTimes()
        Using bench As New Bench()
            bench.WaitConnected()
            Dim clean As ComboBox = bench.Ctl(Of ComboBox)("cboAutoClean")
            clean.SelectedIndex = 3
            ' Each pick sends a different command: index 3 a time, index 14 never, and index 0 a
            ' sleep, after which the time is read back.
            bench.WaitBaseGot("got 116 6 250 clean time")
            clean.SelectedIndex = 14
            bench.WaitBaseGot("got 130 clean time never")
            clean.SelectedIndex = 0
            bench.WaitFor("sleep", Function() bench.BaseLog().Contains("got 129 sleep"))
            ' The time is read back after a forced sleep; a clean time of 0 is NEVER.
            bench.WaitFor("the time read back", Function() Bench.Count(bench.BaseLog(), "got 117") = 2)
            bench.WaitFor("NEVER shown", Function() clean.Text = "NEVER")
            bench.WaitFor("sleep mode", Function() bench.Text("lblPrinterStatus") = "Printer Status : Sleep Mode", 15)
            Assert.Contains("Entered sleep mode", bench.LogText())
        End Using
    End Sub

    <Fact>
    Public Sub RereadsTotalsAndCleanTimeFromTheirLabels()
        Using bench As New Bench()
            bench.WaitConnected()
            bench.Click("lblTotalShirts")
            bench.WaitFor("totals again", Function() Bench.Count(bench.BaseLog(), "got 140") = 2)
            ' The pause lets the window handle the totals reply before the next label asks again,
            ' so each click adds exactly one request.
            bench.Pump(1)
            bench.Click("lblTotalLayers")
            bench.WaitFor("totals a third time", Function() Bench.Count(bench.BaseLog(), "got 140") = 3)
            bench.Pump(1)
            bench.Click("lblAutoClean")
            bench.WaitFor("the clean time again", Function() Bench.Count(bench.BaseLog(), "got 117 clean time") = 2)
            bench.WaitFor("the base's hours shown", Function() bench.Text("cboAutoClean") = "8 hours")
        End Using
    End Sub

    <Fact>
    Public Sub StoresPrintPositionAndPlatenFromTheConfiguration()
        Using bench As New Bench()
            bench.WaitConnected()
            Dim shown As New List(Of String)
            ' The dialog timer hands each modal box that opens to the next queued answer; shown
            ' keeps what the dialog displayed when it opened.
            bench.Answers.Enqueue(Sub(box)
                                      shown.Add(Field(box, "txtPrintPos").Text)
                                      Field(box, "txtPrintPos").Text = "20"
                                      CType(Field(box, "cboPlaten"), ComboBox).SelectedIndex = 1
                                      ' Setting DialogResult closes the modal dialog, and the
                                      ' program goes on with OK.
                                      Bench.Ok(box)
                                  End Sub)
            ' A modal box runs its own message loop, in which the dialog timer still ticks, so the
            ' box is answered before Click returns.
            bench.Click("cmdConfig")
            bench.WaitFor("the position stored", Function() bench.BaseLog().Contains("got 151 128 112 16 print position 28800"))
            bench.WaitFor("the platen stored", Function() bench.BaseLog().Contains("got 149 230 66 216 AHD position 17126"))
            ' Read back into the dialog next time; out of range is refused.
            bench.Answers.Enqueue(Sub(box)
                                      shown.Add(Field(box, "txtPrintPos").Text & " " & CType(Field(box, "cboPlaten"), ComboBox).Text)
                                      Field(box, "txtPrintPos").Text = "30"
                                      Bench.Ok(box)
                                  End Sub)
            bench.Click("cmdConfig")
            ' No wait is needed here: the refusal box was shown and answered within Click.
            Assert.Contains(bench.Seen, Function(box) box.StartsWith("New Print Position Discarded: ") And box.Contains("between 12 and 26"))
            ' With long rollers up to 38.
            bench.Answers.Enqueue(Sub(box)
                                      ' With long rollers checked the upper limit is 38, so the
                                      ' same 30 that was just refused is now stored.
                                      CType(Field(box, "chkLongY"), CheckBox).Checked = True
                                      Field(box, "txtPrintPos").Text = "30"
                                      Bench.Ok(box)
                                  End Sub)
            bench.Click("cmdConfig")
            bench.WaitFor("the long position stored", Function() bench.BaseLog().Contains("print position 43200"))
            ' The first entry is the position shown from the shipped settings; the second is the
            ' stored 20 with the platen picked at index 1.
            Assert.Equal({" 24.75", " 20 Youth"}, shown)
        End Using
    End Sub

    <Fact>
    Public Sub ChangesThePortAndShowsAdvancedAndDebug()
        Using bench As New Bench()
            bench.WaitConnected()
            bench.Answers.Enqueue(Sub(box)
                                      Field(box, "txtPort").Text = "COM201"
                                      CType(Field(box, "chkAdvanced"), CheckBox).Checked = True
                                      CType(Field(box, "chkDebug"), CheckBox).Checked = True
                                      Bench.Ok(box)
                                  End Sub)
            bench.Click("cmdConfig")
            ' COM201 has no pty yet, so the label reports the port as missing.
            Assert.Equal("Serial Port COM201 not found.", bench.Text("lblBaseVer"))
            ' The Advanced and Debug boxes make the Y move button and the debug label visible.
            Assert.True(bench.Ctl(Of Button)("cmdYmove").Visible)
            Assert.True(bench.Ctl(Of Label)("lblDebug").Visible)
            ' The port is saved for the next start.
            bench.Form.Close()
            bench.StopLink()
            ' The new pty pair is named COM201; the new window reaches the base only if it opens
            ' the port that was saved when the form closed.
            bench.StartBase("COM201")
            bench.Open()
            bench.WaitConnected()
        End Using
    End Sub

    <Fact>
    Public Sub MovesYDownrange()
        Using bench As New Bench()
            bench.WaitConnected()
            bench.Answers.Enqueue(Sub(box)
                                      ' Advanced is needed because PerformClick ignores the Y move
                                      ' button while it is hidden.
                                      CType(Field(box, "chkAdvanced"), CheckBox).Checked = True
                                      Bench.Ok(box)
                                  End Sub)
            bench.Click("cmdConfig")
            bench.Ctl(Of NumericUpDown)("numYposition").Value = 1000
            bench.Click("cmdYmove")
            bench.WaitFor("moving", Function() bench.Text("lblPrinterStatus") = "Printer Status : Moving...")
            Assert.Contains("got 152 232 3 21 move Y 1000", bench.BaseLog())
            bench.WaitFor("downrange", Function() bench.Text("lblPrinterStatus") = "Printer Status : Idle downrange")
            Assert.Contains("Platen was stopped downrange by user.", bench.LogText())
        End Using
    End Sub

    Private Shared Function Field(ByVal box As Form, ByVal name As String) As Control
        ' Find with True also searches nested containers; indexing (0) throws when no control has
        ' that name, which fails the test.
        Return box.Controls.Find(name, True)(0)
    End Function

End Class
