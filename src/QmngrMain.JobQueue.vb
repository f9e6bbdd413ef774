' Polls two print queues on a timer and drives the operator controls for printing each title's
' white job and colour job. The queues are called white (queue 1) and colour (queue 2). The tick
' handler refreshes the queues and decodes each selected job's status flags into a status label.
' It also records finishing and printing stages on the selected title. The release routines resume
' or restart the held job. The selection handlers bind `CurrentJobInQ1` and `CurrentJobInQ2` to
' entries of `JobArrayQ1` through the combo indices. `UpdateCount` turns a change in the copy
' count into a change in the remaining counts. The flags `bStopCountCascade` and `bGetJobsExec`
' keep these event handlers from firing each other in a loop.
Imports System
Imports System.Printing
Imports System.Threading
Imports System.Drawing


Partial Public Class QmngrMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every timer tick. It first updates the online banner, then the status labels of both
    ''' queues. Label text comes from the job status flags read after `Refresh`. `LastQ1JobStatus`
    ''' and `LastQ2JobStatus` carry the previous tick's status, so the handler can spot a flag that
    ''' has just cleared or changed.
    ''' </summary>
    Private Sub tmrQueue_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrQueue.Tick
        Dim bStatusShown As Boolean

        bStatusShown = False
        ' With no active first queue, nothing else is polled this tick, and each tick writes
        ' another log line.
        If ActivePrintQue1 Is Nothing Then
            lblPrinterStatus.Text = "Printer Status : Lost connection to Queue"
            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & "tmrQueue tick but no active Q" & vbCrLf, True)
        Else
            Dim bPrinterOff As Boolean
            ' The banner and the log change only when the state flips, as tracked by
            ' `bPrinterIsOnline`. So the log gets one line per change rather than one per tick.
            bPrinterOff = IsPrinterOff(ActivePrintQue1.Name)
            If bPrinterOff = True Then
                If bPrinterIsOnline = True Then
                    bPrinterIsOnline = False
                    lblOnline.Text = "OFFLINE"
                    lblOnline.BackColor = Color.Red
                    lblOnline.ForeColor = Color.White
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Printer Offline." & vbCrLf, True)
                End If
            Else
                If bPrinterIsOnline = False Then
                    bPrinterIsOnline = True
                    lblOnline.Text = "ONLINE"
                    lblOnline.BackColor = Color.Green
                    lblOnline.ForeColor = Color.Black
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Printer Online." & vbCrLf, True)
                End If
            End If
            ' `Refresh` reloads the queue's properties from the print system; without it,
            ' `NumberOfJobs` and `IsOffline` would keep stale values.
            ActivePrintQue1.Refresh()
            ' The job list is rebuilt only when the job count differs from the count stored in
            ' `nNumJobsQ1`.
            If nNumJobsQ1 <> ActivePrintQue1.NumberOfJobs Then GetJobs()
            'Printers and Print Queues
            'can be in multiple statuses at the same time, all of the statuses remain in effect
            'until cleared by the given print device.
            'For example, a print queue can be in both a “Paused” and “Error” state at the same time.
            If ActivePrintQue1.IsOffline = True Then
                lblJobStatus1.BackColor = Color.Orange
                lblJobStatus1.ForeColor = Color.Black
                lblJobStatus1.Text = "Offline"
            ElseIf bIgnorePrintReadyP1 = False Then
                ' When `bIgnorePrintReadyP1` is set, this block is skipped and the label keeps
                ' whatever it last showed, such as the "Stopped" text set by `TryReleaseQ1`.
                If CurrentJobInQ1 Is Nothing Then
                    lblJobStatus1.BackColor = Color.Black
                    lblJobStatus1.ForeColor = Color.White
                    lblJobStatus1.Text = "Empty"
                Else
                    ' The job's status must be reloaded before it can be compared with
                    ' `LastQ1JobStatus`, or the edge test below would never see a change.
                    CurrentJobInQ1.Refresh()
                    ' This is a falling-edge test: Printing was set on the previous tick but is
                    ' clear now. For example, a last status of Printing and a current status of
                    ' Printed move the title to the white-finishing stage exactly once per
                    ' transition.
                    If (LastQ1JobStatus And PrintJobStatus.Printing) = PrintJobStatus.Printing Then
                        If (CurrentJobInQ1.JobStatus And PrintJobStatus.Printing) = 0 Then
                            JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_WHITE_FINISHING
                            lblPrinterStatus.Text = "Printer Status : White job finishing up"
                        End If
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.None) Then
                        lblJobStatus1.BackColor = Color.Orange
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "None"
                        bStatusShown = True
                    End If
                    ' Each flag test below is a separate `If`, and a nonzero `And` result counts
                    ' as True. When several flags are set, the label shows the last matching test,
                    ' so test order sets priority. For example, Printing together with Error shows
                    ' "Error", because that test comes later.
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Printed) Then
                        ' Gold, rather than lime green, marks a printed job whose title has
                        ' already reached the white-done stage.
                        If JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_WHITE_DONE Then
                            lblJobStatus1.BackColor = Color.Gold
                        Else
                            lblJobStatus1.BackColor = Color.LimeGreen
                        End If
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Printed"
                        bStatusShown = True
                    End If
                    ' Paused is shown either when the job itself is paused or when its hosting
                    ' queue is paused.
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Paused) Or _
                    (CurrentJobInQ1.HostingPrintQueue.QueueStatus And PrintQueueStatus.Paused) Then
                        lblJobStatus1.BackColor = Color.Gold
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Paused"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Retained) Then
                        lblJobStatus1.BackColor = Color.LimeGreen
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Retained"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Completed) Then
                        lblJobStatus1.BackColor = Color.LimeGreen
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Completed"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Restarted) Then
                        lblJobStatus1.BackColor = Color.RoyalBlue
                        lblJobStatus1.ForeColor = Color.White
                        lblJobStatus1.Text = "Restarted"
                        bStatusShown = True
                    End If
                    ' While the Printing flag stays set, every tick re-applies the white-printing
                    ' stage and the status text. This overrides the finishing stage set above by
                    ' the edge test.
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Printing) Then
                        lblJobStatus1.BackColor = Color.PaleGreen
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Printing"
                        lblPrinterStatus.Text = "Printer Status : Printing White"
                        JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_WHITE_PRINTING
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Spooling) Then
                        lblJobStatus1.BackColor = Color.PaleGreen
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Spooling"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Blocked) Then
                        lblJobStatus1.BackColor = Color.Orange
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Blocked"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Deleted) Then
                        lblJobStatus1.BackColor = Color.RoyalBlue
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Deleted"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Deleting) Then
                        lblJobStatus1.BackColor = Color.RoyalBlue
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Deleting"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Error) Then
                        lblJobStatus1.BackColor = Color.Orange
                        lblJobStatus1.ForeColor = Color.Black
                        lblPrinterStatus.Text = "Printer Status : White Job Error"
                        lblJobStatus1.Text = "Error"
                        ' Because `LastQ1JobStatus` is updated at the end of this block, the error
                        ' is logged once per status change rather than on every tick while the
                        ' error persists.
                        If LastQ1JobStatus <> CurrentJobInQ1.JobStatus Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, "ERROR : White Print Queue Status" & vbCrLf, True)
                        End If
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.Offline) Then
                        lblJobStatus1.BackColor = Color.Orange
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Offline"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.PaperOut) Then
                        lblJobStatus1.BackColor = Color.Orange
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "PaperOut"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ1.JobStatus And PrintJobStatus.UserIntervention) Then
                        lblJobStatus1.BackColor = Color.Orange
                        lblJobStatus1.ForeColor = Color.Black
                        lblJobStatus1.Text = "Help Me"
                        bStatusShown = True
                    End If
                    ' Only an exact status of None, with no flags at all, reads as "No Queue".
                    ' This comes after every flag test, so it has the final word in that case.
                    If (CurrentJobInQ1.JobStatus = PrintJobStatus.None) Then
                        lblJobStatus1.BackColor = Color.Black
                        lblJobStatus1.ForeColor = Color.White
                        lblJobStatus1.Text = "No Queue"
                        bStatusShown = True
                    End If
                    ' The fallback shows the raw numeric flag value, so a flag combination that no
                    ' test matches still appears on screen.
                    If bStatusShown = False Then
                        lblJobStatus1.BackColor = Color.Black
                        lblJobStatus1.ForeColor = Color.White
                        lblJobStatus1.Text = Str(CurrentJobInQ1.JobStatus)
                    End If
                    ' Stored for the next tick's falling-edge test and for the error-logging
                    ' check.
                    LastQ1JobStatus = CurrentJobInQ1.JobStatus
                End If
            End If

            ' Same decoding for the colour queue and `CurrentJobInQ2`. It is guarded by
            ' `bIgnorePrintReadyP2` and records the colour-stage statuses on the same selected
            ' title.
            If ActivePrintQue2.IsOffline = True Then
                lblJobStatus2.BackColor = Color.Orange
                lblJobStatus2.ForeColor = Color.Black
                lblJobStatus2.Text = "Offline"
            ElseIf bIgnorePrintReadyP2 = False Then
                If CurrentJobInQ2 Is Nothing Then
                    lblJobStatus2.BackColor = Color.Black
                    lblJobStatus2.ForeColor = Color.White
                    lblJobStatus2.Text = "Empty"
                Else
                    CurrentJobInQ2.Refresh()
                    ' This is the falling edge of Printing for the colour job. It marks the title
                    ' as colour-finishing on the first tick after printing stops.
                    If (LastQ2JobStatus And PrintJobStatus.Printing) = PrintJobStatus.Printing Then
                        If (CurrentJobInQ2.JobStatus And PrintJobStatus.Printing) = 0 Then
                            JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_COLOR_FINISHING
                            lblPrinterStatus.Text = "Printer Status : Color job finishing up"
                        End If
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.None) Then
                        lblJobStatus2.BackColor = Color.Orange
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "None"
                        bStatusShown = True
                    End If
                    ' Here Restarted is tested second, before Printed and the other flags, so any
                    ' later matching flag overrides "Restarted". In the white block it ranks
                    ' higher.
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Restarted) Then
                        lblJobStatus2.BackColor = Color.RoyalBlue
                        lblJobStatus2.ForeColor = Color.White
                        lblJobStatus2.Text = "Restarted"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Printed) Then
                        ' Gold here marks a printed colour job whose title is already at the
                        ' colour-done stage.
                        If JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_COLOR_DONE Then
                            lblJobStatus2.BackColor = Color.Gold
                        Else
                            lblJobStatus2.BackColor = Color.LimeGreen
                        End If
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Printed"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Paused) Or _
                    (CurrentJobInQ2.HostingPrintQueue.QueueStatus And PrintQueueStatus.Paused) Then
                        lblJobStatus2.BackColor = Color.Gold
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Paused"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Retained) Then
                        lblJobStatus2.BackColor = Color.LimeGreen
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Retained"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Completed) Then
                        lblJobStatus2.BackColor = Color.LimeGreen
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Completed"
                        bStatusShown = True
                    End If
                    ' As in the white block, this re-asserts the colour-printing stage and status
                    ' text on every tick the flag is set.
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Printing) Then
                        lblJobStatus2.BackColor = Color.PaleGreen
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Printing"
                        lblPrinterStatus.Text = "Printer Status : Printing Color"
                        JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_COLOR_PRINTING
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Spooling) Then
                        lblJobStatus2.BackColor = Color.PaleGreen
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Spooling"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Blocked) Then
                        lblJobStatus2.BackColor = Color.Orange
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Blocked"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Deleted) Then
                        lblJobStatus2.BackColor = Color.RoyalBlue
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Deleted"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Deleting) Then
                        lblJobStatus2.BackColor = Color.RoyalBlue
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Deleting"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Error) Then
                        lblJobStatus2.BackColor = Color.Orange
                        lblJobStatus2.ForeColor = Color.Black
                        lblPrinterStatus.Text = "Printer Status : Color Job Error"
                        lblJobStatus2.Text = "Error"
                        ' The colour error is logged only when the status differs from the
                        ' previous tick's, giving one log line per change.
                        If LastQ2JobStatus <> CurrentJobInQ2.JobStatus Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, "ERROR : Color Print Queue Status" & vbCrLf, True)
                        End If
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.Offline) Then
                        lblJobStatus2.BackColor = Color.Orange
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Offline"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.PaperOut) Then
                        lblJobStatus2.BackColor = Color.Orange
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "PaperOut"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus And PrintJobStatus.UserIntervention) Then
                        lblJobStatus2.BackColor = Color.Orange
                        lblJobStatus2.ForeColor = Color.Black
                        lblJobStatus2.Text = "Help Me"
                        bStatusShown = True
                    End If
                    If (CurrentJobInQ2.JobStatus = PrintJobStatus.None) Then
                        lblJobStatus2.BackColor = Color.Black
                        lblJobStatus2.ForeColor = Color.White
                        lblJobStatus2.Text = "No Queue"
                        bStatusShown = True
                    End If
                    If bStatusShown = False Then
                        lblJobStatus2.BackColor = Color.Black
                        lblJobStatus2.ForeColor = Color.White
                        lblJobStatus2.Text = Str(CurrentJobInQ2.JobStatus)
                    End If
                    ' Saved for the next tick's colour-queue edge test and error-logging check.
                    LastQ2JobStatus = CurrentJobInQ2.JobStatus
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a "ready" signal for the white queue. When the queue is stopped, the signal is not
    ''' acted on. Instead, `bReadyReceivedP1` records that it arrived, and the label shows
    ''' "Stopped".
    ''' </summary>
    Private Sub TryReleaseQ1()
        If bIgnorePrintReadyP1 = False Then
            lblPrinterStatus.Text = "Printer Status : White Print Ready"
            ReleaseQ1()
        Else
            lblPrinterStatus.Text = "Printer Status : Queue is stopped"
            bReadyReceivedP1 = True
            lblJobStatus1.BackColor = Color.Red
            lblJobStatus1.ForeColor = Color.White
            lblJobStatus1.Text = "Stopped"
        End If
    End Sub

    ''' <summary>
    ''' Lets the selected title's white job print one more copy. A paused job is resumed, and a job
    ''' already printed or completed is restarted. Only these two states are released. The job's
    ''' countdown is read here but not decremented.
    ''' </summary>
    Private Sub ReleaseQ1()
        ' Both sides of `Or` are evaluated, so `JobTitles(nTitleSelected)` is read even when there
        ' is no current job.
        If CurrentJobInQ1 Is Nothing Or JobTitles(nTitleSelected).WhiteJob < 0 Then
            lblPrinterStatus.Text = "Printer Status : Print Ready but no job to print"
        ElseIf JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown > 0 Then
            If (CurrentJobInQ1.JobStatus And PrintJobStatus.Paused) Then
                ' The title list is disabled before the job is released, so the selected title and
                ' its jobs cannot be changed while a copy is printing.
                lstJobs.Enabled = False
                CurrentJobInQ1.Resume()
                lblPrinterStatus.Text = "Printer Status : White Print Resume"
            ElseIf (CurrentJobInQ1.JobStatus And PrintJobStatus.Printed) Or _
            (CurrentJobInQ1.JobStatus And PrintJobStatus.Completed) Then
                lstJobs.Enabled = False
                CurrentJobInQ1.Restart()
                lblPrinterStatus.Text = "Printer Status : White Print Restart"
            Else
                lblPrinterStatus.Text = "Printer Status : Not Released because Status is not 'Paused' or 'Printed'"
            End If
            ' The log line is written whether or not the job was actually released, because it
            ' sits outside the status branches.
            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Printing White : " & JobTitles(nTitleSelected).ImageTitle & vbCrLf, True)
        Else
            MsgBox("There is no count of prints remaining.", , "Production Run Finished")
        End If
    End Sub

    ''' <summary>
    ''' Colour counterpart of `TryReleaseQ1`. When stopped, it sets `bReadyReceivedP2` but leaves
    ''' the colour job label unchanged.
    ''' </summary>
    Private Sub TryReleaseQ2()
        If bIgnorePrintReadyP2 = False Then
            lblPrinterStatus.Text = "Printer Status : Color Print Ready"
            ReleaseQ2()
        Else
            lblPrinterStatus.Text = "Printer Status : Queue is stopped"
            ' Records that a colour ready signal arrived while the queue was stopped.
            bReadyReceivedP2 = True
        End If
    End Sub

    ''' <summary>
    ''' Colour counterpart of `ReleaseQ1`. It gates on the `numColorCnt` control's value, not on a
    ''' countdown field, and that control is loaded from the colour job's countdown when a title is
    ''' selected.
    ''' </summary>
    Private Sub ReleaseQ2()
        If CurrentJobInQ2 Is Nothing Then
            lblPrinterStatus.Text = "Printer Status : Print Ready but no job to print"
        ElseIf numColorCnt.Value > 0 Then
            If (CurrentJobInQ2.JobStatus And PrintJobStatus.Paused) Then
                lstJobs.Enabled = False
                CurrentJobInQ2.Resume()
                lblPrinterStatus.Text = "Printer Status : Color Print Resume"
            ElseIf (CurrentJobInQ2.JobStatus And PrintJobStatus.Printed) Or _
            (CurrentJobInQ2.JobStatus And PrintJobStatus.Completed) Then
                lstJobs.Enabled = False
                CurrentJobInQ2.Restart()
                lblPrinterStatus.Text = "Printer Status : Color Print Restart"
            Else
                lblPrinterStatus.Text = "Printer Status : Not Released because Status is not 'Paused' or 'Printed'"
            End If
            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Printing Color : " & JobTitles(nTitleSelected).ImageTitle & vbCrLf, True)
        Else
            MsgBox("There is no count of prints remaining.", , "Production Run Finished")
        End If
    End Sub

    ''' <summary>
    ''' Keeps `CurrentJobInQ1` in step with the combo box. An index of -1 clears it, so the tick
    ''' handler shows "Empty" and `ReleaseQ1` refuses to release.
    ''' </summary>
    Private Sub cboJobInQ1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboJobInQ1.SelectedIndexChanged
        nCurrentJobSelectedQ1 = cboJobInQ1.SelectedIndex
        If cboJobInQ1.SelectedIndex >= 0 Then
            ' The combo index is used directly as an index into `JobArrayQ1`, so the combo's items
            ' must stay in the same order as that array.
            CurrentJobInQ1 = JobArrayQ1(nCurrentJobSelectedQ1).JobInQ
        Else
            CurrentJobInQ1 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Binds the colour job in the same way. It looks up its entry in `JobArrayQ1` as well, so
    ''' colour jobs are indexed in that same array.
    ''' </summary>
    Private Sub cboJobInQ2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboJobInQ2.SelectedIndexChanged
        nCurrentJobSelectedQ2 = cboJobInQ2.SelectedIndex
        If cboJobInQ2.SelectedIndex >= 0 Then
            CurrentJobInQ2 = JobArrayQ1(nCurrentJobSelectedQ2).JobInQ
        Else
            CurrentJobInQ2 = Nothing
        End If
        ' Every change of the colour selection, including clearing it, sets `b2ndPass`.
        b2ndPass = True
    End Sub

    ''' <summary>
    ''' Loads the chosen title's settings into the controls. Setting the combo indices here raises
    ''' their handlers, and those handlers bind `CurrentJobInQ1` and `CurrentJobInQ2`.
    ''' </summary>
    Private Sub lstJobs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstJobs.SelectedIndexChanged
        ' This handler is skipped while `UpdateCount` rewrites a list item and while `GetJobs`
        ' rebuilds, so those changes do not reload the title.
        If bStopCountCascade Then Exit Sub
        If bGetJobsExec Then Exit Sub
        If lstJobs.SelectedIndex >= 0 Then
            nTitleSelected = lstJobs.SelectedIndex
            ' Assigning `numCopies.Value` raises `numCopies_ValueChanged`. `UpdateCount` then
            ' finds that the title's `NumCopies` already equals the value and exits, so selecting
            ' a title never changes its countdowns.
            numCopies.Value = JobTitles(nTitleSelected).NumCopies
            chk2pass.Checked = JobTitles(nTitleSelected).rapid2ndColor
            ' A `ColorJob` of -1 clears the combo, and its handler sets `CurrentJobInQ2` to
            ' Nothing.
            cboJobInQ2.SelectedIndex = JobTitles(nTitleSelected).ColorJob
            If JobTitles(nTitleSelected).ColorJob = -1 Then
                cboJobInQ2.SelectedItem = Nothing
                CurrentJobInQ2 = Nothing
                numColorCnt.Value = 0
            Else
                ' The colour count shown is the colour job's countdown. It is also the value
                ' `ReleaseQ2` checks before releasing.
                numColorCnt.Value = JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown
                NextRelease = Q_COLOR
                optNextColor.Checked = True
            End If
            ' Assigning SelectedIndex raises cboJobInQ1_SelectedIndexChanged, which sets
            ' CurrentJobInQ1. The white job is handled after the colour job, so a title with both
            ' ends with NextRelease = Q_WHITE and white is released first.
            cboJobInQ1.SelectedIndex = JobTitles(nTitleSelected).WhiteJob
            If JobTitles(nTitleSelected).WhiteJob = -1 Then
                cboJobInQ1.SelectedIndex = -1
                cboJobInQ1.SelectedItem = Nothing
                CurrentJobInQ1 = Nothing
                cboJobInQ1.Text = ""
                numWhiteCnt.Value = 0
            Else
                ' The white count display mirrors the white job's countdown; `ReleaseQ1` reads the
                ' countdown itself, not this control.
                numWhiteCnt.Value = JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown
                NextRelease = Q_WHITE
                optNextWhite.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' `UpdateCount` is called on focus entry, focus loss and value change. Its equality check
    ''' makes the repeated calls harmless.
    ''' </summary>
    Private Sub numCopies_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles numCopies.Enter
        UpdateCount()
    End Sub

    Private Sub numCopies_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles numCopies.LostFocus
        UpdateCount()
    End Sub

    Private Sub numCopies_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numCopies.ValueChanged
        UpdateCount()
    End Sub

    ''' <summary>
    ''' Applies a change in the title's copy count to the remaining countdowns of its white and
    ''' colour jobs. It then rewrites the title's line in the list, which begins with a
    ''' three-character count field.
    ''' </summary>
    Private Sub UpdateCount()

        Dim nCredit As Integer
        Dim sTitle As String
        Dim sJobLine As String
        If bStopCountCascade Then Exit Sub

        If lstJobs.SelectedIndex >= 0 Then
            ' No work is done if the control already matches the stored count. This is what lets
            ' `lstJobs_SelectedIndexChanged` load values without side effects.
            If JobTitles(nTitleSelected).NumCopies = numCopies.Value Then Exit Sub
            If numCopies.Value >= 0 Then
                ' The flag is held while the count controls and the list item are updated. Those
                ' updates raise events that would otherwise call back into this routine or into
                ' the title selection handler.
                bStopCountCascade = True
                bCountsExist = True
                'change the count of prints for the title in question.
                nCredit = (numCopies.Value - JobTitles(nTitleSelected).NumCopies)
                JobTitles(nTitleSelected).NumCopies = numCopies.Value

                If JobTitles(nTitleSelected).WhiteJob >= 0 Then
                    ' A countdown is changed only if it would stay at 0 or above. For example, a
                    ' countdown of 2 with a credit of -3 is left at 2, even though `NumCopies` has
                    ' already been updated.
                    If JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown + nCredit >= 0 Then
                        JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown + nCredit
                        numWhiteCnt.Value = JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown
                    End If
                End If

                If JobTitles(nTitleSelected).ColorJob >= 0 Then
                    If JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown + nCredit >= 0 Then
                        JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown = JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown + nCredit
                        numColorCnt.Value = JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown
                    End If
                End If

                ' The first three characters of the list line are the count field. `Mid(sTitle,
                ' 4)` keeps the rest of the line, starting from the fourth character.
                sTitle = lstJobs.SelectedItem.ToString
                sTitle = Mid(sTitle, 4)
                sJobLine = "   "
                ' `Str` puts a leading space before a positive number, and `Trim` removes it. The
                ' `Mid` statement overwrites the three-space buffer in place without changing its
                ' length. So 7 becomes "7  ", and a four-digit count such as 1234 is cut to "123".
                Mid(sJobLine, 1) = Trim(Str(numCopies.Value))
                lstJobs.Items(nTitleSelected) = sJobLine & sTitle
                ' The flag is cleared only on this path. The early exits above run before it is
                ' set, so they leave it unchanged.
                bStopCountCascade = False
            End If
        End If ' lstJobs.SelectedIndex >= 0
    End Sub

End Class
