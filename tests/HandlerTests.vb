''' <summary>
''' The controls whose handlers were written for them: nozzle check, maintenance, 2 passes of
''' color, Reprinter and the hidden debugging buttons.
''' </summary>
Public Class HandlerTests

    <Fact>
    Public Sub NozzleCheckPrintsThePatternToTheNozzleCheckQueue()
        Using bench As New Bench()
            bench.WaitConnected()
            bench.Click("cmdNozzleCheck")
            ' StatusShown keeps every text the status line took, so a status that is quickly
            ' replaced is still found.
            bench.WaitFor("the check done", Function() bench.StatusShown.Contains("Printer Status : Nozzle Check Done"))
            Assert.Contains("got 29 nozzle check", bench.BaseLog())
            Assert.Contains("got 66 shirt done", bench.BaseLog())
            Assert.Contains(bench.Seen, Function(box) box.StartsWith("Ready for Nozzle Check: ") And box.Contains("Position transparency"))
            ' Single requires exactly one job in the R1800 queue; Jobs splits each .job file at
            ' its first two line feeds into name, status and raw data.
            Dim check As String() = bench.Jobs("R1800").Single()
            Assert.Equal("Nozzle Check", check(0))
            ' Jobs reads files as Latin-1 (code page 28591), one character per byte, so the
            ' expected data can be built from Chr codes.
            Dim pattern As String = Chr(27) & "@" & Chr(27) & "@" & Chr(27) & "(R" & Chr(8) & Chr(0) & Chr(0) & "REMOTE1EX" & Chr(6) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(5) & Chr(1) & "NC" & Chr(2) & Chr(0) & Chr(0) & Chr(16) & "NC" & Chr(2) & Chr(0) & Chr(0) & Chr(0) & Chr(27) & Chr(0) & Chr(0) & Chr(0) & Chr(27) & Chr(0) & Chr(27) & Chr(0) & Chr(27) & Chr(0)
            Assert.Equal(pattern, check(2))
            Assert.Contains("User ran Nozzle Check.", bench.LogText())
        End Using
    End Sub

    <Fact>
    Public Sub MaintenanceGoSendsTheChosenFunction()
        Using bench As New Bench()
            bench.WaitConnected()
            Dim functions As ComboBox = bench.Ctl(Of ComboBox)("cboMaintenence")
            ' Go stays disabled until a function is picked, and it is disabled again when the pick
            ' returns to index 0.
            Assert.False(bench.Ctl(Of Button)("cmdMaintainGo").Enabled)
            functions.SelectedIndex = 1
            bench.Click("cmdMaintainGo")
            bench.WaitFor("a cleaning cycle", Function() bench.BaseLog().Contains("got 36"))
            functions.SelectedIndex = 3
            bench.Click("cmdMaintainGo")
            bench.WaitFor("a wiper clean", Function() bench.BaseLog().Contains("got 38"))
            Assert.Contains("User started a Cleaning Cycle.", bench.LogText())
            Assert.Contains("User ran Wiper Clean.", bench.LogText())
            functions.SelectedIndex = 2
            bench.Click("cmdMaintainGo")
            ' The handler sets this status during the click itself, so it is checked without
            ' waiting.
            Assert.Equal("Printer Status : Ink Charge is not available", bench.Text("lblPrinterStatus"))
            functions.SelectedIndex = 0
            Assert.False(bench.Ctl(Of Button)("cmdMaintainGo").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TwoColorPassesPrintTheColorLayerTwiceAndAreSaved()
        ' Both jobs are put into PowerRIP, the first queue, before the window opens.
        Using bench As New Bench(jobs:={"Shirt1  (1 - white)", "Shirt1  (2 - color)"})
            bench.WaitConnected()
            bench.Ctl(Of CheckBox)("chk2pass").Checked = True
            bench.Click("cmdStart")
            bench.WaitFor("a second color pass", Function() bench.BaseLog().Contains("got 67 rapid 2nd pass"), 30)
            Assert.Equal(1D, bench.Ctl(Of NumericUpDown)("numColorCnt").Value)
            ' Jobs sorts the files by their numeric names, so (1)(1) is the status of the color
            ' job, the second one.
            bench.WaitFor("the color job printed again", Function() bench.Jobs("PowerRIP")(1)(1) = "Printing, Restarted")
            bench.WaitFor("the shirt done", Function() bench.BaseLog().Contains("got 70 7 shirt done layer 1 title Shirt1"))
            bench.Form.Close()
            ' The counters file is written when the form closes, so it is read only after Close.
            Assert.Equal({1, 1, 255, 0}, File.ReadAllBytes(Path.Combine(bench.Work, "C:", "qman", "counters.dat")).Select(Function(b) CInt(b)))
        End Using
    End Sub

    <Fact>
    Public Sub ReprinterAbortsThePrintingJob()
        Using bench As New Bench()
            bench.WaitConnected()
            bench.Click("cmdReprinter")
            Assert.Contains(bench.Seen, Function(box) box.StartsWith("Print Queue Empty: ") And box.Contains("Nothing to Remove."))
        End Using
        ' A second bench with a fresh working folder runs the same button with two jobs queued.
        Using bench As New Bench(jobs:={"Shirt1  (1 - white)", "Shirt1  (2 - color)"})
            bench.WaitConnected()
            ' Nothing is printing: the script gives up and sends the head home.
            bench.Click("cmdReprinter")
            bench.WaitFor("the failed abort", Function() bench.Text("lblPrinterStatus") = "Printer Status : Job has failed abort. Sending head home")
            bench.WaitFor("the head home", Function() bench.BaseLog().Contains("got 81 head home"))
            bench.Click("cmdStart")
            bench.WaitFor("the white job printing", Function() bench.Text("lblJobStatus1") = "Printing")
            bench.Click("cmdReprinter")
            bench.WaitFor("the abort", Function() bench.StatusShown.Contains("Printer Status : Job has finished aborting and is ready to print again"))
            ' One head-home command comes from the failed abort and one from the abort of the
            ' printing white job.
            Assert.Equal(2, Bench.Count(bench.BaseLog(), "got 81 head home"))
            Assert.Equal({"Shirt1  (2 - color)"}, bench.Jobs("PowerRIP").Select(Function(job) job(0)))
        End Using
    End Sub

    <Fact>
    Public Sub DebugButtonsReleaseTheNextLayerAndReadTheJobs()
        Using bench As New Bench(withBase:=False, jobs:={"Shirt1  (1 - white)", "Shirt1  (2 - color)"})
            bench.WaitFor("the title", Function() bench.Ctl(Of ListBox)("lstJobs").Items.Count = 1)
            ' The debug buttons are hidden, and PerformClick ignores hidden buttons, so they are
            ' made visible first.
            bench.Ctl(Of Button)("cmdTest").Visible = True
            bench.Ctl(Of Button)("cmdRead").Visible = True
            bench.Click("cmdRead")
            Assert.Equal("W: Paused  C: Paused", bench.Text("lblData"))
            ' The test button releases the first job, the white layer, which the next read shows
            ' as Printing.
            bench.Click("cmdTest")
            Assert.Equal("Printing", bench.Jobs("PowerRIP")(0)(1))
            bench.Click("cmdRead")
            Assert.Equal("W: Printing  C: Paused", bench.Text("lblData"))
        End Using
    End Sub

End Class
