Imports System.Windows.Forms
Imports SocketTools
Imports SocketTools.InternetServer
Module SocketForm
    Public WithEvents SwitcherSocket As New SocketWrench
    Private Sub SwitcherSocket_OnConnect(sender As Object, e As EventArgs) Handles SwitcherSocket.OnConnect
        gvtSwitcherConnection = True
        DisplayActivity("Switcher Connection", gvsSwitcherIPAddr, True)

    End Sub

    Private Sub SwitcherSocket_OnDisconnect(sender As Object, e As EventArgs) Handles SwitcherSocket.OnDisconnect
        SwitcherSocket.Disconnect()
        gvtSwitcherConnection = False
        gviAllowedMisses = 40
        gvtStartup = True
        gviStartupStep = 0
        gvtLostConnect = True
        gvtGotSysData = False
        DisplayActivity("Switcher Connection lost", gvsSwitcherIPAddr, True)
    End Sub

    Private Sub SwitcherSocket_OnRead(sender As Object, e As EventArgs) Handles SwitcherSocket.OnRead
        Dim i, length, Index2 As Integer
        Dim rxdata(65536) As Byte
        On Error GoTo errtrap
        Do
            length = SwitcherSocket.Read(rxdata, 65536)
            If length > 0 Then 'Data
                Index2 = gvlSwitcherRxBufIn + 1
                For i = 0 To length - 1 Step 1

                    If Index2 > 750000 Then
                        Index2 = 0
                    End If
                    If Index2 = gvlSwitcherRxBufOut Then ' buffer overflow
                        GoTo Errtrap2
                    End If
                    gvbSwitcherBuffer(Index2) = rxdata(i)
                    gvlSwitcherRxBufIn = Index2
                    Index2 = Index2 + 1

                Next
            ElseIf length = 0 Then 'No Data
                Exit Do
            Else ' Error Condition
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
        gvtSwitcherReceive = True

        frmMain.shRxRio.FillColor = Color.Lime
        frmMain.tmrLed.Start()
        Exit Sub
errtrap:
        ErrorMessage("Error Receiving Switcher Data", "Socket Error")
        Exit Sub
Errtrap2:
        ErrorMessage("Switcher buffer overflow", "Socket Error")
    End Sub
    Public WithEvents listenSocket As New InternetServer
    Private Sub listenSocket_OnAccept(ByVal sender As Object, ByVal e As InternetServer.AcceptEventArgs) Handles listenSocket.OnAccept
        DisplayActivity("Incoming Client connection from " & e.ClientAddress & ":" & e.ClientPort.ToString, e.ClientAddress, True)
    End Sub

   
    Private Sub listenSocket_OnConnect(ByVal sender As Object, ByVal e As InternetServer.ConnectEventArgs) Handles listenSocket.OnConnect
        Dim newIndex, new2, i As Integer
        Dim j As Integer
        On Error GoTo HandleError
        listenSocket.ClientName = "Client " & listenSocket.ClientId.ToString
        new2 = listenSocket.ClientId - 1
        If Not new2 < gviIPCount Then
            ReDim Preserve gvaIPClients(new2)
            gviIPCount = new2 + 1
        End If
        If gvaIPClients(new2).tConnected Then
            ErrorMessage("Client ID in use", "Socket Error")
        End If
        gvaIPClients(new2).iType = 1
        gvaIPClients(new2).tConnected = True
        newIndex = 16383
        For i = 0 To gviMaxClient - 1
            If Not Clients(i).tConnected Then
                newIndex = i
                Exit For
            End If
        Next
        If newIndex = 16383 Then 'No empty slots found sSize up slot array by one for new slot
            ReDim Preserve Clients(gviMaxClient)
            newIndex = gviMaxClient
            gviMaxClient = gviMaxClient + 1
        End If
        gvaIPClients(new2).iIndex = newIndex
        Clients(newIndex).InitClient()
        Clients(newIndex).sIPAddress = listenSocket.ClientAddress
        j = listenSocket.ClientCount

        Clients(newIndex).iIndex = newIndex
        Clients(newIndex).iClientID = new2
        Clients(newIndex).iHandle = listenSocket.ClientHandle(listenSocket.ClientHandle.Count - 1)
        Clients(newIndex).tConnected = True
        ReDim Clients(newIndex).bReceiverBuffer(750000)
        ReDim Clients(newIndex).bDecodeBuffer(750000)
        DisplayActivity(listenSocket.ClientName & " connected to server ", Clients(newIndex).sIPAddress, True)
        gviClientCount = gviClientCount + 1
        Call ToClient.SendTypeRequest(newIndex)
        Exit Sub
