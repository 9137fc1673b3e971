Imports System.Net.Sockets
Imports System.Net

Module TCPCommunications

    'These routines provide the required TCP/IP communications between the various clients and the protocol
    'conversion server

    'This routine establishes a duplex connection with the switcher at gsSwitcherIPAddress
    Public Sub OpenSwitcherConnection()

        Dim sErrorMsg As String
        Dim sErrorTitle As String
        'Handles Remote I/O
        Dim sDebug As String
        Dim sHandlerParams As String 'Parameters passed to ConnectAsync() method

        ' A refused connect returns False and is reported from LastErrorString; the handler below
        ' only sees raised errors.
        On Error GoTo ErrorHandler
        ' In demo mode no socket is opened; only the label changes.
        If gvtDemoMode Then
            gvsSwitcherLabel = "Demo Mode"
            Exit Sub
        End If

        '*Handles Remote I/O'
        If Not SocketForm.SwitcherSocket.Connect(gvsSwitcherIPAddr, gvlSwitcherIPPort, TIMEOUT) Then
            '...Return an error, cannot connect to host
            sDebug = SocketForm.SwitcherSocket.LastErrorString
            sErrorTitle = "Socket Error"
            DiskWork.ErrorMessage(sDebug, sErrorTitle)
        Else
            'Reset input buffer counter, so duplicate messages are not decoded
            gvlSwitcherDecodeCount = 0
            'Display current activity
            gvsSwitcherLabel = gvsSwitcherIPAddr
        End If

        Exit Sub

ErrorHandler:
        sErrorMsg = "Error opening switcher connections"
        sErrorTitle = "Socket Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)

    End Sub

    Public Sub CloseSwitcherConnection()
        'Close switcher socket
        Dim sErrorMsg As String
        Dim sErrorTitle As String
        Dim sDebug As String
        On Error GoTo ErrorHandler

        '*Handles Remote I/O*
        SocketForm.SwitcherSocket.Disconnect()

        ' These flags are set only after Disconnect returns; an error in Disconnect goes straight
        ' to the handler and leaves them as they were.
        gvtLostConnect = True 'So I don't get an error on disconnect
        gviAllowedMisses = gcALLOWEDMISSES 'Stops too many retransmissions
        'Display current activity
        gvtStartup = True
        ' With gvtStartup set, the startup steps run again from step 0.
        gviStartupStep = 0
        sDebug = "Disconnected from switcher - User"
        DiskWork.DisplayActivity(sDebug, gvsSwitcherLabel, True)

        Exit Sub

ErrorHandler:
        sErrorMsg = "Error closing switcher connections"
        sErrorTitle = "Socket Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub

    ''' <summary>
    ''' Same host as the main switcher but the fixed gcIPPORT_USI. Unlike OpenSwitcherConnection there
    ''' is no demo-mode check and the label is not changed.
    ''' </summary>
    Public Sub OpenUSISwitcherConnection()

        Dim sErrorMsg As String
        Dim sErrorTitle As String
        'Handles Remote I/O
        Dim sDebug As String
        Dim sHandlerParams As String 'Parameters passed to ConnectAsync() method

        On Error GoTo ErrorHandler

        '*Handles Remote I/O'
        If Not SocketForm.USISendSocket.Connect(gvsSwitcherIPAddr, gcIPPORT_USI, TIMEOUT) Then
            '...Return an error, cannot connect to host
            sDebug = SocketForm.USISendSocket.LastErrorString
            sErrorTitle = "Socket Error"
            DiskWork.ErrorMessage(sDebug, sErrorTitle)
        Else
            'Reset input buffer counter, so duplicate messages are not decoded
            gvlUSISwitcherDecodeCount = 0
        End If

        Exit Sub

