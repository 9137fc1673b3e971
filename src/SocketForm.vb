Imports System.Windows.Forms
Imports SocketTools
Imports SocketTools.InternetServer
Module SocketForm
    Public WithEvents SwitcherSocket As New SocketWrench
    ''' <summary>
    ''' Only marks the link as up and logs it; all data handling happens in OnRead.
    ''' </summary>
    Private Sub SwitcherSocket_OnConnect(sender As Object, e As EventArgs) Handles SwitcherSocket.OnConnect
        gvtSwitcherConnection = True
        DisplayActivity("Switcher Connection", gvsSwitcherIPAddr, True)

    End Sub

    ''' <summary>
    ''' Losing the switcher resets the startup state in the lines below, so anything that reads
    ''' these flags starts again from step 0. gvtGotSysData is cleared, so system data is treated as
    ''' not yet received.
    ''' </summary>
    Private Sub SwitcherSocket_OnDisconnect(sender As Object, e As EventArgs) Handles SwitcherSocket.OnDisconnect
        SwitcherSocket.Disconnect()
        gvtSwitcherConnection = False
        gviAllowedMisses = gcALLOWEDMISSES
        gvtStartup = True
        gviStartupStep = 0
        gvtLostConnect = True
        gvtGotSysData = False
        DisplayActivity("Switcher Connection lost", gvsSwitcherIPAddr, True)
    End Sub

    ''' <summary>
    ''' Drains every byte the switcher connection has ready in one event, by calling Read until it
    ''' returns zero or a negative error result. The bytes go into the shared switcher ring buffer,
    ''' whose consumer advances gvlSwitcherRxBufOut.
    ''' </summary>
    Private Sub SwitcherSocket_OnRead(sender As Object, e As EventArgs) Handles SwitcherSocket.OnRead
        Dim i, length, writeIndex As Integer
        ' Declaring with gcMAXPACKETREAD_SIZE gives gcMAXPACKETREAD_SIZE + 1 elements, and Read is
        ' asked for at most gcMAXPACKETREAD_SIZE bytes, so each read fits.
        Dim rxdata(gcMAXPACKETREAD_SIZE) As Byte
        On Error GoTo HandleError
        Do
            length = SwitcherSocket.Read(rxdata, gcMAXPACKETREAD_SIZE)
            If length > 0 Then 'Data
                ' gvlSwitcherRxBufIn holds the index of the last byte written, not the next free
                ' slot, so writing starts one past it.
                writeIndex = gvlSwitcherRxBufIn + 1
                For i = 0 To length - 1

                    ' The buffer holds indexes 0 through gcRECEIVEBUFFERSIZE inclusive, so the
                    ' index wraps only once it passes that value.
                    If writeIndex > gcRECEIVEBUFFERSIZE Then
                        writeIndex = 0
                    End If
                    ' One slot is always left between the writer and gvlSwitcherRxBufOut. For
                    ' example, with a size of 7, In at 6 and Out at 2, four incoming bytes land at
                    ' 7, 0 and 1, and the fourth stops here. The bytes already stored stay, and
                    ' the rest of the read is dropped.
                    If writeIndex = gvlSwitcherRxBufOut Then ' buffer overflow
                        GoTo BufferOverflow
                    End If
                    gvbSwitcherBuffer(writeIndex) = rxdata(i)
                    ' The In index moves after each byte, so a partial read cut short by overflow
                    ' still leaves its stored bytes visible to the reader.
                    gvlSwitcherRxBufIn = writeIndex
                    writeIndex = writeIndex + 1

                Next
            ElseIf length = 0 Then 'No Data
                Exit Do
            Else ' Error Condition
                ' Every error result ends the loop. Code 10004 has no statement of its own and
                ' falls through to the Exit Do after the Select. Only codes not listed raise a
                ' message.
                Select Case SwitcherSocket.LastError
                    Case 10004 'Want Block
                    Case 10057 'not connected
                        Exit Do
                    Case 10035 'Windows should do green light for read
                        Exit Do
                    Case Else
                        ErrorMessage("Error Reading form Switcher" & SwitcherSocket.LastError, "Socket Error")
                        Exit Do
                End Select
                Exit Do
            End If
        Loop
        ' The overflow and error jumps skip this flag and the indicator below, so only a read that
        ' ends normally signals new switcher data.
        gvtSwitcherReceive = True

        ' The receive indicator turns lime and tmrLed is started on each successful drain.
        frmMain.shRxRio.FillColor = Color.Lime
        frmMain.tmrLed.Start()
        Exit Sub
HandleError:
        ErrorMessage("Error Receiving Switcher Data", "Socket Error")
        Exit Sub
BufferOverflow:
        ErrorMessage("Switcher buffer overflow", "Socket Error")
    End Sub
    ''' <summary>
    ''' Server for ordinary clients. Its ClientId also indexes gvaIPClients, a table that USISocket
    ''' and LegacyListenSocket fill by the same key.
    ''' </summary>
    Public WithEvents listenSocket As New InternetServer
    Private Sub listenSocket_OnAccept(ByVal sender As Object, ByVal e As InternetServer.AcceptEventArgs) Handles listenSocket.OnAccept
        DisplayActivity("Incoming Client connection from " & e.ClientAddress & ":" & e.ClientPort.ToString, e.ClientAddress, True)
    End Sub

   
    ''' <summary>
    ''' Registers a new client in two tables. gvaIPClients, keyed by ClientId - 1, records the kind
    ''' of client and the slot it got. Clients holds the per-connection state and buffers used by
    ''' OnRead and ToClient.
    ''' </summary>
    Private Sub listenSocket_OnConnect(ByVal sender As Object, ByVal e As InternetServer.ConnectEventArgs) Handles listenSocket.OnConnect
        Dim newIndex, clientNumber, i As Integer
        Dim clientCount As Integer
        On Error GoTo HandleError
        listenSocket.ClientName = "Client " & listenSocket.ClientId.ToString
        clientNumber = listenSocket.ClientId - 1
        ' The table grows to exactly clientNumber + 1 entries. ClientId 5 gives clientNumber 4,
        ' and ReDim Preserve (4) gives five entries with the earlier ones kept.
        If Not clientNumber < gviIPCount Then
            ReDim Preserve gvaIPClients(clientNumber)
            gviIPCount = clientNumber + 1
        End If
        ' A still-connected entry only raises a message. The entry is then overwritten with this
        ' connection's details.
        If gvaIPClients(clientNumber).tConnected Then
            ErrorMessage("Client ID in use", "Socket Error")
        End If
        gvaIPClients(clientNumber).iType = gcCLIENT
        gvaIPClients(clientNumber).tConnected = True
        newIndex = gcNOTDEFINED
        ' The first disconnected slot is reused, so slots freed by OnDisconnect are filled before
        ' the array grows.
        For i = 0 To gviMaxClient - 1
            If Not Clients(i).tConnected Then
                newIndex = i
                Exit For
            End If
        Next
        ' ReDim Preserve Clients(gviMaxClient) adds exactly one element. With gviMaxClient at 3,
        ' the array gains index 3, the new client takes it and the count becomes 4.
        If newIndex = gcNOTDEFINED Then 'No empty slots found sSize up slot array by one for new slot
            ReDim Preserve Clients(gviMaxClient)
            newIndex = gviMaxClient
            gviMaxClient = gviMaxClient + 1
        End If
        gvaIPClients(clientNumber).iIndex = newIndex
        ' The fields below are assigned after InitClient, so they keep these values whatever
        ' InitClient sets.
        Clients(newIndex).InitClient()
        Clients(newIndex).sIPAddress = listenSocket.ClientAddress
        clientCount = listenSocket.ClientCount

        Clients(newIndex).iIndex = newIndex
        Clients(newIndex).iClientID = clientNumber
        ' The handle is taken as the last entry in the server's handle list at the time of this
        ' event.
        Clients(newIndex).iHandle = listenSocket.ClientHandle(listenSocket.ClientHandle.Count - 1)
        Clients(newIndex).tConnected = True
        ' Fresh receive and decode buffers are allocated on every connect, so a reused slot does
        ' not keep the previous client's bytes.
        ReDim Clients(newIndex).bReceiverBuffer(gcRECEIVEBUFFERSIZE)
        ReDim Clients(newIndex).bDecodeBuffer(gcDECODEBUFFERSIZE)
        DisplayActivity(listenSocket.ClientName & " connected to server ", Clients(newIndex).sIPAddress, True)
        gviClientCount = gviClientCount + 1
        ' The type request is sent only after the slot is filled in, because it is addressed by
        ' newIndex.
        Call ToClient.SendTypeRequest(newIndex)
        Exit Sub
