' Handles the main form's startup and shutdown and opens the serial link to the base. On Load, the
' last command-line argument becomes the instance number, and that number picks which numbered
' settings hold the port name and saved queue name. Load then fills the combo boxes, starts a log
' under C:\qman, and calls FindQueues and OpenBasePort in that order. On close, the active queue's
' name goes back into the same instance's setting slot, and per-title counts go to counters.dat or
' that file is deleted. nInstance, BasePortName and LogFileName carry state between these
' handlers.
Partial Public Class QmngrMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a new six-item array on each call. Load adds indexes 0 to 5 to the platen combo one
    ''' by one, so a name added here also needs a matching Add there.
    ''' </summary>
    Public Function PlatenList() As String()
        Return Split("Adult,Youth,Single/Dual Sleeve,Single/Dual Toddler,Single/Dual Chest,Hat", ",")
    End Function


    Private Sub QmngrMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim iCntr As Integer
        ' With no active queue, only the log line is written, so the saved queue setting and
        ' counters.dat are left as they were.
        If IsNothing(ActivePrintQue1) Then
            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString() + " - Closed App with no active Q" & vbCrLf, True)
        Else
            ' Same instance-to-setting mapping as in Load: 1 to 4 use their own numbered setting,
            ' and any other value, including 0 when no argument was given, uses the unnumbered
            ' one. This keeps the name saved here the one read on the next start.
            Select Case nInstance
                Case 1
                    If Not (My.Settings.savedMod1Queue1 = ActivePrintQue1.Name) Then
                        My.Settings.savedMod1Queue1 = ActivePrintQue1.Name
                    End If
                Case 2
                    If Not (My.Settings.savedMod1Queue2 = ActivePrintQue1.Name) Then
                        My.Settings.savedMod1Queue2 = ActivePrintQue1.Name
                    End If
                Case 3
                    If Not (My.Settings.savedMod1Queue3 = ActivePrintQue1.Name) Then
                        My.Settings.savedMod1Queue3 = ActivePrintQue1.Name
                    End If
                Case 4
                    If Not (My.Settings.savedMod1Queue4 = ActivePrintQue1.Name) Then
                        My.Settings.savedMod1Queue4 = ActivePrintQue1.Name
                    End If
                Case Else
                    If Not (My.Settings.savedMod1Queue = ActivePrintQue1.Name) Then
                        My.Settings.savedMod1Queue = ActivePrintQue1.Name
                    End If
            End Select
            ' This is where we will save the job title indexes and copies for the next time
            If bCountsExist And nNumberOfTitles > 0 Then
                ' Layout for N titles: byte 0 is N, bytes 1..N are copy counts, and bytes N+1..2N
                ' are the rapid2ndColor values. The bound 2N+1 gives one extra trailing byte that
                ' stays zero. Example: N=3 gives indexes 0..7, with copies at 1-3, colors at 4-6
                ' and byte 7 unused. Each value must fit 0..255 or CByte throws.
                ReDim caTitleCopies(0 To (nNumberOfTitles * 2 + 1))
                caTitleCopies(0) = CByte(nNumberOfTitles) ' First byte is number of titles
                For iCntr = 1 To nNumberOfTitles
                    'Next byte will be number of copies.   Second will @ bit0 as 2nd color.  Next 2 will be reserved for ...
                    caTitleCopies(iCntr) = CByte(JobTitles(iCntr - 1).NumCopies)
                    caTitleCopies(iCntr + nNumberOfTitles) = CByte(JobTitles(iCntr - 1).rapid2ndColor)
                Next
                ' WriteAllBytes does not create folders, so the folder is made first.
                ' CreateDirectory does nothing if it already exists, and False overwrites any
                ' older counters file.
                My.Computer.FileSystem.CreateDirectory("C:\qman")
                My.Computer.FileSystem.WriteAllBytes("C:\qman\counters.dat", caTitleCopies, False)
            Else
                ' No need to remember anything so if there is a file get rid of it.
                If My.Computer.FileSystem.FileExists("C:\qman\counters.dat") Then My.Computer.FileSystem.DeleteFile("C:\qman\counters.dat")
            End If
            ' Appends to the log file that Load created, because LogFileName is set there.
            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString() + " - Closed App" & vbCrLf, True)
        End If
    End Sub

    Private Sub QmngrMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim savedInstanceArg As String = Nothing
        Dim TempClString As String
        frmMainForm = Me  ' Save this in case we need it later....
        frmConfigDialog = New frmConfig

        ' Only the last argument is kept, since each pass overwrites savedInstanceArg.
        For Each TempClString In My.Application.CommandLineArgs
            savedInstanceArg = TempClString
        Next
        ' Val reads the leading number and gives 0 for no argument or text such as "abc". CInt
        ' then rounds, so "2" gives 2 and "2.7" gives 3.
        nInstance = CInt(Val(savedInstanceArg))   ' Instance number is saved in "Push record" config in Q. 
        If nInstance > 0 Then
            ' The title shows the argument text as passed, not the parsed number.
            Me.Text = "Mod Queue Manager - Printer#" + savedInstanceArg + "  - Version: " + My.Application.Info.Version.ToString  ' If instance > 0 then this is a spitter
        Else
            If bTestMod Then
                Me.Text = "Mod Queue Manager - " + My.Application.Info.Version.ToString + "  " + "TEST " + Str(TEST) ' Mod for separate base test. 
            Else
                Me.Text = "Mod Queue Manager - " + My.Application.Info.Version.ToString
            End If
        End If

        ' InStr returns a position, and any nonzero value counts as True, so a setting with "COM"
        ' anywhere in it is accepted. Otherwise COM200 is used and written back to that instance's
        ' setting.
        Select Case nInstance
            Case 1
                If InStr(My.Settings.savedPortName1, "COM") Then
                    BasePortName = My.Settings.savedPortName1
                Else
                    BasePortName = "COM200"
                    My.Settings.savedPortName1 = BasePortName
                End If
            Case 2
                If InStr(My.Settings.savedPortName2, "COM") Then
                    BasePortName = My.Settings.savedPortName2
                Else
                    BasePortName = "COM200"
                    My.Settings.savedPortName2 = BasePortName
                End If
            Case 3
                If InStr(My.Settings.savedPortName3, "COM") Then
                    BasePortName = My.Settings.savedPortName3
                Else
                    BasePortName = "COM200"
                    My.Settings.savedPortName3 = BasePortName
                End If
            Case 4
                If InStr(My.Settings.savedPortName4, "COM") Then
                    BasePortName = My.Settings.savedPortName4
                Else
                    BasePortName = "COM200"
                    My.Settings.savedPortName4 = BasePortName
                End If
            Case Else
                If InStr(My.Settings.savedPortName, "COM") Then
                    BasePortName = My.Settings.savedPortName
                Else
                    BasePortName = "COM200"
                    My.Settings.savedPortName = BasePortName
                End If
        End Select
        ' The port name must be set before OpenBasePort calls Open at the end of Load. The config
        ' dialog receives the same name.
        SerialPortBase.PortName = BasePortName
        frmConfigDialog.PortName = BasePortName
        tipHelp.SetToolTip(Me.cmdStart, "Remote start")

        cboAHDmode.Items.Add("Manual")
        cboAHDmode.Items.Add("Semi-Automatic")
        cboAHDmode.Items.Add("Automatic")

        cboPass.Items.Add("Manual 2 Pass")
        cboPass.Items.Add("Rapid 2 Pass")
        cboPass.Items.Add("Timed 2 Pass")

        cboAutoClean.Items.Add("Force sleep mode")
        cboAutoClean.Items.Add("4 hours")
        cboAutoClean.Items.Add("5 hours")
        cboAutoClean.Items.Add("6 hours")
        cboAutoClean.Items.Add("7 hours")
        cboAutoClean.Items.Add("8 hours")
        cboAutoClean.Items.Add("9 hours")
        cboAutoClean.Items.Add("10 hours")
        cboAutoClean.Items.Add("11 hours")
        cboAutoClean.Items.Add("12 hours")
        cboAutoClean.Items.Add("13 hours")
        cboAutoClean.Items.Add("14 hours")
        cboAutoClean.Items.Add("15 hours")
        cboAutoClean.Items.Add("16 hours")
        cboAutoClean.Items.Add("NEVER")

        cboMaintenence.Items.Add("Maintenance")
        cboMaintenence.Items.Add("Cleaning Cycle")
        cboMaintenence.Items.Add("Ink Charge")
        cboMaintenence.Items.Add("Wiper Clean")

        cboMaintenence.Items.Add("reset service counters")
        cboMaintenence.Items.Add("read service counters")
        cboMaintenence.Items.Add("get ink levels")

        ' Index 0 is the heading item, and CommunicationControlEnable enables GO only for an index
        ' above 0, so this item must stay first.
        cboMaintenence.SelectedIndex = 0

        frmConfigDialog.cboPlaten.Items.Add(PlatenList()(0))
        frmConfigDialog.cboPlaten.Items.Add(PlatenList()(1))
        frmConfigDialog.cboPlaten.Items.Add(PlatenList()(2))
        frmConfigDialog.cboPlaten.Items.Add(PlatenList()(3))
        frmConfigDialog.cboPlaten.Items.Add(PlatenList()(4))
        frmConfigDialog.cboPlaten.Items.Add(PlatenList()(5))

        ' Starts the platen combo on its first name, Adult.
        frmConfigDialog.cboPlaten.SelectedIndex = 0

        ' The name is "log" plus year, month, day, hour and minute, each part after the year
        ' padded to two digits. Two starts within the same minute share one file.
        LogFileName = "C:\qman\log" + Year(Now).ToString + Month(Now).ToString("D2") + Microsoft.VisualBasic.DateAndTime.Day(Now).ToString("D2") + Hour(Now).ToString("D2") + Minute(Now).ToString("D2") + ".txt"
        My.Computer.FileSystem.CreateDirectory("C:\qman")
        ' False starts the file fresh, and the next line and the close handler append to it.
        My.Computer.FileSystem.WriteAllText(LogFileName, "Starting : " & Me.Text & vbCrLf, False)
        My.Computer.FileSystem.WriteAllText(LogFileName, "From     : " & My.Computer.FileSystem.CurrentDirectory & vbCrLf, True)

        CurrentPrinterModel = 1 ' Default to 1200 

        ' The count controls start disabled and stay that way until a file is selected.
        numWhiteCnt.Enabled = False ' Cant do anything until file is selected
        numColorCnt.Enabled = False
        numCopies.Enabled = False
        ' cAHDgap starts from the numeric control's value at load time.
        cAHDgap = CByte(numAHDgap.Value)
        tmrAHDgap.Enabled = False

        ' A saved queue name is used only if it is longer than two characters; otherwise it falls
        ' back to "PowerRIP". The nozzle-check queue below follows the same rule with "R1800".
        Select Case nInstance
            Case 1
                If Len(My.Settings.savedMod1Queue1) > 2 Then sSavedQueueName1 = My.Settings.savedMod1Queue1 Else sSavedQueueName1 = "PowerRIP"
            Case 2
                If Len(My.Settings.savedMod1Queue2) > 2 Then sSavedQueueName1 = My.Settings.savedMod1Queue2 Else sSavedQueueName1 = "PowerRIP"
            Case 3
                If Len(My.Settings.savedMod1Queue3) > 2 Then sSavedQueueName1 = My.Settings.savedMod1Queue3 Else sSavedQueueName1 = "PowerRIP"
            Case 4
                If Len(My.Settings.savedMod1Queue4) > 2 Then sSavedQueueName1 = My.Settings.savedMod1Queue4 Else sSavedQueueName1 = "PowerRIP"
            Case Else
                If Len(My.Settings.savedMod1Queue) > 2 Then sSavedQueueName1 = My.Settings.savedMod1Queue Else sSavedQueueName1 = "PowerRIP"
        End Select
        If Len(My.Settings.savedNozzleCheckQueue) > 2 Then

            sSavedNozzleCheckQ = My.Settings.savedNozzleCheckQueue
        Else
            sSavedNozzleCheckQ = "R1800"
        End If
        cboQueue2.Visible = False

        ' Both queue names and BasePortName are set before these two calls run, which is why they
        ' come last.
        FindQueues()
        OpenBasePort()

    End Sub

    ''' <summary>
    ''' Opens the port only after the controls, flags and timer are switched on, so every catch
    ''' branch below must undo the same four things: bPortOpen, the timer, the base controls and
    ''' cboPass.
    ''' </summary>
    Private Sub OpenBasePort()
        CommunicationControlEnable(True)
        bConnected = False  ' ready to look for system
        bPortOpen = True
        tmrComm.Interval = TIMER_COMM_RELOAD
        ' nCntCheckPort=1 marks the first check, and the timer is left running only if Open
        ' succeeds.
        tmrComm.Enabled = True    ' Gets disabled when we get communication to a printer....
        nCntCheckPort = 1    ' First time thru
        Try
            SerialPortBase.Open()
        Catch ex0 As System.InvalidOperationException
            bPortOpen = False
            tmrComm.Enabled = False
            CommunicationControlEnable(False)
            cboPass.Enabled = False
            MsgBox(BasePortName + " Invalid Operation.", , "Serial Port  Invalid Operation")
            lblBaseVer.Text = "Serial Port invalid operation."
        Catch ex1 As System.ArgumentOutOfRangeException
            bPortOpen = False
            tmrComm.Enabled = False
            CommunicationControlEnable(False)
            cboPass.Enabled = False
            MsgBox("Serial port will not be opened.  Check properties.", , "Serial Port " + BasePortName + " Bad Properties")
            lblBaseVer.Text = "Serial Port bad properties."
        Catch ex2 As System.ArgumentException
            bPortOpen = False
            tmrComm.Enabled = False
            CommunicationControlEnable(False)
            cboPass.Enabled = False
            MsgBox("It looks like " + BasePortName + " is already opened by some other app.", , "Serial Port already open")
            lblBaseVer.Text = "Serial Port " + BasePortName + " already open."
        Catch ex3 As System.UnauthorizedAccessException
            bPortOpen = False
            tmrComm.Enabled = False
            CommunicationControlEnable(False)
            cboPass.Enabled = False
            MsgBox("Serial port may already be in use. Press config button and choose another port.", , "Serial Port " + BasePortName + " Access Denied")
            lblBaseVer.Text = "Serial Port access denied."
        Catch ex4 As Exception
            bPortOpen = False
            tmrComm.Enabled = False
            CommunicationControlEnable(False)
            cboPass.Enabled = False
            MsgBox("Either cable to base is unplugged or it is not on " + BasePortName + ".  Check cable and use config button to set port.", , "Serial Port  Not Found")
            lblBaseVer.Text = "Serial Port " + BasePortName + " not found."
        End Try
    End Sub

    ''' <summary>
    ''' Lets commands go to the base or holds them back (while the platen moves or prints): sets
    ''' bTXavailable and enables the base controls that send a command and have no enable rule of
    ''' their own. GO also needs a maintenance function chosen.
    ''' </summary>
    Private Sub CommunicationControlEnable(ByVal bEnable As Boolean)
        bTXavailable = bEnable
        cboAHDmode.Enabled = bEnable
        cboAutoClean.Enabled = bEnable
        cboMaintenence.Enabled = bEnable
        ' GO is re-checked only when this method runs, so it tracks cboMaintenence's selection as
        ' of that call.
        cmdMaintainGo.Enabled = bEnable And cboMaintenence.SelectedIndex > 0
        cmdNozzleCheck.Enabled = bEnable
        cmdYmove.Enabled = bEnable
    End Sub

End Class