HandleError:
        ErrorMessage("Error Getting Handle", "Socket Error")
        Exit Sub

    End Sub


    Private Sub listenSocket_OnDisconnect(ByVal sender As Object, ByVal e As InternetServer.DisconnectEventArgs) Handles listenSocket.OnDisconnect
        Dim newIndex As Integer
        On Error GoTo HandleError
        newIndex = gvaIPClients(listenSocket.ClientId - 1).iIndex
        gvaIPClients(listenSocket.ClientId - 1).tConnected = False
        Clients(newIndex).Disconnect()
        DisplayActivity(listenSocket.ClientName & " disconnected from server ", Clients(newIndex).sIPAddress, True)
        gviClientCount = gviClientCount - 1
        Exit Sub
HandleError:
        ErrorMessage("Error Getting Handle", "Socket Error")
        Exit Sub
    End Sub

    Private Sub listenSocket_OnError(ByVal sender As Object, ByVal e As InternetServer.ErrorEventArgs) Handles listenSocket.OnError
        
        ErrorMessage("Error " & e.Error.ToString & " " & e.Description & " [" & e.Handle.ToString & "]", "Socket Error")
        
    End Sub
    
    Private Sub listenSocket_OnRead(ByVal sender As Object, ByVal e As InternetServer.ReadEventArgs) Handles listenSocket.OnRead
        Dim i As Integer
        Dim index3, length, sourceindex As Integer
        Dim rxData(65536) As Byte
        On Error GoTo HandleError
        sourceindex = gvaIPClients(listenSocket.ClientId - 1).iIndex
        length = listenSocket.Read(rxData)
        If length > 0 Then 'Data
            index3 = Clients(sourceindex).lRxBufIn + 1
            For i = 0 To length - 1 Step 1
                If index3 > 750000 Then
                    index3 = 0
                End If
                If index3 = Clients(sourceindex).lRxBufOut Then ' buffer overflow
                    GoTo BufferOverflow
                End If
                Clients(sourceindex).bReceiverBuffer(index3) = rxData(i)
                Clients(sourceindex).lRxBufIn = index3
                index3 = index3 + 1
                Clients(sourceindex).lRecvCount = Clients(sourceindex).lRecvCount + 1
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
    Public WithEvents USISocket As New InternetServer
    Private Sub usiSocket_OnAccept(ByVal sender As Object, ByVal e As InternetServer.AcceptEventArgs) Handles USISocket.OnAccept
        DisplayActivity("Incoming USI connection from " & e.ClientAddress & ":" & e.ClientPort.ToString, e.ClientAddress, True)
    End Sub


    Private Sub USISocket_OnConnect(ByVal sender As Object, ByVal e As InternetServer.ConnectEventArgs) Handles USISocket.OnConnect
        Dim newIndex, clientNumber, i As Integer
        Dim j As Integer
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
        gvaIPClients(clientNumber).iType = 3 ' USI Client
        gvaIPClients(clientNumber).tConnected = True
        newIndex = 16383
        For i = 0 To gviMaxUSIClient - 1
            If Not USIClients(i).tConnected Then
                newIndex = i
                Exit For
            End If
        Next
        If newIndex = 16383 Then 'No empty slots found sSize up slot array by one for new slot
            ReDim Preserve USIClients(gviMaxUSIClient)
            newIndex = gviMaxUSIClient
            gviMaxUSIClient = gviMaxUSIClient + 1
        End If
        gvaIPClients(clientNumber).iIndex = newIndex
        USIClients(newIndex).InitClient()
        USIClients(newIndex).sIPAddress = USISocket.ClientAddress
        j = USISocket.ClientCount

        USIClients(newIndex).iIndex = newIndex
        USIClients(newIndex).iHandle = USISocket.ClientHandle(USISocket.ClientHandle.Count - 1)
        USIClients(newIndex).tConnected = True
        ReDim USIClients(newIndex).bReceiverBuffer(750000)
        ReDim USIClients(newIndex).bDecodeBuffer(750000)
        DisplayActivity(USISocket.ClientName & " USI connection ", USIClients(newIndex).sIPAddress, True)
        DisplayActivity(" Handle Count: " & USISocket.ClientHandle.Count, USIClients(newIndex).sIPAddress, True)
        USISocket.Write(USIClients(newIndex).iHandle, "Login Successful" & vbCrLf)
        gviUSIClientCount = gviUSIClientCount + 1
        Exit Sub
