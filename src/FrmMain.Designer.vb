<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.cmdGo = New System.Windows.Forms.Button()
        Me.tmrPoll = New System.Windows.Forms.Timer(Me.components)
        Me.tmrDecode = New System.Windows.Forms.Timer(Me.components)
        Me.tmrLed = New System.Windows.Forms.Timer(Me.components)
        Me.lblSerialStatus = New System.Windows.Forms.Label()
        Me.lblStatus1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.shRxRio = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.shTxRio = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEnable = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuListClients = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSetup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStatus = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSwitcherEventLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSwitcherErrorLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSwitcherSystemLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewSwitcherInitLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewErrorLog = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmdClearList = New System.Windows.Forms.Button()
        Me.lstCmdHistory = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblCmdHistory = New System.Windows.Forms.Label()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdGo
        '
        Me.cmdGo.Location = New System.Drawing.Point(468, 40)
        Me.cmdGo.Name = "cmdGo"
        Me.cmdGo.Size = New System.Drawing.Size(75, 23)
        Me.cmdGo.TabIndex = 4
        Me.cmdGo.Text = "Go"
        Me.cmdGo.UseVisualStyleBackColor = True
        '
        'tmrPoll
        '
        Me.tmrPoll.Enabled = True
        '
        'tmrDecode
        '
        Me.tmrDecode.Enabled = True
        Me.tmrDecode.Interval = 10
        '
        'tmrLed
        '
        Me.tmrLed.Enabled = True
        Me.tmrLed.Interval = 500
        '
        'lblSerialStatus
        '
        Me.lblSerialStatus.Location = New System.Drawing.Point(691, 347)
        Me.lblSerialStatus.Name = "lblSerialStatus"
        Me.lblSerialStatus.Size = New System.Drawing.Size(120, 13)
        Me.lblSerialStatus.TabIndex = 15
        Me.lblSerialStatus.Text = "Rio TCP/IP Connection"
        '
        'lblStatus1
        '
        Me.lblStatus1.AutoSize = True
        Me.lblStatus1.ForeColor = System.Drawing.Color.Olive
        Me.lblStatus1.Location = New System.Drawing.Point(648, 347)
        Me.lblStatus1.Name = "lblStatus1"
        Me.lblStatus1.Size = New System.Drawing.Size(43, 13)
        Me.lblStatus1.TabIndex = 14
        Me.lblStatus1.Text = "[Tx/Rx]"
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.shRxRio, Me.shTxRio})
        Me.ShapeContainer1.Size = New System.Drawing.Size(822, 384)
        Me.ShapeContainer1.TabIndex = 16
        Me.ShapeContainer1.TabStop = False
        '
        'shRxRio
        '
        Me.shRxRio.FillColor = System.Drawing.SystemColors.Control
        Me.shRxRio.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.shRxRio.Location = New System.Drawing.Point(628, 351)
        Me.shRxRio.Name = "shRxRio"
        Me.shRxRio.Size = New System.Drawing.Size(8, 8)
        '
        'shTxRio
        '
        Me.shTxRio.FillColor = System.Drawing.SystemColors.Control
        Me.shTxRio.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.shTxRio.Location = New System.Drawing.Point(611, 351)
        Me.shTxRio.Name = "shTxRio"
        Me.shTxRio.Size = New System.Drawing.Size(8, 8)
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuView, Me.mnuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(822, 24)
        Me.MenuStrip1.TabIndex = 17
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEnable, Me.mnuListClients, Me.ToolStripSeparator1, Me.mnuSetup, Me.mnuStatus, Me.ToolStripSeparator2, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "File"
        '
        'mnuEnable
        '
        Me.mnuEnable.Name = "mnuEnable"
        Me.mnuEnable.Size = New System.Drawing.Size(131, 22)
        Me.mnuEnable.Text = "&Disable"
        '
        'mnuListClients
        '
        Me.mnuListClients.Name = "mnuListClients"
        Me.mnuListClients.Size = New System.Drawing.Size(131, 22)
        Me.mnuListClients.Text = "&List Clients"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(128, 6)
        '
        'mnuSetup
        '
        Me.mnuSetup.Name = "mnuSetup"
        Me.mnuSetup.Size = New System.Drawing.Size(131, 22)
        Me.mnuSetup.Text = "&Setup"
        '
        'mnuStatus
        '
        Me.mnuStatus.Name = "mnuStatus"
        Me.mnuStatus.Size = New System.Drawing.Size(131, 22)
        Me.mnuStatus.Text = "S&tatus"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(128, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(131, 22)
        Me.mnuExit.Text = "E&xit"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewSwitcherEventLog, Me.mnuViewSwitcherErrorLog, Me.mnuViewSwitcherSystemLog, Me.mnuViewSwitcherInitLog, Me.mnuViewErrorLog})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Size = New System.Drawing.Size(44, 20)
        Me.mnuView.Text = "&View"
        '
        'mnuViewSwitcherEventLog
        '
        Me.mnuViewSwitcherEventLog.Name = "mnuViewSwitcherEventLog"
        Me.mnuViewSwitcherEventLog.Size = New System.Drawing.Size(229, 22)
        Me.mnuViewSwitcherEventLog.Text = "View Switcher Event Log"
        '
        'mnuViewSwitcherErrorLog
        '
        Me.mnuViewSwitcherErrorLog.Name = "mnuViewSwitcherErrorLog"
        Me.mnuViewSwitcherErrorLog.Size = New System.Drawing.Size(229, 22)
        Me.mnuViewSwitcherErrorLog.Text = "View Switcher Error Log"
        '
        'mnuViewSwitcherSystemLog
        '
        Me.mnuViewSwitcherSystemLog.Name = "mnuViewSwitcherSystemLog"
        Me.mnuViewSwitcherSystemLog.Size = New System.Drawing.Size(229, 22)
        Me.mnuViewSwitcherSystemLog.Text = "View Switcher System Log"
        '
        'mnuViewSwitcherInitLog
        '
        Me.mnuViewSwitcherInitLog.Name = "mnuViewSwitcherInitLog"
        Me.mnuViewSwitcherInitLog.Size = New System.Drawing.Size(229, 22)
        Me.mnuViewSwitcherInitLog.Text = "View Switcher Init Log"
        '
        'mnuViewErrorLog
        '
        Me.mnuViewErrorLog.Name = "mnuViewErrorLog"
        Me.mnuViewErrorLog.Size = New System.Drawing.Size(229, 22)
        Me.mnuViewErrorLog.Text = "View Server Module Error Log"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Size = New System.Drawing.Size(107, 22)
        Me.mnuAbout.Text = "About"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "GARRETRA Server Module"
        '
        'cmdClearList
        '
        Me.cmdClearList.Location = New System.Drawing.Point(590, 75)
        Me.cmdClearList.Margin = New System.Windows.Forms.Padding(0)
        Me.cmdClearList.Name = "cmdClearList"
        Me.cmdClearList.Size = New System.Drawing.Size(65, 20)
        Me.cmdClearList.TabIndex = 20
        Me.cmdClearList.Text = "&Clear"
        Me.cmdClearList.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdClearList.UseVisualStyleBackColor = True
        '
        'lstCmdHistory
        '
        Me.lstCmdHistory.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lstCmdHistory.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lstCmdHistory.GridLines = True
        Me.lstCmdHistory.Location = New System.Drawing.Point(21, 102)
        Me.lstCmdHistory.Name = "lstCmdHistory"
        Me.lstCmdHistory.Size = New System.Drawing.Size(634, 201)
        Me.lstCmdHistory.TabIndex = 19
        Me.lstCmdHistory.UseCompatibleStateImageBehavior = False
        Me.lstCmdHistory.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Client Address"
        Me.ColumnHeader1.Width = 169
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Message Description"
        Me.ColumnHeader2.Width = 426
        '
        'lblCmdHistory
        '
        Me.lblCmdHistory.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblCmdHistory.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCmdHistory.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.lblCmdHistory.Location = New System.Drawing.Point(21, 75)
        Me.lblCmdHistory.Name = "lblCmdHistory"
        Me.lblCmdHistory.Size = New System.Drawing.Size(566, 17)
        Me.lblCmdHistory.TabIndex = 18
        Me.lblCmdHistory.Text = "Command History"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(822, 384)
        Me.Controls.Add(Me.cmdClearList)
        Me.Controls.Add(Me.lstCmdHistory)
        Me.Controls.Add(Me.lblCmdHistory)
        Me.Controls.Add(Me.lblSerialStatus)
        Me.Controls.Add(Me.lblStatus1)
        Me.Controls.Add(Me.cmdGo)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FrmMain"
        Me.Text = "GARRETRA RioBravo Server Module"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdGo As System.Windows.Forms.Button
    Friend WithEvents tmrPoll As System.Windows.Forms.Timer
    Friend WithEvents tmrDecode As System.Windows.Forms.Timer
    Friend WithEvents tmrLed As System.Windows.Forms.Timer
    Public WithEvents lblSerialStatus As System.Windows.Forms.Label
    Friend WithEvents lblStatus1 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents shTxRio As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents shRxRio As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEnable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuListClients As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuStatus As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewSwitcherEventLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewSwitcherErrorLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewSwitcherSystemLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewErrorLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents mnuViewSwitcherInitLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdClearList As System.Windows.Forms.Button
    Public WithEvents lstCmdHistory As System.Windows.Forms.ListView
    Public WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Public WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblCmdHistory As System.Windows.Forms.Label

End Class
