''' <summary>
''' Turns raw bytes from each client's circular receive buffer into framed messages and acts on
''' them. DecodeClientMessage walks the buffer from lRxBufOut toward lRxBufIn, copying bytes into
''' the client's decode buffer until it reaches a terminator byte. It answers polls itself and
''' passes longer messages to the Process routines according to their first byte. Those routines
''' read the same bDecodeBuffer and lDecodeCount that the decoder filled, so they run before the
''' decoder clears lDecodeCount after dispatch. Login and info requests are checked by checksum and
''' embedded length before any reply goes out through ToClient, while GPIO, crosspoint and gain
''' commands are forwarded as they were received.
''' </summary>
Module FromClient


    'Decodes messages from the client
    Public Sub DecodeClientMessage(ByVal iIndex As Integer)

        ' Decodes at most one message per call. The loop stops at the first terminator, so bytes
        ' after it stay in the receive buffer for a later call. A message split across receives is
        ' rebuilt because lDecodeCount and lRxBufOut persist in Clients between calls. Example: if
        ' the buffer holds E7 … FF F5, the first call dispatches the E7 message and leaves F5 for
        ' the next call.
        Dim bDecodeByte As Byte     'Byte currently being decoded
        Dim bMessage As Byte        'One byte of a message
        Dim bResponse() As Byte     'Response to be sent back

        ' Starts at lRxBufOut, the last slot already consumed, and is incremented before each
        ' read, so lRxBufOut always names a processed slot.
        Dim lPointer As Integer     'Pointer thru the Buffer

        Dim sMessage As String = ""

        On Error GoTo Local_Error

        'Initialize the Client's Receive Buffer Pointer
        lPointer = Clients(iIndex).lRxBufOut

        'Decode all bytes in the buffer
        Do While lPointer <> Clients(iIndex).lRxBufIn

            lPointer = lPointer + 1            'Increment Client buffer pointer

            ' Valid indices run from 0 to gcRECEIVEBUFFERSIZE inclusive, and the pointer wraps
            ' only after the last slot. With a size of 100, slot 100 is read and then slot 0.
            If lPointer > gcRECEIVEBUFFERSIZE Then          'Check for buffer wrap 
                lPointer = 0
            End If

            'Check for Decode overflow ************************************************
            If Clients(iIndex).lDecodeCount = gcDECODEBUFFERSIZE Then
                ' The limit is checked before the byte is stored, and lRxBufOut has not yet moved
                ' past it. The byte that hits the limit therefore stays unread and becomes the
                ' first byte decoded after the overrun handler clears the count.
                GoTo Decode_Overrun
            End If

            bDecodeByte = Clients(iIndex).bReceiverBuffer(lPointer)
            Clients(iIndex).lDecCount += 1

            ' A byte with the high bit set, other than FF, starts a new message, so whatever is in
            ' the decode buffer is discarded. That content is logged as partial if its last byte
            ' was not FF. FF itself is a terminator and falls through to be appended.
            If (bDecodeByte And &H80) > 0 Then
                If bDecodeByte <> &HFF Then

                    If Clients(iIndex).lDecodeCount > 0 Then
                        If Clients(iIndex).bDecodeBuffer(Clients(iIndex).lDecodeCount - 1) <> &HFF Then

                            LogError("Received Partial Message " &
                            Hex(Clients(iIndex).bDecodeBuffer(0)) & " " &
                            Clients(iIndex).lDecodeCount & "Bytes - " &
                            Clients(iIndex).sIPAddress)
                        End If
                    End If

                    ' Restarting at index 0 makes the start byte bDecodeBuffer(0), which is the
                    ' command byte used for dispatch below.
                    Clients(iIndex).lDecodeCount = 0

                End If
            End If

            'Add byte to decode buffer
            Clients(iIndex).bDecodeBuffer(Clients(iIndex).lDecodeCount) = bDecodeByte
            ' Saved for each byte, only after it is stored, so an exit on a terminator leaves
            ' lRxBufOut pointing at that terminator.
            Clients(iIndex).lRxBufOut = lPointer                             'Save Rx buffer pointer
            Clients(iIndex).lDecodeCount = Clients(iIndex).lDecodeCount + 1
            ' FF ends a full message. F5 and F4 are single-byte messages: each has the high bit
            ' set and so has already reset the count, which means it sits alone at index 0.
            If (bDecodeByte = &HFF) Or (bDecodeByte = &HF5) Or (bDecodeByte = &HF4) Then

                Exit Do                     'Exit the loop if end of message detected
            End If


        Loop

        ' If the loop ran out of bytes before a terminator, this is the first byte of an
        ' unfinished message; the Case Else check below detects that case.
        bMessage = Clients(iIndex).bDecodeBuffer(0)


        Select Case bMessage

            Case &HF5
                'The Message is a Poll

                ReDim bResponse(0)
                ' Not binds tighter than And, so the F4 reply needs gvtLostConnect to be False and
                ' gvtGotSysData to be True; otherwise the reply is 131.
                If Not gvtLostConnect And gvtGotSysData Then
                    bResponse(0) = &HF4
                Else
                    bResponse(0) = 131
                End If
                SendtoSingleIP(bResponse, iIndex, 1)

                ' A poll from the client clears its missed-poll count, and clearing the decode
                ' count lets the next byte start a new message at index 0.
                Clients(iIndex).MissedPolls = 0
                Clients(iIndex).lDecodeCount = 0

            ' An F4 from the client gets no reply; it only counts as contact and clears the decode
            ' buffer.
            Case &HF4

                Clients(iIndex).MissedPolls = 0
                Clients(iIndex).lDecodeCount = 0

            ' If the last byte read is not FF, the Sub exits without clearing lDecodeCount. The
            ' unfinished message keeps its bytes and collects the rest on the next call.
            Case Else

                'if last byte doesn't mark the end of the message

                If Not (Clients(iIndex).bReceiverBuffer(lPointer) = &HFF) Then

                    ' we've got a problem!
                    Exit Sub
                End If

                'Message is longer then just a poll
                '****************************************************************
                If gvtModuleUpdate Then
                    ' While gvtModuleUpdate is set, only messages A5 (165) or A4 (164) from a
                    ' gcRCS client continue, and everything else is dropped after MissedPolls is
                    ' cleared. lDecodeCount is left unchanged, but the next start byte resets it,
                    ' and because the dropped message ended in FF no partial-message log follows.
                    If (Not (Clients(iIndex).Type = gcRCS)) Or ((Not (bMessage = 165)) And (Not (bMessage = 164))) Then

                        Clients(iIndex).MissedPolls = 0
                        Exit Sub
                    End If
                End If

                'Check for Incomplete Messages
                '****************************************************************
                If Not bMessage = 129 Then
                    ' Scans the bytes between the command byte and the FF terminator, indices 1 to
                    ' count-2. A set high bit there is only logged, and processing continues.
                    ' Message 129 (&H81, handled by ProcessLoginType) skips the scan.
                    For c = 1 To Clients(iIndex).lDecodeCount - 2

                        'high bit set = an error.
                        If (Clients(iIndex).bDecodeBuffer(c) And &H80) <> 0 Then
                            LogError("Incomplete Message " & Hex(bMessage) & " from Client")
                        End If
                    Next
                End If

                If gvtDemoMode Then
                    If bMessage = 1 Then
                        GoTo SendMsg
                    ElseIf bMessage <> 0 Then
                        GoTo SendMsg
                    ElseIf bMessage <> 0 Then
                        GoTo SendMsg
                    ElseIf Not (bMessage = 231) And Not (bMessage = 164) And Not (bMessage = 129) And Not (bMessage = 128) Then
                        FromRIO.DecodeSwitcherMessage()
                        Exit Sub
                    End If
                End If


