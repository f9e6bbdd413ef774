Imports System.IO
Imports System.IO.Ports
Imports System.Printing
Imports Microsoft.Win32

Partial Public Class QmngrMain
    Inherits System.Windows.Forms.Form

    Private Sub cmdConfig_Click(sender As System.Object, e As System.EventArgs) Handles cmdConfig.Click
        Dim nPrintPosSetting As Integer
        Dim nOldPrintPosition As Integer
        Dim pt As Integer
        Dim nDialogResult As DialogResult

        ' The queue timer stays off for the whole modal dialog and while the settings are applied.
        ' It is turned back on at the end on both the OK and the Cancel paths.
        tmrQueue.Enabled = False
        nOldPrintPosition = nPrintPosition
        If nPrintPosition = -1 Then
            frmConfigDialog.PrintPos = "Unknown"
        Else
            ' The print position is kept in units of 1/1440 inch. For example, 35640 shows as
            ' 24.75. Str puts a leading space before positive values, and IsNumeric still accepts
            ' it. -1 means the position has never been read.
            frmConfigDialog.PrintPos = Str(nPrintPosition / 1440)
        End If

        ' Convert from physical platen number to positioner physical platen type
        For pt = 0 To 5
            If PlatenAHDpos(pt) = nAHDposition Then
                SelectedPlaten = pt
                frmConfigDialog.PlatenType = SelectedPlaten
                Exit For
            ElseIf pt = 5 Then
                SelectedPlaten = 0
                frmConfigDialog.PlatenType = 0
                nAHDposition = PlatenAHDpos(SelectedPlaten)
            End If
        Next

        ' Should the dialog be set for 12" or 24" rollers
        frmConfigDialog.LongY = My.Settings.savedLongY

        ' Display the Dialog Box
        nDialogResult = frmConfigDialog.ShowDialog()

        ' Check that the user clicked OK
        If nDialogResult = DialogResult.OK Then
            ' Determine if the Print Position has been changed
            If IsNumeric(frmConfigDialog.PrintPos) Then
                ' When the position was unknown (-1), any numeric entry counts as a change.
                ' "Unknown" is not numeric, so the whole position check is skipped.
                nPrintPosSetting = Val(frmConfigDialog.PrintPos * 1440)
                If nPrintPosSetting <> nOldPrintPosition Then
                    ' Make sure communications with the shuttle are working and new position is possible
                    If bConnected = True Then
                        If frmConfigDialog.LongY = True Then
                            ' The long-roller setting accepts more than 12 and less than 38.19
                            ' inches. The short setting below accepts more than 12 and less than
                            ' 26. The new position is only flagged for sending; this handler does
                            ' no serial I/O for it.
                            If Val(frmConfigDialog.PrintPos) > 12 And Val(frmConfigDialog.PrintPos) < 38.19 Then
                                nPrintPosition = Val(frmConfigDialog.PrintPos * 1440)
                                bCmdSetPrintPosition = True
                            Else
                                MsgBox("Your new print position was out of range and will be disregarded. I will accept anything between 12 and 38.", vbOKOnly, "New Print Position Discarded")
                            End If
                        Else
                            If Val(frmConfigDialog.PrintPos) > 12 And Val(frmConfigDialog.PrintPos) < 26 Then
                                nPrintPosition = Val(frmConfigDialog.PrintPos * 1440)
                                bCmdSetPrintPosition = True
                            Else
                                MsgBox("Your new print position was out of range and will be disregarded. It should be around 24.75 but I will accept anything between 12 and 26.", vbOKOnly, "New Print Position Discarded")
                            End If
                        End If
                    Else
                        MsgBox("The new print position cannot be communicated to the MOD right now. It is probably powered off.", vbOKOnly, "New Print Position Discarded")
                    End If
                End If
            End If

            ' Compare the Short/Long setting
            If frmConfigDialog.LongY <> My.Settings.savedLongY Then
                My.Settings.savedLongY = frmConfigDialog.LongY
            End If

            ' Compare the platen type
            If frmConfigDialog.PlatenType <> SelectedPlaten Then
                If bConnected = True Then
                    If frmConfigDialog.PlatenType >= 0 Or frmConfigDialog.PlatenType < 6 Then
                        SelectedPlaten = frmConfigDialog.PlatenType
                        nAHDposition = PlatenAHDpos(SelectedPlaten)
                        bCmdSetAHDposition = True
                    Else
                        MsgBox("Your new platen type was out of range and will be disregarded.", vbOKOnly, "New Platen Discarded")
                    End If
                Else
                    MsgBox("The new platen type cannot be communicated to the MOD right now. It is probably powered off.", vbOKOnly, "New Platen Discarded")
                End If
            End If

            ' If nozzle checks are active then compare the Q name
            If nNumQueues > 0 Then
                If frmConfigDialog.cboNozzleCheckQ.SelectedIndex <> ActiveNCQindex Then
                    ActiveNCQindex = frmConfigDialog.cboNozzleCheckQ.SelectedIndex
                    ActivePrintQueNC = Queues(ActiveNCQindex)
                    sSavedNozzleCheckQ = ActivePrintQueNC.Name
                    My.Settings.savedNozzleCheckQueue = sSavedNozzleCheckQ
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Changed Nozzle Check Q to " + sSavedNozzleCheckQ + vbCrLf, True)
                End If
            End If

            ' Comparing the Port # and addressing the proper port saved field
            If BasePortName <> frmConfigDialog.PortName Then
                BasePortName = frmConfigDialog.PortName
                ' Instances 1 to 4 each keep their own saved port. Any other instance number
                ' shares savedPortName.
                Select Case nInstance
                    Case 1
                        My.Settings.savedPortName1 = BasePortName
                    Case 2
                        My.Settings.savedPortName2 = BasePortName
                    Case 3
                        My.Settings.savedPortName3 = BasePortName
                    Case 4
                        My.Settings.savedPortName4 = BasePortName
                    Case Else
                        My.Settings.savedPortName = BasePortName
                End Select
                ' SerialPort does not allow PortName to change while the port is open, so the port
                ' is closed first and then reopened on the new name.
                If SerialPortBase.IsOpen Then
                    SerialPortBase.Close()
                End If
                SerialPortBase.PortName = BasePortName
                lblBaseVer.Text = "USB Port found. Connecting ..."
                OpenBasePort()
            End If

            ' Check if we should be displaying command buttons to support advanced operations
            If bAdvancedMode <> frmConfigDialog.AdvancedMode Then
                bAdvancedMode = frmConfigDialog.AdvancedMode
                If bAdvancedMode = True Then
                    cmdYmove.Visible = True
                    numYposition.Visible = True
                Else
                    cmdYmove.Visible = False
                    numYposition.Visible = False
                End If
            End If

            ' Check if we should be displaying debugging info
            If bDebugView <> frmConfigDialog.DebugView Then
                bDebugView = frmConfigDialog.DebugView
                If bDebugView = True Then
                    lblDebug.Visible = True
                Else
                    lblDebug.Visible = False
                End If
            End If
        End If

        tmrQueue.Enabled = True
    End Sub

    Private Sub cmdYmove_Click(sender As System.Object, e As System.EventArgs) Handles cmdYmove.Click
        TXbuffer(0) = CMD_MOVE_Y
        ' The Y target goes out low byte first. For example, 1000 is sent as 232 and then 3.
        TXbuffer(1) = numYposition.Value Mod 256
        TXbuffer(2) = numYposition.Value \ 256
        SendMessage(2)
    End Sub

    Private Sub cmdStopWht_Click(sender As System.Object, e As System.EventArgs) Handles cmdStopWht.Click
        lblJobStatus1.BackColor = Color.Red
        lblJobStatus1.ForeColor = Color.White
        lblJobStatus1.Text = "Stopped"
        ' Clearing the ready flag as well means a ready message that arrived before Stop is not
        ' acted on.
        bIgnorePrintReadyP1 = True
        bReadyReceivedP1 = False
    End Sub

    Private Sub cmdStopClr_Click(sender As System.Object, e As System.EventArgs) Handles cmdStopClr.Click
        lblJobStatus2.BackColor = Color.Red
        lblJobStatus2.ForeColor = Color.White
        lblJobStatus2.Text = "Stopped"
        bIgnorePrintReadyP2 = True
        bReadyReceivedP2 = False
    End Sub

    Private Sub cmdNextWht_Click(sender As System.Object, e As System.EventArgs) Handles cmdNextWht.Click
        ' After a Stop, the first play click only moves from Stopped to Paused. A second click is
        ' needed to force a release.
        If bIgnorePrintReadyP1 Then
            bIgnorePrintReadyP1 = False
            lblJobStatus1.BackColor = Color.Yellow
            lblJobStatus1.ForeColor = Color.Black
            lblJobStatus1.Text = "Paused"
        Else
            If ActivePrintQue1 Is Nothing Then
                lblPrinterStatus.Text = "Printer Status : Lost connection to Queue"
                My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString + "User forced white job release with 'play' button but no active Q" + vbCrLf, True)
            ElseIf nTitleSelected >= 0 Then
                If JobTitles(nTitleSelected).WhiteJob >= 0 Then
                    Dim nMsgResult As MsgBoxResult
                    ' Let the user know if we have not received the ready message yet
                    nMsgResult = MsgBox("A ready message has not been received from a printer.  Do you want to print anyway?", MsgBoxStyle.OkCancel, "Print Confirmation")
                    If nMsgResult = MsgBoxResult.Ok Then
                        ' Make sure we adjust the Quantity to print in case the number of shirts printing is less than the quantity
                        If JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = 0 Then
                            JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = 1
                            numWhiteCnt.Value = 1
                        End If
                        ReleaseQ1()
                        My.Computer.FileSystem.WriteAllText(LogFileName, "User forced white job release with 'play' button." + vbCrLf, True)
                    End If
                Else
                    MsgBox("Nothing to Print", vbOKOnly, "Print Queue Empty")
                End If
            Else
                MsgBox("Nothing to Print", vbOKOnly, "Print Queue Empty")
            End If
        End If
    End Sub

    Private Sub cmdNextClr_Click(sender As System.Object, e As System.EventArgs) Handles cmdNextClr.Click
        If bIgnorePrintReadyP2 Then
            bIgnorePrintReadyP2 = False
            lblJobStatus2.BackColor = Color.Yellow
            lblJobStatus2.ForeColor = Color.Black
            lblJobStatus2.Text = "Paused"
        Else
            If ActivePrintQue1 Is Nothing Then
                lblPrinterStatus.Text = "Printer Status : Lost connection to Queue"
                My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString + "User forced color job release with 'play' button but no active Q" + vbCrLf, True)
            ElseIf nTitleSelected >= 0 Then
                If JobTitles(nTitleSelected).ColorJob >= 0 Then
                    Dim nMsgResult As MsgBoxResult
                    ' Let the user know if we have not received the ready message yet
                    nMsgResult = MsgBox("A ready message has not been received from a printer.  Do you want to print anyway?", MsgBoxStyle.OkCancel, "Print Confirmation")
                    If nMsgResult = MsgBoxResult.Ok Then
                        ' Make sure we adjust the Quantity to print in case the number of shirts printing is less than the quantity
                        If numColorCnt.Value = 0 Then
                            numColorCnt.Value = 1
                            JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown = 1
                        End If
                        ReleaseQ2()
                        My.Computer.FileSystem.WriteAllText(LogFileName, "User forced color job release with 'play' button." + vbCrLf, True)
                    End If
                Else
                    MsgBox("Nothing to Print", vbOKOnly, "Print Queue Empty")
                End If
            Else
                MsgBox("Nothing to Print", vbOKOnly, "Print Queue Empty")
            End If
        End If
    End Sub

    Private Sub cmdRemoveWht_Click(sender As System.Object, e As System.EventArgs) Handles cmdRemoveWht.Click
        If CurrentJobInQ1 Is Nothing Then
            MsgBox("Nothing to Remove.", vbOKOnly, "Print Queue Empty")
        Else
            CurrentJobInQ1.Cancel()
            ' The two job lists are kept at the same index. The color list is removed first, while
            ' cboJobInQ1.SelectedIndex still points at the entry being cancelled. Removing from
            ' cboJobInQ1 first would change or clear that index.
            cboJobInQ2.Items.RemoveAt(cboJobInQ1.SelectedIndex)
            cboJobInQ1.Items.RemoveAt(cboJobInQ1.SelectedIndex)
        End If
    End Sub

    Private Sub cmdRemoveClr_Click(sender As System.Object, e As System.EventArgs) Handles cmdRemoveClr.Click
        If CurrentJobInQ2 Is Nothing Then
            MsgBox("Nothing to Remove.", vbOKOnly, "Print Queue Empty")
        Else
            CurrentJobInQ2.Cancel()
            If cboJobInQ2.SelectedIndex >= 0 Then
                ' The same index rule as the white remove, mirrored. The white list goes first
                ' while the color selection is still valid.
                cboJobInQ1.Items.RemoveAt(cboJobInQ2.SelectedIndex)
                cboJobInQ2.Items.RemoveAt(cboJobInQ2.SelectedIndex)
            End If
        End If
    End Sub

    Private Sub cmdReprinter_Click(sender As System.Object, e As System.EventArgs) Handles cmdReprinter.Click
        ' Aborts the job at the printer so that it is ready to print again (tmrScript_Tick).
        If CurrentJobInQ1 IsNot Nothing AndAlso (CurrentJobInQ1.JobStatus And PrintJobStatus.Printing) Then
            JobPrinting = CurrentJobInQ1
        Else
            JobPrinting = CurrentJobInQ2
        End If
        If JobPrinting Is Nothing Then
            MsgBox("Nothing to Remove.", vbOKOnly, "Print Queue Empty")
        Else
            ScriptCommand = COMMAND_PAUSE
            ScriptTimeout = 10
            tmrScript.Enabled = True
        End If
    End Sub

    Private Sub chk2pass_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk2pass.CheckedChanged
        ' Selecting a title shows its setting here; only a change of it is a change of the counts.
        If nTitleSelected >= 0 And nTitleSelected < nNumberOfTitles Then
            If JobTitles(nTitleSelected).rapid2ndColor <> chk2pass.Checked Then
                JobTitles(nTitleSelected).rapid2ndColor = chk2pass.Checked
                bCountsExist = True
            End If
        End If
    End Sub

    Private Sub cmdTest_Click(sender As System.Object, e As System.EventArgs) Handles cmdTest.Click
        ' Debugging: releases the next layer as a print ready does.
        Select Case NextRelease
            Case Q_WHITE
                TryReleaseQ1()
            Case Q_COLOR
                TryReleaseQ2()
        End Select
    End Sub

    Private Sub cmdRead_Click(sender As System.Object, e As System.EventArgs) Handles cmdRead.Click
        ' Debugging: the status of the selected white and color jobs.
        lblData.Text = "W: " & If(CurrentJobInQ1 Is Nothing, "-", CurrentJobInQ1.JobStatus.ToString()) & "  C: " & If(CurrentJobInQ2 Is Nothing, "-", CurrentJobInQ2.JobStatus.ToString())
    End Sub

    Private Sub cmdDeleteTitle_Click(sender As System.Object, e As System.EventArgs) Handles cmdDeleteTitle.Click
        Dim pt As Integer

        ' Check to make sure that a title has been selected
        If nTitleSelected >= 0 Then
            ' Start the log file
            My.Computer.FileSystem.WriteAllText(LogFileName, "User deleted title", True)

            ' If there are shirts assigned to a color Q, cancel
            If JobTitles(nTitleSelected).ColorJob >= 0 And nNumJobsQ1 > 0 Then
                ' Cancel the Printing Job and add tracking information to log file
                JobArrayQ1(JobTitles(nTitleSelected).ColorJob).JobInQ.Cancel()
                My.Computer.FileSystem.WriteAllText(LogFileName, ", color", True)
                ' Adjust the counter to 0 for this deleted shirt
                numColorCnt.Value = 0

                ' If the shirt being removed is not the last shirt in the Q then re-arrange the list
                If (JobTitles(nTitleSelected).ColorJob < (nNumJobsQ1 - 1)) Then
                    If nNumJobsQ1 > 2 Then
                        ' JobArrayQ1 holds both the white and the color jobs in one sequence.
                        ' Every entry after the removed one moves down by one. For example, with 4
                        ' jobs and index 1 removed, entries 2 and 3 become 1 and 2.
                        For pt = JobTitles(nTitleSelected).ColorJob To nNumJobsQ1 - 2
                            JobArrayQ1(pt) = JobArrayQ1(pt + 1)
                        Next pt
                    ElseIf nNumJobsQ1 = 2 Then
                        ' If this is the last title in the list then adjust pointers
                        If JobTitles(nTitleSelected).ColorJob = 0 Then
                            JobArrayQ1(0) = JobArrayQ1(1)
                        End If
                    End If
                End If

                ' Remove the job from the Queue, update ColorJob & WhiteJob indexes, Clear colorJob field
                nNumJobsQ1 = nNumJobsQ1 - 1
                lblNumJobsQ1.Text = CType(nNumJobsQ1, String)
                lblNumJobsQ2.Text = CType(nNumJobsQ1, String)

                ' Need to cancel the job if it has been sent to the printer already
                cboJobInQ2.Items.RemoveAt(JobTitles(nTitleSelected).ColorJob)
                cboJobInQ1.Items.RemoveAt(JobTitles(nTitleSelected).ColorJob)
                JobTitles(nTitleSelected).ColorJob = -1

                ' Only titles after the selected one are renumbered, and only positive indexes are
                ' decremented. An index of -1 means "no job" and is never moved below -1.
                For pt = nTitleSelected + 1 To nNumberOfTitles - 1
                    If JobTitles(pt).ColorJob > 0 Then
                        JobTitles(pt).ColorJob = JobTitles(pt).ColorJob - 1
                    End If
                    If JobTitles(pt).WhiteJob > 0 Then
                        JobTitles(pt).WhiteJob = JobTitles(pt).WhiteJob - 1
                    End If
                Next pt
            End If

            ' If there are shirts assigned to a white Q, cancel
            If JobTitles(nTitleSelected).WhiteJob >= 0 And nNumJobsQ1 > 0 Then
                ' Cancel the Printing Job and add tracking information to log file
                JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).JobInQ.Cancel()
                My.Computer.FileSystem.WriteAllText(LogFileName, ", white", True)
                ' Adjust the counter to 0 for this deleted shirt
                numWhiteCnt.Value = 0

                ' If the shirt being removed is not the last shirt in the Q then re-arrange the list
                If (JobTitles(nTitleSelected).WhiteJob < (nNumJobsQ1 - 1)) Then
                    If nNumJobsQ1 > 2 Then
                        For pt = JobTitles(nTitleSelected).WhiteJob To nNumJobsQ1 - 2
                            JobArrayQ1(pt) = JobArrayQ1(pt + 1)
                        Next pt
                    ElseIf nNumJobsQ1 = 2 Then
                        ' If this is the last title in the list then adjust pointers
                        If JobTitles(nTitleSelected).WhiteJob = 0 Then
                            JobArrayQ1(0) = JobArrayQ1(1)
                        End If
                    End If
                End If

                ' Remove the job from the Queue, update ColorJob & WhiteJob indexes, Clear whiteJob field
                nNumJobsQ1 = nNumJobsQ1 - 1
                lblNumJobsQ1.Text = CType(nNumJobsQ1, String)
                lblNumJobsQ2.Text = CType(nNumJobsQ1, String)

                ' Need to cancel the job if it has been sent to the printer already
                cboJobInQ1.Items.RemoveAt(JobTitles(nTitleSelected).WhiteJob)
                cboJobInQ2.Items.RemoveAt(JobTitles(nTitleSelected).WhiteJob)
                JobTitles(nTitleSelected).WhiteJob = -1

                For pt = nTitleSelected + 1 To nNumberOfTitles - 1
                    If JobTitles(pt).ColorJob > 0 Then
                        JobTitles(pt).ColorJob = JobTitles(pt).ColorJob - 1
                    End If
                    If JobTitles(pt).WhiteJob > 0 Then
                        JobTitles(pt).WhiteJob = JobTitles(pt).WhiteJob - 1
                    End If
                Next pt
            End If

            ' Re-arrange the Title array so that the order is maintained when the item is removed from the list.
            If nTitleSelected < (nNumberOfTitles - 1) Then
                If nNumberOfTitles > 2 Then
                    For pt = nTitleSelected To nNumberOfTitles - 2
                        JobTitles(pt) = JobTitles(pt + 1)
                    Next pt
                ElseIf nNumberOfTitles = 2 Then
                    ' If this is the last title in the list then adjust pointers
                    If nTitleSelected = 0 Then
                        JobTitles(0) = JobTitles(1)
                    End If
                Else
                    ' Remove the last item from the Queue
                    lstJobs.Items.Clear()
                    cboJobInQ1.Items.Clear()
                    cboJobInQ2.Items.Clear()
                    cboJobInQ1.Text = ""
                    cboJobInQ2.Text = ""
                    CurrentJobInQ1 = Nothing
                    CurrentJobInQ2 = Nothing
                End If
            End If

            ' Change the temporary array size to remove the last entry.
            nNumberOfTitles = nNumberOfTitles - 1

            ' Remove the Title from the User interface
            lstJobs.Items.RemoveAt(nTitleSelected)

            ' If no more jobs, clear the Title array
            If nNumberOfTitles = 0 Then
                nTitleSelected = 0
                bCountsExist = False
            End If

            ' If no more jobs, clear the Q indexes
            If nNumJobsQ1 = 0 Then
                ' Remove the last item from the Queue
                lstJobs.Items.Clear()
                cboJobInQ1.Items.Clear()
                cboJobInQ2.Items.Clear()
                CurrentJobInQ1 = Nothing
                CurrentJobInQ2 = Nothing
                cboJobInQ1.Text = ""
                cboJobInQ2.Text = ""
                ' Zeroing the spinners fires their ValueChanged handlers. Those handlers only
                ' write to JobArrayQ1 when the selected title still has a job index of 0 or more.
                numWhiteCnt.Value = 0
                numColorCnt.Value = 0
                numCopies.Value = 0
            End If

            ' Add fore return to the log file
            My.Computer.FileSystem.WriteAllText(LogFileName, vbCrLf, True)
        End If
    End Sub

    Private Sub cmdReset_Click(sender As System.Object, e As System.EventArgs) Handles cmdReset.Click
        GetJobs()
        bCountsExist = False
        My.Computer.FileSystem.WriteAllText(LogFileName, "User cleared counters." + vbCrLf, True)
    End Sub

    Private Sub cmdCancelAll_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancelAll.Click
        If ActivePrintQue1 Is Nothing Then
            lblPrinterStatus.Text = "Printer Status : Lost connection to Queue"
            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString + "User canceled all jobs but no active Q" + vbCrLf, True)
            nNumJobsQ1 = 0
        Else
            ' Stop all jobs on the Q
            ActivePrintQue1.Refresh()
            Dim jobs As PrintJobInfoCollection = ActivePrintQue1.GetPrintJobInfoCollection()

            ' Remove all jobs from the Q
            For Each job As PrintSystemJobInfo In jobs
                job.Cancel()
            Next
            nNumJobsQ1 = ActivePrintQue1.NumberOfJobs
            lblNumJobsQ1.Text = CStr(nNumJobsQ1)

            ' Start the log file
            My.Computer.FileSystem.WriteAllText(LogFileName, "User deleted all jobs in the queue." + vbCrLf, True)

            ' Remove all jobs from the Queue
            lstJobs.Items.Clear()
            cboJobInQ1.Items.Clear()
            cboJobInQ2.Items.Clear()
            cboJobInQ1.Text = ""
            cboJobInQ2.Text = ""
            NextRelease = Q_UNDETERMINED
            optNextWhite.Checked = False
            optNextColor.Checked = False
            nTitleSelected = 0
            nNumberOfTitles = 0
            numWhiteCnt.Value = 0
            numColorCnt.Value = 0
            numCopies.Value = 0
            bCountsExist = False
            CurrentJobInQ1 = Nothing
            CurrentJobInQ2 = Nothing
        End If
    End Sub

    Private Sub optNextWhite_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles optNextWhite.CheckedChanged
        If optNextWhite.Checked = True Then
            If cboJobInQ1.SelectedIndex >= 0 Then
                NextRelease = Q_WHITE
                optNextColor.Checked = False
            Else
                ' The radio is refused when its list has no selected job. Unchecking it fires this
                ' handler again with Checked False, and NextRelease is already 0, so nothing more
                ' changes.
                NextRelease = Q_UNDETERMINED
                optNextWhite.Checked = False
            End If
        Else
            ' Unchecking the other radio also raises its CheckedChanged. That handler only clears
            ' NextRelease when it owns the current value (2), so the white choice made here
            ' survives.
            If NextRelease = Q_WHITE Then
                NextRelease = Q_UNDETERMINED
                optNextColor.Checked = False
            End If
        End If
    End Sub

    Private Sub optNextColor_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles optNextColor.CheckedChanged
        If optNextColor.Checked = True Then
            If cboJobInQ2.SelectedIndex >= 0 Then
                NextRelease = Q_COLOR
                optNextWhite.Checked = False
            Else
                NextRelease = Q_UNDETERMINED
                optNextColor.Checked = False
            End If
        Else
            If NextRelease = Q_COLOR Then
                NextRelease = Q_UNDETERMINED
                optNextWhite.Checked = False
            End If
        End If
    End Sub

    Private Sub lblPass_Click(sender As System.Object, e As System.EventArgs) Handles lblPass.Click
        'Read the Pass Setting from the Base Board
        bCmdGetPassMode = True
    End Sub

    Private Sub lblAutoClean_Click(sender As System.Object, e As System.EventArgs) Handles lblAutoClean.Click
        'Read the Auto Clean Time from the Base Board
        bCmdGetAutoCleanTime = True
    End Sub

    Private Sub lblAHDmode_Click(sender As System.Object, e As System.EventArgs) Handles lblAHDmode.Click
        'Read the AHD mode from the Base Board
        bCmdGetAHDmode = True
    End Sub

    Private Sub lblAHDgap_Click(sender As System.Object, e As System.EventArgs) Handles lblAHDgap.Click
        ' The gap spinner and auto-level button are enabled as soon as the gap is requested,
        ' before any reply.
        numAHDgap.Enabled = True
        cmdAutoLevel.Enabled = True
        bCmdGetAHDgap = True
    End Sub

    Private Sub lblTotalLayers_Click(sender As System.Object, e As System.EventArgs) Handles lblTotalLayers.Click
        'Read Total Print from baseboard.
        bCmdGetTotalPrints = True
    End Sub

    Private Sub lblTotalShirts_Click(sender As System.Object, e As System.EventArgs) Handles lblTotalShirts.Click
        'Read Total Print from baseboard.
        bCmdGetTotalPrints = True
    End Sub

    Private Sub tmrSpool_Tick(sender As System.Object, e As System.EventArgs) Handles tmrSpool.Tick
        ' One-shot: the timer turns itself off, and nothing here turns it back on.
        tmrSpool.Enabled = False
        If bWaitingAfterWhite Then
            ' Countdown the White quantity
            If JobTitles(nTitleSelected).WhiteJob >= 0 Then
                ' When the white countdown reaches 0, it is refilled from the title's NumCopies
                ' and the queue moves to the next job. Otherwise the shuttle is told the shirt is
                ' done, and white is set as the next release.
                If JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = 0 Then
                    ' After a white shirt, there is only one job in the Q, the white job advancing to the next job
                    JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = JobTitles(nTitleSelected).NumCopies
                    AdvanceToNextJob()
                    My.Computer.FileSystem.WriteAllText(LogFileName, "tmrSpool. Advance" + vbCrLf, True)
                Else
                    SendByte(CMD_SHIRT_DONE, False)
                    NextRelease = Q_WHITE
                    optNextWhite.Checked = True
                    My.Computer.FileSystem.WriteAllText(LogFileName, "tmrSpool. Send CMD_SHIRT_DONE" + vbCrLf, True)
                End If
            End If
        End If
    End Sub

    Private Sub numWhiteCnt_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numWhiteCnt.ValueChanged
        ' AndAlso keeps JobTitles from being indexed with -1 when no title is selected.
        If ((nTitleSelected >= 0) AndAlso (JobTitles(nTitleSelected).WhiteJob >= 0)) Then
            JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = numWhiteCnt.Value
        End If
    End Sub

    Private Sub numColorCnt_ValueChanged(sender As System.Object, e As System.EventArgs) Handles numColorCnt.ValueChanged
        If ((nTitleSelected >= 0) AndAlso (JobTitles(nTitleSelected).ColorJob >= 0)) Then
            JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown = numColorCnt.Value
        End If
    End Sub

    Private Sub tmrScript_Tick(sender As System.Object, e As System.EventArgs) Handles tmrScript.Tick
        Select Case ScriptCommand
            Case COMMAND_PAUSE
                ' A small state machine for aborting a job, run once per tick. State 1 waits for
                ' Printing and then pauses the job. State 3 waits for Paused and then cancels it.
                ' State 4 waits for Completed and then resumes it. State 5 waits for Completed
                ' again and then sends the head home. State 6 is the failure path. State 0 stops
                ' the timer. Each waiting state takes one off ScriptTimeout per tick, and reaching
                ' zero jumps to state 6.
                If JobPrinting.JobStatus And PrintJobStatus.Printing Then
                    JobPrinting.Pause()
                    ScriptCommand = COMMAND_CANCEL
                    ScriptTimeout = 10
                    lblDebug.Text = lblDebug.Text + "p"
                Else
                    ScriptTimeout -= 1
                    If ScriptTimeout = 0 Then
                        ScriptCommand = COMMAND_FAIL
                    End If
                End If

            Case COMMAND_CANCEL
                If JobPrinting.JobStatus And PrintJobStatus.Paused Then
                    JobPrinting.Cancel()
                    ScriptCommand = COMMAND_RESUME
                    ' The wait for Completed after the cancel is limited to 45 ticks, not 10.
                    ScriptTimeout = 45
                    lblDebug.Text = lblDebug.Text + "c"
                Else
                    ScriptTimeout -= 1
                    If ScriptTimeout = 0 Then
                        ScriptCommand = COMMAND_FAIL
                    End If
                End If

            Case COMMAND_RESUME
                If JobPrinting.JobStatus And PrintJobStatus.Completed Then
                    JobPrinting.Resume()
                    ScriptTimeout = 10
                    ScriptCommand = COMMAND_PARK_HEAD
                    lblDebug.Text = lblDebug.Text + "u"
                Else
                    ScriptTimeout -= 1
                    If ScriptTimeout = 0 Then
                        ScriptCommand = COMMAND_FAIL
                    End If
                End If

            Case COMMAND_PARK_HEAD
                ' This test needs JobStatus to equal Completed exactly, while the earlier states
                ' only test whether their flag bit is set. Any other status bit still present
                ' keeps the script waiting here until the timeout runs out.
                If JobPrinting.JobStatus = PrintJobStatus.Completed Then
                    SendByte(CMD_MOVE_HEAD_BACK_HOME, False)
                    ScriptTimeout = 1
                    ScriptCommand = COMMAND_END
                    lblDebug.Text = lblDebug.Text + "*"
                    lblPrinterStatus.Text = "Printer Status : Job has finished aborting and is ready to print again"
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Job has finished aborting and is ready to print again" + vbCrLf, True)
                Else
                    ScriptTimeout -= 1
                    If ScriptTimeout = 0 Then
                        ScriptCommand = COMMAND_FAIL
                    End If
                End If

            Case COMMAND_END
                tmrScript.Enabled = False
                lblDebug.Text = lblDebug.Text + "E"

            Case COMMAND_FAIL
                SendByte(CMD_MOVE_HEAD_BACK_HOME, False)
                ' State 0 runs on the next tick, so the timer is turned off one interval after the
                ' head-home command.
                ScriptCommand = COMMAND_END
                lblDebug.Text = lblDebug.Text + "*Fail"
                lblPrinterStatus.Text = "Printer Status : Job has failed abort. Sending head home"
                My.Computer.FileSystem.WriteAllText(LogFileName, "ERROR : Job has failed abort. Sending head home." + vbCrLf, True)

        End Select
    End Sub

End Class