HandleError:
        ErrorMessage("Error connecting to socket", "USI Socket Error")
        Exit Sub

    End Sub
    Private Sub USISocket_OnDisconnect(ByVal sender As Object, ByVal e As InternetServer.DisconnectEventArgs) Handles USISocket.OnDisconnect
        Dim newIndex As Integer
        On Error GoTo HandleError
        newIndex = gvaIPClients(USISocket.ClientId - 1).iIndex
        gvaIPClients(USISocket.ClientId - 1).tConnected = False
        USIClients(newIndex).Disconnect()
        DisplayActivity(USISocket.ClientName & " disconnected from server ", USIClients(newIndex).sIPAddress, True)
        gviUSIClientCount = gviUSIClientCount - 1
        Exit Sub
HandleError:
        ErrorMessage("Error Disconnecting Socket", "USI Socket Error")

    End Sub

    Private Sub USISocket_OnError(ByVal sender As Object, ByVal e As InternetServer.ErrorEventArgs) Handles USISocket.OnError
        ErrorMessage("Error " & e.Error.ToString & " " & e.Description & " [" & e.Handle.ToString & "]", "Socket Error")
    End Sub

    Private Sub USISocket_OnRead(ByVal sender As Object, ByVal e As InternetServer.ReadEventArgs) Handles USISocket.OnRead
        Dim i As Integer
        Dim length, sourceIndex, index3 As Integer
        Dim rxData(65536) As Byte
        On Error GoTo HandleError
        sourceIndex = gvaIPClients(USISocket.ClientId - 1).iIndex
        length = USISocket.Read(rxData)
        If length > 0 Then 'Data
            index3 = USIClients(sourceIndex).lRxBufIn + 1
            For i = 0 To length - 1 Step 1
                If index3 > 750000 Then
                    index3 = 0
                End If
                If index3 = USIClients(sourceIndex).lRxBufOut Then ' buffer overflow
                    GoTo BufferOverflow
                End If
                USIClients(sourceIndex).bReceiverBuffer(index3) = rxData(i)
                USIClients(sourceIndex).lRxBufIn = index3
                index3 = index3 + 1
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

    Public WithEvents LegacyListenSocket As New InternetServer
    Private Sub LegacyListenSocket_OnAccept(ByVal sender As Object, ByVal e As InternetServer.AcceptEventArgs) Handles LegacyListenSocket.OnAccept
        DisplayActivity("Incoming Legacy connection from " & e.ClientAddress & ":" & e.ClientPort.ToString, e.ClientAddress, True)
    End Sub


    Private Sub LegacyListenSocket_OnConnect(ByVal sender As Object, ByVal e As InternetServer.ConnectEventArgs) Handles LegacyListenSocket.OnConnect
        Dim newIndex, new2, i As Integer
        Dim j As Integer
        On Error GoTo HandleError
        LegacyListenSocket.ClientName = "Client " & LegacyListenSocket.ClientId.ToString
        new2 = LegacyListenSocket.ClientId - 1
        If Not new2 < gviIPCount Then
            ReDim Preserve gvaIPClients(new2)
            gviIPCount = new2 + 1
        End If
        If gvaIPClients(new2).tConnected Then
            ErrorMessage("Client ID in use", "Socket Error")
        End If
        gvaIPClients(new2).iType = 2
        gvaIPClients(new2).tConnected = True
        newIndex = 16383
        For i = 0 To gviMaxLegacyClient - 1
            If Not LegacyClients(i).tConnected Then
                newIndex = i
                Exit For
            End If
        Next
        If newIndex = 16383 Then 'No empty slots found sSize up slot array by one for new slot
            ReDim Preserve LegacyClients(gviMaxLegacyClient)
            newIndex = gviMaxLegacyClient
            gviMaxLegacyClient = gviMaxLegacyClient + 1
        End If
        gvaIPClients(new2).iIndex = newIndex
        LegacyClients(newIndex).InitClient()
        LegacyClients(newIndex).sIPAddress = LegacyListenSocket.ClientAddress
        j = LegacyListenSocket.ClientCount
        LegacyClients(newIndex).iIndex = newIndex
        LegacyClients(newIndex).iClientID = new2
        LegacyClients(newIndex).iHandle = LegacyListenSocket.ClientHandle(LegacyListenSocket.ClientHandle.Count - 1)
        LegacyClients(newIndex).tConnected = True
        ReDim LegacyClients(newIndex).bReceiverBuffer(750000)
        ReDim LegacyClients(newIndex).bDecodeBuffer(750000)
        DisplayActivity(LegacyListenSocket.ClientName & " connected to server ", LegacyClients(newIndex).sIPAddress, True)
        gviClientCount = gviClientCount + 1
        Call ToLegacy.SendLegacyTypeRequest(newIndex)
        Call ToLegacy.SendLegacySwitcherType(newIndex)
        Exit Sub