HandleError:
        ErrorMessage("Error Getting Handle", "Socket Error")
        Exit Sub

    End Sub


    ''' <summary>
    ''' Finds the client's slot through gvaIPClients, so a ClientId with no table entry ends in the
    ''' error handler.
    ''' </summary>
    Private Sub listenSocket_OnDisconnect(ByVal sender As Object, ByVal e As InternetServer.DisconnectEventArgs) Handles listenSocket.OnDisconnect
        Dim clientIndex As Integer
        On Error GoTo HandleError
        clientIndex = gvaIPClients(listenSocket.ClientId - 1).iIndex
        ' The id entry is marked free before the slot is disconnected. A later connect that reuses
        ' this ClientId then passes the in-use check.
        gvaIPClients(listenSocket.ClientId - 1).tConnected = False
        Clients(clientIndex).Disconnect()
        DisplayActivity(listenSocket.ClientName & " disconnected from server ", Clients(clientIndex).sIPAddress, True)
        gviClientCount = gviClientCount - 1
        Exit Sub
HandleError:
        ErrorMessage("Error Getting Handle", "Socket Error")
        Exit Sub
    End Sub

    Private Sub listenSocket_OnError(ByVal sender As Object, ByVal e As InternetServer.ErrorEventArgs) Handles listenSocket.OnError
        
        ErrorMessage("Error " & e.Error.ToString & " " & e.Description & " [" & e.Handle.ToString & "]", "Socket Error")
        
    End Sub
    
    ''' <summary>
    ''' Unlike the switcher handler, this makes one Read per event and copies the bytes into the
    ''' sending client's own ring buffer. It uses the same one-slot-gap overflow rule and the same
    ''' last-written In index.
    ''' </summary>
    Private Sub listenSocket_OnRead(ByVal sender As Object, ByVal e As InternetServer.ReadEventArgs) Handles listenSocket.OnRead
        Dim i As Integer
        Dim writeIndex, length, sourceindex As Integer
        Dim rxData(gcMAXPACKETREAD_SIZE) As Byte
        On Error GoTo HandleError
        ' sourceindex picks the Clients slot that OnConnect recorded for this ClientId.
        sourceindex = gvaIPClients(listenSocket.ClientId - 1).iIndex
        length = listenSocket.Read(rxData)
        If length > 0 Then 'Data
            writeIndex = Clients(sourceindex).lRxBufIn + 1
            For i = 0 To length - 1
                If writeIndex > gcRECEIVEBUFFERSIZE Then
                    writeIndex = 0
                End If
                If writeIndex = Clients(sourceindex).lRxBufOut Then ' buffer overflow
                    GoTo BufferOverflow
                End If
                Clients(sourceindex).bReceiverBuffer(writeIndex) = rxData(i)
                Clients(sourceindex).lRxBufIn = writeIndex
                writeIndex = writeIndex + 1
                ' lRecvCount goes up once per byte actually stored, so bytes dropped on overflow
                ' are not counted.
                Clients(sourceindex).lRecvCount = Clients(sourceindex).lRecvCount + 1
            Next
        End If
        ' This one flag is shared by ordinary, USI and legacy clients, so it says that some client
        ' received data, not which one.
        gvtClientReceive = True
        Exit Sub
HandleError:
        ErrorMessage("Error Receiving Client Data", "Socket Error")
        Exit Sub
BufferOverflow:
        ErrorMessage("Client buffer overflow", "Socket Error")
    End Sub
    ''' <summary>
    ''' Server for USI connections. It shares gvaIPClients with the other two servers but keeps its
    ''' slots in USIClients and its count in gviUSIClientCount.
    ''' </summary>
    Public WithEvents USISocket As New InternetServer
    Private Sub usiSocket_OnAccept(ByVal sender As Object, ByVal e As InternetServer.AcceptEventArgs) Handles USISocket.OnAccept
        DisplayActivity("Incoming USI connection from " & e.ClientAddress & ":" & e.ClientPort.ToString, e.ClientAddress, True)
    End Sub


    ''' <summary>
    ''' Follows the same registration steps as listenSocket_OnConnect, using USIClients and type
    ''' gcUSI. It does not set iClientID, and it greets the client with a text line instead of
    ''' sending a type request.
    ''' </summary>
    Private Sub USISocket_OnConnect(ByVal sender As Object, ByVal e As InternetServer.ConnectEventArgs) Handles USISocket.OnConnect
        Dim newIndex, clientNumber, i As Integer
        Dim clientCount As Integer
        On Error GoTo HandleError
        USISocket.ClientName = "Client " & USISocket.ClientId.ToString
        clientNumber = USISocket.ClientId - 1
        If Not clientNumber < gviIPCount Then
            ReDim Preserve gvaIPClients(clientNumber)
            gviIPCount = clientNumber + 1
        End If
        If gvaIPClients(clientNumber).tConnected Then
            ErrorMessage("Client ID in use", "USI Socket Error")
        End If
        gvaIPClients(clientNumber).iType = gcUSI ' USI Client
        gvaIPClients(clientNumber).tConnected = True
        newIndex = gcNOTDEFINED
        For i = 0 To gviMaxUSIClient - 1
            If Not USIClients(i).tConnected Then
                newIndex = i
                Exit For
            End If
        Next
        If newIndex = gcNOTDEFINED Then 'No empty slots found sSize up slot array by one for new slot
            ReDim Preserve USIClients(gviMaxUSIClient)
            newIndex = gviMaxUSIClient
            gviMaxUSIClient = gviMaxUSIClient + 1
        End If
        gvaIPClients(clientNumber).iIndex = newIndex
        USIClients(newIndex).InitClient()
        USIClients(newIndex).sIPAddress = USISocket.ClientAddress
        clientCount = USISocket.ClientCount

        USIClients(newIndex).iIndex = newIndex
        USIClients(newIndex).iHandle = USISocket.ClientHandle(USISocket.ClientHandle.Count - 1)
        USIClients(newIndex).tConnected = True
        ReDim USIClients(newIndex).bReceiverBuffer(gcRECEIVEBUFFERSIZE)
        ReDim USIClients(newIndex).bDecodeBuffer(gcDECODEBUFFERSIZE)
        DisplayActivity(USISocket.ClientName & " USI connection ", USIClients(newIndex).sIPAddress, True)
        DisplayActivity(" Handle Count: " & USISocket.ClientHandle.Count, USIClients(newIndex).sIPAddress, True)
        ' The greeting goes to the handle just stored, which is why iHandle is assigned first.
        USISocket.Write(USIClients(newIndex).iHandle, "Login Successful" & vbCrLf)
        gviUSIClientCount = gviUSIClientCount + 1
        Exit Sub
