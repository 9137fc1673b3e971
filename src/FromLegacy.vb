''' <summary>
''' Turns bytes received from each legacy client into framed messages and acts on them.
''' DecodeLegacyMessage drains the client's circular receive buffer into its decode buffer and
''' answers the one-byte poll messages itself. For a complete message ending in 255, it calls the
''' handler chosen by the first byte. Each Process routine then reads the same
''' LegacyClients(iIndex).bDecodeBuffer and lDecodeCount, checks the checksum held in the byte
''' before the terminator, and passes the parsed values to the matching Send routine or to the
''' client's OpenInfoRequests list. ServiceLegacyInfoRequest later answers one queued request at a
''' time, and the login-type and password handlers together set the client's tVerified flag.
''' </summary>
Module FromLegacy
    ''' <summary>
    ''' Each call consumes received bytes only up to the first terminator found, so one call handles
    ''' at most one message. Any bytes after it stay in the receive buffer for a later call.
    ''' </summary>
    Public Sub DecodeLegacyMessage(ByVal iIndex As Integer)
        Dim bSendBuffer() As Byte
        Dim iCmd As Byte
        Dim iChar As Byte
        Dim iLoop As Integer
        Dim sError As String
        Dim sErrText As String = ""

        On Error GoTo ErrorHandler
        ' lRxBufOut marks the last byte already consumed and lRxBufIn the last byte written.
        ' Reading starts one past lRxBufOut and stops when the two meet; if they are already
        ' equal, no bytes are read.
        iLoop = LegacyClients(iIndex).lRxBufOut
        Do Until iLoop = LegacyClients(iIndex).lRxBufIn
            iLoop = iLoop + 1
            ' The receive buffer runs from index 0 to gcRECEIVEBUFFERSIZE inclusive, so stepping
            ' past the top wraps to 0.
            If iLoop > gcRECEIVEBUFFERSIZE Then iLoop = 0
            ' This test runs before the byte is stored or lRxBufOut is advanced. On overflow, the
            ' byte that did not fit stays unconsumed and is read again into the emptied decode
            ' buffer on the next call.
            If LegacyClients(iIndex).lDecodeCount = gcDECODEBUFFERSIZE Then GoTo DecodeOverflow
            iChar = LegacyClients(iIndex).bReceiverBuffer(iLoop)
            ' lDecCount is a separate running count of every byte examined; the write position is
            ' lDecodeCount.
            LegacyClients(iIndex).lDecCount = LegacyClients(iIndex).lDecCount + 1
            ' A set high bit marks the first byte of a message. 255 also has it set but is the
            ' terminator, so it is excluded: 254 starts a new message, while 127 is payload.
            If (iChar And 128) And (iChar <> 255) Then
                'Start of Message Byte - Possibly Lost Something
                If LegacyClients(iIndex).lDecodeCount > 0 Then
                    ' A previous message that did not end in 255 is logged here and then dropped
                    ' by the reset below, so a lost terminator costs one message rather than the
                    ' whole stream.
                    If LegacyClients(iIndex).bDecodeBuffer(LegacyClients(iIndex).lDecodeCount - 1) <> 255 Then sError = "Received Partial Message " & Hex(LegacyClients(iIndex).bDecodeBuffer(0)) & " " & LegacyClients(iIndex).lDecodeCount & "Bytes - " & LegacyClients(iIndex).sIPAddress : LogError(sError)
                End If
                LegacyClients(iIndex).lDecodeCount = 0
            End If
            ' The start-of-message check above runs first, so a new command byte always lands at
            ' index 0.
            LegacyClients(iIndex).bDecodeBuffer(LegacyClients(iIndex).lDecodeCount) = iChar
            LegacyClients(iIndex).lRxBufOut = iLoop
            LegacyClients(iIndex).lDecodeCount = LegacyClients(iIndex).lDecodeCount + 1
            ' 255 ends a normal message. 245 and 244 also have the high bit set, so each arrives
            ' as a one-byte message that both starts and ends here.
            If (iChar = 255 Or iChar = 245 Or iChar = 244) Then Exit Do
        Loop

        ' A partial message is still dispatched on its first byte; the Case Else branch then
        ' leaves it buffered until its terminator arrives.
        iCmd = LegacyClients(iIndex).bDecodeBuffer(0)
        Select Case iCmd
            ' A 245 poll is answered at once with one byte: 244 while the link is up and system
            ' data is held, otherwise 241. Either way the client counts as heard from and the
            ' buffer is cleared.
            Case 245
                ReDim bSendBuffer(0)

                If gvtLostConnect = False And gvtGotSysData = True Then
                    bSendBuffer(0) = 244
                Else
                    bSendBuffer(0) = 241
                End If
                SendtoSingleLegacyIP(bSendBuffer, iIndex, 1)
                LegacyClients(iIndex).MissedPolls = 0
                LegacyClients(iIndex).lDecodeCount = 0
                Exit Sub

            ' 244 only shows that the client is alive, so the missed-poll count is cleared without
            ' a reply.
            Case 244
                LegacyClients(iIndex).MissedPolls = 0
                LegacyClients(iIndex).lDecodeCount = 0
                Exit Sub

            Case Else
                ' iLoop is still the index of the last byte read, so this tests whether the
                ' message is complete. If it is not, lDecodeCount is kept and the next call
                ' appends to it.
                If LegacyClients(iIndex).bReceiverBuffer(iLoop) = 255 Then
                    'End of message byte
                    If gvtModuleUpdate Then
                        If LegacyClients(iIndex).Type <> gcRCS Or (iCmd <> 165 And iCmd <> 164) Then LegacyClients(iIndex).MissedPolls = 0 : Exit Sub
                    End If

                    ' Every byte between the command and the terminator, checksum included, should
                    ' have its high bit clear. A byte that does not is logged, but the message is
                    ' still processed. Command 129 is exempt from this check.
                    If iCmd <> 129 Then
                        For iLoop = 1 To LegacyClients(iIndex).lDecodeCount - 2
                            If LegacyClients(iIndex).bDecodeBuffer(iLoop) And 128 Then LogError("Incomplete Message " & Hex(iCmd) & " from Client")
                        Next
                    End If

                    ' In demo mode, only a command of 0 goes to DecodeSwitcherMessage, because the
                    ' inner test always passes for 0. A command of 1 skips the block, and every
                    ' other value jumps straight to GetMessage.
                    If gvtDemoMode Then
                        If iCmd <> 1 Then
                            If iCmd <> 0 Then
                                GoTo GetMessage
                            End If
                            If iCmd <> 242 And iCmd <> 164 And iCmd <> 129 And iCmd <> 128 Then
                                DecodeSwitcherMessage()

                                Exit Sub
                            End If
                        End If
                    End If