' Dispatches on the command byte; each Process routine reads the message directly from this
' client's decode buffer. Listed codes without a body are accepted and dropped silently, and only
' unlisted codes reach the Unknown Command log.
SendMsg:            Select Case bMessage


                    Case &HE7
                        ProcessClientInfoRequest(iIndex)

                    Case &HFE
                        ProcessClientCrosspointCommand(iIndex)

                    Case &H82

                    Case &HFC

                    Case &HF1

                    Case &HF8

                    Case &H80

                    Case &HFB

                    Case &HE2

                    Case &HDF

                    Case &HF0

                    Case &H81
                        ProcessLoginType(iIndex)

                    Case &HE3
                        ProcessClientGain(iIndex)

                    Case &HEE

                    Case &HA5

                    Case &HA4

                    Case &HDC

                    Case &HDA

                    Case &HE4

                    Case &HA3

                    Case &HD2

                    Case &HFD
                        ProcessClientGPIOState(iIndex)

                    Case &HD0

                    Case &HD8

                    Case &HD7

                    Case &HD5

                    Case &HEF

                    Case &HE9

                    Case &HCC

                    Case &HC5

                    Case &HCE

                    Case &HC6

                    Case Else
                        LogError("Unknown Command " & Hex(bMessage) & " - " & iIndex)
                        'we have an unknown msg
                End Select
                ' Runs after every handler returns, including handlers that exit early on a
                ' checksum or length error, so the next message starts at index 0.
                Clients(iIndex).lDecodeCount = 0
        End Select


        Exit Sub

