Partial Class QmngrMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QmngrMain))
        Me.SerialPortBase = New System.IO.Ports.SerialPort(Me.components)
        Me.lblBaseVer = New System.Windows.Forms.Label()
        Me.lblPrinterStatus = New System.Windows.Forms.Label()
        Me.lblTotalShirts = New System.Windows.Forms.Label()
        Me.cboAHDmode = New System.Windows.Forms.ComboBox()
        Me.lblAHDmode = New System.Windows.Forms.Label()
        Me.lblAHDgap = New System.Windows.Forms.Label()
        Me.numAHDgap = New System.Windows.Forms.NumericUpDown()
        Me.cmdAutoLevel = New System.Windows.Forms.Button()
        Me.lblPass = New System.Windows.Forms.Label()
        Me.cboPass = New System.Windows.Forms.ComboBox()
        Me.lblAutoClean = New System.Windows.Forms.Label()
        Me.cboAutoClean = New System.Windows.Forms.ComboBox()
        Me.cmdMaintainGo = New System.Windows.Forms.Button()
        Me.cmdConfig = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.tmrComm = New System.Windows.Forms.Timer(Me.components)
        Me.grpBase = New System.Windows.Forms.GroupBox()
        Me.cboMaintenence = New System.Windows.Forms.ComboBox()
        Me.cmdTestAHD = New System.Windows.Forms.Button()
        Me.lblTotalLayers = New System.Windows.Forms.Label()
        Me.cmdNozzleCheck = New System.Windows.Forms.Button()
        Me.prgPassTime = New System.Windows.Forms.ProgressBar()
        Me.numPassTime = New System.Windows.Forms.NumericUpDown()
        Me.lblPassTime = New System.Windows.Forms.Label()
        Me.cmdYmove = New System.Windows.Forms.Button()
        Me.numYposition = New System.Windows.Forms.NumericUpDown()
        Me.grpPrinter = New System.Windows.Forms.GroupBox()
        Me.lblOnline = New System.Windows.Forms.Label()
        Me.cmdRead = New System.Windows.Forms.Button()
        Me.cmdTest = New System.Windows.Forms.Button()
        Me.lblData = New System.Windows.Forms.Label()
        Me.lblDebug = New System.Windows.Forms.Label()
        Me.cmdReprinter = New System.Windows.Forms.Button()
        Me.cmdReset = New System.Windows.Forms.Button()
        Me.cmdDeleteTitle = New System.Windows.Forms.Button()
        Me.chk2pass = New System.Windows.Forms.CheckBox()
        Me.lblNext = New System.Windows.Forms.Label()
        Me.cmdCancelAll = New System.Windows.Forms.Button()
        Me.lblCopies = New System.Windows.Forms.Label()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.numCopies = New System.Windows.Forms.NumericUpDown()
        Me.lstJobs = New System.Windows.Forms.ListBox()
        Me.lblNumJobs = New System.Windows.Forms.Label()
        Me.cboQueue2 = New System.Windows.Forms.ComboBox()
        Me.cboQueue1 = New System.Windows.Forms.ComboBox()
        Me.lblJob = New System.Windows.Forms.Label()
        Me.lblQueue = New System.Windows.Forms.Label()
        Me.panColor = New System.Windows.Forms.Panel()
        Me.optNextColor = New System.Windows.Forms.RadioButton()
        Me.lblColor = New System.Windows.Forms.Label()
        Me.cmdNextClr = New System.Windows.Forms.Button()
        Me.cmdRemoveClr = New System.Windows.Forms.Button()
        Me.cmdStopClr = New System.Windows.Forms.Button()
        Me.numColorCnt = New System.Windows.Forms.NumericUpDown()
        Me.lblNumJobsQ2 = New System.Windows.Forms.Label()
        Me.lblJobStatus2 = New System.Windows.Forms.Label()
        Me.cboJobInQ2 = New System.Windows.Forms.ComboBox()
        Me.panWhite = New System.Windows.Forms.Panel()
        Me.optNextWhite = New System.Windows.Forms.RadioButton()
        Me.lblWhite = New System.Windows.Forms.Label()
        Me.cmdRemoveWht = New System.Windows.Forms.Button()
        Me.cmdNextWht = New System.Windows.Forms.Button()
        Me.cmdStopWht = New System.Windows.Forms.Button()
        Me.numWhiteCnt = New System.Windows.Forms.NumericUpDown()
        Me.lblNumJobsQ1 = New System.Windows.Forms.Label()
        Me.lblJobStatus1 = New System.Windows.Forms.Label()
        Me.cboJobInQ1 = New System.Windows.Forms.ComboBox()
        Me.tmrAHDgap = New System.Windows.Forms.Timer(Me.components)
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrQueue = New System.Windows.Forms.Timer(Me.components)
        Me.tmrPass = New System.Windows.Forms.Timer(Me.components)
        Me.tmrSpool = New System.Windows.Forms.Timer(Me.components)
        Me.tmrScript = New System.Windows.Forms.Timer(Me.components)
        CType(Me.numAHDgap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpBase.SuspendLayout()
        CType(Me.numPassTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numYposition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpPrinter.SuspendLayout()
        CType(Me.numCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panColor.SuspendLayout()
        CType(Me.numColorCnt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panWhite.SuspendLayout()
        CType(Me.numWhiteCnt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SerialPortBase
        '
        Me.SerialPortBase.PortName = "COM200"
        Me.SerialPortBase.ReadTimeout = 500
        '
        'lblBaseVer
        '
        Me.lblBaseVer.Location = New System.Drawing.Point(18, 20)
        Me.lblBaseVer.Name = "lblBaseVer"
        Me.lblBaseVer.Size = New System.Drawing.Size(377, 21)
        Me.lblBaseVer.TabIndex = 0
        Me.lblBaseVer.Text = "Connecting..."
        Me.lblBaseVer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPrinterStatus
        '
        Me.lblPrinterStatus.Location = New System.Drawing.Point(18, 50)
        Me.lblPrinterStatus.Name = "lblPrinterStatus"
        Me.lblPrinterStatus.Size = New System.Drawing.Size(403, 21)
        Me.lblPrinterStatus.TabIndex = 1
        Me.lblPrinterStatus.Text = "Printer Status : Unknown"
        Me.lblPrinterStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTotalShirts
        '
        Me.lblTotalShirts.Location = New System.Drawing.Point(15, 166)
        Me.lblTotalShirts.Name = "lblTotalShirts"
        Me.lblTotalShirts.Size = New System.Drawing.Size(250, 21)
        Me.lblTotalShirts.TabIndex = 2
        Me.lblTotalShirts.Text = "Total Shirts : "
        Me.lblTotalShirts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboAHDmode
        '
        Me.cboAHDmode.FormattingEnabled = True
        Me.cboAHDmode.Location = New System.Drawing.Point(300, 80)
        Me.cboAHDmode.Name = "cboAHDmode"
        Me.cboAHDmode.Size = New System.Drawing.Size(95, 21)
        Me.cboAHDmode.TabIndex = 3
        '
        'lblAHDmode
        '
        Me.lblAHDmode.Location = New System.Drawing.Point(215, 80)
        Me.lblAHDmode.Name = "lblAHDmode"
        Me.lblAHDmode.Size = New System.Drawing.Size(80, 21)
        Me.lblAHDmode.TabIndex = 4
        Me.lblAHDmode.Text = "AHD Mode :"
        Me.lblAHDmode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAHDgap
        '
        Me.lblAHDgap.Location = New System.Drawing.Point(215, 110)
        Me.lblAHDgap.Name = "lblAHDgap"
        Me.lblAHDgap.Size = New System.Drawing.Size(80, 21)
        Me.lblAHDgap.TabIndex = 5
        Me.lblAHDgap.Text = "AHD Gap :"
        Me.lblAHDgap.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'numAHDgap
        '
        Me.numAHDgap.Location = New System.Drawing.Point(300, 110)
        Me.numAHDgap.Maximum = New Decimal(New Integer() {250, 0, 0, 0})
        Me.numAHDgap.Minimum = New Decimal(New Integer() {15, 0, 0, 0})
        Me.numAHDgap.Name = "numAHDgap"
        Me.numAHDgap.Size = New System.Drawing.Size(95, 20)
        Me.numAHDgap.TabIndex = 6
        Me.numAHDgap.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'cmdAutoLevel
        '
        Me.cmdAutoLevel.Location = New System.Drawing.Point(300, 140)
        Me.cmdAutoLevel.Name = "cmdAutoLevel"
        Me.cmdAutoLevel.Size = New System.Drawing.Size(95, 21)
        Me.cmdAutoLevel.TabIndex = 7
        Me.cmdAutoLevel.Text = "Auto Level"
        Me.cmdAutoLevel.UseVisualStyleBackColor = True
        '
        'lblPass
        '
        Me.lblPass.Location = New System.Drawing.Point(6, 80)
        Me.lblPass.Name = "lblPass"
        Me.lblPass.Size = New System.Drawing.Size(100, 21)
        Me.lblPass.TabIndex = 8
        Me.lblPass.Text = "Dual Pass Mode :"
        Me.lblPass.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboPass
        '
        Me.cboPass.FormattingEnabled = True
        Me.cboPass.Location = New System.Drawing.Point(112, 80)
        Me.cboPass.Name = "cboPass"
        Me.cboPass.Size = New System.Drawing.Size(95, 21)
        Me.cboPass.TabIndex = 9
        '
        'lblAutoClean
        '
        Me.lblAutoClean.Location = New System.Drawing.Point(6, 110)
        Me.lblAutoClean.Name = "lblAutoClean"
        Me.lblAutoClean.Size = New System.Drawing.Size(100, 21)
        Me.lblAutoClean.TabIndex = 10
        Me.lblAutoClean.Text = "Auto Clean Times :"
        Me.lblAutoClean.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboAutoClean
        '
        Me.cboAutoClean.FormattingEnabled = True
        Me.cboAutoClean.Location = New System.Drawing.Point(112, 110)
        Me.cboAutoClean.Name = "cboAutoClean"
        Me.cboAutoClean.Size = New System.Drawing.Size(95, 21)
        Me.cboAutoClean.TabIndex = 11
        '
        'cmdMaintainGo
        '
        Me.cmdMaintainGo.Location = New System.Drawing.Point(455, 170)
        Me.cmdMaintainGo.Name = "cmdMaintainGo"
        Me.cmdMaintainGo.Size = New System.Drawing.Size(65, 21)
        Me.cmdMaintainGo.TabIndex = 12
        Me.cmdMaintainGo.Text = "GO"
        Me.cmdMaintainGo.UseVisualStyleBackColor = True
        '
        'cmdConfig
        '
        Me.cmdConfig.Location = New System.Drawing.Point(440, 110)
        Me.cmdConfig.Name = "cmdConfig"
        Me.cmdConfig.Size = New System.Drawing.Size(95, 21)
        Me.cmdConfig.TabIndex = 13
        Me.cmdConfig.Text = "Configuration"
        Me.cmdConfig.UseVisualStyleBackColor = True
        '
        'cmdStart
        '
        Me.cmdStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cmdStart.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdStart.Location = New System.Drawing.Point(440, 20)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(95, 21)
        Me.cmdStart.TabIndex = 14
        Me.cmdStart.Text = "Start"
        Me.tipHelp.SetToolTip(Me.cmdStart, "Hello")
        Me.cmdStart.UseVisualStyleBackColor = False
        '
        'tmrComm
        '
        Me.tmrComm.Interval = 500
        '
        'grpBase
        '
        Me.grpBase.Controls.Add(Me.cboMaintenence)
        Me.grpBase.Controls.Add(Me.cmdTestAHD)
        Me.grpBase.Controls.Add(Me.lblTotalLayers)
        Me.grpBase.Controls.Add(Me.cmdNozzleCheck)
        Me.grpBase.Controls.Add(Me.prgPassTime)
        Me.grpBase.Controls.Add(Me.numPassTime)
        Me.grpBase.Controls.Add(Me.lblPassTime)
        Me.grpBase.Controls.Add(Me.cmdYmove)
        Me.grpBase.Controls.Add(Me.numYposition)
        Me.grpBase.Controls.Add(Me.cmdConfig)
        Me.grpBase.Controls.Add(Me.lblBaseVer)
        Me.grpBase.Controls.Add(Me.lblPrinterStatus)
        Me.grpBase.Controls.Add(Me.lblPass)
        Me.grpBase.Controls.Add(Me.cboPass)
        Me.grpBase.Controls.Add(Me.cboAutoClean)
        Me.grpBase.Controls.Add(Me.cmdStart)
        Me.grpBase.Controls.Add(Me.lblAHDmode)
        Me.grpBase.Controls.Add(Me.lblAHDgap)
        Me.grpBase.Controls.Add(Me.cboAHDmode)
        Me.grpBase.Controls.Add(Me.numAHDgap)
        Me.grpBase.Controls.Add(Me.cmdAutoLevel)
        Me.grpBase.Controls.Add(Me.lblAutoClean)
        Me.grpBase.Controls.Add(Me.cmdMaintainGo)
        Me.grpBase.Controls.Add(Me.lblTotalShirts)
        Me.grpBase.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpBase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpBase.Location = New System.Drawing.Point(7, 10)
        Me.grpBase.Name = "grpBase"
        Me.grpBase.Size = New System.Drawing.Size(550, 239)
        Me.grpBase.TabIndex = 15
        Me.grpBase.TabStop = False
        Me.grpBase.Text = "Mod Base"
        '
        'cboMaintenence
        '
        Me.cboMaintenence.FormattingEnabled = True
        Me.cboMaintenence.Location = New System.Drawing.Point(440, 141)
        Me.cboMaintenence.Name = "cboMaintenence"
        Me.cboMaintenence.Size = New System.Drawing.Size(95, 21)
        Me.cboMaintenence.TabIndex = 26
        Me.tipHelp.SetToolTip(Me.cboMaintenence, "Choose one")
        '
        'cmdTestAHD
        '
        Me.cmdTestAHD.Location = New System.Drawing.Point(300, 170)
        Me.cmdTestAHD.Name = "cmdTestAHD"
        Me.cmdTestAHD.Size = New System.Drawing.Size(95, 21)
        Me.cmdTestAHD.TabIndex = 25
        Me.cmdTestAHD.Text = "Test AHD"
        Me.cmdTestAHD.UseVisualStyleBackColor = True
        '
        'lblTotalLayers
        '
        Me.lblTotalLayers.Location = New System.Drawing.Point(10, 145)
        Me.lblTotalLayers.Name = "lblTotalLayers"
        Me.lblTotalLayers.Size = New System.Drawing.Size(150, 21)
        Me.lblTotalLayers.TabIndex = 24
        Me.lblTotalLayers.Text = "Total Layers :"
        Me.lblTotalLayers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdNozzleCheck
        '
        Me.cmdNozzleCheck.Location = New System.Drawing.Point(440, 81)
        Me.cmdNozzleCheck.Name = "cmdNozzleCheck"
        Me.cmdNozzleCheck.Size = New System.Drawing.Size(95, 21)
        Me.cmdNozzleCheck.TabIndex = 22
        Me.cmdNozzleCheck.Text = "Nozzle Check"
        Me.cmdNozzleCheck.UseVisualStyleBackColor = True
        '
        'prgPassTime
        '
        Me.prgPassTime.Location = New System.Drawing.Point(170, 200)
        Me.prgPassTime.Name = "prgPassTime"
        Me.prgPassTime.Size = New System.Drawing.Size(365, 21)
        Me.prgPassTime.Step = 1
        Me.prgPassTime.TabIndex = 21
        Me.prgPassTime.Visible = False
        '
        'numPassTime
        '
        Me.numPassTime.Location = New System.Drawing.Point(112, 200)
        Me.numPassTime.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numPassTime.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPassTime.Name = "numPassTime"
        Me.numPassTime.Size = New System.Drawing.Size(42, 20)
        Me.numPassTime.TabIndex = 20
        Me.numPassTime.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numPassTime.Visible = False
        '
        'lblPassTime
        '
        Me.lblPassTime.Location = New System.Drawing.Point(10, 200)
        Me.lblPassTime.Name = "lblPassTime"
        Me.lblPassTime.Size = New System.Drawing.Size(96, 21)
        Me.lblPassTime.TabIndex = 19
        Me.lblPassTime.Text = "2nd Pass Time :"
        Me.lblPassTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblPassTime.Visible = False
        '
        'cmdYmove
        '
        Me.cmdYmove.Location = New System.Drawing.Point(488, 54)
        Me.cmdYmove.Name = "cmdYmove"
        Me.cmdYmove.Size = New System.Drawing.Size(60, 21)
        Me.cmdYmove.TabIndex = 17
        Me.cmdYmove.Text = "Move Y"
        Me.cmdYmove.UseVisualStyleBackColor = True
        Me.cmdYmove.Visible = False
        '
        'numYposition
        '
        Me.numYposition.Location = New System.Drawing.Point(427, 54)
        Me.numYposition.Maximum = New Decimal(New Integer() {60000, 0, 0, 0})
        Me.numYposition.Name = "numYposition"
        Me.numYposition.Size = New System.Drawing.Size(60, 20)
        Me.numYposition.TabIndex = 18
        Me.numYposition.Visible = False
        '
        'grpPrinter
        '
        Me.grpPrinter.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.grpPrinter.Controls.Add(Me.lblOnline)
        Me.grpPrinter.Controls.Add(Me.cmdRead)
        Me.grpPrinter.Controls.Add(Me.cmdTest)
        Me.grpPrinter.Controls.Add(Me.lblData)
        Me.grpPrinter.Controls.Add(Me.lblDebug)
        Me.grpPrinter.Controls.Add(Me.cmdReprinter)
        Me.grpPrinter.Controls.Add(Me.cmdReset)
        Me.grpPrinter.Controls.Add(Me.cmdDeleteTitle)
        Me.grpPrinter.Controls.Add(Me.chk2pass)
        Me.grpPrinter.Controls.Add(Me.lblNext)
        Me.grpPrinter.Controls.Add(Me.cmdCancelAll)
        Me.grpPrinter.Controls.Add(Me.lblCopies)
        Me.grpPrinter.Controls.Add(Me.lblCount)
        Me.grpPrinter.Controls.Add(Me.numCopies)
        Me.grpPrinter.Controls.Add(Me.lstJobs)
        Me.grpPrinter.Controls.Add(Me.lblNumJobs)
        Me.grpPrinter.Controls.Add(Me.cboQueue2)
        Me.grpPrinter.Controls.Add(Me.cboQueue1)
        Me.grpPrinter.Controls.Add(Me.lblJob)
        Me.grpPrinter.Controls.Add(Me.lblQueue)
        Me.grpPrinter.Controls.Add(Me.panColor)
        Me.grpPrinter.Controls.Add(Me.panWhite)
        Me.grpPrinter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpPrinter.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grpPrinter.Location = New System.Drawing.Point(7, 257)
        Me.grpPrinter.Name = "grpPrinter"
        Me.grpPrinter.Size = New System.Drawing.Size(550, 400)
        Me.grpPrinter.TabIndex = 16
        Me.grpPrinter.TabStop = False
        Me.grpPrinter.Text = "Mod Printer"
        '
        'lblOnline
        '
        Me.lblOnline.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblOnline.Location = New System.Drawing.Point(330, 37)
        Me.lblOnline.Name = "lblOnline"
        Me.lblOnline.Size = New System.Drawing.Size(59, 17)
        Me.lblOnline.TabIndex = 21
        Me.lblOnline.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdRead
        '
        Me.cmdRead.Location = New System.Drawing.Point(490, 322)
        Me.cmdRead.Name = "cmdRead"
        Me.cmdRead.Size = New System.Drawing.Size(45, 33)
        Me.cmdRead.TabIndex = 20
        Me.cmdRead.Text = "read"
        Me.cmdRead.UseVisualStyleBackColor = True
        Me.cmdRead.Visible = False
        '
        'cmdTest
        '
        Me.cmdTest.Location = New System.Drawing.Point(490, 270)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(45, 33)
        Me.cmdTest.TabIndex = 19
        Me.cmdTest.Text = "GO"
        Me.cmdTest.UseVisualStyleBackColor = True
        Me.cmdTest.Visible = False
        '
        'lblData
        '
        Me.lblData.Location = New System.Drawing.Point(330, 378)
        Me.lblData.Name = "lblData"
        Me.lblData.Size = New System.Drawing.Size(210, 15)
        Me.lblData.TabIndex = 18
        '
        'lblDebug
        '
        Me.lblDebug.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDebug.Location = New System.Drawing.Point(332, 58)
        Me.lblDebug.Name = "lblDebug"
        Me.lblDebug.Size = New System.Drawing.Size(203, 15)
        Me.lblDebug.TabIndex = 17
        Me.lblDebug.Visible = False
        '
        'cmdReprinter
        '
        Me.cmdReprinter.Location = New System.Drawing.Point(455, 22)
        Me.cmdReprinter.Name = "cmdReprinter"
        Me.cmdReprinter.Size = New System.Drawing.Size(80, 26)
        Me.cmdReprinter.TabIndex = 16
        Me.cmdReprinter.Text = "Reprinter"
        Me.cmdReprinter.UseVisualStyleBackColor = True
        '
        'cmdReset
        '
        Me.cmdReset.Location = New System.Drawing.Point(343, 350)
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(134, 26)
        Me.cmdReset.TabIndex = 15
        Me.cmdReset.Text = "Refresh and clear counts"
        Me.cmdReset.UseVisualStyleBackColor = True
        '
        'cmdDeleteTitle
        '
        Me.cmdDeleteTitle.Font = New System.Drawing.Font("MS Reference Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeleteTitle.Location = New System.Drawing.Point(343, 250)
        Me.cmdDeleteTitle.Name = "cmdDeleteTitle"
        Me.cmdDeleteTitle.Size = New System.Drawing.Size(134, 26)
        Me.cmdDeleteTitle.TabIndex = 14
        Me.cmdDeleteTitle.Text = "Delete Selected Title"
        Me.cmdDeleteTitle.UseVisualStyleBackColor = True
        '
        'chk2pass
        '
        Me.chk2pass.AutoSize = True
        Me.chk2pass.Location = New System.Drawing.Point(343, 200)
        Me.chk2pass.Name = "chk2pass"
        Me.chk2pass.Size = New System.Drawing.Size(131, 17)
        Me.chk2pass.TabIndex = 13
        Me.chk2pass.Text = "2 passes of color layer"
        Me.chk2pass.UseVisualStyleBackColor = True
        '
        'lblNext
        '
        Me.lblNext.Location = New System.Drawing.Point(513, 82)
        Me.lblNext.Name = "lblNext"
        Me.lblNext.Size = New System.Drawing.Size(32, 21)
        Me.lblNext.TabIndex = 12
        Me.lblNext.Text = "Next"
        Me.lblNext.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdCancelAll
        '
        Me.cmdCancelAll.Font = New System.Drawing.Font("MS Reference Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancelAll.Location = New System.Drawing.Point(343, 300)
        Me.cmdCancelAll.Name = "cmdCancelAll"
        Me.cmdCancelAll.Size = New System.Drawing.Size(134, 26)
        Me.cmdCancelAll.TabIndex = 11
        Me.cmdCancelAll.Text = "Delete ALL Titles"
        Me.cmdCancelAll.UseVisualStyleBackColor = True
        '
        'lblCopies
        '
        Me.lblCopies.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopies.Location = New System.Drawing.Point(13, 250)
        Me.lblCopies.Name = "lblCopies"
        Me.lblCopies.Size = New System.Drawing.Size(72, 31)
        Me.lblCopies.TabIndex = 10
        Me.lblCopies.Text = "Copies :"
        Me.lblCopies.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCount
        '
        Me.lblCount.Location = New System.Drawing.Point(321, 73)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Size = New System.Drawing.Size(60, 30)
        Me.lblCount.TabIndex = 9
        Me.lblCount.Text = "Count Remaining"
        Me.lblCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'numCopies
        '
        Me.numCopies.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numCopies.Location = New System.Drawing.Point(21, 285)
        Me.numCopies.Name = "numCopies"
        Me.numCopies.Size = New System.Drawing.Size(57, 31)
        Me.numCopies.TabIndex = 8
        '
        'lstJobs
        '
        Me.lstJobs.Font = New System.Drawing.Font("Lucida Console", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstJobs.FormattingEnabled = True
        Me.lstJobs.ItemHeight = 12
        Me.lstJobs.Location = New System.Drawing.Point(91, 197)
        Me.lstJobs.Name = "lstJobs"
        Me.lstJobs.Size = New System.Drawing.Size(230, 196)
        Me.lstJobs.TabIndex = 7
        '
        'lblNumJobs
        '
        Me.lblNumJobs.Location = New System.Drawing.Point(54, 82)
        Me.lblNumJobs.Name = "lblNumJobs"
        Me.lblNumJobs.Size = New System.Drawing.Size(34, 21)
        Me.lblNumJobs.TabIndex = 6
        Me.lblNumJobs.Text = "Jobs"
        Me.lblNumJobs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboQueue2
        '
        Me.cboQueue2.FormattingEnabled = True
        Me.cboQueue2.Location = New System.Drawing.Point(90, 58)
        Me.cboQueue2.Name = "cboQueue2"
        Me.cboQueue2.Size = New System.Drawing.Size(230, 21)
        Me.cboQueue2.TabIndex = 1
        Me.cboQueue2.Visible = False
        '
        'cboQueue1
        '
        Me.cboQueue1.FormattingEnabled = True
        Me.cboQueue1.Location = New System.Drawing.Point(90, 34)
        Me.cboQueue1.Name = "cboQueue1"
        Me.cboQueue1.Size = New System.Drawing.Size(230, 21)
        Me.cboQueue1.TabIndex = 0
        '
        'lblJob
        '
        Me.lblJob.Location = New System.Drawing.Point(91, 82)
        Me.lblJob.Name = "lblJob"
        Me.lblJob.Size = New System.Drawing.Size(230, 21)
        Me.lblJob.TabIndex = 5
        Me.lblJob.Text = "Current Job"
        Me.lblJob.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblQueue
        '
        Me.lblQueue.Location = New System.Drawing.Point(90, 10)
        Me.lblQueue.Name = "lblQueue"
        Me.lblQueue.Size = New System.Drawing.Size(230, 21)
        Me.lblQueue.TabIndex = 4
        Me.lblQueue.Text = "Queue"
        Me.lblQueue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panColor
        '
        Me.panColor.BackColor = System.Drawing.Color.Black
        Me.panColor.BackgroundImage = CType(resources.GetObject("panColor.BackgroundImage"), System.Drawing.Image)
        Me.panColor.Controls.Add(Me.optNextColor)
        Me.panColor.Controls.Add(Me.lblColor)
        Me.panColor.Controls.Add(Me.cmdNextClr)
        Me.panColor.Controls.Add(Me.cmdRemoveClr)
        Me.panColor.Controls.Add(Me.cmdStopClr)
        Me.panColor.Controls.Add(Me.numColorCnt)
        Me.panColor.Controls.Add(Me.lblNumJobsQ2)
        Me.panColor.Controls.Add(Me.lblJobStatus2)
        Me.panColor.Controls.Add(Me.cboJobInQ2)
        Me.panColor.Location = New System.Drawing.Point(2, 152)
        Me.panColor.Name = "panColor"
        Me.panColor.Size = New System.Drawing.Size(546, 44)
        Me.panColor.TabIndex = 3
        '
        'optNextColor
        '
        Me.optNextColor.Appearance = System.Windows.Forms.Appearance.Button
        Me.optNextColor.BackColor = System.Drawing.Color.Transparent
        Me.optNextColor.FlatAppearance.CheckedBackColor = System.Drawing.Color.Lime
        Me.optNextColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optNextColor.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.optNextColor.Location = New System.Drawing.Point(520, 15)
        Me.optNextColor.Name = "optNextColor"
        Me.optNextColor.Size = New System.Drawing.Size(14, 14)
        Me.optNextColor.TabIndex = 18
        Me.optNextColor.TabStop = True
        Me.optNextColor.UseVisualStyleBackColor = False
        '
        'lblColor
        '
        Me.lblColor.ForeColor = System.Drawing.Color.White
        Me.lblColor.Location = New System.Drawing.Point(6, 10)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(42, 21)
        Me.lblColor.TabIndex = 9
        Me.lblColor.Text = "Color -"
        Me.lblColor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdNextClr
        '
        Me.cmdNextClr.Font = New System.Drawing.Font("Wingdings 3", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.cmdNextClr.Image = CType(resources.GetObject("cmdNextClr.Image"), System.Drawing.Image)
        Me.cmdNextClr.Location = New System.Drawing.Point(421, 10)
        Me.cmdNextClr.Name = "cmdNextClr"
        Me.cmdNextClr.Size = New System.Drawing.Size(21, 21)
        Me.cmdNextClr.TabIndex = 8
        Me.tipHelp.SetToolTip(Me.cmdNextClr, "Release when platen is in position")
        Me.cmdNextClr.UseVisualStyleBackColor = True
        '
        'cmdRemoveClr
        '
        Me.cmdRemoveClr.Enabled = False
        Me.cmdRemoveClr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveClr.Location = New System.Drawing.Point(375, 10)
        Me.cmdRemoveClr.Name = "cmdRemoveClr"
        Me.cmdRemoveClr.Size = New System.Drawing.Size(21, 21)
        Me.cmdRemoveClr.TabIndex = 7
        Me.cmdRemoveClr.Text = "X"
        Me.tipHelp.SetToolTip(Me.cmdRemoveClr, "Remove layer from queue")
        Me.cmdRemoveClr.UseVisualStyleBackColor = True
        Me.cmdRemoveClr.Visible = False
        '
        'cmdStopClr
        '
        Me.cmdStopClr.Font = New System.Drawing.Font("Wingdings", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.cmdStopClr.Location = New System.Drawing.Point(398, 10)
        Me.cmdStopClr.Name = "cmdStopClr"
        Me.cmdStopClr.Size = New System.Drawing.Size(21, 21)
        Me.cmdStopClr.TabIndex = 6
        Me.cmdStopClr.Text = "n"
        Me.tipHelp.SetToolTip(Me.cmdStopClr, "Don't allow layer to release")
        Me.cmdStopClr.UseVisualStyleBackColor = True
        '
        'numColorCnt
        '
        Me.numColorCnt.Location = New System.Drawing.Point(330, 10)
        Me.numColorCnt.Name = "numColorCnt"
        Me.numColorCnt.Size = New System.Drawing.Size(40, 20)
        Me.numColorCnt.TabIndex = 5
        '
        'lblNumJobsQ2
        '
        Me.lblNumJobsQ2.BackColor = System.Drawing.Color.Transparent
        Me.lblNumJobsQ2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumJobsQ2.ForeColor = System.Drawing.Color.White
        Me.lblNumJobsQ2.Location = New System.Drawing.Point(53, 10)
        Me.lblNumJobsQ2.Name = "lblNumJobsQ2"
        Me.lblNumJobsQ2.Size = New System.Drawing.Size(34, 21)
        Me.lblNumJobsQ2.TabIndex = 4
        Me.lblNumJobsQ2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblJobStatus2
        '
        Me.lblJobStatus2.BackColor = System.Drawing.Color.Yellow
        Me.lblJobStatus2.Location = New System.Drawing.Point(450, 10)
        Me.lblJobStatus2.Name = "lblJobStatus2"
        Me.lblJobStatus2.Size = New System.Drawing.Size(60, 21)
        Me.lblJobStatus2.TabIndex = 3
        Me.lblJobStatus2.Text = "Paused"
        Me.lblJobStatus2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboJobInQ2
        '
        Me.cboJobInQ2.FormattingEnabled = True
        Me.cboJobInQ2.Location = New System.Drawing.Point(90, 10)
        Me.cboJobInQ2.Name = "cboJobInQ2"
        Me.cboJobInQ2.Size = New System.Drawing.Size(230, 21)
        Me.cboJobInQ2.TabIndex = 2
        '
        'panWhite
        '
        Me.panWhite.BackColor = System.Drawing.Color.White
        Me.panWhite.Controls.Add(Me.optNextWhite)
        Me.panWhite.Controls.Add(Me.lblWhite)
        Me.panWhite.Controls.Add(Me.cmdRemoveWht)
        Me.panWhite.Controls.Add(Me.cmdNextWht)
        Me.panWhite.Controls.Add(Me.cmdStopWht)
        Me.panWhite.Controls.Add(Me.numWhiteCnt)
        Me.panWhite.Controls.Add(Me.lblNumJobsQ1)
        Me.panWhite.Controls.Add(Me.lblJobStatus1)
        Me.panWhite.Controls.Add(Me.cboJobInQ1)
        Me.panWhite.Location = New System.Drawing.Point(2, 107)
        Me.panWhite.Name = "panWhite"
        Me.panWhite.Size = New System.Drawing.Size(546, 44)
        Me.panWhite.TabIndex = 2
        '
        'optNextWhite
        '
        Me.optNextWhite.Appearance = System.Windows.Forms.Appearance.Button
        Me.optNextWhite.FlatAppearance.CheckedBackColor = System.Drawing.Color.Lime
        Me.optNextWhite.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.optNextWhite.Location = New System.Drawing.Point(520, 15)
        Me.optNextWhite.Name = "optNextWhite"
        Me.optNextWhite.Size = New System.Drawing.Size(14, 14)
        Me.optNextWhite.TabIndex = 17
        Me.optNextWhite.TabStop = True
        Me.optNextWhite.UseVisualStyleBackColor = True
        '
        'lblWhite
        '
        Me.lblWhite.Location = New System.Drawing.Point(6, 10)
        Me.lblWhite.Name = "lblWhite"
        Me.lblWhite.Size = New System.Drawing.Size(42, 21)
        Me.lblWhite.TabIndex = 8
        Me.lblWhite.Text = "White -"
        Me.lblWhite.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdRemoveWht
        '
        Me.cmdRemoveWht.Enabled = False
        Me.cmdRemoveWht.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveWht.Location = New System.Drawing.Point(375, 10)
        Me.cmdRemoveWht.Name = "cmdRemoveWht"
        Me.cmdRemoveWht.Size = New System.Drawing.Size(21, 21)
        Me.cmdRemoveWht.TabIndex = 7
        Me.cmdRemoveWht.Text = "X"
        Me.tipHelp.SetToolTip(Me.cmdRemoveWht, "Remove layer from queue")
        Me.cmdRemoveWht.UseVisualStyleBackColor = True
        Me.cmdRemoveWht.Visible = False
        '
        'cmdNextWht
        '
        Me.cmdNextWht.Image = CType(resources.GetObject("cmdNextWht.Image"), System.Drawing.Image)
        Me.cmdNextWht.Location = New System.Drawing.Point(421, 10)
        Me.cmdNextWht.Name = "cmdNextWht"
        Me.cmdNextWht.Size = New System.Drawing.Size(21, 21)
        Me.cmdNextWht.TabIndex = 6
        Me.tipHelp.SetToolTip(Me.cmdNextWht, "Release when platen is in position")
        Me.cmdNextWht.UseVisualStyleBackColor = True
        '
        'cmdStopWht
        '
        Me.cmdStopWht.Font = New System.Drawing.Font("Wingdings", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.cmdStopWht.Location = New System.Drawing.Point(398, 10)
        Me.cmdStopWht.Name = "cmdStopWht"
        Me.cmdStopWht.Size = New System.Drawing.Size(21, 21)
        Me.cmdStopWht.TabIndex = 5
        Me.cmdStopWht.Text = "n"
        Me.tipHelp.SetToolTip(Me.cmdStopWht, "Don't allow layer to release")
        Me.cmdStopWht.UseVisualStyleBackColor = True
        '
        'numWhiteCnt
        '
        Me.numWhiteCnt.Location = New System.Drawing.Point(330, 10)
        Me.numWhiteCnt.Name = "numWhiteCnt"
        Me.numWhiteCnt.Size = New System.Drawing.Size(40, 20)
        Me.numWhiteCnt.TabIndex = 4
        '
        'lblNumJobsQ1
        '
        Me.lblNumJobsQ1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumJobsQ1.Location = New System.Drawing.Point(53, 10)
        Me.lblNumJobsQ1.Name = "lblNumJobsQ1"
        Me.lblNumJobsQ1.Size = New System.Drawing.Size(34, 21)
        Me.lblNumJobsQ1.TabIndex = 3
        Me.lblNumJobsQ1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblJobStatus1
        '
        Me.lblJobStatus1.BackColor = System.Drawing.Color.Yellow
        Me.lblJobStatus1.Location = New System.Drawing.Point(450, 10)
        Me.lblJobStatus1.Name = "lblJobStatus1"
        Me.lblJobStatus1.Size = New System.Drawing.Size(60, 21)
        Me.lblJobStatus1.TabIndex = 2
        Me.lblJobStatus1.Text = "Paused"
        Me.lblJobStatus1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboJobInQ1
        '
        Me.cboJobInQ1.FormattingEnabled = True
        Me.cboJobInQ1.Location = New System.Drawing.Point(90, 10)
        Me.cboJobInQ1.Name = "cboJobInQ1"
        Me.cboJobInQ1.Size = New System.Drawing.Size(230, 21)
        Me.cboJobInQ1.TabIndex = 1
        '
        'tmrAHDgap
        '
        Me.tmrAHDgap.Interval = 5000
        '
        'tipHelp
        '
        Me.tipHelp.Tag = ""
        '
        'tmrQueue
        '
        Me.tmrQueue.Interval = 1000
        '
        'tmrPass
        '
        Me.tmrPass.Interval = 1000
        '
        'tmrSpool
        '
        Me.tmrSpool.Interval = 3000
        '
        'QmngrMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ClientSize = New System.Drawing.Size(564, 662)
        Me.Controls.Add(Me.grpPrinter)
        Me.Controls.Add(Me.grpBase)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "QmngrMain"
        Me.Text = "Mod Queue Manager"
        CType(Me.numAHDgap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpBase.ResumeLayout(False)
        CType(Me.numPassTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numYposition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpPrinter.ResumeLayout(False)
        Me.grpPrinter.PerformLayout()
        CType(Me.numCopies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panColor.ResumeLayout(False)
        CType(Me.numColorCnt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panWhite.ResumeLayout(False)
        CType(Me.numWhiteCnt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