GetMessage:
                    ' Commands listed with no call are accepted and silently ignored; only values
                    ' missing from this list are logged as unknown.
                    Select Case iCmd
                        Case 242
                            Call ProcessLegacyInfoRequest(iIndex)
                        Case 254
                            Call ProcessLegacyCrosspointChange(iIndex)
                        Case 130
                        Case 252
                        Case 239
                        Case 248
                        Case 250
                        Case 128
                            Call ProcessLegacyPassword(iIndex)
                        Case 253
                        Case 226
                        Case 228
                        Case 223
                            Call ProcessLegacyPanelDisplayLists(iIndex)
                        Case 129
                            Call ProcessLegacyLoginType(iIndex)
                        Case 227
                            Call ProcessLegacyGainChange(iIndex)
                        Case 222
                        Case 165
                        Case 164
                        Case 220
                        Case 218
                        Case 221
                        Case 163
                        Case 211
                            Call ProcessLegacyXpointMod(iIndex)
                        Case 217
                        Case 216
                        Case 215
                        Case 213
                        Case 207
                        Case 206
                        Case 204
                            Call ProcessLegacyPanelGroupData(iIndex)
                        Case 197
                        Case 203
                        Case 198
                        Case 214
                            Call ProcessLegacyOnOff(iIndex)
                        Case Else
                            LogError("Unknown Command " & Hex(iCmd) & " - " & iIndex)
                    End Select

                    ' The buffer is cleared only after the handler returns, because every Process
                    ' routine reads LegacyClients(iIndex).bDecodeBuffer and lDecodeCount directly.
                    LegacyClients(iIndex).lDecodeCount = 0
                End If
                ' Leaving here keeps control from running into the labels below.
                Exit Sub
        End Select

' Reached through On Error. Unlike the overflow path, it leaves lDecodeCount as it was.
ErrorHandler:
        sError = "Error Decoding Legacy Message"
        ErrorMessage(sError, "Socket Error")
        Exit Sub