ErrorHandler:
        sErrorMsg = "Error opening USI switcher connections"
        sErrorTitle = "Socket Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)

    End Sub

    Public Sub CloseUSISwitcherConnection()
        'Close switcher socket
        Dim sErrorMsg As String
        Dim sErrorTitle As String
        Dim sDebug As String
        On Error GoTo ErrorHandler

        '*Handles Remote I/O*
        SocketForm.USISendSocket.Disconnect()

        'Display current activity
        sDebug = "Disconnected USI from switcher - User"
        DiskWork.DisplayActivity(sDebug, gvsSwitcherLabel, True)

        Exit Sub

ErrorHandler:
        sErrorMsg = "Error closing USI switcher connections"
        sErrorTitle = "Socket Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub

    ''' <summary>
    ''' iType picks which kind of client to drop: gcCLIENT, gcUSI or gcLEGACY, or gcALL
    ''' for all three. Each kind lives in its own array (Clients, USIClients, LegacyClients),
    ''' reached through gvaIPClients(i).iIndex. Closed entries stay in gvaIPClients with tConnected
    ''' False, and gviIPCount is not reduced.
    ''' </summary>
    Public Sub CloseAllClientSockets(ByVal iType As Short)
        'This will close all active client sockets
        'Socket Handles
        Dim iCount As Short
        Dim iIndex As Short
        Dim iClientIndex As Short
        Dim sDebug As String
        Dim sErrorMsg As String
        Dim sErrorTitle As String

        On Error GoTo ErrorHandler

        For iCount = 0 To gviIPCount - 1
            'Check for each active connection
            If gvaIPClients(iCount).tConnected = True Then
                iIndex = gvaIPClients(iCount).iIndex
                'Is it right one to be closing for this type?
                If (gvaIPClients(iCount).iType = gcCLIENT) And ((iType = gcCLIENT) Or (iType = gcALL)) Then
                    '*Handles Remote I/O
                    SocketForm.listenSocket.Disconnect(Clients(iIndex).iHandle)
                    sDebug = "Client disconnected from server - User"
                    DiskWork.DisplayActivity(sDebug, Clients(iIndex).sIPAddress, True)

                    Clients(iIndex).Disconnect() 'Clear the current socket
                    gvaIPClients(iCount).tConnected = False
                End If
                If (gvaIPClients(iCount).iType = gcUSI) And ((iType = gcUSI) Or (iType = gcALL)) Then
                    '*Handles Remote I/O
                    SocketForm.USISocket.Disconnect(USIClients(iIndex).iHandle)
                    sDebug = "USI Client disconnected from server - User"
                    DiskWork.DisplayActivity(sDebug, USIClients(iIndex).sIPAddress, True)

                    USIClients(iIndex).Disconnect() 'Clear the current socket
                    gvaIPClients(iCount).tConnected = False
                End If
                If (gvaIPClients(iCount).iType = gcLEGACY) And ((iType = gcLEGACY) Or (iType = gcALL)) Then
                    '*Handles Remote I/O
                    SocketForm.LegacyListenSocket.Disconnect(LegacyClients(iIndex).iHandle)
                    sDebug = "Legacy client disconnected from server - User"
                    DiskWork.DisplayActivity(sDebug, LegacyClients(iIndex).sIPAddress, True)

                    LegacyClients(iIndex).Disconnect() 'Clear the current socket
                    gvaIPClients(iCount).tConnected = False
                End If
            End If
        Next iCount

NoConnection:
        Exit Sub