HandleError:
        ErrorMessage("Error connecting to socket", "USI Socket Error")
        Exit Sub

    End Sub
    ''' <summary>
    ''' Frees the id entry and the USIClients slot and lowers the USI count, not the general client
    ''' count.
    ''' </summary>
    Private Sub USISocket_OnDisconnect(ByVal sender As Object, ByVal e As InternetServer.DisconnectEventArgs) Handles USISocket.OnDisconnect
        Dim clientIndex As Integer
        On Error GoTo HandleError
        clientIndex = gvaIPClients(USISocket.ClientId - 1).iIndex
        gvaIPClients(USISocket.ClientId - 1).tConnected = False
        USIClients(clientIndex).Disconnect()
        DisplayActivity(USISocket.ClientName & " disconnected from server ", USIClients(clientIndex).sIPAddress, True)
        gviUSIClientCount = gviUSIClientCount - 1
        Exit Sub
HandleError:
        ErrorMessage("Error Disconnecting Socket", "USI Socket Error")

    End Sub

    Private Sub USISocket_OnError(ByVal sender As Object, ByVal e As InternetServer.ErrorEventArgs) Handles USISocket.OnError
        ErrorMessage("Error " & e.Error.ToString & " " & e.Description & " [" & e.Handle.ToString & "]", "Socket Error")
    End Sub

    ''' <summary>
    ''' Works the same way as listenSocket_OnRead, but the bytes go into the USIClients slot
    ''' recorded for this ClientId.
    ''' </summary>
    Private Sub USISocket_OnRead(ByVal sender As Object, ByVal e As InternetServer.ReadEventArgs) Handles USISocket.OnRead
        Dim i As Integer
        Dim length, sourceIndex, writeIndex As Integer
        Dim rxData(gcMAXPACKETREAD_SIZE) As Byte
        On Error GoTo HandleError
        sourceIndex = gvaIPClients(USISocket.ClientId - 1).iIndex
        length = USISocket.Read(rxData)
        If length > 0 Then 'Data
            writeIndex = USIClients(sourceIndex).lRxBufIn + 1
            For i = 0 To length - 1
                If writeIndex > gcRECEIVEBUFFERSIZE Then
                    writeIndex = 0
                End If
                If writeIndex = USIClients(sourceIndex).lRxBufOut Then ' buffer overflow
                    GoTo BufferOverflow
                End If
                USIClients(sourceIndex).bReceiverBuffer(writeIndex) = rxData(i)
                USIClients(sourceIndex).lRxBufIn = writeIndex
                writeIndex = writeIndex + 1
                USIClients(sourceIndex).lRecvCount = USIClients(sourceIndex).lRecvCount + 1
            Next
        End If
        gvtClientReceive = True
        Exit Sub
