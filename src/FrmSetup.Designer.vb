<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSetup))
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblSwitcher = New System.Windows.Forms.Label()
        Me.lblClientIP = New System.Windows.Forms.Label()
        Me.cmbSwitcher = New System.Windows.Forms.ComboBox()
        Me.txtClientIP = New System.Windows.Forms.TextBox()
        Me.lblUSI = New System.Windows.Forms.Label()
        Me.txtUSI = New System.Windows.Forms.TextBox()
        Me.txtMaxDisplay = New System.Windows.Forms.TextBox()
        Me.lblItems = New System.Windows.Forms.Label()
        Me.cmbLogFile = New System.Windows.Forms.ComboBox()
        Me.lblLogFile = New System.Windows.Forms.Label()
        Me.grpCheckBox = New System.Windows.Forms.GroupBox()
        Me.chkLogFragments = New System.Windows.Forms.CheckBox()
        Me.chkLogGain = New System.Windows.Forms.CheckBox()
        Me.chkDisplayGain = New System.Windows.Forms.CheckBox()
        Me.chkLogUSI = New System.Windows.Forms.CheckBox()
        Me.chkDisplayUSI = New System.Windows.Forms.CheckBox()
        Me.chkLogXpointDetails = New System.Windows.Forms.CheckBox()
        Me.chkLogXpointChange = New System.Windows.Forms.CheckBox()
        Me.chkLogStatus = New System.Windows.Forms.CheckBox()
        Me.chkSoftPanel = New System.Windows.Forms.CheckBox()
        Me.chkServerError = New System.Windows.Forms.CheckBox()
        Me.chkSystemLog = New System.Windows.Forms.CheckBox()
        Me.chkSwitcherError = New System.Windows.Forms.CheckBox()
        Me.chkLogFile = New System.Windows.Forms.CheckBox()
        Me.chkSysTray = New System.Windows.Forms.CheckBox()
        Me.chkOnTop = New System.Windows.Forms.CheckBox()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlIP = New System.Windows.Forms.Panel()
        Me.txtSwitcherIPPort = New System.Windows.Forms.TextBox()
        Me.txtSwitcherIP = New System.Windows.Forms.TextBox()
        Me.lblSwitcherIPPort = New System.Windows.Forms.Label()
        Me.lblSwitcherIPAddress = New System.Windows.Forms.Label()
        Me.txtLegacyPort = New System.Windows.Forms.TextBox()
        Me.lblLegacyPort = New System.Windows.Forms.Label()
        Me.grpCheckBox.SuspendLayout()
        Me.pnlIP.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(111, 406)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 23)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "&Ok"
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(305, 405)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblSwitcher
        '
        Me.lblSwitcher.AutoSize = True
        Me.lblSwitcher.Location = New System.Drawing.Point(29, 134)
        Me.lblSwitcher.Name = "lblSwitcher"
        Me.lblSwitcher.Size = New System.Drawing.Size(75, 13)
        Me.lblSwitcher.TabIndex = 5
        Me.lblSwitcher.Text = "Switcher Type"
        '
        'lblClientIP
        '
        Me.lblClientIP.AutoSize = True
        Me.lblClientIP.Location = New System.Drawing.Point(29, 166)
        Me.lblClientIP.Name = "lblClientIP"
        Me.lblClientIP.Size = New System.Drawing.Size(68, 13)
        Me.lblClientIP.TabIndex = 6
        Me.lblClientIP.Text = "Client IP Port"
        '
        'cmbSwitcher
        '
        Me.cmbSwitcher.FormattingEnabled = True
        Me.cmbSwitcher.Location = New System.Drawing.Point(131, 130)
        Me.cmbSwitcher.Name = "cmbSwitcher"
        Me.cmbSwitcher.Size = New System.Drawing.Size(121, 21)
        Me.cmbSwitcher.TabIndex = 7
        '
        'txtClientIP
        '
        Me.txtClientIP.Location = New System.Drawing.Point(131, 163)
        Me.txtClientIP.Name = "txtClientIP"
        Me.txtClientIP.Size = New System.Drawing.Size(121, 20)
        Me.txtClientIP.TabIndex = 8
        '
        'lblUSI
        '
        Me.lblUSI.AutoSize = True
        Me.lblUSI.Location = New System.Drawing.Point(29, 231)
        Me.lblUSI.Name = "lblUSI"
        Me.lblUSI.Size = New System.Drawing.Size(78, 13)
        Me.lblUSI.TabIndex = 9
        Me.lblUSI.Text = "USI Listen Port"
        '
        'txtUSI
        '
        Me.txtUSI.Location = New System.Drawing.Point(131, 228)
        Me.txtUSI.Name = "txtUSI"
        Me.txtUSI.Size = New System.Drawing.Size(121, 20)
        Me.txtUSI.TabIndex = 10
        '
        'txtMaxDisplay
        '
        Me.txtMaxDisplay.Location = New System.Drawing.Point(131, 261)
        Me.txtMaxDisplay.Name = "txtMaxDisplay"
        Me.txtMaxDisplay.Size = New System.Drawing.Size(121, 20)
        Me.txtMaxDisplay.TabIndex = 12
        '
        'lblItems
        '
        Me.lblItems.AutoSize = True
        Me.lblItems.Location = New System.Drawing.Point(29, 263)
        Me.lblItems.Name = "lblItems"
        Me.lblItems.Size = New System.Drawing.Size(88, 13)
        Me.lblItems.TabIndex = 11
        Me.lblItems.Text = "Maximum Display"
        '
        'cmbLogFile
        '
        Me.cmbLogFile.FormattingEnabled = True
        Me.cmbLogFile.Location = New System.Drawing.Point(131, 295)
        Me.cmbLogFile.Name = "cmbLogFile"
        Me.cmbLogFile.Size = New System.Drawing.Size(121, 21)
        Me.cmbLogFile.TabIndex = 14
        '
        'lblLogFile
        '
        Me.lblLogFile.AutoSize = True
        Me.lblLogFile.Location = New System.Drawing.Point(29, 298)
        Me.lblLogFile.Name = "lblLogFile"
        Me.lblLogFile.Size = New System.Drawing.Size(90, 13)
        Me.lblLogFile.TabIndex = 13
        Me.lblLogFile.Text = "Max Log File Size"
        '
        'grpCheckBox
        '
        Me.grpCheckBox.Controls.Add(Me.chkLogFragments)
        Me.grpCheckBox.Controls.Add(Me.chkLogGain)
        Me.grpCheckBox.Controls.Add(Me.chkDisplayGain)
        Me.grpCheckBox.Controls.Add(Me.chkLogUSI)
        Me.grpCheckBox.Controls.Add(Me.chkDisplayUSI)
        Me.grpCheckBox.Controls.Add(Me.chkLogXpointDetails)
        Me.grpCheckBox.Controls.Add(Me.chkLogXpointChange)
        Me.grpCheckBox.Controls.Add(Me.chkLogStatus)
        Me.grpCheckBox.Controls.Add(Me.chkSoftPanel)
        Me.grpCheckBox.Controls.Add(Me.chkServerError)
        Me.grpCheckBox.Controls.Add(Me.chkSystemLog)
        Me.grpCheckBox.Controls.Add(Me.chkSwitcherError)
        Me.grpCheckBox.Controls.Add(Me.chkLogFile)
        Me.grpCheckBox.Controls.Add(Me.chkSysTray)
        Me.grpCheckBox.Controls.Add(Me.chkOnTop)
        Me.grpCheckBox.Location = New System.Drawing.Point(305, 12)
        Me.grpCheckBox.Name = "grpCheckBox"
        Me.grpCheckBox.Size = New System.Drawing.Size(181, 353)
        Me.grpCheckBox.TabIndex = 15
        Me.grpCheckBox.TabStop = False
        '
        'chkLogFragments
        '
        Me.chkLogFragments.AutoSize = True
        Me.chkLogFragments.Location = New System.Drawing.Point(15, 334)
        Me.chkLogFragments.Name = "chkLogFragments"
        Me.chkLogFragments.Size = New System.Drawing.Size(142, 17)
        Me.chkLogFragments.TabIndex = 14
        Me.chkLogFragments.Text = "Log Message Fragments"
        Me.chkLogFragments.UseVisualStyleBackColor = True
        '
        'chkLogGain
        '
        Me.chkLogGain.AutoSize = True
        Me.chkLogGain.Location = New System.Drawing.Point(15, 265)
        Me.chkLogGain.Name = "chkLogGain"
        Me.chkLogGain.Size = New System.Drawing.Size(114, 17)
        Me.chkLogGain.TabIndex = 13
        Me.chkLogGain.Text = "Log Gain Changes"
        Me.chkLogGain.UseVisualStyleBackColor = True
        '
        'chkDisplayGain
        '
        Me.chkDisplayGain.AutoSize = True
        Me.chkDisplayGain.Location = New System.Drawing.Point(15, 288)
        Me.chkDisplayGain.Name = "chkDisplayGain"
        Me.chkDisplayGain.Size = New System.Drawing.Size(130, 17)
        Me.chkDisplayGain.TabIndex = 12
        Me.chkDisplayGain.Text = "Display Gain Changes"
        Me.chkDisplayGain.UseVisualStyleBackColor = True
        '
        'chkLogUSI
        '
        Me.chkLogUSI.AutoSize = True
        Me.chkLogUSI.Location = New System.Drawing.Point(15, 242)
        Me.chkLogUSI.Name = "chkLogUSI"
        Me.chkLogUSI.Size = New System.Drawing.Size(120, 17)
        Me.chkLogUSI.TabIndex = 11
        Me.chkLogUSI.Text = "Log USI Commands"
        Me.chkLogUSI.UseVisualStyleBackColor = True
        '
        'chkDisplayUSI
        '
        Me.chkDisplayUSI.AutoSize = True
        Me.chkDisplayUSI.Location = New System.Drawing.Point(15, 311)
        Me.chkDisplayUSI.Name = "chkDisplayUSI"
        Me.chkDisplayUSI.Size = New System.Drawing.Size(136, 17)
        Me.chkDisplayUSI.TabIndex = 10
        Me.chkDisplayUSI.Text = "Display USI Commands"
        Me.chkDisplayUSI.UseVisualStyleBackColor = True
        '
        'chkLogXpointDetails
        '
        Me.chkLogXpointDetails.AutoSize = True
        Me.chkLogXpointDetails.Location = New System.Drawing.Point(15, 219)
        Me.chkLogXpointDetails.Name = "chkLogXpointDetails"
        Me.chkLogXpointDetails.Size = New System.Drawing.Size(131, 17)
        Me.chkLogXpointDetails.TabIndex = 9
        Me.chkLogXpointDetails.Text = "Log Crosspoint Details"
        Me.chkLogXpointDetails.UseVisualStyleBackColor = True
        '
        'chkLogXpointChange
        '
        Me.chkLogXpointChange.AutoSize = True
        Me.chkLogXpointChange.Location = New System.Drawing.Point(15, 195)
        Me.chkLogXpointChange.Name = "chkLogXpointChange"
        Me.chkLogXpointChange.Size = New System.Drawing.Size(141, 17)
        Me.chkLogXpointChange.TabIndex = 8
        Me.chkLogXpointChange.Text = "Log Crosspoint Changes"
        Me.chkLogXpointChange.UseVisualStyleBackColor = True
        '
        'chkLogStatus
        '
        Me.chkLogStatus.AutoSize = True
        Me.chkLogStatus.Location = New System.Drawing.Point(15, 172)
        Me.chkLogStatus.Name = "chkLogStatus"
        Me.chkLogStatus.Size = New System.Drawing.Size(152, 17)
        Me.chkLogStatus.TabIndex = 7
        Me.chkLogStatus.Text = "Log Status Change Details"
        Me.chkLogStatus.UseVisualStyleBackColor = True
        '
        'chkSoftPanel
        '
        Me.chkSoftPanel.AutoSize = True
        Me.chkSoftPanel.Location = New System.Drawing.Point(15, 56)
        Me.chkSoftPanel.Name = "chkSoftPanel"
        Me.chkSoftPanel.Size = New System.Drawing.Size(147, 17)
        Me.chkSoftPanel.TabIndex = 6
        Me.chkSoftPanel.Text = "Enable Softpanel Support"
        Me.chkSoftPanel.UseVisualStyleBackColor = True
        '
        'chkServerError
        '
        Me.chkServerError.AutoSize = True
        Me.chkServerError.Location = New System.Drawing.Point(15, 148)
        Me.chkServerError.Name = "chkServerError"
        Me.chkServerError.Size = New System.Drawing.Size(139, 17)
        Me.chkServerError.TabIndex = 5
        Me.chkServerError.Text = "Enable Server Error Log"
        Me.chkServerError.UseVisualStyleBackColor = True
        '
        'chkSystemLog
        '
        Me.chkSystemLog.AutoSize = True
        Me.chkSystemLog.Location = New System.Drawing.Point(15, 125)
        Me.chkSystemLog.Name = "chkSystemLog"
        Me.chkSystemLog.Size = New System.Drawing.Size(117, 17)
        Me.chkSystemLog.TabIndex = 4
        Me.chkSystemLog.Text = "Enable System Log"
        Me.chkSystemLog.UseVisualStyleBackColor = True
        '
        'chkSwitcherError
        '
        Me.chkSwitcherError.AutoSize = True
        Me.chkSwitcherError.Location = New System.Drawing.Point(15, 102)
        Me.chkSwitcherError.Name = "chkSwitcherError"
        Me.chkSwitcherError.Size = New System.Drawing.Size(149, 17)
        Me.chkSwitcherError.TabIndex = 3
        Me.chkSwitcherError.Text = "Enable Switcher Error Log"
        Me.chkSwitcherError.UseVisualStyleBackColor = True
        '
        'chkLogFile
        '
        Me.chkLogFile.AutoSize = True
        Me.chkLogFile.Location = New System.Drawing.Point(15, 79)
        Me.chkLogFile.Name = "chkLogFile"
        Me.chkLogFile.Size = New System.Drawing.Size(114, 17)
        Me.chkLogFile.TabIndex = 2
        Me.chkLogFile.Text = "Enable Event Log "
        Me.chkLogFile.UseVisualStyleBackColor = True
        '
        'chkSysTray
        '
        Me.chkSysTray.AutoSize = True
        Me.chkSysTray.Location = New System.Drawing.Point(15, 33)
        Me.chkSysTray.Name = "chkSysTray"
        Me.chkSysTray.Size = New System.Drawing.Size(139, 17)
        Me.chkSysTray.TabIndex = 1
        Me.chkSysTray.Text = "Minimize to System Tray"
        Me.chkSysTray.UseVisualStyleBackColor = True
        '
        'chkOnTop
        '
        Me.chkOnTop.AutoSize = True
        Me.chkOnTop.Location = New System.Drawing.Point(15, 10)
        Me.chkOnTop.Name = "chkOnTop"
        Me.chkOnTop.Size = New System.Drawing.Size(86, 17)
        Me.chkOnTop.TabIndex = 0
        Me.chkOnTop.Text = "Stay On Top"
        Me.chkOnTop.UseVisualStyleBackColor = True
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(131, 329)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(121, 20)
        Me.txtTitle.TabIndex = 17
        Me.txtTitle.Text = "GARRETRA Server Module"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(29, 332)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(27, 13)
        Me.lblTitle.TabIndex = 16
        Me.lblTitle.Text = "Title"
        '
        'pnlIP
        '
        Me.pnlIP.Controls.Add(Me.txtSwitcherIPPort)
        Me.pnlIP.Controls.Add(Me.txtSwitcherIP)
        Me.pnlIP.Controls.Add(Me.lblSwitcherIPPort)
        Me.pnlIP.Controls.Add(Me.lblSwitcherIPAddress)
        Me.pnlIP.Location = New System.Drawing.Point(32, 22)
        Me.pnlIP.Name = "pnlIP"
        Me.pnlIP.Size = New System.Drawing.Size(249, 74)
        Me.pnlIP.TabIndex = 18
        '
        'txtSwitcherIPPort
        '
        Me.txtSwitcherIPPort.BackColor = System.Drawing.SystemColors.Window
        Me.txtSwitcherIPPort.Location = New System.Drawing.Point(102, 47)
        Me.txtSwitcherIPPort.Name = "txtSwitcherIPPort"
        Me.txtSwitcherIPPort.Size = New System.Drawing.Size(124, 20)
        Me.txtSwitcherIPPort.TabIndex = 9
        '
        'txtSwitcherIP
        '
        Me.txtSwitcherIP.BackColor = System.Drawing.SystemColors.Window
        Me.txtSwitcherIP.Location = New System.Drawing.Point(102, 13)
        Me.txtSwitcherIP.Name = "txtSwitcherIP"
        Me.txtSwitcherIP.Size = New System.Drawing.Size(124, 20)
        Me.txtSwitcherIP.TabIndex = 8
        '
        'lblSwitcherIPPort
        '
        Me.lblSwitcherIPPort.AutoSize = True
        Me.lblSwitcherIPPort.Location = New System.Drawing.Point(6, 50)
        Me.lblSwitcherIPPort.Name = "lblSwitcherIPPort"
        Me.lblSwitcherIPPort.Size = New System.Drawing.Size(39, 13)
        Me.lblSwitcherIPPort.TabIndex = 7
        Me.lblSwitcherIPPort.Text = "IP Port"
        '
        'lblSwitcherIPAddress
        '
        Me.lblSwitcherIPAddress.AutoSize = True
        Me.lblSwitcherIPAddress.Location = New System.Drawing.Point(6, 15)
        Me.lblSwitcherIPAddress.Name = "lblSwitcherIPAddress"
        Me.lblSwitcherIPAddress.Size = New System.Drawing.Size(58, 13)
        Me.lblSwitcherIPAddress.TabIndex = 6
        Me.lblSwitcherIPAddress.Text = "IP Address"
        '
        'txtLegacyPort
        '
        Me.txtLegacyPort.Location = New System.Drawing.Point(131, 195)
        Me.txtLegacyPort.Name = "txtLegacyPort"
        Me.txtLegacyPort.Size = New System.Drawing.Size(121, 20)
        Me.txtLegacyPort.TabIndex = 20
        '
        'lblLegacyPort
        '
        Me.lblLegacyPort.AutoSize = True
        Me.lblLegacyPort.Location = New System.Drawing.Point(29, 198)
        Me.lblLegacyPort.Name = "lblLegacyPort"
        Me.lblLegacyPort.Size = New System.Drawing.Size(93, 13)
        Me.lblLegacyPort.TabIndex = 19
        Me.lblLegacyPort.Text = "Legacy Client Port"
        '
        'FrmSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 452)
        Me.Controls.Add(Me.txtLegacyPort)
        Me.Controls.Add(Me.lblLegacyPort)
        Me.Controls.Add(Me.pnlIP)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.grpCheckBox)
        Me.Controls.Add(Me.cmbLogFile)
        Me.Controls.Add(Me.lblLogFile)
        Me.Controls.Add(Me.txtMaxDisplay)
        Me.Controls.Add(Me.lblItems)
        Me.Controls.Add(Me.txtUSI)
        Me.Controls.Add(Me.lblUSI)
        Me.Controls.Add(Me.txtClientIP)
        Me.Controls.Add(Me.cmbSwitcher)
        Me.Controls.Add(Me.lblClientIP)
        Me.Controls.Add(Me.lblSwitcher)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSetup"
        Me.Text = "Setup"
        Me.grpCheckBox.ResumeLayout(False)
        Me.grpCheckBox.PerformLayout()
        Me.pnlIP.ResumeLayout(False)
        Me.pnlIP.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblSwitcher As System.Windows.Forms.Label
    Friend WithEvents lblClientIP As System.Windows.Forms.Label
    Friend WithEvents cmbSwitcher As System.Windows.Forms.ComboBox
    Friend WithEvents txtClientIP As System.Windows.Forms.TextBox
    Friend WithEvents lblUSI As System.Windows.Forms.Label
    Friend WithEvents txtUSI As System.Windows.Forms.TextBox
    Friend WithEvents txtMaxDisplay As System.Windows.Forms.TextBox
    Friend WithEvents lblItems As System.Windows.Forms.Label
    Friend WithEvents cmbLogFile As System.Windows.Forms.ComboBox
    Friend WithEvents lblLogFile As System.Windows.Forms.Label
    Friend WithEvents grpCheckBox As System.Windows.Forms.GroupBox
    Friend WithEvents chkLogFragments As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogGain As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayGain As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogUSI As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisplayUSI As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogXpointDetails As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogXpointChange As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogStatus As System.Windows.Forms.CheckBox
    Friend WithEvents chkSoftPanel As System.Windows.Forms.CheckBox
    Friend WithEvents chkServerError As System.Windows.Forms.CheckBox
    Friend WithEvents chkSystemLog As System.Windows.Forms.CheckBox
    Friend WithEvents chkSwitcherError As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogFile As System.Windows.Forms.CheckBox
    Friend WithEvents chkSysTray As System.Windows.Forms.CheckBox
    Friend WithEvents chkOnTop As System.Windows.Forms.CheckBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pnlIP As System.Windows.Forms.Panel
    Friend WithEvents txtSwitcherIPPort As System.Windows.Forms.TextBox
    Friend WithEvents txtSwitcherIP As System.Windows.Forms.TextBox
    Friend WithEvents lblSwitcherIPPort As System.Windows.Forms.Label
    Friend WithEvents lblSwitcherIPAddress As System.Windows.Forms.Label
    Friend WithEvents txtLegacyPort As System.Windows.Forms.TextBox
    Friend WithEvents lblLegacyPort As System.Windows.Forms.Label
End Class