HandleError:
        ErrorMessage("Error Getting Handle", "Socket Error")
        Exit Sub

    End Sub


    Private Sub LegacyListenSocket_OnDisconnect(ByVal sender As Object, ByVal e As InternetServer.DisconnectEventArgs) Handles LegacyListenSocket.OnDisconnect
        Dim newIndex As Integer
        On Error GoTo HandleError
        newIndex = gvaIPClients(LegacyListenSocket.ClientId - 1).iIndex
        gvaIPClients(LegacyListenSocket.ClientId - 1).tConnected = False
        LegacyClients(newIndex).Disconnect()
        DisplayActivity(LegacyListenSocket.ClientName & " disconnected from server ", LegacyClients(newIndex).sIPAddress, True)
        gviClientCount = gviClientCount - 1
        Exit Sub
HandleError:
        ErrorMessage("Error Getting Handle", "Socket Error")
        Exit Sub
    End Sub

    Private Sub LegacyListenSocket_OnError(ByVal sender As Object, ByVal e As InternetServer.ErrorEventArgs) Handles LegacyListenSocket.OnError
        ErrorMessage("Error " & e.Error.ToString & " " & e.Description & " [" & e.Handle.ToString & "]", "Socket Error")
    End Sub
    
    Private Sub LegacyListenSocket_OnRead(ByVal sender As Object, ByVal e As InternetServer.ReadEventArgs) Handles LegacyListenSocket.OnRead
        Dim i As Integer
        Dim index3, length, sourceIndex As Integer
        Dim rxData(65536) As Byte
        On Error GoTo HandleError
        sourceIndex = gvaIPClients(LegacyListenSocket.ClientId - 1).iIndex
        length = LegacyListenSocket.Read(rxData)
        If length > 0 Then 'Data
            index3 = LegacyClients(sourceIndex).lRxBufIn + 1
            For i = 0 To length - 1 Step 1
                If index3 > 750000 Then
                    index3 = 0
                End If
                If index3 = LegacyClients(sourceIndex).lRxBufOut Then ' buffer overflow
                    GoTo BufferOverflow
                End If
                LegacyClients(sourceIndex).bReceiverBuffer(index3) = rxData(i)
                LegacyClients(sourceIndex).lRxBufIn = index3
                index3 = index3 + 1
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

    Public WithEvents USISendSocket As New SocketWrench

    Private Sub USISendSocket_OnConnect(sender As Object, e As EventArgs) Handles USISendSocket.OnConnect
        gvtUSISwitcherConnection = True
        DisplayActivity("USI Switcher Connection", gvsSwitcherIPAddr, True)

    End Sub

    Private Sub USISendSocket_OnDisconnect(sender As Object, e As EventArgs) Handles USISendSocket.OnDisconnect
        USISendSocket.Disconnect()
        gvtUSISwitcherConnection = False
        DisplayActivity("USI Switcher Connection lost", gvsSwitcherIPAddr, True)
    End Sub

    Private Sub USISendSocket_OnRead(sender As Object, e As EventArgs) Handles USISendSocket.OnRead
        Dim i, length, Index2 As Integer
        Dim rxdata(65536) As Byte
        On Error GoTo errtrap
        Do
            length = USISendSocket.Read(rxdata, 65536)
            If length > 0 Then 'Data
                Index2 = gvlUSISwitcherRxBufIn + 1
                For i = 0 To length - 1 Step 1

                    If Index2 > 50000 Then
                        Index2 = 0
                    End If
                    If Index2 = gvlUSISwitcherRxBufOut Then ' buffer overflow
                        GoTo Errtrap2
                    End If
                    gvbUSISwitcherBuffer(Index2) = rxdata(i)
                    gvlUSISwitcherRxBufIn = Index2
                    Index2 = Index2 + 1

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
        gvtUSISwitcherReceive = True
        Exit Sub
errtrap:
        ErrorMessage("Error Receiving Switcher USI Data", "Socket Error")
        Exit Sub
Errtrap2:
        ErrorMessage("USI Switcher buffer overflow", "Socket Error")
    End Sub
End Module
