' Runs all serial traffic with the printer from the tmrComm tick, and each tick takes one of two
' paths depending on nStatusMessage. When nStatusMessage is 0 and the port can transmit, the tick
' sends at most one request. The request is picked by a fixed priority over the bCmd* flags,
' ReceivedBytesThreshold is set to the expected reply length, and nRetry counts sends that get no
' reply. When no flag is set, the tick counts nCntCheckPort down to a status poll, or to a ping
' before the first ACK. When nStatusMessage holds a reply or status code, the Select Case decodes
' it from RXbuffer, updates the controls and LogFileName, and clears the matching flag, and
' printer status codes also drive the white/colour job sequence and copy countdowns. If the port
' is closed, the timer switches itself off and the start button becomes Reconnect.
Option Explicit On

Imports System
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.Printing
Imports ModPrinterUtility.mdlPrintRaw

Partial Public Class QmngrMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does one send pass or one decode pass per tick. Its state is held in form fields it shares
    ''' with SendByte, SendMessage, VerifyChkSum and the code that fills RXbuffer and
    ''' nStatusMessage, so the order in which flags are set and cleared here is what sequences the
    ''' conversation with the printer.
    ''' </summary>
    Private Sub tmrComm_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrComm.Tick
        ' ncPos and ParseCharTotal are used only to build the job-title frame on
        ' STATUS_MOVING_TO_PRINT_POSITION, and passedString only holds the nozzle-check data.
        Dim ncPos, ParseCharTotal As Integer
        Dim passedString As String

        ' While bPortOpen is False, every tick goes to the bottom branch, which either starts
        ' pinging a newly found port or stops the timer.
        If bPortOpen = True Then
            If nStatusMessage = 0 Then 'nStatusMessage = 0 means that a response is waited for (means it can be interupted)
                ' If bTXavailable is False the tick does nothing at all. Pending flags stay set,
                ' and they are sent on a later tick once transmit is available again.
                If bTXavailable = True Then
                    ' bConnected becomes True only on the first ACK. Until then only the ping
                    ' branch further down runs, and none of the bCmd requests are sent.
                    If bConnected = True Then
                        ' The ElseIf chain sends exactly one request per tick, in this priority
                        ' order. A retried request keeps its flag set until its reply clears it,
                        ' so every request below it waits. A flag set while another is pending is
                        ' therefore served only after all higher ones are done.
                        If bCmdSetParameter = True Then
                            ' nRetry goes up by one on each send and is reset to 0 when a reply is
                            ' fully handled. From 0 the request goes out on four ticks (nRetry 1
                            ' to 4), and on the next tick 4 > 3 gives up.
                            If nRetry > 3 Then
                                lblPrinterStatus.Text = "Printer Status : Set Parameter failed after 3 retries"
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Set Parameter failed after 3 retries." & vbCrLf, True)
                                bCmdSetParameter = False
                                nRetry = 0
                                ' Dropping bConnected sends later ticks into the startup ping
                                ' branch. The next ACK then sets every startup read flag again.
                                bConnected = False
                            Else
                                nRetry = nRetry + 1
                                lblPrinterStatus.Text = "Printer Status : Setting Parameter"
                                ' An ACK is a single byte, so a threshold of 1 lets the receive
                                ' side report as soon as it arrives.
                                SerialPortBase.ReceivedBytesThreshold = 1
                                ' cParameterToSend is set when the platen reaches home with a
                                ' pending pass-mode change, and it goes back to PING when the ACK
                                ' arrives.
                                SendByte(cParameterToSend, True)
                            End If
                        ElseIf bCmdGetVersion = True Then 'time to ask for version
                            If nRetry > 3 Then
                                lblBaseVer.Text = "Printer firmware version : Fail after 3 retries"
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Get Version failed after 3 retries." & vbCrLf, True)
                                bCmdGetVersion = False
                                nRetry = 0
                                bConnected = False
                            Else
                                nRetry = nRetry + 1
                                lblPrinterStatus.Text = "Printer Status : Getting version"
                                ' The version reply is decoded from RXbuffer without VerifyChkSum;
                                ' byte 3 picks the model and bytes 4 to 9 are shown as characters.
                                SerialPortBase.ReceivedBytesThreshold = 8
                                SendByte(CMD_GET_VER, True)
                            End If
                        ElseIf bCmdGetTotalPrints = True Then
                            If nRetry > 3 Then
                                lblTotalShirts.Text = "Total Prints : Fail after 3 retries"
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Get Prints failed after 3 retries." & vbCrLf, True)
                                bCmdGetTotalPrints = False
                                ' Unlike the other startup reads, giving up on total prints leaves
                                ' bConnected set, so polling carries on as normal.
                                nRetry = 0
                            Else
                                nRetry = nRetry + 1
                                lblPrinterStatus.Text = "Printer Status : Getting prints"
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Getting Prints" & vbCrLf, True)
                                ' This threshold equals the length checked by VerifyChkSum(7) in
                                ' the CMD_GET_TOTAL_PRINTS reply. Pass mode, gap and positions pair
                                ' 5 with 5, and AHD mode and clean time pair 4 with 4. Keep each
                                ' pair in step.
                                SerialPortBase.ReceivedBytesThreshold = 7
                                SendByte(CMD_GET_TOTAL_PRINTS, True)
                            End If
                        ElseIf bCmdGetAHDmode = True Then
                            If nRetry > 3 Then
                                ' The combo shows ERROR in place of a selected mode. bConnected
                                ' then drops, so the next ACK restarts the whole startup sequence.
                                cboAHDmode.Text = "ERROR"
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Get AHD mode failed after 3 retries." & vbCrLf, True)
                                bCmdGetAHDmode = False
                                nRetry = 0
                                bConnected = False
                            Else
                                nRetry = nRetry + 1
                                lblPrinterStatus.Text = "Printer Status : Getting AHD mode"
                                SerialPortBase.ReceivedBytesThreshold = 4
                                SendByte(CMD_GET_CURRENT_AHD_MODE, True)
                            End If
                        ElseIf bCmdGetAHDgap = True Then
                            If nRetry > 3 Then
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Get AHD gap failed after 3 retries." & vbCrLf, True)
                                ' Once the gap cannot be read, the gap control is disabled, so the
                                ' user cannot edit a value that was never loaded.
                                numAHDgap.Enabled = False
                                bCmdGetAHDgap = False
                                nRetry = 0
                                bConnected = False
                            Else
                                nRetry = nRetry + 1
                                lblPrinterStatus.Text = "Printer Status : Getting AHD gap"
                                SerialPortBase.ReceivedBytesThreshold = 5
                                SendByte(CMD_AHD_GET_GAP, True)
                            End If
                        ElseIf bCmdSetAHDgap = True Then
                            ' The flag is cleared before writing and nRetry is not involved, so
                            ' this frame is written only once, with no retry.
                            bCmdSetAHDgap = False
                            SerialPortBase.ReceivedBytesThreshold = 1
                            TXbuffer(0) = CMD_AHD_SET_GAP
                            TXbuffer(1) = cAHDgap
                            ' The third byte is 256 minus the gap, so the two data bytes always
                            ' sum to 256; for example, gap 100 sends 100 then 156.
                            TXbuffer(2) = 256 - cAHDgap
                            ' This writes straight to the port instead of through SendByte or
                            ' SendMessage. TXbuffer(0) still holds CMD_AHD_SET_GAP afterwards, so
                            ' a NAK reply will name this command.
                            SerialPortBase.Write(TXbuffer, 0, 3)
                        ElseIf bCmdGetPassMode = True Then
                            If nRetry > 3 Then
                                cboPass.Text = "ERROR"
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Get passmode failed after 3 retries." & vbCrLf, True)
                                bCmdGetPassMode = False
                                nRetry = 0
                                bConnected = False
                            Else
                                nRetry = nRetry + 1
                                lblPrinterStatus.Text = "Printer Status : Getting passmode"
                                SerialPortBase.ReceivedBytesThreshold = 5
                                SendByte(CMD_GET_CURRENT_PASS_MODE, True)
                            End If
                        ElseIf bCmdGetAutoCleanTime = True Then
                            If nRetry > 3 Then
                                cboAutoClean.Text = "ERROR"
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Get autoclean time failed after 3 retries." & vbCrLf, True)
                                bCmdGetAutoCleanTime = False
                                nRetry = 0
                                bConnected = False
                            Else
                                nRetry = nRetry + 1
                                lblPrinterStatus.Text = "Printer Status : Getting clean time"
                                SerialPortBase.ReceivedBytesThreshold = 4
                                SendByte(CMD_GET_CURRENT_CLEAN_TIME, True)
                            End If
                        ElseIf bCmdGetPrintPosition = True Then
                            ' The flag is cleared before sending and nRetry is never checked, so
                            ' if the reply fails its checksum the position is not requested again.
                            bCmdGetPrintPosition = False
                            lblPrinterStatus.Text = "Printer Status : Getting print position"
                            SerialPortBase.ReceivedBytesThreshold = 5
                            SendByte(CMD_GET_PRINT_POSITION, False)
                        ElseIf bCmdGetAHDposition = True Then
                            bCmdGetAHDposition = False
                            lblPrinterStatus.Text = "Printer Status : Getting AHD position"
                            SerialPortBase.ReceivedBytesThreshold = 5
                            SendByte(CMD_GET_AHD_POSITION, False)
                        ElseIf bCmdSetPrintPosition = True Then
                            ' The flag is cleared before the frame is queued, so the store is sent
                            ' once per request and is not tied to the retry counter.
                            bCmdSetPrintPosition = False
                            TXbuffer(0) = CMD_STORE_PRINT_POSITION
                            ' Low byte first: position 1000 goes out as 232 then 3. This is the
                            ' same order the print and AHD position replies are decoded in.
                            TXbuffer(1) = nPrintPosition Mod 256
                            TXbuffer(2) = nPrintPosition \ 256
                            ' The argument to SendMessage is the highest TXbuffer index filled,
                            ' here 2 for a three-byte frame. The job-title frame follows the same
                            ' rule.
                            SendMessage(2)
                        ElseIf bCmdSetAHDposition = True Then
                            bCmdSetAHDposition = False
                            TXbuffer(0) = CMD_STORE_AHD_POSITION
                            TXbuffer(1) = nAHDposition Mod 256
                            TXbuffer(2) = nAHDposition \ 256
                            ' Same layout and byte order as the print position store, using
                            ' nAHDposition.
                            SendMessage(2)
                        Else
                            ' With nothing pending, nCntCheckPort acts as an idle countdown in
                            ' ticks. Other code sets it to 4 after normal replies, to 2 when the
                            ' platen stops downrange, and to 12 after repeated no-response
                            ' results.
                            If nCntCheckPort > 0 Then
                                nCntCheckPort = nCntCheckPort - 1
                                If nCntCheckPort = 0 Then 'make sure that port wasn't shut down for some reason
                                    ' The poll reloads at 12 ticks, as it does after five missed
                                    ' replies.
                                    nCntCheckPort = 12
                                    ' The port is checked again only when the countdown expires,
                                    ' so a closed port is noticed on the next poll rather than on
                                    ' every tick.
                                    If SerialPortBase.IsOpen = True Then
                                        bPortOpen = True
                                        ' Each poll raises nRetry, and any reply that is fully
                                        ' handled resets it. Three polls with no handled reply
                                        ' leave nRetry at 3, and the fourth expiry reports lost
                                        ' contact instead of polling again.
                                        If nRetry > 2 Then 'had base contact but lost it. Now check port to try to get it back
                                            nRetry = 0
                                            ' Clearing bConnected moves later ticks into the
                                            ' startup ping branch. A returning ACK then reloads
                                            ' version, modes, gap, counts and positions.
                                            bConnected = False
                                            lblPrinterStatus.Text = "Printer Status : Lost contact with printer"
                                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - USB Port open but lost contact with printer" & vbCrLf, True)
                                        Else
                                            nRetry = nRetry + 1
                                            SerialPortBase.ReceivedBytesThreshold = 1
                                            ' The reply is expected as one byte and decoded as a
                                            ' status code; a reply to this command with a checksum
                                            ' is handled in the CMD_GET_STATUS case.
                                            SendByte(CMD_GET_STATUS, True)
                                            ' nStatusTrys and nStatusFails feed the
                                            ' tries-per-failure figure logged on the hourly tick.
                                            ' At 16777216 both restart at 1, so the ratio also
                                            ' restarts at 1.
                                            If nStatusTrys < 16777216 Then 'make sure that integer does not roll over
                                                nStatusTrys = nStatusTrys + 1
                                            Else
                                                nStatusTrys = 1
                                                nStatusFails = 1
                                            End If
                                        End If
                                    Else
                                        ' Both flags drop here, so on the next tick the outer Else
                                        ' either finds the port reopened and pings it, or stops
                                        ' the timer.
                                        bPortOpen = False
                                        bConnected = False
                                    End If
                                End If
                            Else
                                ' A countdown already at 0 or below is reloaded to 4 here, so the
                                ' poll still fires four idle ticks later.
                                nCntCheckPort = 4 ' may not need this. Reset timer
                            End If
                        End If
                    Else 'not bConnected but port is, this is only at startup until it get connected
                        ' Startup pinging reloads every 8 ticks, while the connected status poll
                        ' reloads every 12.
                        If nCntCheckPort > 0 Then
                            nCntCheckPort = nCntCheckPort - 1
                            If nCntCheckPort = 0 Then
                                nCntCheckPort = 8
                                If SerialPortBase.IsOpen = True Then 'This may be bad thing. sort of post pones decision on not connected
                                    bPortOpen = True
                                    ' nRetry goes 0 to 1 and 1 to 2 with a ping each time. On the
                                    ' third expiry, 2 > 1 shows the no-response message and resets
                                    ' nRetry, so the cycle starts over and pinging never stops
                                    ' while the port stays open.
                                    If nRetry > 1 Then
                                        nRetry = 0
                                        lblBaseVer.Text = "USB Port open but base not responding. Base is probably powered off"
                                    Else
                                        nRetry = nRetry + 1
                                        SerialPortBase.ReceivedBytesThreshold = 1
                                        SendByte(PING, True)
                                    End If
                                Else
                                    ' A vanished port is picked up by the outer Else on the next
                                    ' tick.
                                    bPortOpen = False
                                End If
                            End If
                        Else
                            nCntCheckPort = 4 ' may not need this. Reset timer
                        End If
                    End If
                End If
            Else 'must be some response back. process highest levels of )
                ' Each case that fully handles its reply sets nStatusMessage to 0. A checksum
                ' failure, a 255 result or an unknown code leaves it nonzero. The end of this
                ' block then clears it without resetting nRetry, so the still-set request flag is
                ' sent again and counts as a retry.
                Select Case nStatusMessage
                    Case CMD_GET_CURRENT_PASS_MODE
                        'getting response to CMD_GET_CURRENT_PASS_MODE
                        If VerifyChkSum(5) = True Then
                            ' The pass time is taken only when byte 3 is between 1 and 255. A
                            ' reply of 0 leaves numPassTime at its current value.
                            If RXbuffer(3) > 0 And RXbuffer(3) < 256 Then
                                numPassTime.Value = RXbuffer(3)
                            End If
                            ' bBlockCombo stays True only while the combo selection is being set
                            ' from the printer's reply, and it is cleared again below.
                            bBlockCombo = True
                            Select Case RXbuffer(2)
                                ' Single and dual manual both map to index 0, so the printer's
                                ' single mode cannot be told apart in the combo.
                                Case PASS_MODE_SINGLE, PASS_MODE_DUAL_MANUAL
                                    cboPass.SelectedIndex = 0
                                Case PASS_MODE_DUAL_RAPID
                                    cboPass.SelectedIndex = 1
                                ' Only the timed mode shows the pass-time controls. The other
                                ' modes do not hide them here.
                                Case PASS_MODE_DUAL_TIMED
                                    cboPass.SelectedIndex = 2
                                    lblPassTime.Visible = True
                                    numPassTime.Visible = True
                                    prgPassTime.Visible = True
                            End Select
                            ' nLastPassMode keeps the mode read from the printer. When a white
                            ' layer finishes, it is compared with the current combo to decide
                            ' whether a rapid second pass has to be cancelled.
                            nLastPassMode = cboPass.SelectedIndex
                            lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                            bCmdGetPassMode = False
                            nStatusMessage = 0
                            bBlockCombo = False
                        Else
                            ' The flag stays set, so the idle branch requests the pass mode again,
                            ' and this counts against the same retry limit.
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Checksum failed on Get pass mode" & vbCrLf, True)
                        End If
                    Case CMD_GET_CURRENT_AHD_MODE 'getting response for request for mode inquiry read
                        If VerifyChkSum(4) = True Then
                            bBlockCombo = True
                            Select Case RXbuffer(2)
                                Case AHD_DISABLE
                                    cboAHDmode.SelectedIndex = 0
                                    My.Computer.FileSystem.WriteAllText(LogFileName, "AHD mode : Manual" & vbCrLf, True)
                                    lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                                Case AHD_SEMIAUTOMATIC
                                    cboAHDmode.SelectedIndex = 1
                                    My.Computer.FileSystem.WriteAllText(LogFileName, "AHD mode : SemiAutomatic" & vbCrLf, True)
                                    lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                                Case AHD_ENABLE_NORMAL_GAP
                                    cboAHDmode.SelectedIndex = 2
                                    My.Computer.FileSystem.WriteAllText(LogFileName, "AHD mode : Automatic" & vbCrLf, True)
                                    lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                                ' An unknown mode byte still counts as a completed read: the flag
                                ' clears and the combo keeps its previous selection, while the
                                ' status label shows FAIL and the value.
                                Case Else
                                    lblPrinterStatus.Text = lblPrinterStatus.Text & " - FAIL " & Str(RXbuffer(2))
                            End Select
                            bCmdGetAHDmode = False
                            nStatusMessage = 0
                            bBlockCombo = False
                        Else
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Checksum failed on Get AHD mode" & vbCrLf, True)
                        End If
                    Case CMD_GET_VER
                        'getting version
                        bCmdGetVersion = False
                        nRetry = 0
                        If RXbuffer(3) = 83 Then 'start response from MOD1 ----------------------------- MOD1
                            ' CurrentPrinterModel is set only for the first model. The other two
                            ' branches report an error and leave it unchanged.
                            CurrentPrinterModel = 1
                            lblBaseVer.Text = "Printer firmware version : MOD1 - " & Chr(RXbuffer(4)) & "." & Chr(RXbuffer(5)) & "." & Chr(RXbuffer(6)) & Chr(RXbuffer(7)) & "  " & Chr(RXbuffer(8)) & Chr(RXbuffer(9))
                            My.Computer.FileSystem.WriteAllText(LogFileName, lblBaseVer.Text & vbCrLf, True)
                        ElseIf RXbuffer(3) = 68 Then 'response from MOD2  ------------------------------ MOD2
                            lblBaseVer.Text = "Printer firmware version : MOD2 - ERROR"
                        ElseIf RXbuffer(3) = 77 Then '77 response from MiniGun -------------------------- Mini Gun
                            lblBaseVer.Text = "Printer firmware version : MiniGun - ERROR"
                        Else
                            lblBaseVer.Text = "Printer firmware version : Error"
                            ' An unrecognised model byte sets the flag again with nRetry at 0, so
                            ' the request goes out on the next idle tick with a fresh retry count.
                            bCmdGetVersion = True
                        End If
                        nStatusMessage = 0
                    Case CMD_GET_STATUS
                        'Getting Response for request for status
                        If VerifyChkSum(4) = True Then 'this seems to be working
                            ' The raw status byte is stored in nCurrentStatus, the same field the
                            ' status cases below compare against to log a state only once.
                            bCmdGetStatus = False
                            nCurrentStatus = RXbuffer(2)
                            nStatusMessage = 0
                            ' The entry has no line break, so consecutive status replies build up
                            ' on one log line as & followed by the value.
                            My.Computer.FileSystem.WriteAllText(LogFileName, "&" & Str(nCurrentStatus), True)
                        End If
                    Case CMD_GET_TOTAL_PRINTS
                        'getting response for request for total shirts and layers
                        If VerifyChkSum(7) = True Then
                            ' Counts are 16-bit and low byte first, so bytes 16 and 39 give 16 +
                            ' 39 * 256 = 10000 shirts.
                            nTotalShirtCount = RXbuffer(2) + RXbuffer(3) * 256
                            nTotalLayerCount = RXbuffer(4) + RXbuffer(5) * 256
                            lblTotalShirts.Text = "Total Shirts : " & Str(nTotalShirtCount)
                            lblTotalLayers.Text = "Total Layers : " & Str(nTotalLayerCount)
                            lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                            bCmdGetTotalPrints = False
                            nStatusMessage = 0
                            ' The next status poll is brought forward to four idle ticks after the
                            ' counts arrive.
                            nCntCheckPort = 4
                            My.Computer.FileSystem.WriteAllText(LogFileName, lblTotalLayers.Text & ", " & lblTotalShirts.Text & vbCrLf, True)
                        Else
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Checksum failed on Get Prints" & vbCrLf, True)
                        End If
                    Case CMD_GET_CURRENT_CLEAN_TIME
                        'getting respone for request to find out autolean time
                        If VerifyChkSum(4) = True Then
                            bBlockCombo = True
                            ' Reply 0 selects index 14 (NEVER). Any other reply r selects index r -
                            ' 3, so reply 3 is index 0 and reply 5 is index 2. The item order in
                            ' cboAutoClean has to match this.
                            If RXbuffer(2) = 0 Then
                                ' Index 14 is the last fixed position used in the combo mapping,
                                ' so any change to the list order must keep NEVER at that index.
                                cboAutoClean.SelectedIndex = 14
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Clean time : NEVER" & vbCrLf, True)
                            Else
                                cboAutoClean.SelectedIndex = RXbuffer(2) - 3
                                My.Computer.FileSystem.WriteAllText(LogFileName, "Clean time : " & Str(RXbuffer(2)) & vbCrLf, True)
                            End If
                            lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                            bCmdGetAutoCleanTime = False
                            nStatusMessage = 0
                            nCntCheckPort = 4
                            bBlockCombo = False
                        Else
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Checksum failed on Get clean time" & vbCrLf, True)
                        End If
                    Case CMD_GET_PRINT_POSITION
                        'Getting response for print position
                        If VerifyChkSum(5) = True Then
                            ' Same low-byte-first decode as the store frame, so a reply of 232 and
                            ' 3 gives 1000.
                            nPrintPosition = RXbuffer(2) + RXbuffer(3) * 256
                            lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                            bCmdGetPrintPosition = False
                            nStatusMessage = 0
                        Else
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Checksum failed on Get print position" & vbCrLf, True)
                        End If
                    Case CMD_GET_AHD_POSITION
                        'Getting response for AHD position
                        If VerifyChkSum(5) = True Then
                            nAHDposition = RXbuffer(2) + RXbuffer(3) * 256
                            lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                            nCntCheckPort = 4
                            bCmdGetAHDposition = False
                            nStatusMessage = 0
                        Else
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Checksum failed on AHD position" & vbCrLf, True)
                        End If
                    Case CMD_AHD_GET_GAP
                        'Getting response for AHD gap
                        If VerifyChkSum(5) = True Then
                            ' Readings outside 15 to 250 are clamped into that range; for example,
                            ' 10 becomes 15. tmrAHDgap is switched on only when clamping happened,
                            ' and it is switched off for an in-range value.
                            If RXbuffer(2) < 15 Then
                                numAHDgap.Value = 15
                                tmrAHDgap.Enabled = True
                            ElseIf RXbuffer(2) > 250 Then
                                numAHDgap.Value = 250
                                tmrAHDgap.Enabled = True
                            Else
                                numAHDgap.Value = RXbuffer(2)
                                tmrAHDgap.Enabled = False
                            End If
                            ' cAHDgap follows the control after clamping, so a later set-gap frame
                            ' sends the clamped value and never the raw reading.
                            cAHDgap = numAHDgap.Value
                            lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                            bCmdGetAHDgap = False
                            nStatusMessage = 0
                        Else
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Checksum failed on Get Gap" & vbCrLf, True)
                        End If
                    Case ACK
                        'ping response
                        If bConnected = False Then
                            cmdStart.BackColor = Color.FromArgb(0, 192, 0)
                            cmdStart.Text = "Start"
                            lblPrinterStatus.Text = "Printer Status : Ping response"
                            bConnected = True
                            ' Setting all eight read flags together lets the priority chain send
                            ' them one per completed reply. The order is version, total prints,
                            ' AHD mode, AHD gap, pass mode, clean time, print position and AHD
                            ' position.
                            bCmdGetVersion = True
                            bCmdGetAHDmode = True
                            bCmdGetAHDgap = True
                            bCmdGetPassMode = True
                            bCmdGetAutoCleanTime = True
                            bCmdGetTotalPrints = True
                            bCmdGetPrintPosition = True
                            bCmdGetAHDposition = True
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Connected : " & Now.ToString & vbCrLf, True)
                        End If
                        nRetry = 0
                        nStatusMessage = 0
                        ' This is the only reply that clears bCmdSetParameter, so an ACK is what
                        ' completes a set-parameter send. cParameterToSend goes back to PING, the
                        ' same byte sent as a ping.
                        bCmdSetParameter = False
                        cParameterToSend = PING
                        ' With transmit free, the label gets OK and the poll is due in four ticks.
                        ' Otherwise a dot is appended, so a run of ACKs can be seen while transmit
                        ' is held.
                        If bTXavailable = True Then
                            lblPrinterStatus.Text = lblPrinterStatus.Text & " - OK"
                            nCntCheckPort = 4
                        Else
                            lblPrinterStatus.Text = lblPrinterStatus.Text & "."
                        End If
                    Case NAK
                        nStatusMessage = 0
                        ' TXbuffer(0) holds the last command written, which tells which request
                        ' the NAK refers to.
                        If TXbuffer(0) = CMD_AHD_GET_GAP Then
                            ' A refused gap request disables both the gap control and the
                            ' auto-level button, and it clears the gap flag so the startup
                            ' sequence can continue.
                            numAHDgap.Enabled = False
                            cmdAutoLevel.Enabled = False
                            bCmdGetAHDgap = False
                            nRetry = 0
                            lblPrinterStatus.Text = "Printer Status : AHD Gap request failed. May be old AHD version or printer is off"
                            My.Computer.FileSystem.WriteAllText(LogFileName, "ERROR : AHD Gap request failed. May be old AHD version or printer is off" & vbCrLf, True)
                        Else
                            ' For any other command the request flag stays set. Because
                            ' nStatusMessage is 0, the end of the block resets nRetry, so the same
                            ' request is sent again with a fresh count.
                            lblPrinterStatus.Text = "Printer Status : NAK " & Str(TXbuffer(0))
                            My.Computer.FileSystem.WriteAllText(LogFileName, "ERROR : NAK " & Str(TXbuffer(0)) & vbCrLf, True)
                        End If
                        ' lblDebug collects one letter per event so the sequence can be read off
                        ' the form; N marks a NAK.
                        lblDebug.Text &= "N"
                    Case STATUS_WAITING_FOR_HOME
                        lblPrinterStatus.Text = "Printer Status : Waiting for Home"
                        ' Storing the code in nCurrentStatus lets the repeating status cases below
                        ' log only when the status changes.
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_Y_MOVING
                        lblPrinterStatus.Text = "Printer Status : Moving..."
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        ' Communication controls are disabled while the platen moves and are
                        ' enabled again when it stops downrange or returns home.
                        CommunicationControlEnable(False)
                    Case STATUS_Y_AXIS_OFF_HOME
                        lblPrinterStatus.Text = "Printer Status : Idle downrange"
                        ' The user-stop message is logged only when the printer first reports this
                        ' state, not on every repeat of it.
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Platen was stopped downrange by user." & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        CommunicationControlEnable(True)
                        ' A countdown of 2 polls status again two idle ticks after the platen
                        ' stops downrange.
                        nCntCheckPort = 2
                    Case STATUS_Y_AXIS_IS_HOME
                        lblPrinterStatus.Text = "Printer Status : Returned Home. Ready"
                        bNozzleCheckInProgress = False
                        ' Each return home re-reads the shirt and layer totals on the next idle
                        ' tick.
                        bCmdGetTotalPrints = True
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        CommunicationControlEnable(True)
                        ' The printer is acknowledged directly here, outside the request chain, so
                        ' the reply is sent even while other flags are pending.
                        SendByte(ACK, False)
                        ' A pass-mode change is applied only here, at home. Index 0 or 4 maps to
                        ' CMD_PASS_MODE_DUAL_MANUAL, 1 to CMD_PASS_MODE_DUAL_RAPID and 2 to
                        ' CMD_PASS_MODE_DUAL_TIMED. The parameter goes out on a following idle tick
                        ' through the set-parameter request.
                        If bPassModeChanged = True Then
                            bPassModeChanged = False
                            Select Case cboPass.SelectedIndex
                                Case 0, 4
                                    cParameterToSend = CMD_PASS_MODE_DUAL_MANUAL
                                Case 1
                                    cParameterToSend = CMD_PASS_MODE_DUAL_RAPID
                                Case 2
                                    cParameterToSend = CMD_PASS_MODE_DUAL_TIMED
                            End Select
                            bCmdSetParameter = True
                        End If
                        My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Home" & vbCrLf, True)
                    Case STATUS_NORMAL_READY
                        lblPrinterStatus.Text = "Printer Status : Idle at Home"
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_MOVING_TO_PRINT_POSITION
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        ' The option buttons mirror NextRelease, and an undetermined release
                        ' clears both.
                        Select Case NextRelease
                            Case Q_UNDETERMINED
                                optNextColor.Checked = False
                                optNextWhite.Checked = False
                            Case Q_WHITE
                                optNextWhite.Checked = True
                            Case Q_COLOR
                                optNextColor.Checked = True
                        End Select
                        ' Job data goes out only with at least one title, a selected title and a
                        ' known layer. Otherwise the printer moves without a title frame.
                        If nNumberOfTitles > 0 And nTitleSelected >= 0 And NextRelease <> Q_UNDETERMINED Then
                            TXbuffer(0) = CMD_JOB_DATA
                            TXbuffer(2) = NextRelease
                            ' Layout is [0] CMD_JOB_DATA, [1] length, [2] NextRelease, then the
                            ' title characters, cut to 20 characters. Title "ABC"
                            ' with NextRelease 1 gives CMD_JOB_DATA, 4, 1, 65, 66, 67 and then
                            ' SendMessage(5).
                            ParseCharTotal = Len(JobTitles(nTitleSelected).ImageTitle)
                            ' Titles longer than 20 characters are cut to their first 20, so the
                            ' frame never carries more than 23 bytes.
                            If ParseCharTotal > 20 Then
                                ParseCharTotal = 20
                            End If
                            For ncPos = 1 To ParseCharTotal
                                ' Characters start at index 3. Mid is 1-based, so character ncPos
                                ' lands at ncPos + 2.
                                TXbuffer(ncPos + 2) = Asc(Mid(JobTitles(nTitleSelected).ImageTitle, ncPos, 1))
                            Next
                            ' The length byte counts the release byte plus the characters, which
                            ' is why it is the title length plus 1.
                            ParseCharTotal = ParseCharTotal + 1
                            TXbuffer(1) = ParseCharTotal
                            SendMessage(ParseCharTotal + 1)
                        End If
                        lblPrinterStatus.Text = "Printer Status : Moving..."
                        CommunicationControlEnable(False)
                    Case STATUS_PRINT_READY
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        CommunicationControlEnable(False)
                        My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Print Ready" & vbCrLf, True)
                        ' A nozzle check started elsewhere takes over this print-ready. No job is
                        ' released, and the user must confirm before anything is sent.
                        If bNozzleCheckInProgress = True Then
                            If MsgBox("Position transparency then click OK when ready.", MsgBoxStyle.OkCancel, "Ready for Nozzle Check") = MsgBoxResult.Ok Then
                                lblPrinterStatus.Text = "Printer Status : Nozzle Check in Progress"
                                ' This fixed byte string is built in full on each confirmation and
                                ' is not changed anywhere else.
                                passedString = Chr(27) & "@" & Chr(27) & "@" & Chr(27) & "(R" & Chr(8) & Chr(0) & Chr(0) & "REMOTE1EX" & Chr(6) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(0) & Chr(5) & Chr(1) & "NC" & Chr(2) & Chr(0) & Chr(0) & Chr(16) & "NC" & Chr(2) & Chr(0) & Chr(0) & Chr(0) & Chr(27) & Chr(0) & Chr(0) & Chr(0) & Chr(27) & Chr(0) & Chr(27) & Chr(0) & Chr(27) & Chr(0)
                                lblPrinterStatus.Text = "Printer Status : Sending Nozzle Check to " & ActivePrintQueNC.Name
                                ' The string goes as raw data to the queue named by
                                ' ActivePrintQueNC, bypassing the normal job release.
                                RawPrinter.PrintRaw(ActivePrintQueNC.Name, passedString)
                                My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Sent Nozzle Check" & vbCrLf, True)
                            Else
                                lblPrinterStatus.Text = "Printer Status : Nozzle Check cancelled"
                            End If
                        Else
                            ' Which queue is released depends on NextRelease. White uses
                            ' TryReleaseQ1, colour uses TryReleaseQ2, and an undetermined layer
                            ' only reports.
                            Select Case NextRelease
                                Case Q_UNDETERMINED
                                    lblPrinterStatus.Text = "Printer Status : Print Ready but layer undetermined"
                                Case Q_WHITE
                                    ' A negative WhiteJob or ColorJob index means the title has no
                                    ' job of that layer, so the release is refused with a message.
                                    If JobTitles(nTitleSelected).WhiteJob >= 0 Then
                                        TryReleaseQ1()
                                    Else
                                        MsgBox("No white job for this title.", MsgBoxStyle.OkOnly, "Release Ignored")
                                    End If
                                Case Q_COLOR
                                    If JobTitles(nTitleSelected).ColorJob >= 0 Then
                                        TryReleaseQ2()
                                    Else
                                        MsgBox("No color job for this title.", MsgBoxStyle.OkOnly, "Release Ignored")
                                    End If
                            End Select
                        End If
                    Case STATUS_PRINTER2_READY
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        lblPrinterStatus.Text = "Printer Status : White Print Ready Received"
                        CommunicationControlEnable(False)
                    Case STATUS_PRINT_HOLD
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        lstJobs.Enabled = True
                        lblPrinterStatus.Text = "Printer Status : Print Holding"
                        lblDebug.Text = "H"
                    Case STATUS_PRINT_STOP
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        lstJobs.Enabled = True
                        lblPrinterStatus.Text = "Printer Status : Printing Stopped"
                        lblDebug.Text = "]"
                    Case STATUS_PRINT_ABORT
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        lstJobs.Enabled = True
                        lblPrinterStatus.Text = "Printer Status : Job Aborted at Printer"
                        lblDebug.Text = "/"
                    Case STATUS_PRINT_DONE
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Done" & vbCrLf, True)
                        If bNozzleCheckInProgress = True Then
                            ' Finishing a nozzle check tells the printer the shirt is done and
                            ' clears the flag, and the job countdowns are not touched.
                            SendByte(CMD_SHIRT_DONE, False)
                            lblPrinterStatus.Text = "Printer Status : Nozzle Check Done"
                            bNozzleCheckInProgress = False
                        Else
                            lstJobs.Enabled = True
                            lblDebug.Text = "S"
                            ' ShirtStatus decides whether the pass that just finished was colour
                            ' or white. Any other status ends up in the outside-print warning
                            ' below.
                            If JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_COLOR_PRINTING Or JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_COLOR_FINISHING Then
                                JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_COLOR_DONE
                                lblDebug.Text &= "C"
                                ' b2ndPass and rapid2ndColor together give two colour passes per
                                ' shirt. With b2ndPass True, the first finish forces the rapid
                                ' second pass and clears b2ndPass. The next finish takes the Else
                                ' path, sets b2ndPass again and counts the copy once.
                                If b2ndPass AndAlso JobTitles(nTitleSelected).rapid2ndColor Then
                                    lblDebug.Text &= "2"
                                    NextRelease = Q_COLOR
                                    optNextColor.Checked = True
                                    SendByte(CMD_FORCED_RAPID2ND_PASS, False)
                                    b2ndPass = False
                                    lblPrinterStatus.Text = "Printer Status : Return for another Color Layer"
                                    lblJobStatus2.BackColor = Color.Gold
                                    My.Computer.FileSystem.WriteAllText(LogFileName, " * do a rapid 2nd color pass" & vbCrLf, True)
                                Else
                                    b2ndPass = True
                                    lblPrinterStatus.Text = "Printer Status : Color Job Done"
                                    lblJobStatus2.BackColor = Color.Gold
                                    If JobTitles(nTitleSelected).ColorJob >= 0 Then
                                        ' The colour Countdown is decremented only when it is
                                        ' above 0. A Countdown already at 0 goes straight to the
                                        ' reload and advance.
                                        If JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown > 0 Then
                                            JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown = JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown - 1
                                            numColorCnt.Value = JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown
                                        End If
                                        ' A Countdown of 1 before the pass reaches 0 here. Both
                                        ' countdowns are then reloaded to NumCopies and the next
                                        ' title is selected. A Countdown of 2 becomes 1, so
                                        ' CMD_SHIRT_DONE is sent and the same title prints again.
                                        If JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown = 0 Then
                                            JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown = JobTitles(nTitleSelected).NumCopies
                                            If JobTitles(nTitleSelected).WhiteJob >= 0 Then
                                                JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = JobTitles(nTitleSelected).NumCopies
                                            End If
                                            AdvanceToNextJob()
                                        Else
                                            SendByte(CMD_SHIRT_DONE, False)
                                            lblDebug.Text &= "D"
                                            My.Computer.FileSystem.WriteAllText(LogFileName, " * Another shirt of this title" & vbCrLf, True)
                                            ' For the next shirt, white comes first while the
                                            ' white job still has copies left. Otherwise, or when
                                            ' there is no white job, colour is next.
                                            If JobTitles(nTitleSelected).WhiteJob >= 0 Then
                                                If JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown > 0 Then
                                                    NextRelease = Q_WHITE
                                                    optNextWhite.Checked = True
                                                    lblDebug.Text &= "w"
                                                Else
                                                    NextRelease = Q_COLOR
                                                    optNextColor.Checked = True
                                                    lblDebug.Text &= "c"
                                                End If
                                            Else
                                                NextRelease = Q_COLOR
                                                optNextColor.Checked = True
                                                lblDebug.Text &= "o"
                                            End If
                                        End If
                                    Else
                                        ' Reaching this point with no colour job means the status
                                        ' claimed colour printing for a title without one, so the
                                        ' error is shown and logged.
                                        lblPrinterStatus.Text = "Printer Status : Error"
                                        My.Computer.FileSystem.WriteAllText(LogFileName, "ERROR : A color job was not selected." & vbCrLf, True)
                                    End If
                                End If
                            ElseIf JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_WHITE_PRINTING Or JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_WHITE_FINISHING Then
                                ' Finishing a white layer sets b2ndPass, so the following colour
                                ' finish starts a fresh rapid pair.
                                b2ndPass = True
                                If JobTitles(nTitleSelected).WhiteJob >= 0 Or JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_WHITE_PRINTING Or JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_WHITE_FINISHING Then
                                    JobTitles(nTitleSelected).ShirtStatus = SHIRT_STATUS_WHITE_DONE
                                    lblPrinterStatus.Text = "Printer Status : White Layer Done"
                                    lblJobStatus1.BackColor = Color.Gold
                                    lblDebug.Text &= "W"
                                    ' The white Countdown is decremented only when it is above 0,
                                    ' the same as the colour Countdown.
                                    If JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown > 0 Then
                                        JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown - 1
                                        numWhiteCnt.Value = JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown
                                    End If
                                    ' White-only titles count their copies on the white job,
                                    ' because no colour pass will follow.
                                    If JobTitles(nTitleSelected).ColorJob < 0 Then
                                        lblDebug.Text &= "o"
                                        ' A title that is not the last one either advances once
                                        ' its copies are used up, or sends CMD_SHIRT_DONE and
                                        ' queues another white.
                                        If nTitleSelected < nNumberOfTitles - 1 Then
                                            If JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = 0 Then
                                                JobArrayQ1(JobTitles(nTitleSelected).WhiteJob).Countdown = JobTitles(nTitleSelected).NumCopies
                                                AdvanceToNextJob()
                                            Else
                                                SendByte(CMD_SHIRT_DONE, False)
                                                lblDebug.Text &= "D"
                                                NextRelease = Q_WHITE
                                                optNextWhite.Checked = True
                                                lblDebug.Text &= "w"
                                            End If
                                        Else
                                            ' On the last title the printer is told to wait
                                            ' briefly, and tmrSpool is started with
                                            ' bWaitingAfterWhite set.
                                            bWaitingAfterWhite = True
                                            SendByte(CMD_SHORT_WAIT_FOR_NEXT_LAYER, False)
                                            lblDebug.Text &= "T"
                                            tmrSpool.Enabled = True
                                        End If
                                    Else
                                        ' Colour follows only while the colour job has copies
                                        ' left. When its Countdown is 0, NextRelease stays as it
                                        ' was.
                                        If JobArrayQ1(JobTitles(nTitleSelected).ColorJob).Countdown <> 0 Then
                                            lblDebug.Text &= "c"
                                            If bPassModeChanged = True Then
                                                ' A pending change away from rapid mode (index 1)
                                                ' cancels the rapid second pass. A pending change
                                                ' that keeps rapid sends nothing. With no pending
                                                ' change, CMD_NEXT_LAYER is sent.
                                                If nLastPassMode = 1 And cboPass.SelectedIndex <> 1 Then
                                                    lblDebug.Text &= "!"
                                                    SendByte(CMD_RAPID2ND_PASS_CANCELED, False)
                                                End If
                                            Else
                                                SendByte(CMD_NEXT_LAYER, False)
                                            End If
                                            NextRelease = Q_COLOR
                                            optNextColor.Checked = True
                                        End If
                                    End If
                                Else
                                    NextRelease = Q_UNDETERMINED
                                    optNextWhite.Checked = False
                                    optNextColor.Checked = False
                                    MsgBox("Auto advance has failed due to unknown status. help!", MsgBoxStyle.OkOnly, "Undetermined State")
                                    My.Computer.FileSystem.WriteAllText(LogFileName, "ERROR : Auto advance has failed due to undetermined state." & vbCrLf, True)
                                End If
                            Else
                                ' A print finish whose ShirtStatus is neither colour nor white
                                ' printing or finishing is logged as a warning, and the countdowns
                                ' are left alone.
                                lblPrinterStatus.Text = "Printer Status : Something may have just printed from outside this app"
                                My.Computer.FileSystem.WriteAllText(LogFileName, "WARNING : Something may have just printed from outside this app." & vbCrLf, True)
                            End If
                        End If
                    Case STATUS_WHITE_DONE
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        lblPrinterStatus.Text = "Printer Status : White Layer Done"
                    ' Starts the timed second pass, and the next layer to release is set to
                    ' colour.
                    Case START_TIMER_ON_2ND_PASS
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                        ' The pass time from numPassTime is sent to the printer as a single byte.
                        SendByte(numPassTime.Value, False)
                        prgPassTime.Maximum = numPassTime.Value
                        ' nSecondPassTimer and prgPassTime both start from the same value, and
                        ' tmrPass is enabled to count them down.
                        nSecondPassTimer = numPassTime.Value
                        tmrPass.Enabled = True
                        NextRelease = Q_COLOR
                        optNextColor.Checked = True
                    Case STATUS_PRINT_AHD
                        lblPrinterStatus.Text = "Printer Status : Platen height adjustment"
                        ' Like the status cases below, this one logs only when it differs from
                        ' nCurrentStatus, so a state the printer repeats is written to the log
                        ' once.
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Stopped for AHD adjustment." & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_AHD_FAULT
                        lblPrinterStatus.Text = "Printer Status : AHD error, press start"
                        ' An AHD communication fault is logged once per change, while the label
                        ' keeps telling the user to press start.
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, "ERROR : AHD comm error reported by printer." & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_SLEEP_MODE
                        lblPrinterStatus.Text = "Printer Status : Sleep Mode"
                        ' Sleep, busy and off all follow the same pattern: update the label every
                        ' time, and log a timestamp only on a change.
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Entered sleep mode" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_PRINTER_BUSY
                        lblPrinterStatus.Text = "Printer Status : Printer Busy"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Printer Busy" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_PRINTER_OFF
                        lblPrinterStatus.Text = "Printer Status : Printer Off"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Printer Off" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_RESETING_CHIPS
                        lblPrinterStatus.Text = "Printer Status : Reseting Chips"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Reseting Chips" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_CLEANING
                        lblPrinterStatus.Text = "Printer Status : Cleaning Cycle"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Cleaning Cycle" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_EPSON_CHIP_RESET_FAIL
                        ' The chip and script error states use the same change-only logging, each
                        ' with its own label text.
                        lblPrinterStatus.Text = "Printer Status : Chip reset fail"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Chip reset fail" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_EPSON_SCRIPT_1
                        lblPrinterStatus.Text = "Printer Status : 2nd Chip Reset"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - 2nd Chip Reset" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_EPSON_SCRIPT_2
                        lblPrinterStatus.Text = "Printer Status : Epson script error 2"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Epson script error 2" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_EPSON_SCRIPT_3
                        lblPrinterStatus.Text = "Printer Status : Epson script error 3"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Epson script error 3" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_EPSON_SCRIPT_4
                        lblPrinterStatus.Text = "Printer Status : Epson script error 4"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Epson script error 4" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_EPSON_POWER_CYCLE
                        lblPrinterStatus.Text = "Printer Status : Power Cycle"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Power Cycle" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_PLATEN_OBSTRUCTION
                        lblPrinterStatus.Text = "Printer Status : Platen Obstruction"
                        If nCurrentStatus <> nStatusMessage Then
                            ' This log line has no timestamp, unlike the neighbouring error
                            ' states.
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Platen Obstruction" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_TIMEOUT_HEAD_OFF
                        lblPrinterStatus.Text = "Printer Status : Timeout, head off"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Timeout, head off" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_TIMEOUT_PRINTER_OFF
                        lblPrinterStatus.Text = "Printer Status : Timeout, printer off"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Timeout, printer off" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_TICK_HOURLY
                        lblPrinterStatus.Text = "Printer Status : Hourly Tick"
                        ' The log shows tries per failure as nStatusTrys divided by nStatusFails
                        ' with two decimals; for example, 1200 tries and 3 failures log 400.00.
                        My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Hourly Tick " & Format(nStatusTrys / nStatusFails, "f") & vbCrLf, True)
                        ' The hourly tick leaves nCurrentStatus unchanged, so it does not count as
                        ' a status change for the change-only logging of the other states.
                        nStatusMessage = 0
                    Case STATUS_ERROR_CCHIP_FAIL
                        lblPrinterStatus.Text = "Printer Status : Epson Error"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Epson Error" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_CCHIP_SERVICECNT
                        lblPrinterStatus.Text = "Printer Status : Epson Service Counter"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Epson Service Counter" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_SERVO_FAULT
                        lblPrinterStatus.Text = "Printer Status : Servo Fault"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Servo Fault" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case STATUS_ERROR_FEED
                        lblPrinterStatus.Text = "Printer Status : Y feed ERROR"
                        If nCurrentStatus <> nStatusMessage Then
                            My.Computer.FileSystem.WriteAllText(LogFileName, Now.ToString & " - Y feed ERROR" & vbCrLf, True)
                        End If
                        nCurrentStatus = nStatusMessage
                        nStatusMessage = 0
                    Case RESET_TIMER_MODULE
                        ' Only clears the code, so the end of the block resets nRetry and
                        ' nNoResponse.
                        nStatusMessage = 0
                    ' Code 255 is handled as a no-reply result. It counts a failure only when the
                    ' last command was a status poll and transmit was free.
                    Case 255
                        If bTXavailable = True Then
                            If TXbuffer(0) = CMD_GET_STATUS Then
                                nCntCheckPort = 4
                                ' nStatusFails counts failed polls for the hourly ratio.
                                nStatusFails = nStatusFails + 1
                                If nCurrentStatus <> 255 Then
                                    ' nNoResponse counts consecutive failed polls up to 5 and logs
                                    ' once when it reaches 5. Further failures slow polling to 12
                                    ' ticks, and any fully handled reply resets the count to 0 at
                                    ' the end of the block.
                                    If nNoResponse < 5 Then
                                        nNoResponse = nNoResponse + 1
                                        If nNoResponse = 5 Then
                                            My.Computer.FileSystem.WriteAllText(LogFileName, "Printer must be off at " & Now.ToString & vbCrLf, True)
                                        End If
                                    Else
                                        nCntCheckPort = 12
                                    End If
                                Else
                                    My.Computer.FileSystem.WriteAllText(LogFileName, "nCurrentStatus = 255" & Str(nRetry) & vbCrLf, True)
                                End If
                            End If
                        Else
                            ' A no-reply result while transmit was held is reported along with the
                            ' command byte that was outstanding.
                            lblPrinterStatus.Text = "Printer Status : Command sent in TX hold = " & Str(TXbuffer(0))
                            My.Computer.FileSystem.WriteAllText(LogFileName, "Command sent in TX hold = " & Str(TXbuffer(0)) & vbCrLf, True)
                        End If
                    Case Else
                        ' An unknown code is shown and logged. nStatusMessage stays nonzero, so
                        ' nRetry is not reset by it.
                        lblPrinterStatus.Text = "Printer Status : " & Str(nStatusMessage)
                        My.Computer.FileSystem.WriteAllText(LogFileName, "Unrecognized response : " & Str(nStatusMessage) & vbCrLf, True)
                End Select
                ' A fully handled reply resets both failure counters. Any other result is only
                ' cleared, so the retry and no-response counts keep rising.
                If nStatusMessage = 0 Then
                    nRetry = 0
                    nNoResponse = 0
                Else
                    nStatusMessage = 0
                End If
            End If
        Else
            'not bPortOpen cases
            If SerialPortBase.IsOpen = True Then 'port is open but not connected yet
                ' Port found open: nRetry restarts and the first PING goes out with a one-byte
                ' threshold.
                bPortOpen = True
                ' A newly found open port starts the ping cycle with nRetry at 0.
                nRetry = 0
                SerialPortBase.ReceivedBytesThreshold = 1
                SendByte(PING, True)
                lblBaseVer.Text = "USB Port found. Pinging base ..."
                lblPrinterStatus.Text = "Printer Status : Waiting for response"
            Else
                ' The timer switches itself off here, so no further tick runs until something
                ' enables tmrComm again.
                tmrComm.Enabled = False
                lblBaseVer.Text = "Check USB cable connection and try Reconnect -->"
                lblPrinterStatus.Text = "Printer Status : Disconnected"
                ' The yellow Reconnect button stands in for the green Start that the first ACK
                ' sets.
                cmdStart.BackColor = Color.Yellow
                cmdStart.Text = "Reconnect"
            End If
        End If

    End Sub

End Class
