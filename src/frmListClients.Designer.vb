<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmListClients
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmListClients))
        Me.grpList = New System.Windows.Forms.GroupBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.lblAddress = New System.Windows.Forms.Label()
        Me.grpDisconnect = New System.Windows.Forms.GroupBox()
        Me.btnAll = New System.Windows.Forms.Button()
        Me.BtnSelected = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpList.SuspendLayout()
        Me.grpDisconnect.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpList
        '
        Me.grpList.Controls.Add(Me.lblType)
        Me.grpList.Controls.Add(Me.lblAddress)
        Me.grpList.Location = New System.Drawing.Point(22, 13)
        Me.grpList.Name = "grpList"
        Me.grpList.Size = New System.Drawing.Size(312, 80)
        Me.grpList.TabIndex = 0
        Me.grpList.TabStop = False
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblType.Location = New System.Drawing.Point(143, 20)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(68, 14)
        Me.lblType.TabIndex = 1
        Me.lblType.Text = "Client Type"
        '
        'lblAddress
        '
        Me.lblAddress.AutoSize = True
        Me.lblAddress.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddress.Location = New System.Drawing.Point(7, 20)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.Size = New System.Drawing.Size(68, 14)
        Me.lblAddress.TabIndex = 0
        Me.lblAddress.Text = "IP Address"
        '
        'grpDisconnect
        '
        Me.grpDisconnect.Controls.Add(Me.btnAll)
        Me.grpDisconnect.Controls.Add(Me.BtnSelected)
        Me.grpDisconnect.Location = New System.Drawing.Point(152, 117)
        Me.grpDisconnect.Name = "grpDisconnect"
        Me.grpDisconnect.Size = New System.Drawing.Size(182, 54)
        Me.grpDisconnect.TabIndex = 1
        Me.grpDisconnect.TabStop = False
        Me.grpDisconnect.Text = "Disconnect"
        '
        'btnAll
        '
        Me.btnAll.Location = New System.Drawing.Point(101, 19)
        Me.btnAll.Name = "btnAll"
        Me.btnAll.Size = New System.Drawing.Size(65, 23)
        Me.btnAll.TabIndex = 1
        Me.btnAll.Text = "All"
        Me.btnAll.UseVisualStyleBackColor = True
        '
        'BtnSelected
        '
        Me.BtnSelected.Location = New System.Drawing.Point(16, 20)
        Me.BtnSelected.Name = "BtnSelected"
        Me.BtnSelected.Size = New System.Drawing.Size(65, 23)
        Me.BtnSelected.TabIndex = 0
        Me.BtnSelected.Text = "Selected"
        Me.BtnSelected.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(22, 136)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Close"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FrmListClients
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(346, 183)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpDisconnect)
        Me.Controls.Add(Me.grpList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmListClients"
        Me.Text = "Active Clients"
        Me.grpList.ResumeLayout(False)
        Me.grpList.PerformLayout()
        Me.grpDisconnect.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpList As System.Windows.Forms.GroupBox
    Friend WithEvents grpDisconnect As System.Windows.Forms.GroupBox
    Friend WithEvents btnAll As System.Windows.Forms.Button
    Friend WithEvents BtnSelected As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblAddress As System.Windows.Forms.Label
End Class
