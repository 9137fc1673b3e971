Option Strict On

Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Threading

Partial Public Class FrmMain

    ' Force FrmMain to appear on top of all other windows
    Public Declare Function SetWindowPos Lib "user32" (ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As UInt32) As Boolean
    ''' <summary>
    ''' A failed Initialize ends Load at that point, so every socket set up after it stays
    ''' uninitialised and OpenUSISwitcherConnection is not reached.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sMessage, sCaption As String

        ' No Go button in production version
        cmdGo.Visible = False

        ' Initialize Global variables
        InitVariables()

        ' Setup RioBravo Socket
        Switcher.bReceiverBuffer = New Byte(gcIPPACKETSIZE) {}
        ' New Byte(gcIPPACKETSIZE) gives an upper index of 16383, so the buffer holds 16384 bytes.
        SocketForm.SwitcherSocket.Reset()
        ' Set the receiver to work in asynchronous (non-blocking) mode
        SocketForm.SwitcherSocket.Blocking = False

        ' Disable security on the client
        SocketForm.SwitcherSocket.Secure = False

        ' Initialize the library -- this must be done before attempting
        ' to establish a connection
        If (SocketForm.SwitcherSocket.Initialize("YOUR-SOCKETTOOLS-LICENSE-KEY") = False) Then
            MsgBox(SocketForm.SwitcherSocket.LastErrorString, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' Open the connection to the RioBravo 
        OpenSwitcherConnection()
        ' The switcher connection is attempted before the listen sockets are initialised, so a
        ' later Initialize failure does not prevent it. ReDim leaves a single slot, index 0.
        ReDim Clients(0)

        ' Initialise TCP/IP listen servers for Ethernet/IP clients
        If SocketForm.listenSocket.Initialize("YOUR-SOCKETTOOLS-LICENSE-KEY") = False Then
            sMessage = SocketForm.listenSocket.LastErrorString
            sCaption = "Socket Error"
            ErrorMessage(sMessage, sCaption)
            Exit Sub
        End If

        ' Same again for Legacy Connection Servers
        ReDim LegacyClients(0)
        If SocketForm.LegacyListenSocket.Initialize("YOUR-SOCKETTOOLS-LICENSE-KEY") = False Then
            sMessage = SocketForm.LegacyListenSocket.LastErrorString
            sCaption = "Socket Error"
            ErrorMessage(sMessage, sCaption)
            Exit Sub
        End If

        ' Setup USI IP Socket
        ReDim USIClients(0)

        If SocketForm.USISocket.Initialize("YOUR-SOCKETTOOLS-LICENSE-KEY") = False Then
            sMessage = SocketForm.USISocket.LastErrorString
            sCaption = "Socket Error"
            ErrorMessage(sMessage, sCaption)
            Exit Sub
        End If

        ' Enable Client Sockets 
        EnableClientSockets(gcALL)

        ' Setup Switcher Send Socket
        USISend.bReceiverBuffer = New Byte(gcIPPACKETSIZE) {}
        SocketForm.USISendSocket.Reset()
        ' Set the receiver to work in asynchronous (non-blocking) mode
        SocketForm.USISendSocket.Blocking = False

        ' Disable security on the client
        SocketForm.USISendSocket.Secure = False

        ' Initialize the library -- this must be done before attempting
        ' to establish a connection
        If (SocketForm.USISendSocket.Initialize("YOUR-SOCKETTOOLS-LICENSE-KEY") = False) Then
            sMessage = SocketForm.USISendSocket.LastErrorString
            sCaption = "Socket Error"
            ErrorMessage(sMessage, sCaption)
            Exit Sub
        End If

        ' Open the connection to the RioBravo send socket
        OpenUSISwitcherConnection()


    End Sub

    Private Sub tmrPoll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrPoll.Tick

        ' Timer that calls a poll update of any config info from build panel
        Dim i As Integer

        ' gviPollCount runs 1 to 10 and is reset to 0 at the end of the tick once it passes 9.
        ' Each branch below therefore runs once per ten ticks: clients on 1, switcher on 5, and
        ' legacy info requests on the other eight, including 10.
        gviPollCount = gviPollCount + 1

        ' Check if Status form is open and display any changes.
        If gvtInfoRequestForm Then
            If gvaOpenInfoRequests.tChange Then
                FrmStatus.UpdateRequestStatus()
            End If
        End If

        If gvaOpenInfoRequests.bCount > 0 Then
            ' iWait is not reloaded here once it reaches zero, so from then on every open request
            ' is re-sent on each tick until bCount falls to 0.
            If gvaOpenInfoRequests.iWait > 0 Then
                gvaOpenInfoRequests.iWait = CShort(gvaOpenInfoRequests.iWait - 1)
            Else
                ' The loop includes bMax itself, so iRequests must hold at least bMax + 1 entries.
                For i = 0 To gvaOpenInfoRequests.bMax
                    If gvaOpenInfoRequests.iRequests(i) <> gcNOTDEFINED Then
                        ' Send info request again
                        SendRIONumericInfoRequest(gvaOpenInfoRequests.iRequests(i), 0, gcNOTDEFINED)
                    End If
                Next
            End If
        End If

        ' SystemStartup runs on every tick while gvtStartup is set, before the poll branches.
        If gvtStartup Then SystemStartup()  ' System Startup Process

        If gviPollCount = 1 Then
            ' Send polls on every 10th poll cycle to track client timeouts
            ' and to ensure supply is "alive" on passive devices
            For i = 0 To gviMaxClient - 1
                If Clients(i).tConnected Then
                    Dim bBuffer(0) As Byte
                    bBuffer(0) = gcPOLL
                    SendtoSingleIP(bBuffer, CShort(i), 1)
                End If
                ' Misses are counted for any slot with tAllowTimeout set, whether or not
                ' tConnected is true.
                If Clients(i).tAllowTimeout Then
                    Clients(i).MissedPolls = Clients(i).MissedPolls + 1
                    ' MissedPolls grows by one per ten-tick cycle. With gviAllowedClientMisses =
                    ' 3, a count that is never cleared drops the client on the fourth cycle, about
                    ' 40 ticks.
                    If Clients(i).MissedPolls > gviAllowedClientMisses Then
                        DisplayActivity("Socket Closed (inactivity) ", Clients(i).sIPAddress, True)
                        ' This line and the next read iClientID and iHandle from the slot, so they
                        ' come before Clients(i).Disconnect().
                        gvaIPClients(Clients(i).iClientID).tConnected = False
                        SocketForm.listenSocket.Disconnect(Clients(i).iHandle)
                        Clients(i).Disconnect()
                    End If
                End If
            Next i

            For i = 0 To gviMaxLegacyClient - 1
                If LegacyClients(i).tConnected Then
                    Dim bBuffer(0) As Byte
                    bBuffer(0) = gcLEGACYPOLL
                    SendtoSingleLegacyIP(bBuffer, CShort(i), 1)
                End If
                If LegacyClients(i).tAllowTimeout Then
                    LegacyClients(i).MissedPolls = LegacyClients(i).MissedPolls + 1
                    If LegacyClients(i).MissedPolls > gviAllowedClientMisses Then
                        DisplayActivity("Socket Closed (inactivity) ", LegacyClients(i).sIPAddress, True)
                        gvaIPClients(LegacyClients(i).iClientID).tConnected = False
                        SocketForm.LegacyListenSocket.Disconnect(LegacyClients(i).iHandle)
                        LegacyClients(i).Disconnect()
                    End If
                End If
            Next i
        ElseIf gviPollCount = 5 Then
            ' Switcher Poll
            ' Give the RioBravo a poll periodically
            ' to ensure connection still active
            If Not gvtDemoMode Then
                ' Reconnects are tried only outside demo mode; the poll bytes below go out in
                ' either mode.
                If Not SocketForm.SwitcherSocket.IsConnected Then
                    If Not SocketForm.SwitcherSocket.Connect(gvsSwitcherIPAddr, gvlSwitcherIPPort, TIMEOUT) Then
                        ' Display the last error message
                        MsgBox(SocketForm.SwitcherSocket.LastErrorString, MsgBoxStyle.Exclamation)
                    End If
                End If

                If Not SocketForm.USISendSocket.IsConnected Then
                    ' The USI send connection uses the switcher address with the fixed port gcIPPORT_USI (1350),
                    ' not gvlSwitcherIPPort.
                    If Not SocketForm.USISendSocket.Connect(gvsSwitcherIPAddr, gcIPPORT_USI, TIMEOUT) Then
                        ' Display the last error message
                        MsgBox(SocketForm.USISendSocket.LastErrorString, MsgBoxStyle.Exclamation)
                    End If
                End If
            End If
            ' Send Ethernet/IP Poll
            Dim bBuffer(0) As Byte
            bBuffer(0) = gcPOLL
            SendtoSwitcher(bBuffer)

            ' Send USI Poll
            Dim bUSIBuffer(0) As Byte
            bUSIBuffer(0) = &HD
            SendtoUSISwitcher(bUSIBuffer)

        Else
            ' Check for any required Legacy info requests and send them.
            ' They should have IDs > 199 in the OID list.
            For i = 0 To gviMaxLegacyClient - 1
                If LegacyClients(i).OpenInfoRequests.bCount > 0 Then
                    ServiceLegacyInfoRequest(CShort(i), gcNOTDEFINED)
                End If
            Next i

        End If

        ' If in quickboot mode then set gotsysdata true
        If gvtQuickBootMode Then gvtGotSysData = True

        ' Reset poll counter if it has reached 10
        If gviPollCount > 9 Then gviPollCount = 0

    End Sub

    Private Sub tmrDecode_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrDecode.Tick

        ' Main routine to check incoming buffers for messages and process.

        Dim bLine, i As Integer

        ' Any error ends this tick with a message box. Buffers not yet checked wait for the next
        ' tick, 10 ms later by the designer interval.
        On Error GoTo tmrDecode_Tick_err

        bLine = 1

        ' Check switcher receiver buffer for any new messages
        If gvlSwitcherRxBufIn <> gvlSwitcherRxBufOut Then
            DecodeSwitcherMessage()
            bLine = 2
        End If

        bLine = 3

        ' Check client receive buffers
        For i = 0 To gviMaxClient - 1
            If Clients(i).lRxBufIn <> Clients(i).lRxBufOut Then
                DecodeClientMessage(i)
                bLine = 4
            End If
        Next i

        ' Check legacy client receive buffers
        For i = 0 To gviMaxLegacyClient - 1
            If LegacyClients(i).lRxBufIn <> LegacyClients(i).lRxBufOut Then
                DecodeLegacyMessage(i)
                bLine = 5
            End If
        Next i

        ' Check USI client receive buffers
        For i = 0 To gviMaxUSIClient - 1
            If USIClients(i).lRxBufIn <> USIClients(i).lRxBufOut Then
                bLine = 6
            End If
        Next i

        ' Check USI switcher receive buffer
        If gvlUSISwitcherRxBufIn <> gvlUSISwitcherRxBufOut Then
            DecodeUSISwitcherMessage()
            bLine = 7
        End If

        ' Flash the leds
        If gvtClientReceive Then
            gvtClientReceive = False
        End If

        If gvtSwitcherReceive Then
            shRxRio.FillColor = Color.Lime
            tmrLed.Start()
            gvtSwitcherReceive = False
        End If

        Exit Sub

tmrDecode_Tick_err:
        ErrorMessage("Error Checking Buffers", "Timer Error")
        Exit Sub

    End Sub

    Private Sub tmrLed_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLed.Tick

        shTxRio.FillColor = Color.WhiteSmoke
        shRxRio.FillColor = Color.WhiteSmoke
        ' Disabling here makes tmrLed a one-shot, so each Start gives a single 500 ms flash.
        tmrLed.Enabled = False

    End Sub

    Private Sub mnuStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStatus.Click

        ' Show the status form
        AlwaysOnTop(Me, False)
        FrmStatus.ShowDialog()

    End Sub

    Private Sub mnuSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSetup.Click

        ' Show the setup form
        AlwaysOnTop(Me, False)
        FrmSetup.ShowDialog()

    End Sub

    Private Sub mnuViewSwitcherEventLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewSwitcherEventLog.Click

        Dim sFile As String

        ' Open the switcher event log
        On Error GoTo mnuViewSwitcherEventLog_Click_err

        ' gvsLocalPath is joined without a separator, so it must already end with one.
        sFile = gvsLocalPath & "Eventlog.txt"
        OpenLogFile(sFile)

        Exit Sub

mnuViewSwitcherEventLog_Click_err:
        ErrorMessage("Error Opening Switcher Event Log", "Menu Error")
        Exit Sub

    End Sub

    Private Sub mnuViewSwitcherErrorLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewSwitcherErrorLog.Click

        ' Open the switcher error log
        Dim sFile As String

        On Error GoTo mnuViewSwitcherErrorLog_Click_err

        sFile = gvsLocalPath & "SwitcherErrorlog.txt"
        OpenLogFile(sFile)

        Exit Sub

mnuViewSwitcherErrorLog_Click_err:
        ErrorMessage("Error Opening Switcher Error Log", "Menu Error")
        Exit Sub

    End Sub

    Private Sub mnuViewSwitcherSystemLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewSwitcherSystemLog.Click

        ' Open the switcher system log
        Dim sFile As String

        On Error GoTo mnuViewSwitcherSystemLog_Click_err

        sFile = gvsLocalPath & "Systemlog.txt"
        OpenLogFile(sFile)

        Exit Sub

mnuViewSwitcherSystemLog_Click_err:
        ErrorMessage("Error Opening Switcher System Log", "Menu Error")
        Exit Sub

    End Sub

    Private Sub mnuViewErrorLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewErrorLog.Click

        ' Open the server module error log
        Dim sFile As String

        On Error GoTo mnuViewErrorLog_Click_err

        sFile = gvsLocalPath & "Errorlog.txt"
        OpenLogFile(sFile)

        Exit Sub

mnuViewErrorLog_Click_err:
        ErrorMessage("Error Opening Error Log", "Menu Error")
        Exit Sub

    End Sub

    Private Sub FrmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Minimised with "Minimize to System Tray" on: hide the window and show the tray icon
        If Me.WindowState = FormWindowState.Minimized And gvtMinimizetoSysTray Then
            Me.Hide()
            NotifyIcon1.Visible = True
        End If

    End Sub

    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick

        ' Show the window again, restored, and hide the tray icon
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        NotifyIcon1.Visible = False

    End Sub

    Public Sub AlwaysOnTop(ByVal F As System.Windows.Forms.Form, ByVal Enabled As Boolean)
        ' Toggle whether a window is always on top of all other windows
        ' TopMost does what SetWindowPos with HWND_TOPMOST/NOTOPMOST, SWP_NOSIZE and SWP_NOMOVE does
        ' on Windows; under Mono user32's SetWindowPos is only a stub that changes nothing.
        F.TopMost = Enabled
    End Sub

    Private Sub mnuEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnable.Click

        ' The caption names the action the next click performs, and the designer starts it at
        ' "&Disable" for an enabled start. Enable() toggles gvtEnabled by itself, so calling it
        ' from anywhere else leaves this text out of step.
        If mnuEnable.Text = "&Enable" Then
            mnuEnable.Text = "&Disable"
        Else
            mnuEnable.Text = "&Enable"
        End If
        Enable()

    End Sub

    Public Sub Enable()

        ' Enable/disable the server module 
        Dim sAddition As String

        On Error GoTo Enable_err

        ' Disabling stops tmrPoll, which also stops client timeouts and switcher reconnects;
        ' tmrDecode keeps draining buffers.
        If gvtEnabled Then
            gvtEnabled = False
            sAddition = "GARRETRA RioBravo Server Module - Disconnected"
            CloseAllClientSockets(gcALL)
            SocketForm.listenSocket.Stop()
            SocketForm.USISocket.Stop()
            SocketForm.LegacyListenSocket.Stop()
            CloseSwitcherConnection()
            tmrPoll.Enabled = False
        Else
            gvtEnabled = True
            sAddition = "GARRETRA RioBravo Server Module "
            If gvsTitle <> "" Then sAddition = sAddition & "- " & gvsTitle
            tmrPoll.Enabled = True
            EnableClientSockets(gcALL)
            OpenSwitcherConnection()
        End If

        ' Show in form caption
        Me.Text = sAddition

        Exit Sub

Enable_err:
        ErrorMessage("Error Enabling/Disabling", "Menu Error")
        Exit Sub

    End Sub

    Private Sub mnuListClients_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListClients.Click

        ' Show the list of clients
        AlwaysOnTop(Me, False)
        FrmListClients.ShowDialog()

    End Sub

    Private Sub mnuViewSwitcherInitLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewSwitcherInitLog.Click

        ' Open the switcher System Init log
        Dim sFile As String

        On Error GoTo mnuViewSwitcherInitLog_Click_err

        sFile = gvsLocalPath & "SystemInitLog.txt"
        OpenLogFile(sFile)

        Exit Sub

mnuViewSwitcherInitLog_Click_err:
        ErrorMessage("Error Opening System Init Log", "Menu Error")
        Exit Sub

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click

        ' Close the main window, which ends the program
        Me.Close()

    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click

        ' Show the About form
        AlwaysOnTop(Me, False)
        FrmAbout.ShowDialog()

    End Sub

    Private Sub cmdClearList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClearList.Click

        ' Clear Command Log List
        lstCmdHistory.Items.Clear()

    End Sub

    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click

        ' Load hides cmdGo, so this runs only if the button is made visible again.
        SendRIONumericInfoRequest(gcMETERDATARQST, 4, 88)

    End Sub

End Class