ErrorHandler:
        sErrorMsg = "Error closing all client connections"
        sErrorTitle = "Socket Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub

    ''' <summary>
    ''' Starts the listeners chosen by iType on every local interface (IPAddress.Any), each with
    ''' MAX_CONNECTIONS. A port of 0 or less skips that listener. If the client or USI listener fails
    ''' to start, the ones after it are not started; a legacy failure is only reported.
    ''' </summary>
    Public Sub EnableClientSockets(ByVal iType As Short)
        'This will start the Listen Socket and invite Clients
        Const MAX_CONNECTIONS As Short = 50
        Dim sDebug As String 'For errors and such
        Dim sErrorMsg As String
        Dim sErrorTitle As String

        On Error GoTo ErrorHandler

        'Open the Socket to listen for clients on the state port 
        '*Handles Remote I/O
        Dim addr As System.Net.IPAddress = System.Net.IPAddress.Any
        If (iType = gcCLIENT) Or (iType = gcALL) Then
            If gvlClientIPPort > 0 Then
                If SocketForm.listenSocket.Start(addr.ToString, gvlClientIPPort, MAX_CONNECTIONS) Then
                    gviConnected(gcCLIENT) = 1
                Else '...Object failed to start.
                    'Return an error
                    sDebug = SocketForm.listenSocket.LastErrorString
                    sErrorMsg = "Client Socket Error"
                    DiskWork.ErrorMessage(sErrorMsg, sDebug)

                    'Normally this process is done at the Start button immediate after the client connects -- 030906
                    Exit Sub
                End If
            End If
        End If

        If (iType = gcUSI) Or (iType = gcALL) Then
            If gvlUSIIPPort > 0 Then
                If SocketForm.USISocket.Start(addr.ToString, gvlUSIIPPort, MAX_CONNECTIONS) Then
                    'Nothing yet
                Else '...Object failed to start.
                    'Return an error
                    sDebug = SocketForm.USISocket.LastErrorString
                    sErrorMsg = "USI Socket Error"
                    DiskWork.ErrorMessage(sErrorMsg, sDebug)

                    'Normally this process is done at the Start button immediate after the client connects -- 030906
                    Exit Sub
                End If
            End If
        End If

        If (iType = gcLEGACY) Or (iType = gcALL) Then
            If gvlLegacyIPPort > 0 Then
                If SocketForm.LegacyListenSocket.Start(addr.ToString, gvlLegacyIPPort, MAX_CONNECTIONS) Then
                    'Nothing yet
                Else '...Object failed to start.
                    'Return an error
                    sDebug = SocketForm.LegacyListenSocket.LastErrorString
                    sErrorMsg = "Legacy Socket Error"
                    DiskWork.ErrorMessage(sErrorMsg, sDebug)

                    'Normally this process is done at the Start button immediate after the client connects -- 030906
                End If
            End If
        End If

        Exit Sub

ErrorHandler:
        sErrorMsg = "Error opening client listen sockets"
        sErrorTitle = "Socket Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)

    End Sub

    ''' <summary>
    ''' No error handler here: a Write exception goes to the caller's handler, and the LED code
    ''' below is skipped.
    ''' </summary>
    Public Sub SendtoSwitcher(ByVal bSend As Byte())
        'This subroutine sends the data packet specifed the switcher
        ' store data in TX buffer

        'Handles Remote I/O
        SocketForm.SwitcherSocket.Write(bSend)

        'Flash a green switcher transmit LED here
        frmMain.shTxRio.FillColor = System.Drawing.Color.Lime
        frmMain.tmrLed.Start()
    End Sub

    ''' <summary>
    ''' Sends the whole array; unlike SendtoSwitcher, no LED is flashed.
    ''' </summary>
    Public Sub SendtoUSISwitcher(ByVal bSend As Byte())
        'This subroutine sends the data packet specifed the switcher
        ' store data in TX buffer

        'Handles Remote I/O
        SocketForm.USISendSocket.Write(bSend)

    End Sub

    ''' <summary>
    ''' Only for clients in Clients, written through listenSocket. A caller cannot send a
    ''' zero-length packet: lCount 0 means use the client's lTXCount.
    ''' </summary>
    Public Sub SendtoSingleIP(ByVal bSend As Byte(), ByVal iIndex As Short, Optional ByVal lCount As Integer = 0)
        'This subroutine sends the data packet specified to the single IP address 
        'Paramenters: bSend=data to be sent, iIndex=index of client to send to
        ', lCount = length of buffer to trasmit
        ' then sends the 3 byte device full address, lOffset (start of data) to lOffset+lByteCount  gets sent to *all* clients

        If Not Clients(iIndex).tConnected Then
            Exit Sub 'No connection so exit
        End If
        If lCount = 0 Then lCount = Clients(iIndex).lTXCount
        '...we're set to send, so finish loading the TX buffer
        'Send out the packet
        'Handles Remote I/O'
        SocketForm.listenSocket.Write(Clients(iIndex).iHandle, bSend, lCount)
    End Sub


    ''' <summary>
    ''' gcALL here means every client type. Client and legacy clients get only the first lTXCount
    ''' bytes of bSend, taken from their own record; USI clients get the whole array.
    ''' </summary>
    Public Sub SendtoClients(ByVal bSend As Byte(), ByVal iType As Short)
        'This subroutine sends the data packet specified to all connected IP addresses of the right type
        ' by the flow of the protocol specified
        '...create the data packet and store in client
        ' then sends the 3 byte device full address, lOffset (start of data) to lOffset+lByteCount  gets sent to *all* clients
        Dim iCount As Short
        Dim iIndex As Short

        '...we're set to send, so finish loading the TX buffer
        ' Parse all connected IP addresses, make sure they are set for the right data, then send out the packet
        For iCount = 0 To gviIPCount - 1
            'Check for each active connection
            If gvaIPClients(iCount).tConnected = True Then
                iIndex = gvaIPClients(iCount).iIndex
                ' ElseIf chain: each entry is matched against at most one client type.
                If (gvaIPClients(iCount).iType = gcCLIENT) And ((iType = gcCLIENT) Or (iType = gcALL)) Then
                    '*Handles Remote I/O
                    SocketForm.listenSocket.Write(Clients(iIndex).iHandle, bSend, Clients(iIndex).lTXCount)
                ElseIf (gvaIPClients(iCount).iType = gcLEGACY) And ((iType = gcLEGACY) Or (iType = gcALL)) Then
                    '*Handles Remote I/O
                    SocketForm.LegacyListenSocket.Write(LegacyClients(iIndex).iHandle, bSend, LegacyClients(iIndex).lTXCount)
                ElseIf (gvaIPClients(iCount).iType = gcUSI) And ((iType = gcUSI) Or (iType = gcALL)) Then
                    '*Handles Remote I/O*
                    'NOTE: USI messages have no leading count
                    SocketForm.USISocket.Write(USIClients(iIndex).iHandle, bSend)
                End If
            End If
        Next iCount

    End Sub
    ''' <summary>
    ''' Same as SendtoSingleIP but for LegacyClients on LegacyListenSocket; lCount 0 again means use
    ''' the stored lTXCount.
    ''' </summary>
    Public Sub SendtoSingleLegacyIP(ByVal bSend As Byte(), ByVal iIndex As Short, Optional ByVal lCount As Integer = 0)
        'This subroutine sends the data packet specified to the single Legacy Client address 
        'Paramenters: bSend=data to be sent, iIndex=index of client to send to
        ', lCount = length of buffer to trasmit
        ' then sends the 3 byte device full address, lOffset (start of data) to lOffset+lByteCount  gets sent to *all* clients

        Dim e2 As Integer
        Dim sOutput As String
        If Not LegacyClients(iIndex).tConnected Then
            Exit Sub 'No connection so exit
        End If
        If lCount = 0 Then lCount = LegacyClients(iIndex).lTXCount
        '...we're set to send, so finish loading the TX buffer
        'Send out the packet
        'Handles Remote I/O'
        SocketForm.LegacyListenSocket.Write(LegacyClients(iIndex).iHandle, bSend, lCount)
        e2 = SocketForm.LegacyListenSocket.LastError
        sOutput = SocketForm.LegacyListenSocket.LastErrorString
    End Sub


End Module
