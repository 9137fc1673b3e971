<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSpecial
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSpecial))
        Me.cmdTaskUsage = New System.Windows.Forms.Button()
        Me.cmdTaskMonitor = New System.Windows.Forms.Button()
        Me.cmdReboot = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdCancelReboot = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmdTaskUsage
        '
        Me.cmdTaskUsage.Location = New System.Drawing.Point(101, 26)
        Me.cmdTaskUsage.Name = "cmdTaskUsage"
        Me.cmdTaskUsage.Size = New System.Drawing.Size(95, 23)
        Me.cmdTaskUsage.TabIndex = 0
        Me.cmdTaskUsage.Text = "Task Usage Report"
        Me.cmdTaskUsage.UseVisualStyleBackColor = True
        '
        'cmdTaskMonitor
        '
        Me.cmdTaskMonitor.Location = New System.Drawing.Point(101, 68)
        Me.cmdTaskMonitor.Name = "cmdTaskMonitor"
        Me.cmdTaskMonitor.Size = New System.Drawing.Size(95, 23)
        Me.cmdTaskMonitor.TabIndex = 1
        Me.cmdTaskMonitor.Text = "Task Monitor Report"
        Me.cmdTaskMonitor.UseVisualStyleBackColor = True
        '
        'cmdReboot
        '
        Me.cmdReboot.Location = New System.Drawing.Point(101, 144)
        Me.cmdReboot.Name = "cmdReboot"
        Me.cmdReboot.Size = New System.Drawing.Size(95, 23)
        Me.cmdReboot.TabIndex = 2
        Me.cmdReboot.Text = "Reboot"
        Me.cmdReboot.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(101, 227)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdCancelReboot
        '
        Me.cmdCancelReboot.Location = New System.Drawing.Point(101, 183)
        Me.cmdCancelReboot.Name = "cmdCancelReboot"
        Me.cmdCancelReboot.Size = New System.Drawing.Size(95, 23)
        Me.cmdCancelReboot.TabIndex = 4
        Me.cmdCancelReboot.Text = "Cancel Reboot"
        Me.cmdCancelReboot.UseVisualStyleBackColor = True
        '
        'FrmSpecial
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.cmdCancelReboot)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdReboot)
        Me.Controls.Add(Me.cmdTaskMonitor)
        Me.Controls.Add(Me.cmdTaskUsage)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmSpecial"
        Me.Text = "Special Actions"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdTaskUsage As System.Windows.Forms.Button
    Friend WithEvents cmdTaskMonitor As System.Windows.Forms.Button
    Friend WithEvents cmdReboot As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdCancelReboot As System.Windows.Forms.Button
End Class