' A runtime error anywhere in decoding ends here and leaves lDecodeCount as it was.
Local_Error:

        ErrorMessage("Error Decoding Client Message", "Socket Error")
        Exit Sub

Decode_Overrun:

        ErrorMessage("Client Decode Buffer Overflow", "Socket Error")
        ' Discards the partial message; decoding resumes with the byte that overflowed.
        Clients(iIndex).lDecodeCount = 0
        Exit Sub

    End Sub

    'Process client login Type request
    '----------------------------------------------------------------------
    Public Sub ProcessLoginType(ByVal iIndex As Short)

        ' Reads the client type from the short at offset 5, checks the checksum and embedded
        ' length, then records the type, a display label and the starting verified state. Frame
        ' layout, shared with ProcessClientInfoRequest: byte 0 is the command, shorts sit at
        ' offsets 1 and 3, and the payload starts at 5. At the end come a length value at n-7, a
        ' checksum short at n-3 and FF at n-1, where n is lDecodeCount.
        On Error GoTo Local_Error

        Dim sTypeLabel As String

        'our info
        Dim iClient As Short

        Dim iMessageLength As Short
        Dim lengthToEnd As Short

        Dim iCommand As Short

        Const ClientInfoReqStr As String = "Login Type"

        Dim XferBuf() As Byte

        'Initialize The DecodeBuffer and pointer
        XferBuf = Clients(iIndex).bDecodeBuffer
        ' lDecodeCount includes both the command byte and the FF terminator, so it is the full
        ' frame length n.
        iMessageLength = Clients(iIndex).lDecodeCount

        lengthToEnd = ByteManipulation.rxReadShort(XferBuf, 1)
        iCommand = ByteManipulation.rxReadShort(XferBuf, 3)

        'Retrieve The Type of Client it is
        iClient = ByteManipulation.rxReadShort(XferBuf, (1 + 2 + 2))

        ' Example: with n = 20, the received checksum is read at offset 17 and the length value at
        ' 13, which must equal 19 (n - 1). Either mismatch exits before Clients is written, so
        ' Type and tVerified keep their earlier values.
        If ByteManipulation.GetByteCheckSum(XferBuf, iMessageLength, 3) <> ByteManipulation.rxReadShort(XferBuf, (iMessageLength - 3)) Then
            LogError("Client Check Sum Error " + ClientInfoReqStr + _
            "(" + CStr(iMessageLength) + ")")
            Exit Sub
        End If

        'Check Message Length
        If ((iMessageLength - 1) <> ByteManipulation.rxReadInteger(XferBuf, iMessageLength - 7, False)) Then

            LogError("Client Message Length Error " + ClientInfoReqStr)
            Exit Sub
        End If

        ' Type is stored even when it matches no known constant; in that case the label reads
        ' Unknown Connection Request.
        Clients(iIndex).Type = iClient

        Select Case iClient
            Case gcRCS
                sTypeLabel = "RCS Connection"

            Case gcUDPSERVER
                sTypeLabel = "UDP Server Connection"

            Case gcANC8
                sTypeLabel = "ANC-8 SoftPanel Connection"

            Case gcAXC8
                sTypeLabel = "AXC-8 SoftPanel Connection"

            Case gcMINI
                sTypeLabel = "Mini SoftPanel Connection"

            Case gcMULTI
                sTypeLabel = "Multi SoftPanel Connection"

            Case gcIM
                sTypeLabel = "IM SoftPanel Connection"

            Case gcAUTOMATION
                sTypeLabel = "Automation Connection"

            Case gcUSICONSOLE
                sTypeLabel = "Console Connection"

            Case gcINTERCOM
                sTypeLabel = "Intercom SoftPanel Connection"

            Case gcFADER
                sTypeLabel = "Output Level Control Connection"

            Case gcTURRET
                sTypeLabel = "Turret SoftPanel Connection"

            Case gcMULTIEX
                sTypeLabel = "MultiPanel EX Connection"

            Case gcADMINPANEL
                sTypeLabel = "Admin Panel Connection"

            Case gcOUTPUTSTATUS
                sTypeLabel = "Output Status Connection"

            Case gcMEMRECALL
                sTypeLabel = "Memory Recall Connection"

            Case Else

                sTypeLabel = "Unknown Connection Request"

        End Select

        'Set the Clients info
        Clients(iIndex).sTypeLabel = sTypeLabel

        ' Shows the chosen label together with the client's IP address on the activity display.
        DisplayActivity(sTypeLabel, Clients(iIndex).sIPAddress, True)


        ' Order matters here. The empty-password tests come first. Because the >= gcSOFTPANEL
        ' tests come before the per-type tests, any type constant at or above gcSOFTPANEL is
        ' decided there and never reaches the later branches.
        If gvsPassword = "" And Clients(iIndex).Type = gcRCS Then
            Clients(iIndex).tVerified = True
        ElseIf gvsPanelPassword = "" And Clients(iIndex).Type >= gcSOFTPANEL Then
            Clients(iIndex).tVerified = True
        ElseIf Clients(iIndex).Type >= gcSOFTPANEL Then
            Clients(iIndex).tVerified = False    'Panel types must send their password
        ElseIf Clients(iIndex).Type = gcAUTOMATION Then
            Clients(iIndex).tVerified = True
        ElseIf Clients(iIndex).Type = gcUSICONSOLE Then
            Clients(iIndex).tVerified = True
        ElseIf Clients(iIndex).Type = gcMEMRECALL Then
            Clients(iIndex).tVerified = True
        ElseIf Clients(iIndex).Type = gcUDPSERVER Then
            Clients(iIndex).tVerified = True
        ElseIf Clients(iIndex).Type = gcMULTIEX Then
            Clients(iIndex).tVerified = True
        ElseIf Clients(iIndex).Type = gcOUTPUTSTATUS Then
            Clients(iIndex).tVerified = True
        ElseIf Clients(iIndex).Type = gcADMINPANEL Then
            Clients(iIndex).tVerified = True
        Else
            ' Types matched by no earlier branch, including unknown values below gcSOFTPANEL,
            ' start unverified.
            Clients(iIndex).tVerified = False    'Client didn't send password
        End If


        Exit Sub

