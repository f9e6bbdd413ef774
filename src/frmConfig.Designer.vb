<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.optMOD1 = New System.Windows.Forms.RadioButton()
        Me.optMOD2 = New System.Windows.Forms.RadioButton()
        Me.optMiniGun = New System.Windows.Forms.RadioButton()
        Me.lblPrintPos = New System.Windows.Forms.Label()
        Me.txtPrintPos = New System.Windows.Forms.TextBox()
        Me.lblPlaten = New System.Windows.Forms.Label()
        Me.chkAdvanced = New System.Windows.Forms.CheckBox()
        Me.chkDebug = New System.Windows.Forms.CheckBox()
        Me.lblThou = New System.Windows.Forms.Label()
        Me.lblNozzleCheckQ = New System.Windows.Forms.Label()
        Me.cboNozzleCheckQ = New System.Windows.Forms.ComboBox()
        Me.cboPlaten = New System.Windows.Forms.ComboBox()
        Me.cmdDefault = New System.Windows.Forms.Button()
        Me.chkLongY = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(23, 254)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(86, 34)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(129, 254)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(86, 34)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblPort
        '
        Me.lblPort.Location = New System.Drawing.Point(20, 20)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(80, 21)
        Me.lblPort.TabIndex = 4
        Me.lblPort.Text = "Port Name :"
        Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(110, 20)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(100, 20)
        Me.txtPort.TabIndex = 5
        '
        'optMOD1
        '
        Me.optMOD1.AutoSize = True
        Me.optMOD1.Location = New System.Drawing.Point(12, -3)
        Me.optMOD1.Name = "optMOD1"
        Me.optMOD1.Size = New System.Drawing.Size(56, 17)
        Me.optMOD1.TabIndex = 7
        Me.optMOD1.TabStop = True
        Me.optMOD1.Text = "MOD1"
        Me.optMOD1.UseVisualStyleBackColor = True
        Me.optMOD1.Visible = False
        '
        'optMOD2
        '
        Me.optMOD2.AutoSize = True
        Me.optMOD2.Location = New System.Drawing.Point(91, -3)
        Me.optMOD2.Name = "optMOD2"
        Me.optMOD2.Size = New System.Drawing.Size(56, 17)
        Me.optMOD2.TabIndex = 8
        Me.optMOD2.TabStop = True
        Me.optMOD2.Text = "MOD2"
        Me.optMOD2.UseVisualStyleBackColor = True
        Me.optMOD2.Visible = False
        '
        'optMiniGun
        '
        Me.optMiniGun.AutoSize = True
        Me.optMiniGun.Enabled = False
        Me.optMiniGun.Location = New System.Drawing.Point(172, -3)
        Me.optMiniGun.Name = "optMiniGun"
        Me.optMiniGun.Size = New System.Drawing.Size(64, 17)
        Me.optMiniGun.TabIndex = 9
        Me.optMiniGun.TabStop = True
        Me.optMiniGun.Text = "MiniGun"
        Me.optMiniGun.UseVisualStyleBackColor = True
        Me.optMiniGun.Visible = False
        '
        'lblPrintPos
        '
        Me.lblPrintPos.Location = New System.Drawing.Point(20, 110)
        Me.lblPrintPos.Name = "lblPrintPos"
        Me.lblPrintPos.Size = New System.Drawing.Size(80, 21)
        Me.lblPrintPos.TabIndex = 10
        Me.lblPrintPos.Text = "Print Position :"
        Me.lblPrintPos.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPrintPos
        '
        Me.txtPrintPos.Location = New System.Drawing.Point(110, 110)
        Me.txtPrintPos.Name = "txtPrintPos"
        Me.txtPrintPos.Size = New System.Drawing.Size(100, 20)
        Me.txtPrintPos.TabIndex = 11
        '
        'lblPlaten
        '
        Me.lblPlaten.Location = New System.Drawing.Point(20, 80)
        Me.lblPlaten.Name = "lblPlaten"
        Me.lblPlaten.Size = New System.Drawing.Size(80, 21)
        Me.lblPlaten.TabIndex = 12
        Me.lblPlaten.Text = "Platen Type : "
        Me.lblPlaten.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAdvanced
        '
        Me.chkAdvanced.AutoSize = True
        Me.chkAdvanced.Location = New System.Drawing.Point(23, 199)
        Me.chkAdvanced.Name = "chkAdvanced"
        Me.chkAdvanced.Size = New System.Drawing.Size(105, 17)
        Me.chkAdvanced.TabIndex = 14
        Me.chkAdvanced.Text = "Advanced Mode"
        Me.chkAdvanced.UseVisualStyleBackColor = True
        '
        'chkDebug
        '
        Me.chkDebug.AutoSize = True
        Me.chkDebug.Location = New System.Drawing.Point(23, 222)
        Me.chkDebug.Name = "chkDebug"
        Me.chkDebug.Size = New System.Drawing.Size(84, 17)
        Me.chkDebug.TabIndex = 15
        Me.chkDebug.Text = "View Debug"
        Me.chkDebug.UseVisualStyleBackColor = True
        '
        'lblThou
        '
        Me.lblThou.AutoSize = True
        Me.lblThou.Location = New System.Drawing.Point(212, 114)
        Me.lblThou.Name = "lblThou"
        Me.lblThou.Size = New System.Drawing.Size(27, 13)
        Me.lblThou.TabIndex = 16
        Me.lblThou.Text = "inch"
        '
        'lblNozzleCheckQ
        '
        Me.lblNozzleCheckQ.Location = New System.Drawing.Point(-1, 50)
        Me.lblNozzleCheckQ.Name = "lblNozzleCheckQ"
        Me.lblNozzleCheckQ.Size = New System.Drawing.Size(110, 21)
        Me.lblNozzleCheckQ.TabIndex = 17
        Me.lblNozzleCheckQ.Text = "Nozzlecheck Queue :"
        Me.lblNozzleCheckQ.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboNozzleCheckQ
        '
        Me.cboNozzleCheckQ.FormattingEnabled = True
        Me.cboNozzleCheckQ.Location = New System.Drawing.Point(110, 50)
        Me.cboNozzleCheckQ.Name = "cboNozzleCheckQ"
        Me.cboNozzleCheckQ.Size = New System.Drawing.Size(100, 21)
        Me.cboNozzleCheckQ.TabIndex = 18
        '
        'cboPlaten
        '
        Me.cboPlaten.FormattingEnabled = True
        Me.cboPlaten.Location = New System.Drawing.Point(110, 80)
        Me.cboPlaten.Name = "cboPlaten"
        Me.cboPlaten.Size = New System.Drawing.Size(100, 21)
        Me.cboPlaten.TabIndex = 19
        '
        'cmdDefault
        '
        Me.cmdDefault.Location = New System.Drawing.Point(21, 136)
        Me.cmdDefault.Name = "cmdDefault"
        Me.cmdDefault.Size = New System.Drawing.Size(189, 20)
        Me.cmdDefault.TabIndex = 20
        Me.cmdDefault.Text = "Return print position to default"
        Me.cmdDefault.UseVisualStyleBackColor = True
        '
        'chkLongY
        '
        Me.chkLongY.AutoSize = True
        Me.chkLongY.Location = New System.Drawing.Point(23, 176)
        Me.chkLongY.Name = "chkLongY"
        Me.chkLongY.Size = New System.Drawing.Size(60, 17)
        Me.chkLongY.TabIndex = 21
        Me.chkLongY.Text = "Long Y"
        Me.chkLongY.UseVisualStyleBackColor = True
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(239, 298)
        Me.Controls.Add(Me.chkLongY)
        Me.Controls.Add(Me.cmdDefault)
        Me.Controls.Add(Me.cboPlaten)
        Me.Controls.Add(Me.cboNozzleCheckQ)
        Me.Controls.Add(Me.lblNozzleCheckQ)
        Me.Controls.Add(Me.lblThou)
        Me.Controls.Add(Me.chkDebug)
        Me.Controls.Add(Me.chkAdvanced)
        Me.Controls.Add(Me.lblPlaten)
        Me.Controls.Add(Me.txtPrintPos)
        Me.Controls.Add(Me.lblPrintPos)
        Me.Controls.Add(Me.optMiniGun)
        Me.Controls.Add(Me.optMOD2)
        Me.Controls.Add(Me.optMOD1)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Name = "frmConfig"
        Me.Text = "Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents optMOD1 As System.Windows.Forms.RadioButton
    Friend WithEvents optMOD2 As System.Windows.Forms.RadioButton
    Friend WithEvents optMiniGun As System.Windows.Forms.RadioButton
    Friend WithEvents lblPrintPos As System.Windows.Forms.Label
    Friend WithEvents txtPrintPos As System.Windows.Forms.TextBox
    Friend WithEvents lblPlaten As System.Windows.Forms.Label
    Friend WithEvents chkAdvanced As System.Windows.Forms.CheckBox
    Friend WithEvents chkDebug As System.Windows.Forms.CheckBox
    Friend WithEvents lblThou As System.Windows.Forms.Label
    Friend WithEvents lblNozzleCheckQ As Label
    Friend WithEvents cboNozzleCheckQ As System.Windows.Forms.ComboBox
    Friend WithEvents cboPlaten As ComboBox
    Friend WithEvents cmdDefault As System.Windows.Forms.Button
    Friend WithEvents chkLongY As System.Windows.Forms.CheckBox
End Class
