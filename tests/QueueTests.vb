''' <summary>
''' The "Mod Printer" group: the jobs of the chosen queue (spool stand-in) and the print cycle
''' run with the base stand-in.
''' </summary>
Public Class QueueTests

    Private Shared Function Items(ByVal bench As Bench, ByVal name As String) As String()
        Return bench.Ctl(Of ListBox)(name).Items.Cast(Of Object).Select(Function(item) item.ToString()).ToArray()
    End Function

    <Fact>
    Public Sub BuildsTitlesFromTheJobsAndAddsNewOnes()
        ' The bench is built with open:=False so that jobs can be put in the spool folders before
        ' the window starts reading them.
        Using bench As New Bench(queues:={"PowerRIP", "R1800", "Shop"}, open:=False)
            ' The white and color Shirt1 jobs pair into one title and the lone Logo job makes a
            ' second one, so three PowerRIP jobs give two titles; the Shop job belongs to another
            ' queue.
            bench.AddJob("PowerRIP", "Shirt1  (1 - white)")
            bench.AddJob("PowerRIP", "Shirt1  (2 - color)")
            bench.AddJob("PowerRIP", "Logo  (1 - color)")
            bench.AddJob("Shop", "Cap  (1 - white)")
            bench.Open()
            ' Titles are built after opening rather than during it, so the test polls instead of
            ' asserting at once.
            bench.WaitFor("the titles", Function() Items(bench, "lstJobs").Length = 2)
            Assert.Equal({"1   of Shirt1", "1   of Logo"}, Items(bench, "lstJobs"))
            ' This label counts jobs in the queue, which is three here, not the two titles.
            Assert.Equal("3", bench.Text("lblNumJobsQ1"))
            ' A color job of the pair, then one with no white job of its name before it.
            bench.AddJob("PowerRIP", "Cap  (1 - white)")
            bench.AddJob("PowerRIP", "Hat  (2 - color)")
            bench.WaitFor("the new titles", Function() Items(bench, "lstJobs").Length = 4)
            Assert.Equal({"1   of Shirt1", "1   of Logo", "1   of Cap", "1   of Hat"}, Items(bench, "lstJobs"))
            ' The mismatch box comes from the Hat job, which is numbered 2 and colored although no
            ' white Hat job came before it; it is still listed as a title.
            Assert.Contains(bench.Seen, Function(box) box.StartsWith("Queue labeling mismatch: "))
            ' Two jobs at once, the second still spooling: both get their titles once it has spooled.
            bench.AddJob("PowerRIP", "Cup  (1 - white)")
            ' While a job is spooling it carries this placeholder name, and the program logs a
            ' "Wait : " line for it instead of building a title.
            bench.AddJob("PowerRIP", "Remote Downlevel Document")
            bench.WaitFor("the spooling job", Function() bench.LogText().Contains("Wait : Remote Downlevel Document"))
            ' Each job is a .job file in the queue's spool folder whose first line is the document
            ' name, so the placeholder job is found by its text.
            Dim spooling As String = Directory.GetFiles(Path.Combine(bench.Work, "spool", "PowerRIP"), "*.job").First(Function(f) File.ReadAllText(f).StartsWith("Remote"))
            ' Rewriting the file with a real name and a status line stands in for spooling
            ' finishing.
            File.WriteAllText(spooling, "Mug  (1 - color)" & vbLf & "Paused" & vbLf)
            ' Skip(4) checks only the titles added after the four earlier ones; Cup and Mug have
            ' different names, so each becomes its own title.
            bench.WaitFor("the titles of both", Function() Items(bench, "lstJobs").Skip(4).SequenceEqual({"1   of Cup", "1   of Mug"}))
            ' Index 2 selects the Shop queue; its job count is asserted at once, but its title
            ' list is refreshed later and must be waited for.
            bench.Ctl(Of ComboBox)("cboQueue1").SelectedIndex = 2
            Assert.Equal("1", bench.Text("lblNumJobsQ1"))
            bench.WaitFor("the other queue's title", Function() Items(bench, "lstJobs").SequenceEqual({"1   of Cap"}))
        End Using
    End Sub

    <Fact>
    Public Sub FollowsJobStatusAndTheOnlineState()
        Using bench As New Bench(withBase:=False, open:=False)
            ' The third argument sets the job's status, which is shown on the label for its color.
            bench.AddJob("PowerRIP", "Shirt1  (1 - white)", "Error")
            bench.AddJob("PowerRIP", "Shirt1  (2 - color)", "Printed")
            bench.Open()
            bench.WaitFor("online", Function() bench.Text("lblOnline") = "ONLINE")
            bench.WaitFor("white in error", Function() bench.Text("lblJobStatus1") = "Error")
            bench.WaitFor("color printed", Function() bench.Text("lblJobStatus2") = "Printed")
            Assert.Contains("ERROR : White Print Queue Status", bench.LogText())
            ' An empty file named "paused" in the queue's spool folder pauses the queue, and the
            ' color job's label follows.
            File.WriteAllText(Path.Combine(bench.Work, "spool", "PowerRIP", "paused"), "")
            bench.WaitFor("the queue paused", Function() bench.Text("lblJobStatus2") = "Paused")
            ' An "offline" file takes the queue offline; deleting it below brings it back online.
            File.WriteAllText(Path.Combine(bench.Work, "spool", "PowerRIP", "offline"), "")
            bench.WaitFor("offline", Function() bench.Text("lblOnline") = "OFFLINE")
            Assert.Equal("Offline", bench.Text("lblJobStatus1"))
            File.Delete(Path.Combine(bench.Work, "spool", "PowerRIP", "offline"))
            bench.WaitFor("online again", Function() bench.Text("lblOnline") = "ONLINE")
        End Using
    End Sub

    <Fact>
    Public Sub CopiesSetTheCountsOfTheSelectedTitle()
        ' Passing jobs adds them and opens the window in one step.
        Using bench As New Bench(withBase:=False, jobs:={"Shirt1  (1 - white)", "Shirt1  (2 - color)", "Logo  (1 - color)"})
            bench.WaitFor("the titles", Function() Items(bench, "lstJobs").Length = 2)
            ' Setting copies to 3 sets both layer counts of the selected first title and its list
            ' text, and the next layer to print is white.
            bench.Ctl(Of NumericUpDown)("numCopies").Value = 3
            Assert.Equal(3D, bench.Ctl(Of NumericUpDown)("numWhiteCnt").Value)
            Assert.Equal(3D, bench.Ctl(Of NumericUpDown)("numColorCnt").Value)
            Assert.Equal("3   of Shirt1", Items(bench, "lstJobs")(0))
            Assert.True(bench.Ctl(Of RadioButton)("optNextWhite").Checked)
            ' Logo has only a color job, so selecting it gives a white count of 0, a color count
            ' of 1, makes color the next layer and shows the job in the color job box.
            bench.Ctl(Of ListBox)("lstJobs").SelectedIndex = 1
            Assert.Equal(0D, bench.Ctl(Of NumericUpDown)("numWhiteCnt").Value)
            Assert.Equal(1D, bench.Ctl(Of NumericUpDown)("numColorCnt").Value)
            Assert.True(bench.Ctl(Of RadioButton)("optNextColor").Checked)
            Assert.Equal("Logo  (1 - color)", bench.Text("cboJobInQ2"))
        End Using
    End Sub

    <Fact>
    Public Sub RunsAProductionRun()
        Using bench As New Bench(jobs:={"Shirt1  (1 - white)", "Shirt1  (2 - color)", "Logo  (1 - color)"})
            bench.WaitConnected()
            ' With two copies, each layer count falls from 2 to 1 after one shirt, as asserted
            ' below.
            bench.Ctl(Of NumericUpDown)("numCopies").Value = 2
            ' First shirt of Shirt1: white, then color, then another shirt of the title.
            bench.Click("cmdStart")
            bench.WaitFor("the white job released", Function() bench.Jobs("PowerRIP")(0)(1) = "Printing")
            Assert.Contains("got 153 7 job data layer 1 title Shirt1", bench.BaseLog())
            bench.WaitFor("the color layer", Function() bench.BaseLog().Contains("got 65 next layer"))
            ' The white count has dropped from 2 to 1 once the color layer is asked for.
            Assert.Equal(1D, bench.Ctl(Of NumericUpDown)("numWhiteCnt").Value)
            bench.WaitFor("the color job released", Function() bench.Jobs("PowerRIP")(1)(1) = "Printing")
            Assert.Contains("got 153 7 job data layer 2 title Shirt1", bench.BaseLog())
            bench.WaitFor("another shirt", Function() bench.BaseLog().Contains("got 66 shirt done"))
            Assert.Equal(1D, bench.Ctl(Of NumericUpDown)("numColorCnt").Value)
            ' Second shirt: the printed white job is restarted; then on to the next title.
            bench.WaitFor("home", Function() bench.Text("cmdStart") = "Start" And bench.Ctl(Of ComboBox)("cboAHDmode").Enabled)
            bench.Click("cmdStart")
            ' On the second shirt the white job has already printed, so it is restarted rather
            ' than released anew.
            bench.WaitFor("the white job restarted", Function() bench.Jobs("PowerRIP")(0)(1) = "Printing, Restarted")
            ' The third argument gives this wait a longer limit than the default.
            bench.WaitFor("the next title", Function() bench.BaseLog().Contains("got 70 5 shirt done layer 2 title Logo"), 30)
            ' Once Shirt1's copies are used up, the selection moves on to Logo at index 1.
            Assert.Equal(1, bench.Ctl(Of ListBox)("lstJobs").SelectedIndex)
            ' The last title, then the run is finished.
            bench.WaitFor("home", Function() bench.Ctl(Of ComboBox)("cboAHDmode").Enabled)
            bench.Click("cmdStart")
            bench.WaitFor("the logo released", Function() bench.Jobs("PowerRIP")(2)(1) = "Printing")
            bench.WaitFor("the run finished", Function() bench.Seen.Any(Function(box) box.StartsWith("Production Run Finished: ")), 20)
            Assert.Contains("got 70 7 shirt done layer 1 title Shirt1", bench.BaseLog())
            ' After the run finishes, both layers are shown as stopped.
            Assert.Equal("Stopped", bench.Text("lblJobStatus1"))
            Assert.Equal("Stopped", bench.Text("lblJobStatus2"))
        End Using
    End Sub

    <Fact>
    Public Sub TimedPassModeCountsThePassTimeDown()
        Using bench As New Bench(jobs:={"Shirt1  (1 - white)", "Shirt1  (2 - color)"})
            bench.WaitConnected()
            ' Index 2 of cboPass selects the timed pass mode, and a pass time of 3 is set.
            bench.Ctl(Of ComboBox)("cboPass").SelectedIndex = 2
            bench.Ctl(Of NumericUpDown)("numPassTime").Value = 3
            bench.WaitBaseGot("got 88 pass mode")
            bench.Click("cmdStart")
            bench.WaitFor("the pass time asked", Function() bench.BaseLog().Contains("push 114"))
            bench.WaitFor("the pass time sent", Function() bench.BaseLog().Contains("got 3 pass time"))
            Dim bar As ProgressBar = bench.Ctl(Of ProgressBar)("prgPassTime")
            ' The progress bar's maximum equals the pass time of 3, and it counts down to 0 before
            ' the color job is released.
            Assert.Equal(3, bar.Maximum)
            bench.WaitFor("the count down", Function() bar.Value = 0)
            bench.WaitFor("the color job released", Function() bench.Jobs("PowerRIP")(1)(1) = "Printing", 10)
        End Using
    End Sub

    <Fact>
    Public Sub StopHoldsALayerAndPlayReleasesIt()
        Using bench As New Bench(jobs:={"Shirt1  (1 - white)", "Shirt1  (2 - color)"})
            bench.WaitConnected()
            ' Stopping white sets its label at once, before any print starts.
            bench.Click("cmdStopWht")
            Assert.Equal("Stopped", bench.Text("lblJobStatus1"))
            bench.Click("cmdStart")
            bench.WaitFor("the ready held", Function() bench.Text("lblPrinterStatus") = "Printer Status : Queue is stopped")
            ' With white stopped, Start holds the white job as Paused rather than releasing it.
            Assert.Equal("Paused", bench.Jobs("PowerRIP")(0)(1))
            ' The base's print ready waits for the printer: no layer is released, so no done.
            bench.Pump(4)
            Assert.DoesNotContain("push 105", bench.BaseLog())
            ' The first play click only changes the white label from Stopped to Paused.
            bench.Click("cmdNextWht")
            Assert.Equal("Paused", bench.Text("lblJobStatus1"))
            ' The queued Cancel answers the confirmation raised by the next click, so the job
            ' stays paused.
            bench.Answers.Enqueue(AddressOf Bench.Cancel)
            bench.Click("cmdNextWht")
            Assert.Equal("Paused", bench.Jobs("PowerRIP")(0)(1))
            ' With no queued answer, this confirmation lets the print go ahead, the job is
            ' released and the forced release is logged.
            bench.Click("cmdNextWht")
            Assert.Contains(bench.Seen, Function(box) box.StartsWith("Print Confirmation: ") And box.Contains("Do you want to print anyway?"))
            Assert.Equal("Printing", bench.Jobs("PowerRIP")(0)(1))
            Assert.Contains("User forced white job release with 'play' button.", bench.LogText())
            bench.WaitFor("the white layer done", Function() bench.StatusShown.Contains("Printer Status : White Layer Done"))
        End Using
    End Sub

    <Fact>
    Public Sub DeletesRefreshesAndCancelsTitles()
        ' Four jobs give three titles: Shirt1 (a pair), Logo and Cap.
        Using bench As New Bench(withBase:=False, jobs:={"Shirt1  (1 - white)", "Shirt1  (2 - color)", "Logo  (1 - color)", "Cap  (1 - white)"})
            bench.WaitFor("the titles", Function() Items(bench, "lstJobs").Length = 3)
            ' Deleting the selected first title removes both Shirt1 jobs from the spool as well as
            ' from the list.
            bench.Click("cmdDeleteTitle")
            Assert.Equal({"1   of Logo", "1   of Cap"}, Items(bench, "lstJobs"))
            Assert.Equal({"Logo  (1 - color)", "Cap  (1 - white)"}, bench.Jobs("PowerRIP").Select(Function(job) job(0)))
            bench.Ctl(Of ListBox)("lstJobs").SelectedIndex = 1
            Assert.Equal("Cap  (1 - white)", bench.Text("cboJobInQ1"))
            bench.Ctl(Of NumericUpDown)("numCopies").Value = 4
            ' Reset puts the counts back to 1, so the 4 set just before no longer shows.
            bench.Click("cmdReset")
            Assert.Equal({"1   of Logo", "1   of Cap"}, Items(bench, "lstJobs"))
            bench.Click("cmdCancelAll")
            Assert.Empty(Items(bench, "lstJobs"))
            Assert.Empty(bench.Jobs("PowerRIP"))
            ' Cancel All empties the list and the spool at once, but the job count label is
            ' updated later.
            bench.WaitFor("the count of an empty queue", Function() bench.Text("lblNumJobsQ1") = "0")
        End Using
    End Sub

    <Fact>
    Public Sub ClosingSavesTheQueueAndCountsForTheNextStart()
        Using bench As New Bench(queues:={"PowerRIP", "R1800", "Shop"}, withBase:=False, open:=False)
            bench.AddJob("Shop", "Shirt1  (1 - white)")
            bench.AddJob("Shop", "Logo  (1 - color)")
            bench.Open()
            bench.Ctl(Of ComboBox)("cboQueue1").SelectedIndex = 2
            bench.WaitFor("the titles", Function() Items(bench, "lstJobs").Length = 2)
            bench.Ctl(Of ListBox)("lstJobs").SelectedIndex = 1
            bench.Ctl(Of NumericUpDown)("numCopies").Value = 5
            ' Closing writes counters.dat under the work folder's "C:" folder.
            bench.Form.Close()
            ' The six expected bytes begin 2, 1, 5, the same values as the selected queue index
            ' and the two titles' copy counts set above.
            Assert.Equal({2, 1, 5, 0, 0, 0}, File.ReadAllBytes(Path.Combine(bench.Work, "C:", "qman", "counters.dat")).Select(Function(b) CInt(b)))
            bench.Open()
            ' The saved index 2 comes back as the third queue, shown as " 3 = Shop".
            Assert.Equal(" 3 = Shop", bench.Text("cboQueue1"))
            bench.WaitFor("the titles", Function() Items(bench, "lstJobs").Length = 2)
            Assert.Equal({"1   of Shirt1", "5   of Logo"}, Items(bench, "lstJobs"))
            Assert.Contains("Found saved print queue - Shop", bench.LogText())
            ' With the counts cleared there is nothing to remember.
            bench.Click("cmdReset")
            bench.Form.Close()
            ' After Reset clears the counts, closing leaves no counters.dat.
            Assert.False(File.Exists(Path.Combine(bench.Work, "C:", "qman", "counters.dat")))
        End Using
    End Sub

End Class
