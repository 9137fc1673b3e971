<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAbout))
        Me.lblGARRETRA = New System.Windows.Forms.Label()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.lblPhone = New System.Windows.Forms.Label()
        Me.grpSystem = New System.Windows.Forms.GroupBox()
        Me.lblUSIPort = New System.Windows.Forms.Label()
        Me.lblClientPort = New System.Windows.Forms.Label()
        Me.lblSwitcherConnection = New System.Windows.Forms.Label()
        Me.lblUSI = New System.Windows.Forms.Label()
        Me.lblClient = New System.Windows.Forms.Label()
        Me.lblSwitcher = New System.Windows.Forms.Label()
        Me.grpVersion = New System.Windows.Forms.GroupBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblType = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.grpSystem.SuspendLayout()
        Me.grpVersion.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblGARRETRA
        '
        Me.lblGARRETRA.AutoSize = True
        Me.lblGARRETRA.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGARRETRA.Location = New System.Drawing.Point(126, 9)
        Me.lblGARRETRA.Name = "lblGARRETRA"
        Me.lblGARRETRA.Size = New System.Drawing.Size(214, 16)
        Me.lblGARRETRA.TabIndex = 0
        Me.lblGARRETRA.Text = "NORTHWIND  AUDIO  CONTROLS"
        '
        'lblAddress
        '
        Me.lblAddress.AutoSize = True
        Me.lblAddress.Location = New System.Drawing.Point(129, 29)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(186, 13)
        Me.lblAddress.TabIndex = 1
        Me.lblAddress.Text = "100 Example St. Springfield, XX 00000"
        '
        'lblPhone
        '
        Me.lblPhone.AutoSize = True
        Me.lblPhone.Location = New System.Drawing.Point(129, 46)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(244, 13)
        Me.lblPhone.TabIndex = 2
        Me.lblPhone.Text = "(555) 010-0100             http://www.vendor.example"
        '
        'grpSystem
        '
        Me.grpSystem.Controls.Add(Me.lblUSIPort)
        Me.grpSystem.Controls.Add(Me.lblClientPort)
        Me.grpSystem.Controls.Add(Me.lblSwitcherConnection)
        Me.grpSystem.Controls.Add(Me.lblUSI)
        Me.grpSystem.Controls.Add(Me.lblClient)
        Me.grpSystem.Controls.Add(Me.lblSwitcher)
        Me.grpSystem.Location = New System.Drawing.Point(12, 78)
        Me.grpSystem.Name = "grpSystem"
        Me.grpSystem.Size = New System.Drawing.Size(200, 100)
        Me.grpSystem.TabIndex = 3
        Me.grpSystem.TabStop = False
        Me.grpSystem.Text = "Setup Information"
        '
        'lblUSIPort
        '
        Me.lblUSIPort.AutoSize = True
        Me.lblUSIPort.Location = New System.Drawing.Point(89, 68)
        Me.lblUSIPort.Name = "lblUSIPort"
        Me.lblUSIPort.Size = New System.Drawing.Size(31, 13)
        Me.lblUSIPort.TabIndex = 5
        Me.lblUSIPort.Text = "1260"
        '
        'lblClientPort
        '
        Me.lblClientPort.AutoSize = True
        Me.lblClientPort.Location = New System.Drawing.Point(89, 47)
        Me.lblClientPort.Name = "lblClientPort"
        Me.lblClientPort.Size = New System.Drawing.Size(31, 13)
        Me.lblClientPort.TabIndex = 4
        Me.lblClientPort.Text = "1250"
        '
        'lblSwitcherConnection
        '
        Me.lblSwitcherConnection.AutoSize = True
        Me.lblSwitcherConnection.Location = New System.Drawing.Point(89, 28)
        Me.lblSwitcherConnection.Name = "lblSwitcherConnection"
        Me.lblSwitcherConnection.Size = New System.Drawing.Size(87, 13)
        Me.lblSwitcherConnection.TabIndex = 3
        Me.lblSwitcherConnection.Text = "10.0.0.113/1250"
        '
        'lblUSI
        '
        Me.lblUSI.AutoSize = True
        Me.lblUSI.Location = New System.Drawing.Point(7, 68)
        Me.lblUSI.Name = "lblUSI"
        Me.lblUSI.Size = New System.Drawing.Size(50, 13)
        Me.lblUSI.TabIndex = 2
        Me.lblUSI.Text = "USI Port:"
        '
        'lblClient
        '
        Me.lblClient.AutoSize = True
        Me.lblClient.Location = New System.Drawing.Point(7, 48)
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Size = New System.Drawing.Size(58, 13)
        Me.lblClient.TabIndex = 1
        Me.lblClient.Text = "Client Port:"
        '
        'lblSwitcher
        '
        Me.lblSwitcher.AutoSize = True
        Me.lblSwitcher.Location = New System.Drawing.Point(7, 28)
        Me.lblSwitcher.Name = "lblSwitcher"
        Me.lblSwitcher.Size = New System.Drawing.Size(51, 13)
        Me.lblSwitcher.TabIndex = 0
        Me.lblSwitcher.Text = "Switcher:"
        '
        'grpVersion
        '
        Me.grpVersion.Controls.Add(Me.lblVersion)
        Me.grpVersion.Controls.Add(Me.lblType)
        Me.grpVersion.Location = New System.Drawing.Point(242, 78)
        Me.grpVersion.Name = "grpVersion"
        Me.grpVersion.Size = New System.Drawing.Size(219, 60)
        Me.grpVersion.TabIndex = 4
        Me.grpVersion.TabStop = False
        Me.grpVersion.Text = "Version Information"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(8, 39)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(42, 13)
        Me.lblVersion.TabIndex = 1
        Me.lblVersion.Text = "Version"
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Location = New System.Drawing.Point(7, 20)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(123, 13)
        Me.lblType.TabIndex = 0
        Me.lblType.Text = "RioBravo Server Module"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(242, 152)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(219, 23)
        Me.btnClose.TabIndex = 5
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'FrmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(485, 200)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.grpVersion)
        Me.Controls.Add(Me.grpSystem)
        Me.Controls.Add(Me.lblPhone)
        Me.Controls.Add(Me.lblAddress)
        Me.Controls.Add(Me.lblGARRETRA)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmAbout"
        Me.Text = "GARRETRA RioBravo Server Module Information"
        Me.grpSystem.ResumeLayout(False)
        Me.grpSystem.PerformLayout()
        Me.grpVersion.ResumeLayout(False)
        Me.grpVersion.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblGARRETRA As System.Windows.Forms.Label
    Friend WithEvents lblAddress As System.Windows.Forms.Label
    Friend WithEvents lblPhone As System.Windows.Forms.Label
    Friend WithEvents grpSystem As System.Windows.Forms.GroupBox
    Friend WithEvents lblUSIPort As System.Windows.Forms.Label
    Friend WithEvents lblClientPort As System.Windows.Forms.Label
    Friend WithEvents lblSwitcherConnection As System.Windows.Forms.Label
    Friend WithEvents lblUSI As System.Windows.Forms.Label
    Friend WithEvents lblClient As System.Windows.Forms.Label
    Friend WithEvents lblSwitcher As System.Windows.Forms.Label
    Friend WithEvents grpVersion As System.Windows.Forms.GroupBox
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
