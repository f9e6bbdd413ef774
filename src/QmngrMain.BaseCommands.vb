' Sends commands to a print base over a serial port and keeps the form's job list and print-queue
' selection in step with it. Most UI handlers either write a command byte at once through
' SendByte, or set a request flag such as bCmdSetParameter, bCmdSetAHDgap or bCmdGetAutoCleanTime
' (with cParameterToSend) for other code to act on. AdvanceToNextJob picks the next title that
' still has copies to print and tells the base its name in a length-prefixed, checksummed frame
' built by SendMessage. FindQueues lists the system print queues, fills the combo boxes and picks
' the active and nozzle-check queues. Every send shares TXbuffer and reloads nCntCheckPort to 20,
' and bBlockCombo lets one combo change pass without sending anything.
Imports ModFileAccess
Imports ModPrinterUtility.ModUtility
Imports ModSystemSettings
Imports System.Drawing.Printing
Imports System.IO.Ports
Imports System.Printing
Imports System.Threading

Partial Public Class QmngrMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves nTitleSelected forward to the next title whose white or color job still has a
    ''' Countdown above zero. If it runs past the last title, it wraps to title 0, reloads both
    ''' countdowns from NumCopies, and chooses the first release. It then notifies the base and,
    ''' after a wrap with several titles, stops both queues.
    ''' </summary>
    Private Sub AdvanceToNextJob()
        Dim bSearching As Boolean = True
        Dim nLen, n As Integer

        lblDebug.Text &= "A"
        My.Computer.FileSystem.WriteAllText(LogFileName, " * Advance to next job" & vbCrLf, True)
        If nNumberOfTitles > 0 Then
            ' The loop stops at the first title with copies left, or at the end of the list.
            ' Example: with 3 titles and nTitleSelected = 0, titles 1 and 2 are checked; if
            ' neither has a countdown, the next pass resets to 0.
            Do While bSearching
                If nTitleSelected < nNumberOfTitles - 1 Then
                    nTitleSelected += 1
                    If JobTitles(nTitleSelected).WhiteJob >= 0 Then
                        If JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown > 0 Then bSearching = False
                    End If
                    If JobTitles(nTitleSelected).ColorJob >= 0 Then
                        If JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown > 0 Then bSearching = False
                    End If
                Else
                    nTitleSelected = 0
                    bSearching = False
                End If
            Loop

            ' The loop always increments before it stops, so 0 here means the list wrapped. When a
            ' later title was found, only the list selection changes and NextRelease keeps its
            ' previous value.
            If nTitleSelected > 0 Then
                lstJobs.SelectedIndex = nTitleSelected
                lblDebug.Text &= "N"
            Else
                lblDebug.Text &= "R"
                NextRelease = Q_UNDETERMINED
                optNextWhite.Checked = False
                optNextColor.Checked = False
                nTitleSelected = 0
                lstJobs.SelectedIndex = nTitleSelected
                ' White is tested after color, so a title with both jobs ends with NextRelease =
                ' Q_WHITE and both option buttons checked. Each countdown is loaded from its
                ' spinner once NumCopies has been written to that spinner.
                If JobTitles(nTitleSelected).ColorJob >= 0 Then
                    numColorCnt.Value = JobTitles(nTitleSelected).NumCopies
                    JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown = CInt(numColorCnt.Value)
                    NextRelease = Q_COLOR
                    optNextColor.Checked = True
                End If
                If JobTitles(nTitleSelected).WhiteJob >= 0 Then
                    numWhiteCnt.Value = JobTitles(nTitleSelected).NumCopies
                    JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = CInt(numWhiteCnt.Value)
                    NextRelease = Q_WHITE
                    optNextWhite.Checked = True
                End If
            End If

            ' Frame layout: byte 0 is the command, byte 1 is the title length plus one, byte 2 is
            ' the release queue, and bytes 3 on hold the title, cut to 20 characters. Example:
            ' title "ABC" gives nLen 3, then 4 in byte 1, and SendMessage(5) sends bytes 0..5
            ' followed by a checksum in byte 6.
            If NextRelease <> Q_UNDETERMINED Then
                lblDebug.Text &= "F"
                TXbuffer(0) = CMD_SHIRT_DONE_W_NAME
                TXbuffer(2) = CByte(NextRelease)
                nLen = Len(JobTitles(nTitleSelected).ImageTitle)
                If nLen > 20 Then nLen = 20
                For n = 1 To nLen
                    ' Each character goes out as its Asc code in a single byte.
                    TXbuffer(n + 2) = CByte(Asc(Mid(JobTitles(nTitleSelected).ImageTitle, n, 1)))
                Next
                nLen += 1
                TXbuffer(1) = CByte(nLen)
                SendMessage(CByte(nLen + 1))
            Else
                ' With no release chosen, only the bare command byte is sent, with no title.
                SendByte(CMD_SHIRT_DONE, False)
            End If

            ' A run with a single title just restarts silently. With more titles, both queues are
            ' shown as stopped, the bIgnorePrintReady flags are set and the ready-received flags
            ' are cleared before the user is asked to re-enable them.
            If nTitleSelected = 0 Then
                If nNumberOfTitles > 1 Then
                    lblJobStatus1.BackColor = Color.Red
                    lblJobStatus1.ForeColor = Color.White
                    lblJobStatus1.Text = "Stopped"
                    bIgnorePrintReadyP1 = True
                    bReadyReceivedP1 = False
                    lblJobStatus2.BackColor = Color.Red
                    lblJobStatus2.ForeColor = Color.White
                    lblJobStatus2.Text = "Stopped"
                    bIgnorePrintReadyP2 = True
                    bReadyReceivedP2 = False
                    MsgBox("Re-enable both queues to print this production run again.", , "Production Run Finished")
                End If
            End If
        End If
    End Sub

    Private Sub lblPrinterStatus_Click(sender As Object, e As EventArgs) Handles lblPrinterStatus.Click

    End Sub

    ''' <summary>
    ''' Writes one byte only while bPortOpen is true; otherwise it does nothing. When a reply is
    ''' expected, nStatusMessage is set to &amp;HFF before the write. It overwrites TXbuffer(0), so
    ''' it must not run while a frame is being assembled in TXbuffer.
    ''' </summary>
    Private Sub SendByte(ByVal ByteToSend As Byte, ByVal responseExpected As Boolean)
        If bPortOpen Then
            nCntCheckPort = 20
            If responseExpected Then
                nStatusMessage = &HFF
                End If
            TXbuffer(0) = ByteToSend
            SerialPortBase.Write(TXbuffer, 0, 1)
        End If
    End Sub

    ''' <summary>
    ''' Writes TXbuffer(0) through TXbuffer(numBytesToSend) one byte at a time with a 1 ms pause
    ''' after each, then appends a checksum. It does not test bPortOpen itself. Only bytes
    ''' 1..numBytesToSend go into the checksum, not the command byte.
    ''' </summary>
    Private Sub SendMessage(ByVal numBytesToSend As Byte)
        Dim nCalcChkSum As Integer = 0

        nCntCheckPort = 20
        SerialPortBase.Write(TXbuffer, 0, 1)            '(here byte 0 = number of bytes)
        Thread.Sleep(1)
        For n = 1 To numBytesToSend
            nCalcChkSum += TXbuffer(n)
            SerialPortBase.Write(TXbuffer, n, 1)
            Thread.Sleep(1) 'only needed on 1core powerbook
        Next
        ' The checksum is the two's complement of the sum, so the covered bytes plus the checksum
        ' total 0 mod 256. Example: a sum of 300 gives 300 mod 256 = 44, so the checksum is 212,
        ' and 44 + 212 = 256. A sum that is an exact multiple of 256 gives 0.
        If nCalcChkSum > 255 Then nCalcChkSum = nCalcChkSum Mod 256
        If nCalcChkSum <> 0 Then nCalcChkSum = 256 - nCalcChkSum
        TXbuffer(numBytesToSend + 1) = CByte(nCalcChkSum)
        SerialPortBase.Write(TXbuffer, numBytesToSend + 1, 1)
    End Sub

    ''' <summary>
    ''' Mirrors SendMessage's scheme: it adds RXbuffer(0) through RXbuffer(numBytesToReceive - 1),
    ''' which must include the trailing checksum byte, and passes when the total is 0 mod 256. A
    ''' count of 0 passes trivially, and the Byte parameter limits a check to 255 bytes.
    ''' </summary>
    Private Function VerifyChkSum(ByVal numBytesToReceive As Byte) As Boolean
        Dim BytesReceived As Byte = 0
        Dim CalcChkSum As Integer = 0

        Do While BytesReceived < numBytesToReceive
            CalcChkSum += RXbuffer(BytesReceived)
            BytesReceived += 1
        Loop
        If CalcChkSum Mod 256 = 0 Then  'zero = verified.....sort of kind of kludge
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' While transmitting is allowed, the new index is saved in nLastPassMode even when bBlockCombo
    ''' swallows the event; otherwise the matching pass-mode parameter is queued. Only timed mode
    ''' (index 2) shows the pass-time controls. While transmitting is not allowed, the only change
    ''' kept is leaving rapid mode (1); any other change is undone.
    ''' </summary>
    Private Sub cboPass_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboPass.SelectedIndexChanged
        If bTXavailable Then
            nLastPassMode = cboPass.SelectedIndex
            If bBlockCombo Then
                bBlockCombo = False
            Else

                Select Case cboPass.SelectedIndex
                    Case 0
                        lblPassTime.Visible = False
                        numPassTime.Visible = False
                        prgPassTime.Visible = False
                        cParameterToSend = CMD_PASS_MODE_DUAL_MANUAL
                        bCmdSetParameter = True
                        My.Computer.FileSystem.WriteAllText(LogFileName, "User changed pass mode to : Dual Manual" & vbCrLf, True)
                    Case 1
                        lblPassTime.Visible = False
                        numPassTime.Visible = False
                        prgPassTime.Visible = False
                        cParameterToSend = CMD_PASS_MODE_DUAL_RAPID
                        bCmdSetParameter = True
                        My.Computer.FileSystem.WriteAllText(LogFileName, "User changed pass mode to : Dual Rapid" & vbCrLf, True)
                    Case 2
                        lblPassTime.Visible = True
                        numPassTime.Visible = True
                        prgPassTime.Visible = True
                        cParameterToSend = CMD_PASS_MODE_DUAL_TIMED
                        bCmdSetParameter = True
                        My.Computer.FileSystem.WriteAllText(LogFileName, "User changed pass mode to : Dual Timed" & vbCrLf, True)
                End Select
            End If
        Else
            bPassModeChanged = True      'need to let us know so if we go to sec pass we kick out
            ' Leaving rapid mode keeps the new index but does not update nLastPassMode, and it is
            ' only logged, not sent.
            If nLastPassMode = 1 And cboPass.SelectedIndex <> 1 Then
                lblDebug.Text &= "+"
                My.Computer.FileSystem.WriteAllText(LogFileName, "User ditched rapid 2 pass after pressing go." & vbCrLf, True)
            Else
                ' Setting the index raises this handler again with bTXavailable still false. That
                ' nested call sets the same index, which raises no further event, so the revert
                ' ends there.
                cboPass.SelectedIndex = nLastPassMode
            End If
        End If
    End Sub


    ''' <summary>
    ''' Uses the same pattern as the pass-mode handler: bBlockCombo swallows one event, and
    ''' otherwise the mode is queued through cParameterToSend and bCmdSetParameter. There is no
    ''' bTXavailable gate here.
    ''' </summary>
    Private Sub cboAHDmode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAHDmode.SelectedIndexChanged
        If bBlockCombo Then
            bBlockCombo = False
        Else
            Select Case cboAHDmode.SelectedIndex
                Case 0
                    cParameterToSend = CMD_AHD_MODE_MANUAL
                    bCmdSetParameter = True
                    My.Computer.FileSystem.WriteAllText(LogFileName, "User changed AHD mode to : Manual" & vbCrLf, True)
                Case 1
                    cParameterToSend = CMD_AHD_MODE_SEMIAUTO
                    bCmdSetParameter = True
                    My.Computer.FileSystem.WriteAllText(LogFileName, "User changed AHD mode to : SemiAutomatic" & vbCrLf, True)
                Case 2
                    cParameterToSend = CMD_AHD_MODE_NORMAL
                    bCmdSetParameter = True
                    My.Computer.FileSystem.WriteAllText(LogFileName, "User changed AHD mode to : Automatic" & vbCrLf, True)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Index 0 forces sleep mode, index 14 sends "never", and any other index writes a three-byte
    ''' frame directly. Nothing is sent while the port is closed. Each branch sets
    ''' ReceivedBytesThreshold to 1 so that DataReceived fires for each reply byte.
    ''' </summary>
    Private Sub cboAutoClean_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboAutoClean.SelectedIndexChanged

        If cboAutoClean.SelectedIndex < 0 Then Exit Sub   'why? since options change when current time odd numbered can't happen?
        If bBlockCombo Then
            bBlockCombo = False
        Else
            If bPortOpen Then
                If cboAutoClean.SelectedIndex = 0 Then
                    SerialPortBase.ReceivedBytesThreshold = 1
                    SendByte(CMD_FORCE_SLEEP_MODE, False)
                    bCmdGetAutoCleanTime = True         'because startup will read this
                    My.Computer.FileSystem.WriteAllText(LogFileName, "User forced sleep mode." & vbCrLf, True)
                Else
                    ' Index 14 is the "NEVER" entry.
                    If cboAutoClean.SelectedIndex = 14 Then 'Never
                        SerialPortBase.ReceivedBytesThreshold = 1
                        SendByte(CMD_AUTO_CLEAN_TIME_NEVER, False)
                        My.Computer.FileSystem.WriteAllText(LogFileName, "User changed auto-clean to : NEVER" & vbCrLf, True)
                    Else
                        SerialPortBase.ReceivedBytesThreshold = 1
                        '4,116,n,256-n with n being integer value corresponding to combo line number
                        TXbuffer(0) = CMD_SET_AUTO_CLEAN_TIME
                        ' The value sent is the combo index plus 3, with a checksum equal to 256
                        ' minus that value, so the two bytes add to 256. Example: index 5 sends 8
                        ' and then 248, and index 1 sends 4 and then 252.
                        TXbuffer(1) = CByte(cboAutoClean.SelectedIndex + 3)
                        TXbuffer(2) = CByte(256 - TXbuffer(1))
                        SerialPortBase.Write(TXbuffer, 0, 3) 'only one number is described in the documentation
                        My.Computer.FileSystem.WriteAllText(LogFileName, "User changed auto-clean to : " & Str(TXbuffer(1)) & vbCrLf, True)
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' With the port closed, a click only opens the port and sends no start. With it open, the
    ''' start goes out only when bTXavailable is true.
    ''' </summary>
    Private Sub cmdStart_Click(sender As Object, e As EventArgs) Handles cmdStart.Click
        If bPortOpen Then
            SerialPortBase.ReceivedBytesThreshold = 1
            If bTXavailable Then
                SendByte(CMD_REMOTE_START, False)
                My.Computer.FileSystem.WriteAllText(LogFileName, "Remote Start" & vbCrLf, True)
            End If
        Else
            OpenBasePort()          'this costs .8 seconds but lets us use a da start button
        End If
    End Sub

    ''' <summary>
    ''' The value is stored in cAHDgap at once, but the request flag is raised only when tmrAHDgap
    ''' fires 5 seconds later. Whatever cAHDgap holds at that moment is what the flag refers to.
    ''' </summary>
    Private Sub numAHDgap_ValueChanged(sender As Object, e As EventArgs) Handles numAHDgap.ValueChanged
        cAHDgap = CByte(numAHDgap.Value)
        tmrAHDgap.Interval = 5000
        tmrAHDgap.Enabled = True
    End Sub

    ''' <summary>
    ''' This is a one-shot timer that disables itself on every tick. If the port is closed when it
    ''' fires, no request is raised and the change is dropped.
    ''' </summary>
    Private Sub tmrAHDgap_Tick(sender As Object, e As EventArgs) Handles tmrAHDgap.Tick
        If bPortOpen Then
            bCmdSetAHDgap = True
            My.Computer.FileSystem.WriteAllText(LogFileName, "User changed AHD gap to : " & Str(cAHDgap) & vbCrLf, True)
        End If
        tmrAHDgap.Enabled = False
    End Sub

    ''' <summary>
    ''' SendByte does nothing while the port is closed, but the log entry is still written.
    ''' </summary>
    Private Sub cmdAutoLevel_Click(sender As Object, e As EventArgs) Handles cmdAutoLevel.Click
        SerialPortBase.ReceivedBytesThreshold = 1
        SendByte(CMD_AHD_AUTOLEVEL, False)
        My.Computer.FileSystem.WriteAllText(LogFileName, "User ran Auto-level." & vbCrLf, True)
    End Sub

    Private Sub cmdTestAHD_Click(sender As Object, e As EventArgs) Handles cmdTestAHD.Click
        MsgBox("Go watch the printer LCD after pressing OK.", , "Measure Beam Spacing")
        SerialPortBase.ReceivedBytesThreshold = 1
        SendByte(CMD_MEASURE_BEAM_SPACE, False)     'causes printer to print four letters in same spot with adequate spacing
        My.Computer.FileSystem.WriteAllText(LogFileName, "User ran Test AHD." & vbCrLf, True)
    End Sub

    ''' <summary>
    ''' The flag is set before the byte is sent, so it is already true whenever the base replies.
    ''' </summary>
    Private Sub cmdNozzleCheck_Click(sender As Object, e As EventArgs) Handles cmdNozzleCheck.Click
        ' The base's print ready then sends the check pattern to the nozzle-check queue (STATUS_PRINT_READY).
        bNozzleCheckInProgress = True
        SerialPortBase.ReceivedBytesThreshold = 1
        SendByte(CMD_DO_NOZZLE_CHECK, False)
        My.Computer.FileSystem.WriteAllText(LogFileName, "User ran Nozzle Check." & vbCrLf, True)
    End Sub

    Private Sub cboMaintenence_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMaintenence.SelectedIndexChanged
        ' Index 0 is the heading "Maintenance", not a function.
        cmdMaintainGo.Enabled = cboMaintenence.SelectedIndex > 0
    End Sub

    ''' <summary>
    ''' The function is chosen by the item's text, so these strings must match the combo entries
    ''' exactly. Nothing happens while bTXavailable is false.
    ''' </summary>
    Private Sub cmdMaintainGo_Click(sender As Object, e As EventArgs) Handles cmdMaintainGo.Click
        If bTXavailable Then
            Select Case cboMaintenence.Text
                Case "Cleaning Cycle"
                    SerialPortBase.ReceivedBytesThreshold = 1
                    SendByte(CMD_START_CLEANING_CYCLE, False)
                    My.Computer.FileSystem.WriteAllText(LogFileName, "User started a Cleaning Cycle." & vbCrLf, True)
                Case "Wiper Clean"
                    SerialPortBase.ReceivedBytesThreshold = 1
                    SendByte(CMD_WIPER_CLEAN_FUNCTION, False)
                    My.Computer.FileSystem.WriteAllText(LogFileName, "User ran Wiper Clean." & vbCrLf, True)
                Case Else
                    ' The base has no command for the other functions.
                    lblPrinterStatus.Text = "Printer Status : " & cboMaintenence.Text & " is not available"
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Counts nSecondPassTimer down by one per tick, shows it in prgPassTime, and stops the timer
    ''' when it reaches 0. The value must stay within the progress bar's range.
    ''' </summary>
    Private Sub tmrPass_Tick(sender As Object, e As EventArgs) Handles tmrPass.Tick
        If 0 < nSecondPassTimer Then
            nSecondPassTimer -= 1
            If nSecondPassTimer = 0 Then tmrPass.Enabled = False
            prgPassTime.Value = nSecondPassTimer
        End If
    End Sub


    ''' <summary>
    ''' Choosing queue 1 also points ActivePrintQue2 at the same queue, so cboQueue2 must be changed
    ''' afterwards to separate them. It also restarts queue polling at 1-second intervals.
    ''' </summary>
    Private Sub cboQueue1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboQueue1.SelectedIndexChanged

        ActivePrintQue1 = Queues(cboQueue1.SelectedIndex)
        lblNumJobsQ1.Text = ActivePrintQue1.NumberOfJobs
        ActivePrintQue2 = Queues(cboQueue1.SelectedIndex)
        lblNumJobsQ2.Text = ActivePrintQue1.NumberOfJobs
        tmrQueue.Interval = 1000    'slow down checks for job changes

        tmrQueue.Enabled = True

    End Sub

    Private Sub cboQueue2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboQueue2.SelectedIndexChanged

        ActivePrintQue2 = Queues(cboQueue2.SelectedIndex)
        lblNumJobsQ2.Text = ActivePrintQue2.NumberOfJobs


    End Sub

    ''' <summary>
    ''' Enumerates the print server's queues into Queues and QueueNames, skipping null entries, so
    ''' indexes stay packed. Queues must hold as many entries as the system has. It then restores
    ''' the saved queue and nozzle-check queue by substring match, or falls back to known queue
    ''' names.
    ''' </summary>
    Private Sub FindQueues()
        'get count of existing queues - alas, microsoft says this call may be inefficient and it is a pain!
        Dim cnt As Integer = 0
        My.Computer.FileSystem.WriteAllText(LogFileName, "Find Queues" & vbCrLf, True)


        For Each pq In PS.GetPrintQueues()          'may take a while
            If pq Is Nothing Then
                My.Computer.FileSystem.WriteAllText(LogFileName, "Void queue at index " & Str(cnt) & vbCrLf, True)
            Else
                Queues(cnt) = pq                            'add new object to array
                QueueNames(cnt) = pq.Name
                cnt += 1
            End If
        Next
        nNumQueues = cnt
        lblQueue.Text = "Queues : " & Str(nNumQueues) & " found"
        My.Computer.FileSystem.WriteAllText(LogFileName, "Found " & Str(nNumQueues) & " queues in the system, ", True)
        cboQueue1.Items.Clear()
        cboQueue2.Items.Clear()
        ActiveQue1index = -1
        ActiveNCQindex = -1
        For cnt = 0 To nNumQueues - 1                   'index queues and populate gui combolists
            cboQueue1.Items.Add(Str(cnt + 1) & " = " & QueueNames(cnt))
            cboQueue2.Items.Add(Str(cnt + 1) & " = " & QueueNames(cnt))
            frmConfigDialog.cboNozzleCheckQ.Items.Add(Str(cnt + 1) & " = " & QueueNames(cnt))
            ' InStr matches substrings and there is no early exit, so the last queue whose name
            ' contains the saved name wins. Queue 1 and queue 2 always get the same index here.
            If InStr(QueueNames(cnt), sSavedQueueName1) Then
                ActiveQue1index = cnt                   'there is a queue we used last time!
                ActiveQue2index = cnt
            End If
            If InStr(QueueNames(cnt), sSavedNozzleCheckQ) Then
                ActiveNCQindex = cnt             'there is a queue we used for nozzle check
            End If
        Next
        My.Computer.FileSystem.WriteAllText(LogFileName, "and populated queue select. " & vbCrLf, True)

        If ActiveQue1index < 0 Then                     'no saved queue, look for "Breeze"
            My.Computer.FileSystem.WriteAllText(LogFileName, "No saved queue so looking for RIP queue." & vbCrLf, True)
            ' The RIP fallback takes the first queue containing either name, checking
            ' "C-BreezeOutputQueue" before "PowerRIP" for each queue.
            For cnt = 0 To nNumQueues - 1
                If InStr(QueueNames(cnt), "C-BreezeOutputQueue") Then
                    ActiveQue1index = cnt
                    ActiveQue2index = cnt
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Found c-breeze" & vbCrLf, True)
                    Exit For
                End If
                If InStr(QueueNames(cnt), "PowerRIP") Then
                    ActiveQue1index = cnt
                    ActiveQue2index = cnt
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Found powerrip" & vbCrLf, True)
                    Exit For
                End If
            Next
        Else
            My.Computer.FileSystem.WriteAllText(LogFileName, "      Found saved print queue - " & sSavedQueueName1 & vbCrLf, True)
        End If

        If ActiveNCQindex < 0 Then                     'no saved nozzlecheckQ, look for r1800
            My.Computer.FileSystem.WriteAllText(LogFileName, "No saved NozzleCheck queue so looking for R1800." & vbCrLf, True)
            ' This search has no Exit For, so the last queue containing "R1800" is used.
            For cnt = 0 To nNumQueues - 1
                If InStr(QueueNames(cnt), "R1800") Then
                    ActiveNCQindex = cnt
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Found" & vbCrLf, True)
                End If
            Next
        Else
            My.Computer.FileSystem.WriteAllText(LogFileName, "Found saved NozzleCheck queue - " & sSavedNozzleCheckQ & vbCrLf, True)
        End If
        If ActiveNCQindex < 0 Then
            My.Computer.FileSystem.WriteAllText(LogFileName, "No R1800 nozzle check queue found." & vbCrLf, True)
            MsgBox("There is no queue for nozzle check. This queue should always exist with the epson driver.  Check system.", , "No R1800 Queue Found")
        Else
            ActivePrintQueNC = Queues(ActiveNCQindex)
            frmConfigDialog.cboNozzleCheckQ.SelectedIndex = ActiveNCQindex       'set config's queue selection
        End If

        If ActiveQue1index < 0 Then
            My.Computer.FileSystem.WriteAllText(LogFileName, "Exit FindQueues with no queue selected." & vbCrLf, True)
            MsgBox("You need to create a RIP queue.", , "No Queue Found")
        Else
            ActivePrintQue1 = Queues(ActiveQue1index)
            ActivePrintQue2 = Queues(ActiveQue2index)
            lblNumJobsQ1.Text = ActivePrintQue1.NumberOfJobs
            lblNumJobsQ2.Text = ActivePrintQue2.NumberOfJobs
            ' Queue 2 is set before queue 1. The queue 1 handler then runs, sets both active
            ' queues to that queue again, and restarts tmrQueue.
            cboQueue2.SelectedIndex = ActiveQue2index
            cboQueue1.SelectedIndex = ActiveQue1index
            tmrQueue.Interval = 1000    'slow down checks for job changes

            tmrQueue.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Asks WMI whether a printer is marked offline: a named printer is matched by Name, and an
    ''' empty name selects the default printer. Backslashes and apostrophes are escaped for the WQL
    ''' string literal. The count of matches is converted to Boolean, so any match gives True.
    ''' </summary>
    Private Function IsPrinterOff(ByVal Printer As String) As Boolean
        Dim sCriteria As String
        If Len(Printer) Then
            sCriteria = "Name = " & "'" & Replace$(Replace$(Printer, "\", "\\"), "'", "\'") & "'"
        Else
            sCriteria = "Default = TRUE"
        End If
        With GetObject("winmgmts:\\.\root\CIMV2")
            IsPrinterOff = .ExecQuery("SELECT * FROM Win32_Printer " & _
             "WHERE " & sCriteria & _
             " AND WorkOffline = TRUE").Count
        End With
    End Function

End Class