Local_Error:

        ErrorMessage("Error Processing Login Type", "Client Message Error")
        Exit Sub

    End Sub



    'Process client Info request type
    '----------------------------------------------------------------------
    Public Sub ProcessClientInfoRequest(ByVal iIndex As Short)

        ' Validates the frame the same way ProcessLoginType does, then walks a list of request
        ' records and sends one reply per record through ToClient, logging each to the activity
        ' display. After the checks, the payload holds a sequence number at offset 5 and the
        ' record count at offset 7, and the records start at offset 9.
        On Error GoTo Local_Error

        Dim iLoop As Integer

        Dim iCount As Integer       'Number of requests
        Dim lBufPointer As Integer

        Dim iMessageLength As Short
        Dim lengthToEnd As Short
        '----------------------------------------------------------------------
        Dim iReqType As Short
        Dim iReqTypeCnt As UInteger
        Dim iSwitcherIndex As Short
        Dim iReqSequenceNum As Short

        Dim iCountFlag As Integer

        Const ClientInfoReqStr As String = "Info Request"
        Dim iCommand As Short

        Dim XferBuf() As Byte

        'Initialize The DecodeBuffer and pointer
        XferBuf = Clients(iIndex).bDecodeBuffer
        iMessageLength = Clients(iIndex).lDecodeCount

        lengthToEnd = ByteManipulation.rxReadShort(XferBuf, 1)
        iCommand = ByteManipulation.rxReadShort(XferBuf, 3)

        If ByteManipulation.GetByteCheckSum(XferBuf, iMessageLength, 3) <> ByteManipulation.rxReadShort(XferBuf, (iMessageLength - 3)) Then
            LogError("Client Check Sum Error " + ClientInfoReqStr + _
            "(" + CStr(iMessageLength) + ")")
            Exit Sub
        End If

        ' Check Message Length
        If ((iMessageLength - 1) <> ByteManipulation.rxReadInteger(XferBuf, iMessageLength - 7, False)) Then

            LogError("Client Message Length Error " + ClientInfoReqStr)
            Exit Sub
        End If

        iReqSequenceNum = ByteManipulation.rxReadShort(XferBuf, (1 + 2 + 2))

        iCount = ByteManipulation.rxReadShort(XferBuf, (1 + 2 + 2 + 2))

        ' Each record holds a request type, an index and a flag, two bytes each, plus a count
        ' short when the flag is positive. Example: two records, the first with flag 0 and the
        ' second with flag 2, occupy offsets 9-14 and 15-22, leaving the pointer at 23.
        lBufPointer = 1 + 2 + 2 + 2 + 2

        ' A record count of zero or less skips the loop, so no reply is sent.
        For iLoop = 0 To iCount - 1

            'Get the request type
            iReqType = ByteManipulation.rxReadShort(XferBuf, lBufPointer)
            lBufPointer = lBufPointer + 2

            iSwitcherIndex = ByteManipulation.rxReadShort(XferBuf, lBufPointer)
            lBufPointer = lBufPointer + 2
            iCountFlag = ByteManipulation.rxReadShort(XferBuf, lBufPointer)
            lBufPointer = lBufPointer + 2
            ' The optional count short is read only when the flag is positive, which shifts every
            ' later record by two bytes.
            If iCountFlag > 0 Then
                iReqTypeCnt = ByteManipulation.rxReadShort(XferBuf, lBufPointer)
                lBufPointer = lBufPointer + 2

            End If

            'Reply to the Client with the requested Switcher Notification
            Select Case iReqType

                ' Request codes map to ToClient calls. Alpha and gain codes pass through
                ' unchanged, while links, channel config, display lists, network info and GPIO
                ' translate them to their own selectors; for example, 105 becomes 5 and 246
                ' becomes 11.
                Case 140
                    ToClient.SendClientSystemDescription(10, iIndex)

                    DisplayActivity("System Description Request", Clients(iIndex).sIPAddress, True)


                Case 10
                    ToClient.SendClientAlphas(10, iIndex)

                    DisplayActivity("Source Alpha Request", Clients(iIndex).sIPAddress, True)


                Case 15
                    ToClient.SendClientAlphas(15, iIndex)

                    DisplayActivity("All Source Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 20
                    ToClient.SendClientAlphas(20, iIndex)

                    DisplayActivity("Destination Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 25
                    ToClient.SendClientAlphas(25, iIndex)

                    DisplayActivity("All Destination Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 30
                    ToClient.SendClientAlphas(30, iIndex)

                    DisplayActivity("Opto Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 35
                    ToClient.SendClientAlphas(35, iIndex)

                    DisplayActivity("All Opto Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 40
                    ToClient.SendClientAlphas(40, iIndex)

                    DisplayActivity("Relay Alpha Request", Clients(iIndex).sIPAddress, True)


                Case 45
                    ToClient.SendClientAlphas(45, iIndex)

                    DisplayActivity("All Relay Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 50
                    ToClient.SendClientAlphas(50, iIndex)

                    DisplayActivity("Trigger Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 55
                    ToClient.SendClientAlphas(55, iIndex)

                    DisplayActivity("All Trigger Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 70
                    ToClient.SendClientAlphas(70, iIndex)

                    DisplayActivity("Location Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 80
                    ToClient.SendClientAlphas(80, iIndex)

                    DisplayActivity("Console Alpha Request", Clients(iIndex).sIPAddress, True)


                Case 81
                    ToClient.SendClientAlphas(81, iIndex)

                    DisplayActivity("All Console Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 11

                    ToClient.SendClientAlphas(11, iIndex)

                    DisplayActivity("Local Source Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 21

                    ToClient.SendClientAlphas(21, iIndex)

                    DisplayActivity("Local Destination Alpha Request", Clients(iIndex).sIPAddress, True)

                Case 100
                    ToClient.SendClientLinks(0, iIndex)

                    DisplayActivity("Source Links Request", Clients(iIndex).sIPAddress, True)


                Case 105
                    ToClient.SendClientLinks(5, iIndex)

                    DisplayActivity("All Source Links Request", Clients(iIndex).sIPAddress, True)

                Case 110
                    ToClient.SendClientLinks(10, iIndex)

                    DisplayActivity("Destination Links Request", Clients(iIndex).sIPAddress, True)


                Case 115
                    ToClient.SendClientLinks(15, iIndex)

                    DisplayActivity("All Destination Links Request", Clients(iIndex).sIPAddress, True)


                Case 130
                    ToClient.SendClientChannelConfig(0, iIndex)

                    DisplayActivity("Source Channel Configuration Request", Clients(iIndex).sIPAddress, True)

                Case 135
                    ToClient.SendClientChannelConfig(1, iIndex)

                    DisplayActivity("Destination Channel Configuration Request", Clients(iIndex).sIPAddress, True)

                Case 190
                    ToClient.SendClientPanelConfiguration(iIndex)

                    DisplayActivity("Panel Configuration Request", Clients(iIndex).sIPAddress, True)
                Case 150
                    ToClient.SendClientPanelStatus(iIndex)

                    DisplayActivity("Panel Status Request", Clients(iIndex).sIPAddress, True)
                Case 225
                    ToClient.SendClientSlotConfig(iIndex)

                    DisplayActivity("Slot Configuration Request", Clients(iIndex).sIPAddress, True)

                Case 230
                    ToClient.SendClientConsoleConfiguration(iIndex)

                    DisplayActivity("Console Config Request", Clients(iIndex).sIPAddress, True)

                Case 1
                    ToClient.SendClientCrosspointMap(iIndex)

                    DisplayActivity("Crosspoint Map Request", Clients(iIndex).sIPAddress, True)

                Case 245
                    ToClient.SendClientGPIO(10, iIndex)

                    DisplayActivity("Opto State Request", Clients(iIndex).sIPAddress, True)

                Case 246
                    ToClient.SendClientGPIO(11, iIndex)
                    DisplayActivity("Relay State Request", Clients(iIndex).sIPAddress, True)

                Case 247
                    ToClient.SendClientGPIO(12, iIndex)
                    DisplayActivity("Trigger State Request", Clients(iIndex).sIPAddress, True)

                Case 240

                    'Single message per opto now
                    ToClient.SendClientGPIO(15, iIndex)

                    DisplayActivity("Opto Configuration Request", Clients(iIndex).sIPAddress, True)

                Case 241
                    'Single message per opto now
                    ToClient.SendClientGPIO(16, iIndex)
                    DisplayActivity("Relay Configuration Request", Clients(iIndex).sIPAddress, True)

                Case 242
                    'Single message per opto now
                    ToClient.SendClientGPIO(17, iIndex)
                    DisplayActivity("Trigger Configuration Request", Clients(iIndex).sIPAddress, True)

                Case 210
                    ToClient.SendClientButtons(iIndex)

                    DisplayActivity("Button Templates Request", Clients(iIndex).sIPAddress, True)

                Case 120
                    ToClient.SendClientDisplayLists(0, iIndex)

                    DisplayActivity("Input Display Lists Request", Clients(iIndex).sIPAddress, True)

                Case 125
                    ToClient.SendClientDisplayLists(10, iIndex)

                    DisplayActivity("Output Display Lists Request", Clients(iIndex).sIPAddress, True)

                Case 350
                    ToClient.SendClientLocationMutes(iIndex)

                    DisplayActivity("Location Mutes Request", Clients(iIndex).sIPAddress, True)


                Case 155
                    ToClient.SendClientDeviceIDInfo(iIndex)

                    DisplayActivity("Device ID Request", Clients(iIndex).sIPAddress, True)

                Case 141
                    ToClient.SendClientNetworkInfo(0, iIndex)

                    DisplayActivity("Network Configuration Request", Clients(iIndex).sIPAddress, True)


                Case 142
                    ToClient.SendClientNetworkInfo(1, iIndex)

                    DisplayActivity("Network Connection Request", Clients(iIndex).sIPAddress, True)

                Case 8
                    ToClient.SendClientInhibitMap(iIndex)

                    DisplayActivity("Inhibit Map Request", Clients(iIndex).sIPAddress, True)


                Case 235
                    ToClient.SendClientMixMinusInfo(iIndex)

                    DisplayActivity("Mix Minus Info Request", Clients(iIndex).sIPAddress, True)


                Case 300
                    ToClient.SendClientGains(300, iIndex)

                    DisplayActivity("Input Trim Gain Request", Clients(iIndex).sIPAddress, True)

                Case 310
                    ToClient.SendClientGains(310, iIndex)

                    DisplayActivity("Output Trim Gain Request", Clients(iIndex).sIPAddress, True)

                Case 311
                    ToClient.SendClientGains(311, iIndex)

                    DisplayActivity("Mixer Output Level Request", Clients(iIndex).sIPAddress, True)

                ' Unknown codes are only shown on the activity display. The loop moves on to the
                ' next record, whose position does not depend on the code.
                Case Else
                    DisplayActivity("Unkown Request", Clients(iIndex).sIPAddress, True)


            End Select

        Next

        Exit Sub
' Replies already sent for earlier records stay sent when a later record raises an error.
Local_Error:

        ErrorMessage("Error Processing Info Request", "Client Message Error")
        Exit Sub

    End Sub

    'Process and forward client GPIO state messages
    '----------------------------------------------------------------------
    Public Sub ProcessClientGPIOState(ByVal iIndex As Short)

        ' Passes the decoded frame on through the client's ForwardClientDecodeBuffer without the
        ' checksum or length checks applied to login and info requests.
        On Error GoTo Local_Error

        Dim sMessageName As String
        Dim iMessageLength As Short

        Dim XferBuf() As Byte

        Dim lengthToEnd As Short

        sMessageName = "Received GPIO State"
        XferBuf = Clients(iIndex).bDecodeBuffer
        ' n counts the command byte and the FF terminator, so the whole frame is forwarded.
        iMessageLength = Clients(iIndex).lDecodeCount


        ' forward the client original request

        Clients(iIndex).ForwardClientDecodeBuffer(XferBuf, iMessageLength)
        lengthToEnd = ByteManipulation.rxReadShort(XferBuf, 1)
        lengthToEnd = ByteManipulation.rxReadShort(XferBuf, (1 + 2))

        Exit Sub
Local_Error:

        ErrorMessage("Error Processing GPIO State", "Client Message Error")
        Exit Sub
    End Sub




    'Process and forward Crosspoint determinations to all SoftPanel and all
    'crosspoint clients
    Public Sub ProcessClientCrosspointCommand(ByVal iIndex As Short)

        ' Hands this client's full decoded frame, from the command byte through the FF terminator,
        ' to ForwardClientDecodeBuffer as received, with no checksum or length validation here.
        On Error GoTo Local_Error

        Dim sMessageName As String
        Dim iMessageLength As Short

        Dim XferBuf() As Byte

        Dim lengthToEnd As Short


        sMessageName = "Received Crosspoint Command"
        XferBuf = Clients(iIndex).bDecodeBuffer
        ' The length comes from the decoder's count, not from the length field inside the frame.
        iMessageLength = Clients(iIndex).lDecodeCount


        ' forward the client original request

        Clients(iIndex).ForwardClientDecodeBuffer(XferBuf, iMessageLength)
        lengthToEnd = ByteManipulation.rxReadShort(XferBuf, 1)
        lengthToEnd = ByteManipulation.rxReadShort(XferBuf, (1 + 2))

        Exit Sub
Local_Error:

        ErrorMessage("Error Crosspoint Command", "Client Message Error")
        Exit Sub


    End Sub

    'Process and forward client gain commands
    Public Sub ProcessClientGain(ByVal iIndex As Short)

        ' Forwards the gain frame as received, like the GPIO and crosspoint handlers, using
        ' lDecodeCount as the length rather than any field inside the message.
        On Error GoTo Local_Error

        Dim sMessageName As String
        Dim iMessageLength As Short

        Dim XferBuf() As Byte

        Dim lengthToEnd As Short




        sMessageName = "Received Gain Command"
        XferBuf = Clients(iIndex).bDecodeBuffer
        ' n covers the whole frame, including the command byte and the FF terminator.
        iMessageLength = Clients(iIndex).lDecodeCount


        ' forward the client original request

        Clients(iIndex).ForwardClientDecodeBuffer(XferBuf, iMessageLength)

        lengthToEnd = ByteManipulation.rxReadShort(XferBuf, 1)
        lengthToEnd = ByteManipulation.rxReadShort(XferBuf, (1 + 2))

        Exit Sub
Local_Error:

        ErrorMessage("Error receiving gain Command", "Client Message Error")
        Exit Sub


    End Sub

End Module
