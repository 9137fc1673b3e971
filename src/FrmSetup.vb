''' <summary>
''' Shows and edits the server's settings. Load copies the global setting variables into the
''' controls and adds digit-only key filtering to the numeric boxes. Ok validates every field and
''' asks the user to confirm each changed port or switcher address. It then copies the values back
''' into the globals, restarts the affected listeners or switcher connection, and writes the ini
''' file. A rejected field or a declined confirmation leaves every global unchanged. Key filtering
''' works in two steps that share tInvalid: a KeyDown handler decides whether the key is allowed,
''' and the KeyPress handler that follows drops the character if it is not.
''' </summary>
Public Class FrmSetup

    ''' <summary>
    ''' Set by a KeyDown handler for each key and read by the KeyPress handler that follows it; True
    ''' means the character of that key is to be dropped.
    ''' </summary>
    Public tInvalid As Boolean

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        'Save Setup Data to GARRETRAServer.ini and exit
        'Test if required fields are present (IP Address and IP Ports)

        Dim sIPAddress As String
        Dim sMessage As String
        Dim lValue As Integer
        ' Set when the switcher port or the switcher address changed and was confirmed; both share
        ' this one flag because either change needs the switcher connection reopened, so changing
        ' both asks twice but reconnects once.
        Dim tIPTest As Boolean
        ' Set when any field fails validation, the address and list size included, and stops the
        ' save before anything is stored.
        Dim tPortTest As Boolean
        Dim msgboxAns As MsgBoxResult
        Dim tLegacyTest As Boolean
        Dim tClientTest As Boolean
        Dim tUSITest As Boolean
        ' Wraps one textbox at a time; each section points it at its own control before
        ' validating.
        Dim aInputBox As uTextbox
        ' Hold the validated new ports until every check has passed, so the port globals are only
        ' changed in the restart blocks further down.
        Dim lUSIPort, lClientPort, lLegacyPort, lSwitcherPort As Integer

        sMessage = "Error Saving Setup data"

        'Save the USI IP Port data -----------------------------------------------------------------------------------------
        aInputBox.TextBox = txtUSI
        ' ValidateValue is given the upper bound, and a negative result is treated as a rejected
        ' entry. On rejection the box is refilled with the stored port, so the user sees the value
        ' still in force.
        lValue = aInputBox.ValidateValue(gcMAXIPPORT)
        If lValue < 0 Then
            txtUSI.Text = gvlUSIIPPort
            tPortTest = True
            MsgBox("Invalid USI IP Port #. Please reenter a number between 1 and 65535", , "Port Error")
        Else
            ' An unchanged port needs no confirmation and no restart. For a changed port, Cancel
            ' leaves the whole handler with nothing saved, even for fields that have already
            ' passed.
            If gvlUSIIPPort <> lValue Then
                sMessage = "You have selected a new USI IP Port, " & vbNewLine
                sMessage = sMessage & "Any existing USI connections will be closed" & vbNewLine
                sMessage = sMessage & "Please Confirm"
                msgboxAns = MsgBox(sMessage, MsgBoxStyle.OkCancel, "IP Port Change")
                If msgboxAns = MsgBoxResult.Cancel Then Exit Sub
                lUSIPort = lValue
                ' Marks the USI listener for a restart, and the port for storing, once all fields
                ' have passed.
                tUSITest = True
            End If
        End If

        'Save the Client IP Port data --------------------------------------------------------------------------------------
        aInputBox.TextBox = txtClientIP
        ' Same check as the USI port, for the client listener; a confirmed change sets tClientTest
        ' for the restart further down.
        lValue = aInputBox.ValidateValue(gcMAXIPPORT)
        If lValue < 0 Then
            txtClientIP.Text = gvlClientIPPort
            tPortTest = True
            MsgBox("Invalid Client IP Port #. Please reenter a number between 1 and 65535", , "Port Error")
        Else
            If gvlClientIPPort <> lValue Then
                sMessage = "You have selected a new client IP Port, " & vbNewLine
                sMessage = sMessage & "Any existing client connections will be closed" & vbNewLine
                sMessage = sMessage & "Please Confirm"
                msgboxAns = MsgBox(sMessage, MsgBoxStyle.OkCancel, "IP Port Change")
                If msgboxAns = MsgBoxResult.Cancel Then Exit Sub
                lClientPort = lValue
                tClientTest = True
            End If
        End If

        'Save the legacy IP Port data --------------------------------------------------------------------------------------
        aInputBox.TextBox = txtLegacyPort
        ' Same check again for the legacy listener, feeding tLegacyTest.
        lValue = aInputBox.ValidateValue(gcMAXIPPORT)
        If lValue < 0 Then
            txtLegacyPort.Text = gvlLegacyIPPort
            tPortTest = True
            MsgBox("Invalid Legacy IP Port #. Please reenter a number between 1 and 65535", , "Port Error")
        Else
            If gvlLegacyIPPort <> lValue Then
                sMessage = "You have selected a new legacy IP Port, " & vbNewLine
                sMessage = sMessage & "Any existing legacy connections will be closed" & vbNewLine
                sMessage = sMessage & "Please Confirm"
                msgboxAns = MsgBox(sMessage, MsgBoxStyle.OkCancel, "IP Port Change")
                If msgboxAns = MsgBoxResult.Cancel Then Exit Sub
                lLegacyPort = lValue
                tLegacyTest = True
            End If
        End If

        'Save the switcher IP Port number ----------------------------------------------------------------------------------
        aInputBox.TextBox = txtSwitcherIPPort
        lValue = aInputBox.ValidateValue(gcMAXIPPORT)
        If lValue < 0 Then
            txtSwitcherIPPort.Text = gvlSwitcherIPPort
            tPortTest = True
            MsgBox("Invalid Switcher IP Port #. Please reenter a number between 1 and 65535", , "Port Error")
        Else
            ' Stored even when unchanged. If only the IP address changes, the switcher block below
            ' then rewrites the current port rather than zero.
            lSwitcherPort = lValue
            If gvlSwitcherIPPort <> lValue Then
                sMessage = "You have selected a new Switcher IP Port, " & vbNewLine
                sMessage = sMessage & "Connection will be lost to any current switcher" & vbNewLine
                sMessage = sMessage & "Please Confirm"
                msgboxAns = MsgBox(sMessage, MsgBoxStyle.OkCancel, "IP Address Change")
                If msgboxAns = MsgBoxResult.Cancel Then Exit Sub
                tIPTest = True
            End If
        End If

        'Save the Switcher IP Address --------------------------------------------------------------------------------------
        aInputBox.TextBox = txtSwitcherIP
        sIPAddress = aInputBox.ValidateIPAddress()
        If sIPAddress = "0.0.0.0" Then
            txtSwitcherIP.Text = gvsSwitcherIPAddr
            tPortTest = True
            MsgBox("Invalid Switcher IP Address. Please reenter a valid IP address", , "Port Error")
        Else
            If gvsSwitcherIPAddr <> sIPAddress Then
                sMessage = "You have selected a new Switcher IP Address, " & vbNewLine
                sMessage = sMessage & "Connection will be lost to any current switcher" & vbNewLine
                sMessage = sMessage & "Please Confirm"
                msgboxAns = MsgBox(sMessage, MsgBoxStyle.OkCancel, "IP Address Change")
                If msgboxAns = MsgBoxResult.Cancel Then Exit Sub
                tIPTest = True
            End If
        End If

        'Save the maximum list size ----------------------------------------------------------------------------------------
        aInputBox.TextBox = txtMaxDisplay
        ' The list size is bounded by 200 rather than by the port maximum. A rejection here shows
        ' no message; it only refills the box with the stored size and blocks the save.
        lValue = aInputBox.ValidateValue(200)
        If lValue < 0 Then
            txtMaxDisplay.Text = gviMaxListSize
            tPortTest = True
        End If

        ' Any rejected field ends the save here, before any value is stored, so the next Ok sees
        ' and confirms the same changes again.
        If tPortTest = True Then
            Exit Sub
        End If
        ' lValue still holds the list size from the last ValidateValue call, which has passed by
        ' this point.
        gviMaxListSize = lValue
        'New IP Port Settings have been checked

        'Assign Direct variables
        gvsTitle = txtTitle.Text
        ' Load adds a single entry at index 0, which matches the type value stored here.
        lValue = cmbSwitcher.SelectedIndex
        gviSwitcherType = 0

        ' Check boxes are copied straight into their globals; stay on top is applied to the main
        ' window when the form closes.
        gvtStayOnTop = chkOnTop.Checked
        gvtMinimizetoSysTray = chkSysTray.Checked
        gvtPanelMode = chkSoftPanel.Checked

        gvtLogFile = chkLogFile.Checked
        gvtLogSwitcherError = chkSwitcherError.Checked
        gvtLogSystem = chkSystemLog.Checked
        gvtLogError = chkServerError.Checked
        gvtLogStatus = chkLogStatus.Checked
        gvtLogXpointChanges = chkLogXpointChange.Checked
        gvtLogXpointDetails = chkLogXpointDetails.Checked
        gvtLogUSI = chkLogUSI.Checked
        gvtLogGain = chkLogGain.Checked
        gvtDisplayGain = chkDisplayGain.Checked
        gvtDisplayUSI = chkDisplayUSI.Checked
        gvtLogMsgFragments = chkLogFragments.Checked
        ' The inverse of the Load line: index 0 to 9 is 1000 to 10000
        If cmbLogFile.SelectedIndex >= 0 Then gvlMaxLog = (cmbLogFile.SelectedIndex + 1) * 1000

        ' The old connection is closed before the new one opens with the values stored here.
        If tIPTest = True Then
            ' OpenSwitcherConnection is called with no arguments, so the new address and port go
            ' into the globals before it runs.
            gvsSwitcherIPAddr = sIPAddress
            gvlSwitcherIPPort = lSwitcherPort
            CloseSwitcherConnection()
            OpenSwitcherConnection()
        End If

        ' Client sockets of group 1 are closed and the listener stopped while the old port is
        ' still stored. The global then takes the new port before group 1 is enabled again.
        If tClientTest = True Then
            CloseAllClientSockets(1)
            SocketForm.listenSocket.Stop()
            gvlClientIPPort = lClientPort
            EnableClientSockets(1)
        End If

        ' Same sequence for the legacy listener, group 2.
        If tLegacyTest = True Then
            CloseAllClientSockets(2)
            SocketForm.LegacyListenSocket.Stop()
            gvlLegacyIPPort = lLegacyPort
            EnableClientSockets(2)
        End If

        ' Same sequence for the USI listener, group 3. As with the other listeners, an unchanged
        ' port skips the restart and leaves its connections open.
        If tUSITest = True Then
            CloseAllClientSockets(3)
            SocketForm.USISocket.Stop()
            gvlUSIIPPort = lUSIPort
            EnableClientSockets(3)
        End If

        ' Runs after every global, new ports included, has been updated, so the file holds the
        ' values now in use.
        WriteIniFile()

        ' Closing raises FormClosed, which applies the just-saved stay-on-top setting to the main
        ' window.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Nothing on this form writes to a global before Ok passes validation, so closing is enough to
    ''' discard the edits.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        'Cancel buttons press, close dialog
        Me.Close()

    End Sub

    Private Sub FrmSetup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        'Make sure that the always on top form setting from the GARRETRAServer.ini file is restored to the main window (if assigned)
        FrmMain.AlwaysOnTop(FrmMain, gvtStayOnTop)
        ' Releases the form as soon as it closes, whichever way it was closed.
        Me.Dispose()
    End Sub

    Private Sub FrmSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any runtime error in the rest of Load jumps to PROC_ERR. Controls not yet filled keep
        ' whatever they held when the error was raised.
        On Error GoTo PROC_ERR

        ' Only the port and list-size boxes are wired here. Each key goes through
        ' checkNumeric_KeyDown first and then VerifyKeyPress.
        AddHandler Me.txtSwitcherIPPort.KeyDown, AddressOf checkNumeric_KeyDown
        AddHandler Me.txtClientIP.KeyDown, AddressOf checkNumeric_KeyDown
        AddHandler Me.txtUSI.KeyDown, AddressOf checkNumeric_KeyDown
        AddHandler Me.txtMaxDisplay.KeyDown, AddressOf checkNumeric_KeyDown
        AddHandler Me.txtLegacyPort.KeyDown, AddressOf checkNumeric_KeyDown

        AddHandler Me.txtSwitcherIPPort.KeyPress, AddressOf VerifyKeyPress
        AddHandler Me.txtClientIP.KeyPress, AddressOf VerifyKeyPress
        AddHandler Me.txtUSI.KeyPress, AddressOf VerifyKeyPress
        AddHandler Me.txtMaxDisplay.KeyPress, AddressOf VerifyKeyPress
        AddHandler Me.txtLegacyPort.KeyPress, AddressOf VerifyKeyPress

        Dim i As Integer
        'Load Switch IP Address
        txtSwitcherIP.Text = gvsSwitcherIPAddr
        txtSwitcherIPPort.Text = gvlSwitcherIPPort
        txtLegacyPort.Text = gvlLegacyIPPort

        pnlIP.Visible = True

        'Display Switcher Model and Version
        cmbSwitcher.Items.Clear()
        cmbSwitcher.Items.Add("RIO Bravo")
        ' A single switcher type is offered, selected at index 0.
        cmbSwitcher.SelectedIndex = 0

        'Display IP Port Assignment
        txtClientIP.Text = gvlClientIPPort
        txtUSI.Text = gvlUSIIPPort

        'Display Maximum List Size
        txtMaxDisplay.Text = gviMaxListSize

        'Display Maximum Log Size
        cmbLogFile.Items.Clear()
        ' Entries run from 1MB to 10MB at indexes 0 to 9, the mapping both Load and Ok rely on.
        For i = 1 To 10
            cmbLogFile.Items.Add(i & "MB")
        Next i
        ' Maps the stored size to a list index, for example 5000 / 1000 - 1 = 4, which is "5MB". A
        ' stored value outside 1000 to 10000 has no entry, so none is selected and Ok keeps it.
        If gvlMaxLog >= 1000 And gvlMaxLog <= 10000 Then cmbLogFile.SelectedIndex = (gvlMaxLog / 1000) - 1

        'Display title
        txtTitle.Text = gvsTitle

        ' Each check box is loaded from the same global that Ok writes back, so the two lists must
        ' stay paired when a setting is added or removed.
        chkOnTop.Checked = gvtStayOnTop
        chkSysTray.Checked = gvtMinimizetoSysTray
        chkSoftPanel.Checked = gvtPanelMode
        chkLogFile.Checked = gvtLogFile
        chkSwitcherError.Checked = gvtLogSwitcherError
        chkSystemLog.Checked = gvtLogSystem
        chkServerError.Checked = gvtLogError

        chkLogStatus.Checked = gvtLogStatus
        chkLogXpointChange.Checked = gvtLogXpointChanges
        chkLogXpointDetails.Checked = gvtLogXpointDetails
        chkLogUSI.Checked = gvtLogUSI
        chkLogGain.Checked = gvtLogGain
        chkDisplayGain.Checked = gvtDisplayGain
        chkDisplayUSI.Checked = gvtDisplayUSI
        chkLogFragments.Checked = gvtLogMsgFragments

        'Create Tool Tips
        Dim tooltip1 As New ToolTip()
        ' ShowAlways lets the tips appear even while the form is not the active window.
        tooltip1.ShowAlways = True
        tooltip1.SetToolTip(lblSwitcherIPAddress, "Set the IP address of the switcher.")
        tooltip1.SetToolTip(txtSwitcherIP, "Set the IP address of the switcher.")
        tooltip1.SetToolTip(lblSwitcherIPPort, "Set the IP port of the switcher.  This is the Admin port of the MCU64 or RIO")
        tooltip1.SetToolTip(txtSwitcherIPPort, "Set the IP port of the switcher.  This is the Admin port of the MCU64 or RIO")

        tooltip1.SetToolTip(lblClientIP, "Set the client listen IP port.  This is the port other GARRETRA software programs will use to connect to the Server Module")
        tooltip1.SetToolTip(txtClientIP, "Set the client listen IP port.  This is the port other GARRETRA software programs will use to connect to the Server Module")

        tooltip1.SetToolTip(lblLegacyPort, "Set the legacy listen IP port.  This is the port other older GARRETRA software programs will use to connect to the Server Module")
        tooltip1.SetToolTip(txtLegacyPort, "Set the legacy listen IP port.  This is the port other older GARRETRA software programs will use to connect to the Server Module")

        tooltip1.SetToolTip(lblUSI, "Set the USI listen IP port.  This is the port used to connect to the Server Module for use of the GARRETRA USI protocol")
        tooltip1.SetToolTip(txtUSI, "Set the USI listen IP port.  This is the port used to connect to the Server Module for use of the GARRETRA USI protocol")

        tooltip1.SetToolTip(lblSwitcher, "Set the switcher type.")
        tooltip1.SetToolTip(cmbSwitcher, "Set the switcher type.")

        tooltip1.SetToolTip(lblItems, "Set the maximum items to display in the history window")
        tooltip1.SetToolTip(txtMaxDisplay, "Set the maximum items to display in the history window")

        tooltip1.SetToolTip(lblLogFile, "Select the size of the log files.  Once this size is reached the file name will be appended with a data and time and a new file will be created.")
        tooltip1.SetToolTip(cmbLogFile, "Select the size of the log files.  Once this size is reached the file name will be appended with a data and time and a new file will be created.")

        tooltip1.SetToolTip(cmdOk, "Click to apply and save these changes and close this form.")
        tooltip1.SetToolTip(cmdCancel, "Click to abort any changes and close this form.")

        tooltip1.SetToolTip(chkOnTop, "When checked, the Server Module will stay on top of other programs.")
        tooltip1.SetToolTip(chkSysTray, "When checked, the Server Module will minimize to the system tray instead of the task bar.")
        tooltip1.SetToolTip(chkSoftPanel, "When checked, the Server Module will accept GARRETRA Softpanel connections.")
        tooltip1.SetToolTip(chkLogFile, "When checked, the Server Module will maintain an Event Log of commands received from clients and system tallies received from the switcher in the local directory.")
        tooltip1.SetToolTip(chkSwitcherError, "When checked, the Server Module will maintain a Switcher Error Log that contains all errors encountered by the connected switcher in the local directory.")
        tooltip1.SetToolTip(chkSystemLog, "When checked, the Server Module will maintain a System Log that contains all system information messaged received from the connected switcher in the local directory.")
        tooltip1.SetToolTip(chkServerError, "When checked, the Server Module will maintain an Error Log that contains any errors encountered by the Server Module in the local directory.")
        tooltip1.SetToolTip(chkLogStatus, "When checked, the Server Module will log status change details and try to identify any device whose status has changed.")
        tooltip1.SetToolTip(chkLogXpointChange, "When checked, the event log, if enabled, will include details of any crosspoint changes (what sources were added or removed).  If this is not checked the only log entry on a crosspoint change will be what output changed.")
        tooltip1.SetToolTip(chkLogXpointDetails, "When checked, the event log, if enabled, will include sources connected to an output anytime a crosspoint change occurs")
        tooltip1.SetToolTip(chkLogUSI, "When checked, the event log will include any USI commands received from clients.")
        tooltip1.SetToolTip(chkLogGain, "When checked, the event log will include any gain tally received from the system.")
        tooltip1.SetToolTip(chkDisplayGain, "When checked, the history window will include any gain tally received from the system.")
        tooltip1.SetToolTip(chkDisplayUSI, "When checked, the history window will include any USI commands received from clients.")
        tooltip1.SetToolTip(chkLogFragments, "When checked, any incomplete messages received by the Server Module from the switcher will be saved to a file in the local directory.")


        ' always stays on top is not reassigned here to the Module Gui based on setting in the ini file

        Exit Sub