HandleError:
        ErrorMessage("Error Receiving USI Data", "Socket Error")
        Exit Sub
BufferOverflow:
        ErrorMessage("USI buffer overflow", "Socket Error")

    End Sub

    ''' <summary>
    ''' Server for legacy clients. Its slots live in LegacyClients, and its connections are counted
    ''' in gviClientCount together with ordinary clients.
    ''' </summary>
    Public WithEvents LegacyListenSocket As New InternetServer
    Private Sub LegacyListenSocket_OnAccept(ByVal sender As Object, ByVal e As InternetServer.AcceptEventArgs) Handles LegacyListenSocket.OnAccept
        DisplayActivity("Incoming Legacy connection from " & e.ClientAddress & ":" & e.ClientPort.ToString, e.ClientAddress, True)
    End Sub


    ''' <summary>
    ''' Registers a legacy client with the same steps as listenSocket_OnConnect, using LegacyClients
    ''' and type gcLEGACY.
    ''' </summary>
    Private Sub LegacyListenSocket_OnConnect(ByVal sender As Object, ByVal e As InternetServer.ConnectEventArgs) Handles LegacyListenSocket.OnConnect
        Dim newIndex, clientNumber, i As Integer
        Dim clientCount As Integer
        On Error GoTo HandleError
        LegacyListenSocket.ClientName = "Client " & LegacyListenSocket.ClientId.ToString
        clientNumber = LegacyListenSocket.ClientId - 1
        If Not clientNumber < gviIPCount Then
            ReDim Preserve gvaIPClients(clientNumber)
            gviIPCount = clientNumber + 1
        End If
        If gvaIPClients(clientNumber).tConnected Then
            ErrorMessage("Client ID in use", "Socket Error")
        End If
        gvaIPClients(clientNumber).iType = gcLEGACY
        gvaIPClients(clientNumber).tConnected = True
        newIndex = gcNOTDEFINED
        For i = 0 To gviMaxLegacyClient - 1
            If Not LegacyClients(i).tConnected Then
                newIndex = i
                Exit For
            End If
        Next
        If newIndex = gcNOTDEFINED Then 'No empty slots found sSize up slot array by one for new slot
            ReDim Preserve LegacyClients(gviMaxLegacyClient)
            newIndex = gviMaxLegacyClient
            gviMaxLegacyClient = gviMaxLegacyClient + 1
        End If
        gvaIPClients(clientNumber).iIndex = newIndex
        LegacyClients(newIndex).InitClient()
        LegacyClients(newIndex).sIPAddress = LegacyListenSocket.ClientAddress
        clientCount = LegacyListenSocket.ClientCount
        LegacyClients(newIndex).iIndex = newIndex
        LegacyClients(newIndex).iClientID = clientNumber
        LegacyClients(newIndex).iHandle = LegacyListenSocket.ClientHandle(LegacyListenSocket.ClientHandle.Count - 1)
        LegacyClients(newIndex).tConnected = True
        ReDim LegacyClients(newIndex).bReceiverBuffer(gcRECEIVEBUFFERSIZE)
        ReDim LegacyClients(newIndex).bDecodeBuffer(gcDECODEBUFFERSIZE)
        DisplayActivity(LegacyListenSocket.ClientName & " connected to server ", LegacyClients(newIndex).sIPAddress, True)
        gviClientCount = gviClientCount + 1
        ' Both messages are sent after the slot is filled in, type request first and then the
        ' switcher type.
        Call ToLegacy.SendLegacyTypeRequest(newIndex)
        Call ToLegacy.SendLegacySwitcherType(newIndex)
        Exit Sub
