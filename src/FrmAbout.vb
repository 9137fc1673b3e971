''' <summary>
''' Shows connection details read from shared globals when loaded, and on closing reapplies the
''' stay-on-top setting to the main form and disposes itself.
''' </summary>
Public Class FrmAbout

    Private Sub FrmAbout_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Return focus to parent
        FrmMain.AlwaysOnTop(FrmMain, gvtStayOnTop)

        'Remove form from memory
        Me.Dispose()
    End Sub

    Private Sub FrmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lblVersion.Text = "Version 01.03.0001 - 04/21/2022"
        Me.lblSwitcherConnection.Text = gvsSwitcherLabel
        Me.lblClientPort.Text = CStr(gvlClientIPPort)
        Me.lblUSIPort.Text = CStr(gvlUSIIPPort)
    End Sub

    ''' <summary>
    ''' Close raises FormClosed, which restores the main form's on-top state and frees this dialog.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        'Close Box
        Me.Close()
    End Sub

End Class