' Handles an error raised anywhere in Load after the On Error line. The error is reported and the
' form still opens with whatever had been filled in.
PROC_ERR:
        Dim sMessage As String
        Dim sTitle As String
        sMessage = "Error Loading Form"
        sTitle = "Setup Error"

        ErrorMessage(sMessage, sTitle)
        Exit Sub

    End Sub

    ''' <summary>
    ''' Works like checkNumeric_KeyDown but also accepts the keypad decimal and the main period key,
    ''' so dotted addresses can be typed. Shift is not checked on the digit row.
    ''' </summary>
    Private Sub txtSwitcherIP_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        tInvalid = False

        If (e.KeyCode = Keys.Decimal) Or (e.KeyCode = Keys.OemPeriod) Then
            'Decimal or period is allowed, so exit sub
            Exit Sub
        End If

        If ((e.KeyCode >= Keys.D0) And (e.KeyCode <= Keys.D9)) Then
            'Numeric values are allowed, so exit sub
            Exit Sub
        End If

        If ((e.KeyCode >= Keys.NumPad0) And (e.KeyCode <= Keys.NumPad9)) Then
            'Numeric values are allowed, so exit sub
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Then
            'Backspace value is allowed, so exit sub
            Exit Sub
        End If

        'Set the invalid flag
        tInvalid = True

    End Sub

    ''' <summary>
    ''' Pairs with txtSwitcherIP_KeyDown through tInvalid, dropping the character of a rejected key.
    ''' </summary>
    Private Sub txtSwitcherIP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If tInvalid = True Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Runs on KeyDown, before KeyPress for the same key. It resets tInvalid for every key, so a
    ''' rejection never carries over to the next one.
    ''' </summary>
    Private Sub checkNumeric_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        tInvalid = False

        ' With Shift the top row gives punctuation, not digits
        If ((e.KeyCode >= Keys.D0) And (e.KeyCode <= Keys.D9)) And Not e.Shift Then
            'Numeric values are allowed, so exit sub
            Exit Sub
        End If

        If ((e.KeyCode >= Keys.NumPad0) And (e.KeyCode <= Keys.NumPad9)) Then
            'Numeric values are allowed, so exit sub
            Exit Sub
        End If
        ' Backspace is kept so entries can be edited. Keys that raise no KeyPress, such as the
        ' arrows, are marked invalid but have no character to drop.
        If e.KeyCode = Keys.Back Then
            'Backspace value is allowed, so exit sub
            Exit Sub
        End If

        'Set the invalid flag
        tInvalid = True

    End Sub

    ''' <summary>
    ''' Setting Handled stops the textbox from inserting the character. For example, Shift+5 sets
    ''' tInvalid in checkNumeric_KeyDown, and its "%" is dropped here.
    ''' </summary>
    Private Sub VerifyKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If tInvalid = True Then
            e.Handled = True
        End If

    End Sub
End Class
