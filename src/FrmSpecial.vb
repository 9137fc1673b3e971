''' <summary>
''' A dialog whose buttons each send one fixed command to the attached switcher through
''' SendGenericCommandtoSwitcher, plus a button that closes the form. The reboot button first shows
''' an OK/Cancel warning and sends its command only if the user does not cancel. The cancel-reboot
''' button sends a separate command with no confirmation. Tooltips for all five buttons are set when
''' the form loads.
''' </summary>
Public Class FrmSpecial


    Private Sub cmdTaskUsage_Click(sender As Object, e As EventArgs) Handles cmdTaskUsage.Click
        SendGenericCommandtoSwitcher(164, 0, 0)
    End Sub

    Private Sub cmdTaskMonitor_Click(sender As Object, e As EventArgs) Handles cmdTaskMonitor.Click
        SendGenericCommandtoSwitcher(167, 0, 0)
    End Sub

    Private Sub cmdReboot_Click(sender As Object, e As EventArgs) Handles cmdReboot.Click
        Dim msgboxAns As Microsoft.VisualBasic.MsgBoxResult
        Dim msgboxTxt As String = "WARNING - You are About To Reboot The "
        ' A device name is appended only for switcher types 0 and 2; any other value leaves the
        ' first sentence ending at "The".
        If gviSwitcherType = 0 Then
            msgboxTxt += "Rio Bravo"
        ElseIf gviSwitcherType = 2 Then
            msgboxTxt += "Nucleus"
        End If
        msgboxTxt += vbCrLf + "Please be aware that this will cause an interruption in audio" + vbCrLf
        msgboxTxt += "provided by this device both to it's local outputs and to" + vbCrLf
        msgboxTxt += "remote network attached devices. Also consoles and control" + vbCrLf
        msgboxTxt += "panels serviced by this device will briefly go offline until" + vbCrLf
        msgboxTxt += "the system has completed it's restart." + vbCrLf
        msgboxTxt += "Please Confirm or Cancel This Operation."
        msgboxAns = MsgBox(msgboxTxt, MsgBoxStyle.OkCancel, "Reboot!")
        ' Any answer other than Cancel goes on to send the reboot command.
        If msgboxAns = vbCancel Then Exit Sub
        SendGenericCommandtoSwitcher(1313, 0, 2821)

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdCancelReboot_Click(sender As Object, e As EventArgs) Handles cmdCancelReboot.Click
        ' Sent directly, with no check here that a reboot is pending.
        SendGenericCommandtoSwitcher(1314, 0, 0)
    End Sub

    Private Sub FrmSpecial_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Each load creates a new ToolTip; ShowAlways lets the tips appear even when the form is
        ' not the active window.
        Dim ToolTip1 As New ToolTip()
        ToolTip1.ShowAlways = True
        ToolTip1.SetToolTip(cmdTaskMonitor, "Requests the devices generate a Task Monitor report.")
        ToolTip1.SetToolTip(cmdTaskUsage, "Requests the devices generate a Stack Usage report.")
        ToolTip1.SetToolTip(cmdReboot, "Request the attached switcher Reboot in 15 seconds.")
        ToolTip1.SetToolTip(cmdCancelReboot, "Cancels a pending reboot.")
        ToolTip1.SetToolTip(cmdCancel, "Closes the form.")
    End Sub
End Class
