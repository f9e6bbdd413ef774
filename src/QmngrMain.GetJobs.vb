Option Compare Binary
Option Explicit On
Imports System.IO
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Printing

Partial Public Class QmngrMain
    Inherits System.Windows.Forms.Form

#Region "Const"
#End Region

#Region "Form references"
#End Region 'Form references

#Region "Variables"

#End Region 'Variables

#Region "Get jobs"
    ''' <summary>
    ''' Rebuilds the job array and the title list from the print queue. On first use it also
    ''' restores counters from the data file.
    ''' </summary>
    Private Sub GetJobs()
        Dim ptrOffset As Integer = 0
        Dim nInsertPoint As Integer = -1

        Dim bAddJobMode As Boolean = True
        Dim nInStrValue As Integer, nX As Integer
        Dim nNewTitleIndex As Integer = 0

        Dim nSelected As Integer = -1
        bGetJobsExec = True

        Dim nImagemode As Integer
        Dim sJobLine As String, sTitle As String

        If ActivePrintQue1 Is Nothing Then
            lblPrinterStatus.Text = "Printer Status : Lost connection to Queue"
            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & "GetJobs exec but no active Q." & vbCrLf, True)
            nNumJobsQ1 = 0
            Exit Sub
        End If

        ActivePrintQue1.Refresh()
        cboJobInQ1.Items.Clear()
        cboJobInQ2.Items.Clear()
        lblNumJobsQ1.Text = CStr(ActivePrintQue1.NumberOfJobs)
        ' An empty queue resets every counter, the selection, and bCountsExist.
        If ActivePrintQue1.NumberOfJobs = 0 Then            ' no jobs
            nNumJobsQ1 = 0
            cboJobInQ1.Items.Clear()
            cboJobInQ1.Text = ""
            CurrentJobInQ1 = Nothing
            numWhiteCnt.Value = 0
            lblNumJobsQ2.Text = "0"
            lstJobs.Items.Clear()
            cboJobInQ2.Items.Clear()
            cboJobInQ2.Text = ""
            CurrentJobInQ2 = Nothing
            numColorCnt.Value = 0
            numCopies.Value = 0
            numCopies.Enabled = False
            numWhiteCnt.Enabled = False
            numColorCnt.Enabled = False
            NextRelease = Q_UNDETERMINED
            optNextWhite.Checked = False
            optNextColor.Checked = False
            nTitleSelected = 0
            nNumberOfTitles = 0
            bCountsExist = False
            Exit Sub
        End If

        'have jobs to process
        numCopies.Enabled = True
        numWhiteCnt.Enabled = True
        numColorCnt.Enabled = True
        nSelected = lstJobs.SelectedIndex

        'copy values of old job array into the new array
        ReDim Preserve JobArrayQ1(ActivePrintQue1.NumberOfJobs + 1)

        'load all jobs from the Q into the collection
        ptrOffset = 0
        Dim jobs As PrintJobInfoCollection = ActivePrintQue1.GetPrintJobInfoCollection()

        For Each jobInfo As PrintSystemJobInfo In jobs
            ' Jobs are matched to the cached array by position. The first position whose JobID
            ' differs becomes nInsertPoint, and only slots whose JobID differs are parsed again.
            If JobArrayQ1(ptrOffset).JobID <> jobInfo.JobIdentifier Then
                If bAddJobMode Then
                    nInsertPoint = ptrOffset
                    bAddJobMode = False
                    My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - GetJobs adding new job(s) : " & vbCrLf, True)
                End If
                If InStr(jobInfo.Name, "Downlevel") Then
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Wait : " & jobInfo.Name & vbCrLf, True)
                    ' The method leaves before titles are rebuilt. This slot's JobID has not been
                    ' stored yet, so the next call treats the job as new again.
                    Exit Sub
                End If
                JobArrayQ1(ptrOffset).JobID = jobInfo.JobIdentifier
                JobArrayQ1(ptrOffset).JobInQ = jobInfo
                JobArrayQ1(ptrOffset).JobName = jobInfo.Name
                JobArrayQ1(ptrOffset).Countdown = 1
                cboJobInQ1.Items.Add(jobInfo.Name)
                JobArrayQ1(ptrOffset).Layer = LAYER_UNKNOWN
                cboJobInQ2.Items.Add(jobInfo.Name)

                ' Names containing "Local Job" have their image name start at character 11; others
                ' start at character 1.
                If InStr(JobArrayQ1(ptrOffset).JobName, "Local Job") Then
                    nImagemode = 11
                Else
                    nImagemode = 1
                End If

                nInStrValue = InStr(JobArrayQ1(ptrOffset).JobName, "- white)")
                ' A marker at position 1 is not counted, because there would be no name before it.
                If nInStrValue > 1 Then
                    JobArrayQ1(ptrOffset).Layer = LAYER_1_WHITE
                Else
                    nInStrValue = InStr(JobArrayQ1(ptrOffset).JobName, "- color)")
                    If nInStrValue > 1 Then
                        ' "2 - color)" marks the second layer of a white/color pair (LAYER_2_COLOR).
                        ' Any other "- color)" job becomes a color-only title (LAYER_1_COLOR).
                        If InStr(JobArrayQ1(ptrOffset).JobName, "2 - color)") <> 0 Then
                            JobArrayQ1(ptrOffset).Layer = LAYER_2_COLOR
                        Else
                            JobArrayQ1(ptrOffset).Layer = LAYER_1_COLOR
                        End If
                    End If
                End If

                ' If neither marker was found, nInStrValue holds the 0 from the color search, so
                ' the name is taken from nImagemode to the end.
                If nInStrValue > 1 Then
                    ' The image name runs from position nImagemode up to 6 characters before the
                    ' marker, so the 5 characters just ahead of the marker are dropped. With the
                    ' marker at 20 and nImagemode 1, this is Mid(name, 1, 14).
                    nInStrValue = nInStrValue - nImagemode
                    JobArrayQ1(ptrOffset).ImageName = Mid(JobArrayQ1(ptrOffset).JobName, nImagemode, nInStrValue - 5)
                Else
                    JobArrayQ1(ptrOffset).ImageName = Mid(JobArrayQ1(ptrOffset).JobName, nImagemode)
                End If

                If JobArrayQ1(ptrOffset).Layer = LAYER_1_WHITE Then
                    My.Computer.FileSystem.WriteAllText(LogFileName, "  " & JobArrayQ1(ptrOffset).ImageName & ", white" & vbCrLf, True)
                ElseIf JobArrayQ1(ptrOffset).Layer = LAYER_1_COLOR Then
                    My.Computer.FileSystem.WriteAllText(LogFileName, "  " & JobArrayQ1(ptrOffset).ImageName & ", color" & vbCrLf, True)
                ElseIf JobArrayQ1(ptrOffset).Layer = LAYER_2_COLOR Then
                    My.Computer.FileSystem.WriteAllText(LogFileName, "  " & JobArrayQ1(ptrOffset).ImageName & ", color, dual" & vbCrLf, True)
                Else
                    My.Computer.FileSystem.WriteAllText(LogFileName, "  " & JobArrayQ1(ptrOffset).ImageName & ", unknown" & vbCrLf, True)
                End If
            Else
                cboJobInQ1.Items.Add(jobInfo.Name)
                cboJobInQ2.Items.Add(jobInfo.Name)
            End If
            ptrOffset += 1
        Next jobInfo

        'If first job isn't new job
        If nInsertPoint < nNumJobsQ1 Then                  ' we injected a job in the Q. Therefore everything needs to move
            lstJobs.Items.Clear()
            ptrOffset = 0
            nNumJobsQ1 = ActivePrintQue1.NumberOfJobs
            ' At most one title per job, since a paired color job adds no title of its own.
            ReDim JobTitles(nNumJobsQ1 + 1) : nNewTitleIndex = 0
        Else
            'start at the first job that has no title yet
            ptrOffset = nNumJobsQ1
            nNumJobsQ1 = ActivePrintQue1.NumberOfJobs
            ' lstJobs is not cleared on this path, so new list items line up with the new title
            ' indexes.
            ReDim Preserve JobTitles(nNumJobsQ1 + 1)       ' store till new title starts
            nNewTitleIndex = nNumberOfTitles
        End If

        lblNumJobsQ2.Text = CStr(nNumJobsQ1)        ' How many total titles from get job

        While ptrOffset < nNumJobsQ1
            If JobArrayQ1(ptrOffset).Layer = LAYER_1_WHITE Then
                JobTitles(nNewTitleIndex).ColorJob = -1

                JobTitles(nNewTitleIndex).WhiteJob = ptrOffset
                JobTitles(nNewTitleIndex).NumCopies = 1
                JobTitles(nNewTitleIndex).ImageTitle = JobArrayQ1(ptrOffset).ImageName
                lstJobs.Items.Add("1   of " & JobTitles(nNewTitleIndex).ImageTitle)
                JobArrayQ1(ptrOffset).Countdown = 1
                nNewTitleIndex += 1
            ElseIf JobArrayQ1(ptrOffset).Layer = LAYER_1_COLOR Then
                JobTitles(nNewTitleIndex).ColorJob = ptrOffset

                JobTitles(nNewTitleIndex).WhiteJob = -1
                JobTitles(nNewTitleIndex).NumCopies = 1
                JobTitles(nNewTitleIndex).ImageTitle = JobArrayQ1(ptrOffset).ImageName
                lstJobs.Items.Add("1   of " & JobTitles(nNewTitleIndex).ImageTitle)
                JobArrayQ1(ptrOffset).Countdown = 1
                nNewTitleIndex += 1
                ' assume 2nd layer with a prior first layer
            ElseIf JobArrayQ1(ptrOffset).Layer = LAYER_2_COLOR Then
                '  have a color job, next job will be white
                '  note that the case when another job is behind this job will be handled at shirt complete
                '  not first time through
                If ptrOffset > 0 Then
                    If JobArrayQ1(ptrOffset - 1).Layer = LAYER_1_WHITE Then
                        If JobArrayQ1(ptrOffset).ImageName = JobArrayQ1(ptrOffset - 1).ImageName Then
                            ' Pairing needs three things: the job just before is white, it has the
                            ' same image name, and the last title was built from that white job.
                            ' Any other LAYER_2_COLOR job becomes its own color-only title, and a
                            ' warning is shown.
                            If JobTitles(nNewTitleIndex - 1).ImageTitle = JobArrayQ1(ptrOffset).ImageName And _
                                JobTitles(nNewTitleIndex - 1).WhiteJob = ptrOffset - 1 Then
                                JobTitles(nNewTitleIndex - 1).ColorJob = ptrOffset
                                JobArrayQ1(ptrOffset).Countdown = 1
                                ' cheap check to see if we need to reset color counter
                                If nTitleSelected = nNewTitleIndex - 1 Then
                                    ' Combo items were added in queue order, so the job position
                                    ' is the combo index.
                                    cboJobInQ2.SelectedIndex = ptrOffset
                                    If cboJobInQ2.SelectedIndex < 0 Then
                                        numColorCnt.Value = 0
                                    Else
                                        '  Should be set correctly ...and may be from Qmngre
                                        JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown = JobTitles(nTitleSelected).NumCopies
                                        numColorCnt.Value = JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown
                                    End If
                                    ' the last job in the queue was still spooling after the white layer printed
                                    If ptrOffset = nNumJobsQ1 - 1 And bWaitingAfterWhite Then
                                        NextRelease = Q_COLOR
                                        optNextColor.Checked = True
                                        SendByte(CMD_NEXT_LAYER, False)    ' Send CMD_NEXT_LAYER, do not increment
                                        bWaitingAfterWhite = False
                                        My.Computer.FileSystem.WriteAllText(LogFileName, "Last job in Queue was spooling. Send CMD_NEXT_LAYER" & vbCrLf, True)
                                    End If
                                End If
                            Else
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Queue labeling mismatch. There is a (2 - color) job without a (1 - white) job of the same name in front of it." & vbCrLf, True)
                                MsgBox(Prompt:="There is a (2 - color) job without a (1 - white) job of the same name in front of it.", _
                                Title:="Queue labeling mismatch")
                                JobTitles(nNewTitleIndex).ColorJob = ptrOffset
                                JobTitles(nNewTitleIndex).WhiteJob = -1
                                JobTitles(nNewTitleIndex).NumCopies = 1
                                JobTitles(nNewTitleIndex).ImageTitle = JobArrayQ1(ptrOffset).ImageName
                                lstJobs.Items.Add("1   of " & JobTitles(nNewTitleIndex).ImageTitle)
                                nNewTitleIndex += 1
                            End If
                        Else
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Queue labeling mismatch. There is a (2 - color) job without a (1 - white) job of the same name in front of it." & vbCrLf, True)  ' did not find a mate
                            MsgBox(Prompt:="There is a (2 - color) job without a (1 - white) job of the same name in front of it.", _
                            Title:="Queue labeling mismatch")
                            JobTitles(nNewTitleIndex).ColorJob = ptrOffset
                            JobTitles(nNewTitleIndex).WhiteJob = -1
                            JobTitles(nNewTitleIndex).NumCopies = 1
                            JobTitles(nNewTitleIndex).ImageTitle = JobArrayQ1(ptrOffset).ImageName
                            lstJobs.Items.Add("1   of " & JobTitles(nNewTitleIndex).ImageTitle)
                            nNewTitleIndex += 1
                        End If
                    Else                                    ' thought it should be white but it was not
                        My.Computer.FileSystem.WriteAllText(LogFileName, "Queue labeling is out of sync. There is a (2 - color) job without a (1 - white) job in front of it." & vbCrLf, True)
                        MsgBox(Prompt:="There is a (2 - color) job without a (1 - white) job in front of it.", _
                        Title:="Queue labeling is out of sync")
                        JobTitles(nNewTitleIndex).ColorJob = ptrOffset
                        JobTitles(nNewTitleIndex).WhiteJob = -1
                        JobTitles(nNewTitleIndex).NumCopies = 1
                        JobTitles(nNewTitleIndex).ImageTitle = JobArrayQ1(ptrOffset).ImageName
                        lstJobs.Items.Add("1   of " & JobTitles(nNewTitleIndex).ImageTitle)
                        nNewTitleIndex += 1
                    End If
                Else                        ' color job is first in the array. Hummmm
                    My.Computer.FileSystem.WriteAllText(LogFileName, "Queue labeling is Corrupt. There is a (2 - color) job in the first position in the queue." & vbCrLf, True)
                    MsgBox(Prompt:="There is a (2 - color) job in the first position in the queue.", _
                    Title:="Queue labeling is Corrupt")
                    JobTitles(nNewTitleIndex).ColorJob = ptrOffset
                    JobTitles(nNewTitleIndex).WhiteJob = -1
                    JobTitles(nNewTitleIndex).NumCopies = 1
                    JobTitles(nNewTitleIndex).ImageTitle = JobArrayQ1(ptrOffset).ImageName
                    lstJobs.Items.Add("1   of " & JobTitles(nNewTitleIndex).ImageTitle)
                    nNewTitleIndex = nNewTitleIndex + 1
                End If      'ptroffset > 0
            Else                                        ' got a job without a layer
                JobTitles(nNewTitleIndex).ColorJob = ptrOffset
                JobTitles(nNewTitleIndex).WhiteJob = -1
                JobTitles(nNewTitleIndex).NumCopies = 1
                JobTitles(nNewTitleIndex).ImageTitle = JobArrayQ1(ptrOffset).ImageName
                lstJobs.Items.Add("1   of " & JobTitles(nNewTitleIndex).ImageTitle)
                nNewTitleIndex += 1
            End If
            ptrOffset += 1         ' We are always with the image name of the next array to process
        End While

        ' Paired color jobs share a title, so this can be smaller than the job count.
        nNumberOfTitles = nNewTitleIndex

        bGetJobsExec = False

        ' If we have a list of jobs and we were on a job when we came here then see if we are on the right job
        If nNumberOfTitles >= 1 Then
            ' The old selection is kept only if it still indexes a title; otherwise the first
            ' title is selected.
            If 0 <= nSelected And nSelected < nNumberOfTitles Then
                'only if selected changed at start
                lstJobs.SelectedIndex = nSelected
                ' WhiteJob or ColorJob can be -1, which clears that combo's selection.
                cboJobInQ1.SelectedIndex = JobTitles(nSelected).WhiteJob
                cboJobInQ2.SelectedIndex = JobTitles(nSelected).ColorJob
            Else
                nTitleSelected = 0
                lstJobs.SelectedIndex = nTitleSelected
            End If
        End If

        ' On app startup read a data file that contains the remaining count of the first print layer
        ' If the count makes sense compared with the current title count put the counter back to the known state.
        If bAppStartup Then
            ' The flag is cleared before the file is read, so a count mismatch is not retried on
            ' later calls. An empty queue returns earlier, so the restore waits for the first call
            ' that sees jobs.
            bAppStartup = False
            If nNumberOfTitles > 0 And My.Computer.FileSystem.FileExists("C:\qman\counters.dat") Then
                caTitleCopies = My.Computer.FileSystem.ReadAllBytes("C:\qman\counters.dat")
                ' The data file layout is byte 0 = title count N, bytes 1..N = copies per title,
                ' and bytes N+1..2N = the rapid2ndColor flags. For N = 3 the file needs at least 7
                ' bytes, e.g. [3, 5, 2, 1, 0, 1, 0]. It is used only when N matches the current
                ' title count.
                If caTitleCopies(0) = nNumberOfTitles Then
                    If caTitleCopies.Length > nNumberOfTitles * 2 Then
                        bCountsExist = True
                        For nX = 1 To nNumberOfTitles
                            JobTitles(nX - 1).NumCopies = caTitleCopies(nX)
                            If caTitleCopies(nX + nNumberOfTitles) = 0 Then
                                JobTitles(nX - 1).rapid2ndColor = False
                            Else
                                JobTitles(nX - 1).rapid2ndColor = True
                            End If
                            If JobTitles(nX - 1).WhiteJob >= 0 Then
                                ' Both layers of a title get the same remaining count from the
                                ' file.
                                JobArrayQ1(JobTitles(nX - 1).WhiteJob).Countdown = caTitleCopies(nX)
                            End If
                            If JobTitles(nX - 1).ColorJob >= 0 Then
                                JobArrayQ1(JobTitles(nX - 1).ColorJob).Countdown = caTitleCopies(nX)
                            End If

                            ' Update the list box so the counts shown to the user reflect the data in the file
                            sJobLine = lstJobs.Items(nX - 1).ToString
                            ' The list text is "1   of name", with the count in the first three
                            ' characters. Mid(sJobLine, 4) keeps " of name", and the new count is
                            ' written over a fresh three-space field.
                            sTitle = Mid(sJobLine, 4)
                            sJobLine = "   "
                            ' The Mid statement never changes the string length, so the count
                            ' stays three characters wide. Byte values reach at most 255, which
                            ' fits. Str puts a space before a positive number, so Trim removes it;
                            ' 12 gives "12 " & " of name".
                            Mid(sJobLine, 1) = Trim(Str(JobTitles(nX - 1).NumCopies))
                            lstJobs.Items(nX - 1) = sJobLine & sTitle
                        Next
                    End If
                End If
            End If
        End If
    End Sub
#End Region 'Get jobs

End Class
