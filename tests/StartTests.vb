''' <summary>
''' The start: the window, its log, the queues of the spool folder and the serial port.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub OpensWithQueuesListedAndLogsWithoutBase()
        Using bench As New Bench(withBase:=False)
            ' The title ends with a four-part version number.
            Assert.Matches("^Mod Queue Manager - \d+\.\d+\.\d+\.\d+$", bench.Form.Text)
            Assert.Equal("Queues :  2 found", bench.Text("lblQueue"))
            Assert.Equal(" 1 = PowerRIP", bench.Text("cboQueue1"))
            Assert.Equal("Serial Port COM200 not found.", bench.Text("lblBaseVer"))
            Assert.Contains("Serial Port  Not Found: ", bench.Seen(0))
            Assert.Contains("Starting : " & bench.Form.Text, bench.LogText())
            Assert.Contains("Found saved print queue - PowerRIP", bench.LogText())
        End Using
    End Sub

    <Fact>
    Public Sub AsksForARipQueueWhenThereIsNone()
        ' With R1800 as the only queue, the program asks for a RIP queue and leaves the queue box
        ' empty.
        Using bench As New Bench(queues:={"R1800"})
            Assert.Contains(bench.Seen, Function(box) box.StartsWith("No Queue Found: ") And box.Contains("You need to create a RIP queue."))
            Assert.Equal("", bench.Text("cboQueue1"))
        End Using
    End Sub

    <Fact>
    Public Sub NamesThePrinterOfAnInstance()
        Using bench As New Bench(open:=False)
            ' The program runs as its own process under mono, with argument 2 and the bench's work
            ' folder as its working directory; open:=False keeps the bench from starting a window
            ' of its own.
            Using program As Process = Process.Start(New ProcessStartInfo("mono", """" & Bench.ProgramExe & """ 2") With {.UseShellExecute = False, .WorkingDirectory = bench.Work})
                Try
                    ' Argument 2 names the printer "Printer#2" in the start line of the log.
                    bench.WaitFor("the program's log", Function() bench.LogText().Contains("Starting : Mod Queue Manager - Printer#2  - Version: "))
                    bench.WaitFor("the base read", Function() bench.LogText().Contains("Printer firmware version : MOD1 - 1.0.23"))
                Finally
                    ' Kill runs in Finally so the process ends even if a wait fails.
                    program.Kill()
                End Try
            End Using
        End Using
    End Sub

End Class