' Reached only from the overflow test in the read loop; the partial message is discarded.
DecodeOverflow:
        sError = "Legacy Decode Buffer Overflow"
        ErrorMessage(sError, "Socket Error")
        LegacyClients(iIndex).lDecodeCount = 0
    End Sub

    ''' <summary>
    ''' Handles command 129, which names the kind of client. The message is four bytes with a
    ''' one-byte type, or five with a two-byte type, each followed by checksum and terminator. The
    ''' type sets the label and the starting tVerified state.
    ''' </summary>
    Public Sub ProcessLegacyLoginType(ByVal iIndex As Short)
        Dim sError As String
        Dim sTemp As String
        Dim sTitle As String
        Dim bReceiveBuf() As Byte
        Dim iMessageLength As Short
        Dim iType As Short

        sTitle = "Login Type"
        On Error GoTo ErrorHandler
        bReceiveBuf = LegacyClients(iIndex).bDecodeBuffer
        iMessageLength = LegacyClients(iIndex).lDecodeCount
        ' A wrong length is only logged here; the checksum test decides whether processing goes
        ' on.
        If iMessageLength <> 4 And iMessageLength <> 5 Then LogError("Message Length Error - " & sTitle)

        'First Verify the Check Sum
        If GetLegacyCheckSum(bReceiveBuf, LegacyClients(iIndex).lDecodeCount, 2) <> bReceiveBuf(iMessageLength - 2) Then
            LogError("Legacy Check Sum Error " & sTitle & "(" & iMessageLength & ")")
            Exit Sub
        End If

        ' A five-byte message takes its type from bytes 1 and 2 through rxReadShort, while a
        ' four-byte message uses byte 1 alone.
        If iMessageLength = 5 Then
            iType = rxReadShort(bReceiveBuf, 1)
        Else
            iType = bReceiveBuf(1)
        End If

        ' Type is stored before anything else uses it, because the verification block below and
        ' the RCS test in DecodeLegacyMessage under gvtModuleUpdate both read it.
        LegacyClients(iIndex).Type = iType

        Select Case iType
            Case gcRCS
                sTemp = "RCS Connection"
            Case gcUDPSERVER
                sTemp = "UDP Server Connection"
            Case gcANC8
                sTemp = "ANC-8 SoftPanel Connection"
            Case gcAXC8
                sTemp = "AXC-8 SoftPanel Connection"
            Case gcMINI
                sTemp = "Mini SoftPanel Connection"
            Case gcMULTI
                sTemp = "Multi SoftPanel Connection"
            Case gcIM
                sTemp = "IM SoftPanel Connection"
            Case gcAUTOMATION
                sTemp = "Automation Connection"
            Case gcUSICONSOLE
                sTemp = "Console Connection"
            Case gcINTERCOM
                sTemp = "Intercom SoftPanel Connection"
            Case gcFADER
                sTemp = "Output Level Control Connection"
            Case gcTURRET
                sTemp = "Turret SoftPanel Connection"

                ' A turret connection also queues request 155 on the global gvaOpenInfoRequests
                ' and sends the numeric request for it at once.
                gvaOpenInfoRequests.AddRequest(155)

                SendRIONumericInfoRequest(155, 0, 0)

            Case gcMULTIEX
                sTemp = "MultiPanel EX Connection"

            Case gcADMINPANEL
                sTemp = "Admin Panel Connection"

            Case gcOUTPUTSTATUS
                sTemp = "Output Status Connection"

            Case gcMEMRECALL
                sTemp = "Memory Recall Connection"

            ' An unrecognised type is still kept in Type and shown as unknown.
            Case Else
                sTemp = "Unknown Connection Request"
        End Select

        LegacyClients(iIndex).sTypeLabel = sTemp
        DisplayActivity(sTemp, LegacyClients(iIndex).sIPAddress, True)

        ' The branches are tested in order, so any type at or above gcSOFTPANEL is settled by the
        ' two panel-password branches before the fixed per-type branches are reached. Such a panel
        ' becomes verified here only when gvsPanelPassword is empty; otherwise it must pass
        ' ProcessLegacyPassword.
        If gvsPassword = "" And LegacyClients(iIndex).Type = gcRCS Then
            LegacyClients(iIndex).tVerified = True
        ElseIf gvsPanelPassword = "" And LegacyClients(iIndex).Type >= gcSOFTPANEL Then
            LegacyClients(iIndex).tVerified = True
        ElseIf LegacyClients(iIndex).Type >= gcSOFTPANEL Then
            LegacyClients(iIndex).tVerified = False    'Panel types must send their password
        ElseIf LegacyClients(iIndex).Type = gcAUTOMATION Then
            LegacyClients(iIndex).tVerified = True
        ElseIf LegacyClients(iIndex).Type = gcUSICONSOLE Then
            LegacyClients(iIndex).tVerified = True
        ElseIf LegacyClients(iIndex).Type = gcMEMRECALL Then
            LegacyClients(iIndex).tVerified = True
        ElseIf LegacyClients(iIndex).Type = gcUDPSERVER Then
            LegacyClients(iIndex).tVerified = True
        ElseIf LegacyClients(iIndex).Type = gcMULTIEX Then
            LegacyClients(iIndex).tVerified = True
        ElseIf LegacyClients(iIndex).Type = gcOUTPUTSTATUS Then
            LegacyClients(iIndex).tVerified = True
        ElseIf LegacyClients(iIndex).Type = gcADMINPANEL Then
            LegacyClients(iIndex).tVerified = True
        Else
            ' Any type not matched above starts unverified.
            LegacyClients(iIndex).tVerified = False
        End If

        Exit Sub

ErrorHandler:
        sError = "Error Prpcessing " & sTitle
        ErrorMessage(sError, "Legacy Message Error")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Handles command 242, a bit mask of wanted information. A 13-byte message carries six mask
    ''' bytes; a 17-byte one carries ten, plus a count and first value used by request 66. Set bits
    ''' become entries in the client's OpenInfoRequests, which ServiceLegacyInfoRequest answers
    ''' later.
    ''' </summary>
    Public Sub ProcessLegacyInfoRequest(ByVal iIndex As Short)
        Dim bReceiveBuf() As Byte
        Dim sError As String
        Dim sTitle As String
        Dim iMessageLength As Short
        Dim bRequests(9) As Byte
        Dim iLoop1 As Short
        Dim iLoop2 As Short
        Dim iRequest As Short

        sTitle = "Info Request"

        On Error GoTo ErrorHandler
        bReceiveBuf = LegacyClients(iIndex).bDecodeBuffer
        iMessageLength = LegacyClients(iIndex).lDecodeCount

        ' Unlike the login handler, a bad checksum or length here discards the whole message.
        If GetLegacyCheckSum(bReceiveBuf, iMessageLength, 2) <> bReceiveBuf(iMessageLength - 2) Then LogError("Legacy Check Sum Error " & sTitle & "(" & iMessageLength & ")") : Exit Sub
        If iMessageLength <> 13 And iMessageLength <> 17 Then LogError("Message Length Error - " & sTitle) : Exit Sub

        ' bRequests is a new zeroed array on each call, so in the 13-byte form mask bytes 6 to 9
        ' stay 0 and ask for nothing.
        For iLoop1 = 0 To 5
            bRequests(iLoop1) = bReceiveBuf(iLoop1 + 1)
        Next

        If iMessageLength = 17 Then
            For iLoop1 = 6 To 9
                bRequests(iLoop1) = bReceiveBuf(iLoop1 + 1)
            Next
            ' These are globals shared by all clients. A 13-byte message leaves the values from an
            ' earlier message in place.
            gviLegacyRequestCount = rxReadShort(bReceiveBuf, 11)
            gviLegacyRequestFirst = rxReadShort(bReceiveBuf, 13)
        End If

        ' Bits 1 and 2 of the second mask byte add requests 8 and 9 directly. The loop below maps
        ' the same bits to the same numbers, so each is passed to AddRequest twice.
        If bRequests(1) \ 2 And 1 Then LegacyClients(iIndex).OpenInfoRequests.AddRequest(8)
        If bRequests(1) \ 4 And 1 Then LegacyClients(iIndex).OpenInfoRequests.AddRequest(9)

        iRequest = 0

        ' Requests run seven per mask byte, and bit 7 is never read: request = byte index * 7 +
        ' bit. For example, bit 3 of byte 9 gives 9*7+3 = 66, and bit 1 of byte 1 gives 8.
        For iLoop1 = 0 To 9
            For iLoop2 = 0 To 6
                If (bRequests(iLoop1) \ (2 ^ iLoop2) And 1) = 1 Then
                    LegacyClients(iIndex).OpenInfoRequests.AddRequest(iRequest)
                End If
                iRequest = iRequest + 1
            Next
        Next

        Exit Sub

ErrorHandler:
        sError = "Error Prpcessing " & sTitle
        ErrorMessage(sError, "Legacy Message Error")
    End Sub

    ''' <summary>
    ''' Answers one queued info request for the client, either the one passed in or the first
    ''' defined slot in OpenInfoRequests. The numeric argument passed to each Send routine differs
    ''' per case and pairs with the title that case logs.
    ''' </summary>
    Public Sub ServiceLegacyInfoRequest(ByVal iIndex As Short, Optional ByVal iRequest As Short = gcNOTDEFINED)
        Dim iCount As Short
        Dim iMax As Short
        Dim sError As String
        Dim sTitle As String
        Dim tDisplay As Boolean
        Dim iDestination As Short

        On Error GoTo ErrorHandler

        ' The scan assigns each slot to iRequest before testing it. When no slot is defined,
        ' iRequest ends as gcNOTDEFINED and is handled by Case Else.
        If iRequest = gcNOTDEFINED Then
            For iCount = 1 To LegacyClients(iIndex).OpenInfoRequests.bMax
                iRequest = LegacyClients(iIndex).OpenInfoRequests.iRequests(iCount)
                If iRequest <> gcNOTDEFINED Then
                    Exit For
                End If
            Next

        End If

        ' Only request 66 and unrecognised numbers are removed from OpenInfoRequests here; every
        ' other case leaves its entry in place after sending.
        Select Case iRequest
            Case 8
                SendLegacyAlphas(iIndex, 10)
                sTitle = "Source Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 9
                SendLegacyAlphas(iIndex, 20)
                sTitle = "Destination Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 24
                SendLegacyAlphas(iIndex, 30)
                sTitle = "Opto Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 25
                SendLegacyAlphas(iIndex, 40)
                sTitle = "Relay Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 28
                SendLegacyAlphas(iIndex, 70)
                sTitle = "Console Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 14
                SendLegacySalvos(iIndex)
                sTitle = "Salvo Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 7
                SendLegacyCrosspointMap(iIndex, gcNOTDEFINED)
                sTitle = "Crosspoint Map Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 10
                SendLegacyLinks(iIndex, 10)
                sTitle = "Source Links Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 11
                SendLegacyLinks(iIndex, 20)
                sTitle = "Destination Links Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 12
                SendLegacyInhibitMaps(iIndex)
                sTitle = "Inhibit Map Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 41
                SendLegacyICOMConfiguration(iIndex)
                sTitle = "ICOM Call Answer Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 17
                SendLegacyOptoRelayState(iIndex, 30)
                sTitle = "Opto State Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 16
                SendLegacyOptoRelayState(iIndex, 40)
                sTitle = "Relay State Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 60
                SendLegacyPanelDisplayLists(iIndex, 11)
                sTitle = "Panel Input Display Lists Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 61
                SendLegacyPanelDisplayLists(iIndex, 21)
                sTitle = "Panel Output Display Lists Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 62
                SendLegacyPanelDisplayLists(iIndex, 31)
                sTitle = "Panel Opto Display Lists Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 63
                SendLegacyPanelDisplayLists(iIndex, 41)
                sTitle = "Panel Relay Display Lists Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 58
                SendLegacyPanelGroupData(iIndex)
                sTitle = "Panel Group Data Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 59
                SendLegacyPanelButtonData(iIndex)
                sTitle = "Panel Button Data Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            ' Two configuration blocks are sent, 40 first and then 30.
            Case 23
                SendLegacyGPIOConfig(iIndex, 40)
                SendLegacyGPIOConfig(iIndex, 30)
                sTitle = "Opto/Relay Configuration Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 15
                SendLegacyGains(iIndex)
                sTitle = "Gain Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 36
                SendLegacyDeviceIDInfo(iIndex)
                sTitle = "Device ID Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 30
                SendLegacyInChanConfig(iIndex)
                sTitle = "Source Channel Configuration Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 47
                SendLegacyAlphas(iIndex, 12)
                sTitle = "Local Input Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 48
                SendLegacyAlphas(iIndex, 22)
                sTitle = "Local Output Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 27
                SendLegacyAlphas(iIndex, 60)
                sTitle = "Location Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 65
                SendLegacyAlphas(iIndex, 35)
                sTitle = "Trigger Alpha Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)

            Case 66
                ' gviLegacyRequestFirst is rebased only when it exceeds the local system's bus
                ' output count. For example, with iBusOutputCount 32 and iBusOutputStart 100, a
                ' first value of 105 becomes 5, while 20 is passed on unchanged.
                If gviLegacyRequestFirst > gvaSystems(gvaLocalSystem.iSystemNumber).iBusOutputCount Then gviLegacyRequestFirst = gviLegacyRequestFirst - gvaSystems(gvaLocalSystem.iSystemNumber).iBusOutputStart
                SendRIONumericInfoRequest(400, gviLegacyRequestCount, gviLegacyRequestFirst)
                LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(iRequest)
                sTitle = "Level Data Request"
                DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, False)

            Case 1
                ' Request 1 sends the password to an admin panel and logs no activity entry.
                SendPasswordtoAdminPanel(iIndex)

            Case Else
                LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(iRequest)

        End Select

        Exit Sub

