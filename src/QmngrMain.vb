Imports System.IO.Ports
Imports System.Threading
Imports Microsoft.VisualBasic
Imports System.Printing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class QmngrMain
    Inherits System.Windows.Forms.Form
    '***********************************
    ' Using the obsolete .NET 2.0 serial data
    ' interface but in a very basic way. Only simple status
    ' messages are exchanged. Exchange protocol is as follows:
    ' 1. All messages exchanged conform to a standard follows:
    '   STX   = Start of text byte 02
    '   CMD   = Command/Response byte
    '   LNGTH = The length of the data message (1 byte) Pascal style.
    '   <DATA> Data bytes vary from 0 to 32 bytes, anything more is truncated.
    '   CHK   = "Ones Complement" checksum of all bytes except the STX.
    '   ETX   = End of text byte 03
    ' 2. All Commands sent from this PC are initiated by this program.
    '   The base and printers NEVER initiate a message.
    ' 3. The basic commands are as follows:
    '   Filling in <BRACKETED> items. Data values are shown as decimal
    '   for ease of reading.
    '     s = Character 's'   (Printer 1)
    '     S = Character 'S'   (Printer 2)
    '   ACK = Byte 06 (Yes this is proper)
    '   NAK = Byte 15 (Yes this is proper)
    '
    '     STX <s>   5   0      <CHK>     ETX
    '
    '       This is the synchronization command sent from this PC to
    '       either printer to get the printer version number.
    '       <CHK> is the bitwise complement of <s> + 5 + LNGTH.
    '       (addition ignores overflow)
    '
    '   Printer to PC Command Response format
    '     STX <s>  <n>   <ACK/NAK> <CHK>     ETX
    '
    '       This is the generic Command Response format. ALL commands will
    '       be echoed by the receiver with the <n> replaced with ACK
    '       if the command was accepted or NAK if it was rejected. Only commands
    '       with more than two data bytes cannot be rejected. An invalid command
    '       will cause the receiver to respond with 'NAK' in the DATA field.
    '
    '   PC to Printer Version Command 
    '     STX <s>   5   LNGTH=0    <CHK>     ETX
    '
    '       This is the synchronization command sent from this PC to
    '       either printer to get the printer version number.
    '       <CHK> is the bitwise complement of <s> + 5 + LNGTH.
    '       (addition ignores overflow)
    '
    '   Printer VERSION data response. The printer sends it's version
    '              number in response to the <s>command
    '     STX <s>   ...<Version>...   <CHK>     ETX
    ' 4. Because of a fairly heavy restrictions on use of the
    '    Timer component (VB.NET LIMITATION!!!!) this control and
    '    the serial port control are initiated / started here and
    '    their events are routed to here. It would be better to do
    '    this out in a separate module of program but the timers
    '    would run the risk of losing their anchor.
    '    The basic realtime automatic control is done with the
    '    aid of the timers/polling tool. This little window is offered
    '    to monitor the base unit controls and to independently confirm the
    '    basic operation of all database functions. It was dropped to the
    '    basic background functions and verified to be acheivable in real-time
    '    speeds. There are no current plans to add more lines to this code to
    '    duplicate the basic database-SQL server control provided by the main
    '    print program. 
    '*****************************************

    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdNozzleCheck As System.Windows.Forms.Button
    Friend WithEvents optNextWhite As System.Windows.Forms.RadioButton
    Friend WithEvents lblWhite As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents lblNext As System.Windows.Forms.Label
    Friend WithEvents optNextColor As System.Windows.Forms.RadioButton
    Friend WithEvents chk2pass As System.Windows.Forms.CheckBox
    Friend WithEvents cmdDeleteTitle As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents lblTotalLayers As System.Windows.Forms.Label
    Friend WithEvents cmdTestAHD As System.Windows.Forms.Button
    Friend WithEvents tmrSpool As System.Windows.Forms.Timer
    Friend WithEvents tmrScript As System.Windows.Forms.Timer
    Friend WithEvents cmdReprinter As System.Windows.Forms.Button
    Friend WithEvents lblDebug As System.Windows.Forms.Label
    Friend WithEvents cmdTest As System.Windows.Forms.Button
    Friend WithEvents lblData As System.Windows.Forms.Label
    Friend WithEvents cmdRead As System.Windows.Forms.Button
    Friend WithEvents cboMaintenence As System.Windows.Forms.ComboBox
    Friend WithEvents lblOnline As System.Windows.Forms.Label

    ' Generic definitions used to put meaning to these numbers!
    Private Const TEST As Integer = 0
    Private Const TIMER_COMM_RELOAD As Integer = 250
    Private Const STX As Integer = 2
    Private Const ETX As Integer = 3
    Private Const ACK As Integer = 6
    ''' <summary>
    ''' This is decimal 15 (&amp;H0F), as the protocol notes give it, not the ASCII NAK code
    ''' &amp;H15. A byte of &amp;H15 does not equal this constant.
    ''' </summary>
    Private Const NAK As Integer = 15
    Private Const PING As Integer = 8
    ' Printer command byte definitions
    Private Const CMD_GET_VER As Integer = 5
    Private Const Q_UNDETERMINED = &H0
    Private Const Q_WHITE As Integer = &H1
    Private Const Q_COLOR As Integer = &H2
    Private Const STATUS_Y_AXIS_IS_HOME = &H10
    Private Const STATUS_NORMAL_READY As Integer = &H11
    Private Const STATUS_WAITING_FOR_HOME As Integer = &H12
    Private Const STATUS_Y_AXIS_OFF_HOME As Integer = &H13
    Private Const STATUS_AHD_FAULT As Integer = &H14
    Private Const STATUS_Y_MOVING As Integer = &H15
    Private Const STATUS_PRINTER_BUSY As Integer = &H2F
    Private Const STATUS_PRINTER_OFF As Integer = &H30
    Private Const STATUS_RESETING_CHIPS As Integer = &H31
    Private Const STATUS_CLEANING As Integer = &H32
    Private Const STATUS_SLEEP_MODE As Integer = &H33
    Private Const STATUS_MOVING_TO_PRINT_POSITION As Integer = &H34
    ''' <summary>
    ''' This shares &amp;H34 with STATUS_MOVING_TO_PRINT_POSITION, so a received &amp;H34 matches
    ''' both names. In a Select Case, only the first of the two listed is ever reached.
    ''' </summary>
    Private Const STATUS_AUTO_HEIGHT_ACTIVE As Integer = &H34
    Private Const STATUS_PRINT_READY As Integer = &H65
    Private Const STATUS_PRINTER2_READY As Integer = &H66
    Private Const STATUS_PRINT_AHD As Integer = &H67
    Private Const STATUS_PRINT_HOLD As Integer = &H68
    Private Const STATUS_PRINT_DONE As Integer = &H69
    Private Const STATUS_WHITE_DONE As Integer = &H6A
    Private Const STATUS_PRINT_ABORT As Integer = &H6B
    Private Const STATUS_PRINT_STOP As Integer = &H6C
    Private Const START_TIMER_ON_2ND_PASS As Integer = &H72
    Private Const RESET_TIMER_MODULE As Integer = &H73
    Private Const STATUS_ERROR_EPSON_CHIP_RESET_FAIL As Integer = &HC8
    Private Const STATUS_ERROR_EPSON_SCRIPT_1 As Integer = &HC9
    Private Const STATUS_ERROR_EPSON_SCRIPT_2 As Integer = &HCA
    Private Const STATUS_ERROR_EPSON_SCRIPT_3 As Integer = &HCB
    Private Const STATUS_ERROR_EPSON_SCRIPT_4 As Integer = &HCC
    Private Const STATUS_ERROR_EPSON_POWER_CYCLE As Integer = &HCD
    Private Const STATUS_TICK_HOURLY As Integer = &HD1
    Private Const STATUS_ERROR_PLATEN_OBSTRUCTION As Integer = &HD2
    Private Const STATUS_ERROR_TIMEOUT_HEAD_OFF As Integer = &HD3
    Private Const STATUS_ERROR_TIMEOUT_PRINTER_OFF As Integer = &HD4
    Private Const STATUS_ERROR_CCHIP_FAIL As Integer = &HD5
    Private Const STATUS_ERROR_CCHIP_SERVICECNT As Integer = &HD6
    Private Const STATUS_ERROR_SERVO_FAULT As Integer = &HD7
    Private Const STATUS_ERROR_FEED As Integer = &HD8

    ''' <summary>
    ''' 1000 does not fit in a byte, so no single received status byte can equal it.
    ''' </summary>
    Private Const STATUS_PING_RESPONSE As Integer = 1000
    Private Const CMD_GET_STATUS As Integer = &H19
    Private Const CMD_DO_NOZZLE_CHECK As Integer = &H1D
    Private Const CMD_REMOTE_START As Integer = &H1E
    Private Const CMD_GET_CURRENT_PASS_MODE As Integer = &H1F
    ' *** Command List
    Private Const CMD_PASS_MODE_SINGLE As Integer = &H20
    Private Const CMD_PASS_MODE_DUAL_RAPID As Integer = &H21
    Private Const CMD_PASS_MODE_DUAL_TIMED As Integer = &H58
    Private Const CMD_PASS_MODE_DUAL_MANUAL As Integer = &H56
    Private Const CMD_USE_RIP As Integer = &H22
    Private Const CMD_USE_PRINT_DRIVER As Integer = &H23
    Private Const CMD_START_CLEANING_CYCLE As Integer = &H24
    Private Const CMD_GET_TOTAL_PRINTS_OLD As Integer = &H25
    ' &H26 prev assigned to reset the prord module!
    Private Const CMD_WIPER_CLEAN_FUNCTION As Integer = &H26
    Private Const CMD_WIPER_CLEAN_WHITE As Integer = &H27
    Private Const CMD_FORCE_CHIP_RESET As Integer = &H32
    Private Const CMD_WIPER_CLEAN_FUNCTION_P2 As Integer = &H33
    Private Const CMD_GET_CURRENT_AHD_MODE As Integer = &H35
    Private Const CMD_AHD_MODE_NORMAL As Integer = &H36
    Private Const CMD_AHD_MODE_MANUAL As Integer = &H37
    Private Const CMD_AHD_MODE_SEMIAUTO As Integer = &H38
    Private Const CMD_AHD_MODE_WIDE As Integer = &H39
    Private Const CMD_AHD_AUTOLEVEL As Integer = &H3C
    Private Const CMD_AHD_SET_GAP As Integer = &H3D
    Private Const CMD_AHD_GET_GAP As Integer = &H3E
    Private Const CMD_MEASURE_BEAM_SPACE As Integer = &H3F
    Private Const CMD_MOVE_TO_PRINT_POS_AFTER_DLY As Integer = &H40
    Private Const CMD_NEXT_LAYER As Integer = &H41

    Private Const CMD_SHIRT_DONE As Integer = &H42
    Private Const CMD_FORCED_RAPID2ND_PASS As Integer = &H43
    Private Const CMD_SHORT_WAIT_FOR_NEXT_LAYER As Integer = &H44
    Private Const CMD_RAPID2ND_PASS_CANCELED As Integer = &H45
    Private Const CMD_SHIRT_DONE_W_NAME As Integer = &H46

    Private Const CMD_MOVE_HEAD_OUT As Integer = &H50
    Private Const CMD_MOVE_HEAD_BACK_HOME As Integer = &H51
    Private Const CMD_TURN_PRINTER_BACK_ON As Integer = &H59
    Private Const CMD_TURN_PRINTER2_BACK_ON As Integer = &H5A

    ' &H50 to &H80 reserved for flash memory control!
    Private Const CMD_SET_AUTO_CLEAN_TIME As Integer = &H74
    Private Const CMD_GET_CURRENT_CLEAN_TIME As Integer = &H75
    Private Const CMD_AUTO_CLEAN_TIME_4_HRS As Integer = &H76
    Private Const CMD_AUTO_CLEAN_TIME_6_HRS As Integer = &H77
    Private Const CMD_AUTO_CLEAN_TIME_8_HRS As Integer = &H78
    Private Const CMD_AUTO_CLEAN_TIME_12_HRS As Integer = &H79
    ''' <summary>
    ''' &amp;H80 is 128 while &amp;H79 is 121, so these codes are not consecutive. A new interval
    ''' cannot be assumed to take the next number.
    ''' </summary>
    Private Const CMD_AUTO_CLEAN_TIME_16_HRS As Integer = &H80
    Private Const CMD_FORCE_SLEEP_MODE As Integer = &H81
    Private Const CMD_AUTO_CLEAN_TIME_NEVER As Integer = &H82
    Private Const CMD_GET_TOTAL_PRINTS As Integer = &H8C
    Private Const CMD_SET_TOTAL_PRINTS As Integer = &H8D
    Private Const CMD_GET_AHD_POSITION As Integer = &H94
    Private Const CMD_STORE_AHD_POSITION As Integer = &H95
    Private Const CMD_GET_PRINT_POSITION As Integer = &H96
    Private Const CMD_STORE_PRINT_POSITION As Integer = &H97
    Private Const CMD_MOVE_Y As Integer = &H98
    Private Const CMD_JOB_DATA As Integer = &H99

    ''' <summary>
    ''' &amp;H11 to &amp;H13 also equal STATUS_NORMAL_READY, STATUS_WAITING_FOR_HOME and
    ''' STATUS_Y_AXIS_OFF_HOME. A bare byte in this range cannot tell the two sets apart.
    ''' </summary>
    Private Const AHD_DISABLE As Integer = &H11
    Private Const AHD_SEMIAUTOMATIC As Integer = &H12
    Private Const AHD_ENABLE_NORMAL_GAP As Integer = &H13
    ''' <summary>
    ''' These values 1 to 4 share no fixed offset with the CMD_PASS_MODE_* bytes (&amp;H20 - 1 =
    ''' &amp;H1F, but &amp;H58 - 3 = &amp;H55). Converting between the two sets needs an explicit
    ''' mapping.
    ''' </summary>
    Private Const PASS_MODE_SINGLE As Integer = &H1
    Private Const PASS_MODE_DUAL_RAPID As Integer = &H2
    Private Const PASS_MODE_DUAL_TIMED As Integer = &H3
    Private Const PASS_MODE_DUAL_MANUAL As Integer = &H4

    Private Const SHIRT_STATUS_INIT As Integer = &H1
    Private Const SHIRT_STATUS_WHITE_START As Integer = &HA
    Private Const SHIRT_STATUS_WHITE_PRINTING As Integer = &HB
    Private Const SHIRT_STATUS_WHITE_FINISHING As Integer = &HC
    Private Const SHIRT_STATUS_WHITE_DONE As Integer = &HD
    Private Const SHIRT_STATUS_WHITE_ABORTING As Integer = &HE
    Private Const SHIRT_STATUS_DRYING As Integer = &H19
    Private Const SHIRT_STATUS_COLOR_START As Integer = &H1E
    Private Const SHIRT_STATUS_COLOR_PRINTING As Integer = &H1F
    Private Const SHIRT_STATUS_COLOR_FINISHING As Integer = &H20
    Private Const SHIRT_STATUS_COLOR_DONE As Integer = &H21
    Private Const SHIRT_STATUS_COLOR_ABORTING As Integer = &H22
    ''' <summary>
    ''' This has the same value as SHIRT_STATUS_INIT (&amp;H1), so a comparison cannot tell these
    ''' two states apart.
    ''' </summary>
    Private Const SHIRT_STATUS_DUAL_LAYER_START As Integer = &H1

    Private LogFileName As String

    ' Internal Serial Interface global ariables
    Friend frmMainForm As QmngrMain
    Friend frmConfigDialog As frmConfig

    ''' <summary>
    ''' An upper bound of 64 gives 65 bytes, indices 0 to 64.
    ''' </summary>
    Private RXbuffer(64) As Byte         ' 64 Data bytes max allowed
    ''' <summary>
    ''' An upper bound of 32 gives 33 bytes, indices 0 to 32.
    ''' </summary>
    Private TXbuffer(32) As Byte
    Private BasePortName As String

    Private bPortOpen As Boolean = False
    Private bConnected As Boolean = False
    Private bTXavailable As Boolean = True
    Private nCntCheckPort As Integer = 1  ' Set to one because it has to check inside this code!
    Private nRetry As Integer = 0
    Private nStatusMessage As Integer = 0
    Private nCurrentStatus As Integer = 0
    Private nNoResponse As Integer = 0
    Private bPrinterIsOnline As Boolean

    Private nStatusTrys As Integer
    Private nStatusFails As Integer
    ''' <summary>
    ''' A Byte field holds 0 to 255. Assigning a larger Integer raises OverflowException unless
    ''' integer overflow checks are turned off for the project.
    ''' </summary>
    Private cParameterToSend As Byte
    Private bCmdSetParameter As Boolean
    Private bCmdGetVersion As Boolean
    Private bCmdGetStatus As Boolean
    Private bCmdGetAHDmode As Boolean
    Private bCmdGetAHDgap As Boolean
    Private bCmdSetAHDgap As Boolean = False
    Private bCmdGetPassMode As Boolean
    Private bCmdGetAutoCleanTime As Boolean
    Private bCmdGetTotalPrints As Boolean
    Private bCmdGetPrintPosition As Boolean
    Private bCmdSetPrintPosition As Boolean
    Private bCmdGetAHDposition As Boolean
    Private bCmdSetAHDposition As Boolean
    Private bAppStartup As Boolean = True
    Private bCountsExist As Boolean = False

    ''' <summary>
    ''' This stays Nothing until it is dimensioned, and each element can only count from 0 to 255.
    ''' </summary>
    Private caTitleCopies() As Byte
    ' This flag is set to block a leakage of combobox change when job info was added.
    Private bBlockCombo As Boolean = False
    ' This is set to block repeated calls to this routine. !MIGHT NOT NEED THE FLAG!
    Private bGetJobsExec As Boolean = False
    Private bStopCountCascade As Boolean = False
    Private bIgnorePrintReadyP1 As Boolean = False
    Private bIgnorePrintReadyP2 As Boolean = False
    Private bReadyReceivedP1 As Boolean = False
    Private bReadyReceivedP2 As Boolean = False
    Private bWaitingAfterWhite As Boolean = False
    ' Nozzle Check flag  ************* Why do you do this again!!!!
    Private bNozzleCheckInProgress As Boolean = False
    Private bAdvancedMode As Boolean = False
    Private bDebugView As Boolean = False

    Private CurrentPrinterModel As Integer
    Private nInstance As Integer

    ''' <summary>
    ''' This has the same 0 to 255 range as cParameterToSend; a gap value above 255 cannot be stored
    ''' here.
    ''' </summary>
    Private cAHDgap As Byte
    Private nTotalShirtCount As Integer
    Private nTotalLayerCount As Integer
    Private nPrintPosition As Integer = -1
    Private nAHDposition As Integer
    Private nSecondPassTimer As Integer
    Private nLastPassMode As Integer
    Private bPassModeChanged As Boolean = False
    Private b2ndPass As Boolean = True

    ' Setup data for usse with printing Library routines
    Private PS As New LocalPrintServer
    Private nNumQueues As Integer
    Private ActiveQue1index As Integer
    Private ActiveQue2index As Integer
    Private ActiveNCQindex As Integer
    ''' <summary>
    ''' This gives 51 slots, indices 0 to 50, matching Queues below. nNumQueues above 51 would run
    ''' past the end of both arrays.
    ''' </summary>
    Private QueueNames(50) As String
    Private Queues(50) As PrintQueue
    Private ActivePrintQue1 As PrintQueue
    Private ActivePrintQue2 As PrintQueue
    Private ActivePrintQueNC As PrintQueue
    Private sSavedQueueName1 As String
    Private sSavedQueueName2 As String
    Private sSavedNozzleCheckQ As String

    Private Const LAYER_UNKNOWN As Integer = 0
    Private Const LAYER_1_WHITE As Integer = 1
    Private Const LAYER_1_COLOR As Integer = 2
    Private Const LAYER_2_COLOR As Integer = 3

    ' PhantomJob variables
    Private ScriptCommand As Integer
    Private ScriptTimeout As Integer
    ' PhantomJob end commands
    Private Const COMMAND_END As Integer = 0
    Private Const COMMAND_PAUSE As Integer = 1
    Private Const COMMAND_RESTART As Integer = 2
    Private Const COMMAND_CANCEL As Integer = 3
    Private Const COMMAND_RESUME As Integer = 4
    Private Const COMMAND_PARK_HEAD As Integer = 5
    Private Const COMMAND_FAIL As Integer = 6

    ''' <summary>
    ''' Both arrays stay Nothing until they are dimensioned, so indexing them or reading Length
    ''' before then throws.
    ''' </summary>
    Private JobArrayQ1(), JobArrayQ2() As aJobdata
    ''' <summary>
    ''' In VB.NET the trailing As Integer applies to both names, and the same holds for the paired
    ''' declarations below.
    ''' </summary>
    Private nNumJobsQ1, nNumJobsQ2 As Integer
    Private nCurrentJobSelectedQ1, nCurrentJobSelectedQ2 As Integer
    Private CurrentJobInQ1, CurrentJobInQ2 As PrintSystemJobInfo
    Private JobPrinting As PrintSystemJobInfo
    Private LastQ1JobStatus As Integer
    Private LastQ2JobStatus As Integer
    Private NextRelease As Integer
    Private JobTitles() As Title
    Private nTitleSelected As Integer = -1
    Private nNumberOfTitles As Integer

    ' AHD
    Private SelectedPlaten As Integer
    ''' <summary>
    ''' There are six entries, so any index into this array must be 0 to 5.
    ''' </summary>
    Private PlatenAHDpos() As Integer = {17125, 17126, 17127, 23040, 24480, 15840}

    ''' <summary>
    ''' The designer-declared controls exist only after InitializeComponent returns, so code that
    ''' touches them belongs after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