HandleError:
        ErrorMessage("Error Getting Handle", "Socket Error")
        Exit Sub

    End Sub


    ''' <summary>
    ''' Lowers gviClientCount, the counter it shares with ordinary clients.
    ''' </summary>
    Private Sub LegacyListenSocket_OnDisconnect(ByVal sender As Object, ByVal e As InternetServer.DisconnectEventArgs) Handles LegacyListenSocket.OnDisconnect
        Dim clientIndex As Integer
        On Error GoTo HandleError
        clientIndex = gvaIPClients(LegacyListenSocket.ClientId - 1).iIndex
        gvaIPClients(LegacyListenSocket.ClientId - 1).tConnected = False
        LegacyClients(clientIndex).Disconnect()
        DisplayActivity(LegacyListenSocket.ClientName & " disconnected from server ", LegacyClients(clientIndex).sIPAddress, True)
        gviClientCount = gviClientCount - 1
        Exit Sub
HandleError:
        ErrorMessage("Error Getting Handle", "Socket Error")
        Exit Sub
    End Sub

    Private Sub LegacyListenSocket_OnError(ByVal sender As Object, ByVal e As InternetServer.ErrorEventArgs) Handles LegacyListenSocket.OnError
        ErrorMessage("Error " & e.Error.ToString & " " & e.Description & " [" & e.Handle.ToString & "]", "Socket Error")
    End Sub
    
    ''' <summary>
    ''' Works the same way as listenSocket_OnRead, but the bytes go into the LegacyClients slot
    ''' recorded for this ClientId.
    ''' </summary>
    Private Sub LegacyListenSocket_OnRead(ByVal sender As Object, ByVal e As InternetServer.ReadEventArgs) Handles LegacyListenSocket.OnRead
        Dim i As Integer
        Dim writeIndex, length, sourceIndex As Integer
        Dim rxData(gcMAXPACKETREAD_SIZE) As Byte
        On Error GoTo HandleError
        sourceIndex = gvaIPClients(LegacyListenSocket.ClientId - 1).iIndex
        length = LegacyListenSocket.Read(rxData)
        If length > 0 Then 'Data
            writeIndex = LegacyClients(sourceIndex).lRxBufIn + 1
            For i = 0 To length - 1
                If writeIndex > gcRECEIVEBUFFERSIZE Then
                    writeIndex = 0
                End If
                If writeIndex = LegacyClients(sourceIndex).lRxBufOut Then ' buffer overflow
                    GoTo BufferOverflow
                End If
                LegacyClients(sourceIndex).bReceiverBuffer(writeIndex) = rxData(i)
                LegacyClients(sourceIndex).lRxBufIn = writeIndex
                writeIndex = writeIndex + 1
                LegacyClients(sourceIndex).lRecvCount = LegacyClients(sourceIndex).lRecvCount + 1
            Next
        End If
        gvtClientReceive = True
        Exit Sub
HandleError:
        ErrorMessage("Error Receiving Client Data", "Socket Error")
        Exit Sub
BufferOverflow:
        ErrorMessage("Client buffer overflow", "Socket Error")

    End Sub

    ''' <summary>
    ''' A second outgoing connection. Its received bytes go into a ring buffer separate from the
    ''' main switcher buffer, sized by gcUSIRECEIVEBUFFERSIZE, and its state goes into the USI
    ''' switcher flags.
    ''' </summary>
    Public WithEvents USISendSocket As New SocketWrench

    Private Sub USISendSocket_OnConnect(sender As Object, e As EventArgs) Handles USISendSocket.OnConnect
        gvtUSISwitcherConnection = True
        DisplayActivity("USI Switcher Connection", gvsSwitcherIPAddr, True)

    End Sub

    ''' <summary>
    ''' Only the USI connection flag is cleared here. The startup state reset by
    ''' SwitcherSocket_OnDisconnect is left as it is.
    ''' </summary>
    Private Sub USISendSocket_OnDisconnect(sender As Object, e As EventArgs) Handles USISendSocket.OnDisconnect
        USISendSocket.Disconnect()
        gvtUSISwitcherConnection = False
        DisplayActivity("USI Switcher Connection lost", gvsSwitcherIPAddr, True)
    End Sub

    ''' <summary>
    ''' Drains the socket in a loop with the same wrap, one-slot-gap and error rules as
    ''' SwitcherSocket_OnRead, but it has no receive indicator.
    ''' </summary>
    Private Sub USISendSocket_OnRead(sender As Object, e As EventArgs) Handles USISendSocket.OnRead
        Dim i, length, writeIndex As Integer
        Dim rxdata(gcMAXPACKETREAD_SIZE) As Byte
        On Error GoTo HandleError
        Do
            length = USISendSocket.Read(rxdata, gcMAXPACKETREAD_SIZE)
            If length > 0 Then 'Data
                writeIndex = gvlUSISwitcherRxBufIn + 1
                For i = 0 To length - 1

                    If writeIndex > gcUSIRECEIVEBUFFERSIZE Then
                        writeIndex = 0
                    End If
                    If writeIndex = gvlUSISwitcherRxBufOut Then ' buffer overflow
                        GoTo BufferOverflow
                    End If
                    gvbUSISwitcherBuffer(writeIndex) = rxdata(i)
                    gvlUSISwitcherRxBufIn = writeIndex
                    writeIndex = writeIndex + 1

                Next
            ElseIf length = 0 Then 'No Data
                Exit Do
            Else ' Error Condition
                Select Case USISendSocket.LastError
                    Case 10004 'Want Block
                    Case 10057 'not connected
                        Exit Do
                    Case 10035 'Windows should do green light for read
                        Exit Do
                    Case Else
                        ErrorMessage("Error Reading form Switcher" & USISendSocket.LastError, "Socket Error")
                        Exit Do
                End Select
                Exit Do
            End If
        Loop
        ' As with the main switcher, the overflow and error jumps skip this flag.
        gvtUSISwitcherReceive = True
        Exit Sub
HandleError:
        ErrorMessage("Error Receiving Switcher USI Data", "Socket Error")
        Exit Sub
BufferOverflow:
        ErrorMessage("USI Switcher buffer overflow", "Socket Error")
    End Sub
End Module