ErrorHandler:
        sError = "Error Servicing Info Request"
        ErrorMessage(sError, "Legacy Message Error")
    End Sub

    ''' <summary>
    ''' Handles command 254. The body is a command-type word, then input and output, then optional
    ''' fields chosen by flag bits in that word. The result goes to either the GPIO routine or the
    ''' take routine and is then logged with readable channel labels.
    ''' </summary>
    Public Sub ProcessLegacyCrosspointChange(ByVal iIndex As Short)
        Dim bReceiveBuf() As Byte
        Dim bMessageBuf(9) As Byte
        Dim sError As String
        Dim sTitle As String
        Dim iMessageLength As Short
        Dim iBuf As Integer
        Dim uChange As uLegacyAdvancedTake
        Dim iCmdType As Short
        Dim cDest As Channel
        Dim sDest As String
        Dim sSource As String

        cDest = New Channel

        On Error GoTo ErrorHandler

        sTitle = "Crosspoint Change"
        bReceiveBuf = LegacyClients(iIndex).bDecodeBuffer
        iMessageLength = LegacyClients(iIndex).lDecodeCount

        If GetLegacyCheckSum(bReceiveBuf, iMessageLength, 2) <> bReceiveBuf(iMessageLength - 2) Then LogError("Legacy Check Sum Error " & sTitle & "(" & iMessageLength & ")") : Exit Sub
        ' A nine-byte message holds the command, three two-byte fields, the checksum and the
        ' terminator; an 11-byte message adds the gain field.
        If iMessageLength <> 9 And iMessageLength <> 11 And iMessageLength <> 33 Then LogError("Message Length Error - " & sTitle) : Exit Sub

        ' Fields are read in a fixed order, and iBuf advances by each field's width. When both
        ' flags are set, the gain field must come before the device and aux fields.
        iBuf = 1
        iCmdType = rxReadShort(bReceiveBuf, iBuf)
        iBuf = iBuf + 2
        uChange.iInput = rxReadShort(bReceiveBuf, iBuf)
        iBuf = iBuf + 2
        uChange.iOutput = rxReadShort(bReceiveBuf, iBuf)
        iBuf = iBuf + 2

        If iCmdType And gcWITHGAIN Then
            uChange.iGain = rxReadShort(bReceiveBuf, iBuf)
            iBuf = iBuf + 2
        End If

        If iCmdType And gcWITHMULTIGAIN Then
            uChange.iDeviceID = rxReadShort(bReceiveBuf, iBuf)
            iBuf = iBuf + 2
            uChange.iAuxID = rxReadShort(bReceiveBuf, iBuf)
            iBuf = iBuf + 2
            iBuf = iBuf + 5
        End If

        ' A set 64 bit selects the GPIO path, which takes only the command type, input and output;
        ' otherwise the whole uChange goes to the take routine.
        If iCmdType And 64 Then
            SendLegacyGPIOCommandtoSwitcher(iCmdType, uChange.iInput, uChange.iOutput)
        Else
            SendLegacyTakeCommandtoSwitcher(iCmdType, uChange)
        End If

        ' Labels are built after the command has gone out, so an input or output outside
        ' gvaLegacyInData or gvaLegacyOutData raises an error only after sending. One Channel
        ' object serves both ends, with system and channel shown one-based: system 0, type 3,
        ' channel 11 gives 001.003.0012.
        cDest.FullNumber = gvaLegacyInData(uChange.iInput).lFullChannel
        sSource = Format(cDest.System + 1, "000") & "." & Format(cDest.Type, "000") & "." & Format(cDest.Channel + 1, "0000")
        cDest.FullNumber = gvaLegacyOutData(uChange.iOutput).lFullChannel
        sDest = Format(cDest.System + 1, "000") & "." & Format(cDest.Type, "000") & "." & Format(cDest.Channel + 1, "0000")

        ' Only the low nine bits choose the label. A value that matches no case keeps the title
        ' set at the start.
        Select Case iCmdType And &H1FF
            Case gcREPLACE
                sTitle = "Take - In:" & sSource & "-->Out:" & sDest
            Case gcSUMON
                sTitle = "Sum On - In:" & sSource & "-->Out:" & sDest
            Case gcSUMOFF
                sTitle = "Sum Off - In:" & sSource & "-->Out:" & sDest
            Case gcOFF
                sTitle = "Turn Off:" & sDest
            Case gcPTAKE
                sTitle = "Priority Take - In:" & sSource & "-->Out:" & sDest
            Case gcPSUMON
                sTitle = "Priority Sum On - In:" & sSource & "-->Out:" & sDest
            Case gcPSUMOFF
                sTitle = "Priority Sum Off - In:" & sSource & "-->Out:" & sDest
            Case gcMOMENTARY 'Relay On Command - Ack Message
                sTitle = "Momentary Relay:" & sDest
            Case gcLATCH 'Relay On Command - Ack Message
                sTitle = "Latch Relay:" & sDest
            Case gcRELEASE 'Relay Off Command - Ack Message
                sTitle = "Release Relay:" & sDest
            Case gcOPTO_ON 'Trigger Active Command - Ack Message
                sTitle = "Trigger Active:" & sSource
            Case gcOPTO_OFF 'Trigger InActive Command - Ack Message
                sTitle = "Trigger Inactive:" & sSource
        End Select

        DisplayActivity(sTitle, LegacyClients(iIndex).sIPAddress, True)
        Exit Sub

ErrorHandler:
        sError = "Error Processing " & sTitle
        ErrorMessage(sError, "Legacy Message Error")
    End Sub

    ''' <summary>
    ''' Handles command 128. The message is the command, a request code, a length byte, that many
    ''' characters, the checksum and the terminator, so a four-character password arrives as nine
    ''' bytes. Which password is checked depends on the client's Type, and failures are counted
    ''' toward disconnection.
    ''' </summary>
    Public Sub ProcessLegacyPassword(ByVal iIndex As Integer)
        Dim bReceiveBuf() As Byte
        Dim sError As String
        Dim sTemp As String
        Dim iChar As Byte
        Dim sTitle As String
        Dim tBadPassword As Boolean
        Dim iMessageLength As Short
        Dim iLoop As Integer
        Dim iLoop1 As Integer
        Dim iLen As Integer
        Dim iClientID As Short
        Dim iRequest As Short

        sTitle = "Password"

        On Error GoTo ErrorHandler
        bReceiveBuf = LegacyClients(iIndex).bDecodeBuffer
        iMessageLength = LegacyClients(iIndex).lDecodeCount

        ' The request code is used only by the admin panel branch, where 5 stores a new value in
        ' gvsMultiEXPassword.
        iRequest = bReceiveBuf(1)
        iLen = bReceiveBuf(2)

        'First verify that this is the complete message
        If iMessageLength <> iLen + 5 Then
            'Send Back Password Character Request
            SendLegacyPasswordRequest(iIndex)
            Exit Sub
        End If

        ' This test comes before the checksum test, so a cancel is honoured even when the checksum
        ' is bad.
        If iLen = 0 Then
            'The user canceled the password input.  Disconnect the user
            If LegacyClients(iIndex).tConnected = True Then
                sTemp = "Connection Cancelled"
                DisplayActivity(sTemp, LegacyClients(iIndex).sIPAddress, True)
                ' iClientID is read before LegacyClients(iIndex).Disconnect runs and is then used
                ' to clear the matching gvaIPClients entry.
                iClientID = LegacyClients(iIndex).iClientID
                Call SocketForm.LegacyListenSocket.Disconnect(LegacyClients(iIndex).iHandle)
                DisplayActivity("Client disconnected from server - User", LegacyClients(iIndex).sIPAddress, True)
                Call LegacyClients(iIndex).Disconnect()
                gvaIPClients(iClientID).tConnected = False
            End If
            Exit Sub
        End If

        'Now verify the Check Sum
        If GetLegacyCheckSum(bReceiveBuf, iMessageLength, 2) <> bReceiveBuf(iMessageLength - 2) Then LogError("Legacy Check Sum Error " & sTitle & "(" & iMessageLength & ")") : Exit Sub

        ' Characters are collected up to iLen or up to the first 0 byte, whichever comes first, so
        ' a zero-padded password compares equal to its unpadded form.
        sTemp = ""
        For iLoop = 0 To iLen - 1
            sError = Chr(bReceiveBuf(iLoop + 3))
            iChar = Asc(sError)
            If iChar = 0 Then sError = "" : Exit For
            sTemp = sTemp & sError
        Next iLoop


        ' A Type that no branch matches sets neither tVerified nor tBadPassword, so its message
        ' has no effect.
        If LegacyClients(iIndex).Type = gcRCS Then
            If sTemp = gvsPassword Then
                LegacyClients(iIndex).tVerified = True
                DisplayActivity("Correct Password", LegacyClients(iIndex).sIPAddress, True)
            Else
                tBadPassword = True
            End If
        ElseIf LegacyClients(iIndex).Type = gcMULTIEX Then
            ' For gcMULTIEX clients, the outcome is also sent back with SendPasswordResponse, and
            ' a wrong password still counts toward the failure limit.
            If sTemp = gvsMultiEXPassword Then
                LegacyClients(iIndex).tVerified = True
                DisplayActivity("Correct Password", LegacyClients(iIndex).sIPAddress, True)

                SendPasswordResponse(True, iIndex)
            Else
                tBadPassword = True

                SendPasswordResponse(False, iIndex)
            End If
        ElseIf LegacyClients(iIndex).Type = gcADMINPANEL And LegacyClients(iIndex).tVerified Then
            'This is the change password command in MultiPanel EX
            If iRequest = 5 Then
                ' Only an already verified admin panel can replace gvsMultiEXPassword. The new
                ' value applies to later gcMULTIEX attempts and is written out at once.
                gvsMultiEXPassword = sTemp
                WriteMultiPanelEXDatFile()
            End If
            ' Every message from a verified admin panel ends here, so it never reaches the
            ' comparisons below or the failure count.
            Exit Sub
        ElseIf LegacyClients(iIndex).Type >= gcSOFTPANEL Then
            ' An admin panel that is not yet verified falls past its own branch and is judged here
            ' if its Type is at or above gcSOFTPANEL.
            If sTemp = gvsPanelPassword Then
                LegacyClients(iIndex).tVerified = True
                DisplayActivity("Correct Password", LegacyClients(iIndex).sIPAddress, True)
            Else
                tBadPassword = True
            End If
        End If


        If tBadPassword = True Then
            DisplayActivity("Incorrect Password", LegacyClients(iIndex).sIPAddress, True)
            ' PasswordError is never reset in this routine, so the limit covers all attempts on
            ' this client. With gviPasswordError at 3, the first two failures prompt for another
            ' password and the third disconnects.
            LegacyClients(iIndex).PasswordError = LegacyClients(iIndex).PasswordError + 1
            If LegacyClients(iIndex).PasswordError >= gviPasswordError Then
                If LegacyClients(iIndex).tConnected = True Then
                    sTemp = "Client Disconnected - Password Failure"
                    DisplayActivity(sTemp, LegacyClients(iIndex).sIPAddress, True)
                    iClientID = LegacyClients(iIndex).iClientID
                    Call SocketForm.LegacyListenSocket.Disconnect(LegacyClients(iIndex).iHandle)
                    DisplayActivity("Client disconnected from server - User", LegacyClients(iIndex).sIPAddress, True)
                    Call LegacyClients(iIndex).Disconnect()
                    gvaIPClients(iClientID).tConnected = False
                End If
            Else
                'Request Another Password
                SendLegacyPasswordRequest(iIndex)
            End If
        End If

        Exit Sub

ErrorHandler:
        sError = "Error Receiving Password"
        ErrorMessage(sError, "IP Message Error")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Handles command 227: an option byte, a stage byte, a channel count and a start channel, then
    ''' one gain per channel. Channels are numbered consecutively from the start, and
    ''' SendLegacyGainToSwitcher is called once per channel with the same uChange updated in place.
    ''' </summary>
    Public Sub ProcessLegacyGainChange(ByVal iIndex As Short)
        Dim bReceiveBuf() As Byte
        Dim sError As String
        Dim sTitle As String
        Dim uChange As uLegacyGainChange
        Dim iMessageLength As Short
        Dim iBuf As Integer
        Dim iNumChan As Short
        Dim iStartChan As Short
        Dim iChanLoop As Short

        Dim cDest As Channel

        cDest = New Channel

        On Error GoTo ErrorHandler

        sTitle = "Gain Change"
        bReceiveBuf = LegacyClients(iIndex).bDecodeBuffer
        iMessageLength = LegacyClients(iIndex).lDecodeCount

        ' Only the checksum is tested here; the channel count in the message alone decides how
        ' many entries are read.
        If GetLegacyCheckSum(bReceiveBuf, iMessageLength, 2) <> bReceiveBuf(iMessageLength - 2) Then LogError("Legacy Check Sum Error " & sTitle & "(" & iMessageLength & ")") : Exit Sub

        uChange.iOpt = bReceiveBuf(1)

        uChange.iStage = bReceiveBuf(2)

        iBuf = 3

        iNumChan = rxReadShort(bReceiveBuf, iBuf)
        iBuf = iBuf + 2
        iStartChan = rxReadShort(bReceiveBuf, iBuf)
        iBuf = iBuf + 2

        ' Start 4 and count 3 send channels 4, 5 and 6, with gains read at bytes 7, 9 and 11. With
        ' option 10 or 11 each entry is four bytes, so the gains sit at 7, 11 and 15. A count of 0
        ' sends nothing.
        For iChanLoop = iStartChan To iStartChan + iNumChan - 1
            uChange.iChan1 = iChanLoop
            uChange.iGain = rxReadShort(bReceiveBuf, iBuf)
            iBuf = iBuf + 2
            If uChange.iOpt = 10 Or uChange.iOpt = 11 Then
                'This is a dynamic surface version of the gain command.  And there are two
                'channel numbers in the message instead of one.
                uChange.iChan2 = rxReadShort(bReceiveBuf, iBuf)
                iBuf = iBuf + 2
            End If

            SendLegacyGainToSwitcher(uChange)
        Next
        Exit Sub

ErrorHandler:
        sError = "Error Processing " & sTitle
        ErrorMessage(sError, "IP Message Error")
        Exit Sub
    End Sub

    ''' <summary>
    ''' Handles command 211: a mode byte, a two-byte entry count and a type byte, followed by
    ''' entries whose layout depends on that type. Each entry is passed to
    ''' SendLegacyXpointModToSwitcher.
    ''' </summary>
    Public Sub ProcessLegacyXpointMod(ByVal iIndex As Short)
        Dim bReceiveBuf() As Byte
        Dim sError As String
        Dim sTitle As String
        Dim iMessageLength As Short
        Dim iBuf As Integer
        Dim iNumChan As Short
        Dim iChanLoop As Short
        Dim iType As Short
        Dim iGain As Short
        Dim iDestination As Short
        Dim iMode As Short
        Dim cDest As Channel

        cDest = New Channel

        On Error GoTo ErrorHandler

        sTitle = "Xpoint Modifier"
        bReceiveBuf = LegacyClients(iIndex).bDecodeBuffer
        iMessageLength = LegacyClients(iIndex).lDecodeCount

        If GetLegacyCheckSum(bReceiveBuf, iMessageLength, 2) <> bReceiveBuf(iMessageLength - 2) Then LogError("Legacy Check Sum Error " & sTitle & "(" & iMessageLength & ")") : Exit Sub

        ' Both known types replace this mode with each entry's own mode, so this value reaches the
        ' switcher only when iType matches neither.
        iMode = bReceiveBuf(1)

        iBuf = 2

        iNumChan = rxReadShort(bReceiveBuf, iBuf)
        iBuf = iBuf + 2
        iType = bReceiveBuf(iBuf)
        iBuf = iBuf + 1

        ' A gcSOURCECHANGE entry is five bytes (destination, gain, mode). A gcSOURCEMODE entry is
        ' three bytes (destination, mode), with gain sent as gcNOTDEFINED. For any other type
        ' nothing is read, so each pass sends the same current values.
        For iChanLoop = 0 To iNumChan - 1
            'get some data
            If iType = gcSOURCECHANGE Then
                iDestination = rxReadShort(bReceiveBuf, iBuf)
                iBuf = iBuf + 2
                iGain = rxReadShort(bReceiveBuf, iBuf)
                iBuf = iBuf + 2
                iMode = bReceiveBuf(iBuf)
                iBuf = iBuf + 1
            ElseIf iType = gcSOURCEMODE Then
                iDestination = rxReadShort(bReceiveBuf, iBuf)
                iBuf = iBuf + 2
                iMode = bReceiveBuf(iBuf)
                iBuf = iBuf + 1
                iGain = gcNOTDEFINED
            End If
            SendLegacyXpointModToSwitcher(iType, iDestination, iGain, iMode)
        Next

        Exit Sub

ErrorHandler:
        sError = "Error Processing " & sTitle
        ErrorMessage(sError, "IP Message Error")

    End Sub

    ''' <summary>
    ''' Handles command 214: an entry count in byte 3, followed by five-byte entries of channel,
    ''' on/off value and one extra byte. Each entry is sent with SendAdvancedUSIConsoleCommand.
    ''' </summary>
    Public Sub ProcessLegacyOnOff(ByVal iIndex As Short)
        Dim bReceiveBuf() As Byte
        Dim sError As String
        Dim sTitle As String
        Dim cDest As Channel
        Dim iMessageLength As Short
        Dim iChan As Short
        Dim iOnOff As Short
        Dim iMisc As Short
        Dim iBuf As Integer
        Dim iNumChan As Short
        Dim iLoop As Short

        cDest = New Channel

        On Error GoTo ErrorHandler

        sTitle = "Channel On/Off"
        bReceiveBuf = LegacyClients(iIndex).bDecodeBuffer
        iMessageLength = LegacyClients(iIndex).lDecodeCount

        If GetLegacyCheckSum(bReceiveBuf, iMessageLength, 2) <> bReceiveBuf(iMessageLength - 2) Then LogError("Legacy Check Sum Error " & sTitle & "(" & iMessageLength & ")") : Exit Sub

        ' Bytes 1 and 2 are not read here. A count of 2 puts entries at bytes 4 and 9, making the
        ' message 16 bytes with checksum and terminator.
        iNumChan = bReceiveBuf(3)
        iBuf = 4

        For iLoop = 0 To iNumChan - 1
            iChan = rxReadShort(bReceiveBuf, iBuf)
            iBuf = iBuf + 2
            iOnOff = rxReadShort(bReceiveBuf, iBuf)
            iBuf = iBuf + 2
            iMisc = bReceiveBuf(iBuf)
            iBuf = iBuf + 1
            SendAdvancedUSIConsoleCommand(iChan, iOnOff, iMisc)
        Next
        Exit Sub

ErrorHandler:
        sError = "Error Processing " & sTitle
        ErrorMessage(sError, "IP Message Error")

    End Sub
End Module
