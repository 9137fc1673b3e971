Option Strict Off
Option Explicit On

''' <summary>
''' Decodes framed switcher messages taken from the receive ring buffer and turns each one into
''' updates of the shared global tables: alphas, channel info, consoles, panels, slots, crosspoints,
''' GPIO, inhibits, gains, device IDs and automation events. DecodeSwitcherMessage assembles one
''' message into gvbDecodeBuffer and picks a handler from its first byte. Every ProcessRIO handler
''' then reads that same buffer, checks the trailing checksum and length against
''' gvlSwitcherDecodeCount, and parses fields at a running offset. On success it clears the matching
''' open info request and reports activity through DiskWork.
''' </summary>
Module FromRIO
    ''' <summary>
    ''' Consumes bytes from gvbSwitcherBuffer between gvlSwitcherRxBufOut and gvlSwitcherRxBufIn and
    ''' copies them into gvbDecodeBuffer until a delimiter is stored. gvlSwitcherDecodeCount is kept
    ''' across calls, so a message split over several receives keeps accumulating. A handler is
    ''' chosen only when its 255 terminator has arrived. Handlers rely on gvlSwitcherDecodeCount
    ''' still holding the full message length when they run, so nothing may reset it between the
    ''' final store and the dispatch.
    ''' </summary>
    Public Sub DecodeSwitcherMessage()

        Dim k As Integer
        Dim cData As Byte
        Dim label As String
        label = ""

        On Error GoTo SwitcherError

        ' gvlSwitcherRxBufOut marks the last byte already consumed, so the index is advanced
        ' before the first read and reading starts one past it.
        k = gvlSwitcherRxBufOut

        ' The loop stops when the reader catches up with the writer index, or earlier when a
        ' delimiter byte (255, 245 or 244) has just been stored.
        Do Until k = gvlSwitcherRxBufIn
            k = k + 1
            ' Indices run from 0 to gcRECEIVEBUFFERSIZE inclusive, and the wrap happens only after
            ' the index passes that bound. With a bound of 1023, for example, the index goes 1022,
            ' 1023, 0.
            If k > gcRECEIVEBUFFERSIZE Then k = 0

            ' Check for buffer overflow.
            If gvlSwitcherDecodeCount = gcDECODEBUFFERSIZE Then GoTo DecodeBufferError

            ' The overflow test just above runs before this read and store, so gvbDecodeBuffer is
            ' never written at index gcDECODEBUFFERSIZE. Reaching that count instead discards the
            ' partial message through DecodeBufferError.
            cData = gvbSwitcherBuffer(k)

            ' Check if we have a sync character
            If cData And &H80 And (cData <> 255) Then gvlSwitcherDecodeCount = 0

            ' Save the data byte in the decode buffer.
            gvbDecodeBuffer(gvlSwitcherDecodeCount) = cData
            ' The sync test above parses as (cData And &H80) And (cData <> 255), with the Boolean
            ' taking part as -1 or 0. Any byte with its high bit set, other than 255, therefore
            ' restarts the message at index 0. Because 244 and 245 also have the high bit set, an
            ' ACK or NAK byte lands at index 0 and, being a delimiter, ends the loop as well.
            gvlSwitcherDecodeCount = gvlSwitcherDecodeCount + 1

            ' Exit when we find the end of message delimiter.
            If (cData = 255) Or (cData = 245) Or (cData = 244) Then Exit Do

        Loop

        ' The read index is saved even when no terminator has arrived yet. The bytes already
        ' copied stay in gvbDecodeBuffer, and the next call continues from this position.
        gvlSwitcherRxBufOut = k

        ' Check if we have an error response.
        If gvbDecodeBuffer(0) = 244 Then
            ' The ACK/NAK checks only set a label. That label is shown at the end of this method,
            ' which is reached only after a 255-terminated message has gone through the dispatch
            ' below.
            label = "NAK"
        End If

        If gvbDecodeBuffer(0) = 245 Then
            label = "ACK"
        End If

        ' Check if we have a complete message.
        If gvbSwitcherBuffer(k) <> 255 Then Return

        ' The handler is chosen by the first byte of the message minus 129. A first byte of 252
        ' gives 123 and goes to ProcessRIOAlphas; 254 gives 125 and goes to the crosspoint map.
        ' Values with an empty Case, and values not listed, are consumed without any processing.
        Select Case gvbDecodeBuffer(0) - 129
            Case 123 ' Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOAlphas()
            Case 119 ' 0x77 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOLinks()
            Case 82 ' 0x52 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOChannelInfo()
            Case 124 ' 0x7C Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOGpio()
            Case 125 ' 0x7D Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOXpointMap()
            Case 96 ' 0x60 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOPanelStatus()
            Case 95 ' 0x5F Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOSlotConfig()
            Case 94 ' 0x5E Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIODescription()
            Case 93 ' 0x5D Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIONetworkConfig()
            Case 97 ' 0x61 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOPanelConfig()
            Case 89 ' 0x59 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOConsoleConfig()
                ' gviWaitReply(2) is cleared only after the console configuration handler has
                ' returned, whether or not that handler accepted the message.
                gviWaitReply(2) = 0
            Case 122
                ProcessRIOButtons()
            Case 112 ' 0x70 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOInhibitMaps()
            Case 99 ' 0x63 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOLocationMutes()
            Case 98 ' 0x62 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOGains()
            Case 111 ' 0x6F Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIODisplayLists()
            Case 110 ' 0x6E Console Control Message
                ProcessRIOConsoleControlMessage()
            Case 47 ' 0x2F Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOError()
            Case 79 ' 0x4F Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIODeviceIDInfo()
            Case 104 'Primary Switcher Command for non-routing info. Second Message Byte - Justine info Command
                ProcessRIOMixMinusControl()
            Case 102
            Case 0
            Case 36
            Case 1
            Case 109
            Case 91
            Case 35
            Case 34
            Case 87 ' 0x57 Primary Switcher Command for non-routing info. Second Message Byte - Justinfo Command
                ProcessRIOAutomationEvents()
            Case 86
            Case 68
            Case 77 ' Silence/Peak Detect Status
                ProcessRIOSilenceDetect()
            Case 114 ' Metering Data
                ProcessRIOMetering()
            Case 75 ' Relay Config Message
        End Select

        ' Only the ACK/NAK labels are shown here; each dispatched handler reports its own
        ' activity.
        If label <> "" Then DiskWork.DisplayActivity(label, gvsSwitcherLabel, True)
        Return

SwitcherError:
        ' Reached through On Error for a runtime error raised directly in this method. The read
        ' index and decode count are left as they were when the error occurred.
        Dim sMsg As String

        sMsg = "Error Decoding Message"
        DiskWork.ErrorMessage(sMsg, "Socket Error")
        Return

DecodeBufferError:
        ' Overflow recovery: zeroing the decode count drops the partial message. The ring index is
        ' saved at k so that the bytes already scanned are not read again.
        sMsg = "Decode Buffer Overflow"
        DiskWork.ErrorMessage(sMsg, "Socket Error")
        gvlSwitcherRxBufOut = k
        gvlSwitcherDecodeCount = 0

    End Sub

    ''' <summary>
    ''' Handles an alpha (label) list for sources, destinations, optos, relays, triggers, consoles,
    ''' locations or local channels. After the checksum and length checks, the raw message is
    ''' forwarded to interested clients. Each entry's channel number and label are then parsed into
    ''' one temporary list per system, while channel block boundaries are recorded. Messages under
    ''' 16 entries patch single labels in place through StorePartialAlphas. Larger ones replace
    ''' whole lists in gvaSystemAlphas and rebuild legacy data for that kind.
    ''' </summary>
    Public Sub ProcessRIOAlphas()

        Dim iRequestType As Short
        Dim tRestorePending As Boolean

        ' Initialize a list of alphas for each system. The RIO returns alphas per system.
        Const MaxSystems = 31
        ' There is one temporary list for each system number from 0 to MaxSystems, 32 lists in
        ' all. An entry whose system number falls outside that range raises, and the method ends
        ' in CommandError.
        Dim aSystemTempAlphas As New List(Of uSystemTempAlpha)
        Dim tmpAlpha As New uAlphas

        On Error GoTo CommandError

        Dim i As Short
        For i = 0 To MaxSystems
            aSystemTempAlphas.Add(New uSystemTempAlpha)
        Next

        Dim bIndex As Short
        Dim bData() As Byte
        Dim sLabel As String
        Dim lLength As Integer
        Dim iSeq, iCount As Short
        Dim iLabelLength As Short
        Dim lFullChanNum As UInteger
        Dim iSystemNumber As Short
        Dim iType As Short
        Dim iChannelCount As Short
        Dim lChannelCount As Short
        Dim message As String = ""

        ' gvlErrorCount is zeroed so that the count tested after the label loop reflects only the
        ' labels of this message.
        gvlErrorCount = 0
        bData = gvbDecodeBuffer

        ' The header holds two-byte fields at offsets 1, 3 and 5. The values from 1 and 3 land in
        ' bIndex, which the entry loop later reuses as its counter. The field at offset 5 gives
        ' the alpha kind.
        bIndex = rxReadShort(bData, 1)
        bIndex = rxReadShort(bData, 3)
        iSeq = rxReadShort(bData, 5)
        ' For every known kind the request type equals the sequence value. An unknown kind leaves
        ' iRequestType at 0, and 0 is what a checksum retry then requests.
        Select Case iSeq
            Case 10
                sLabel = "Source Alpha"
                iRequestType = 10
            Case 15
                sLabel = "All Source Alpha"
                iRequestType = 15
            Case 20
                sLabel = "Destination Alpha"
                iRequestType = 20
            Case 25
                sLabel = "All Destination Alpha"
                iRequestType = 25
            Case 30
                sLabel = "Opto Alpha"
                iRequestType = 30
            Case 35
                sLabel = "All Opto Alpha"
                iRequestType = 35
            Case 40
                sLabel = "Relay Alpha"
                iRequestType = 40
            Case 45
                sLabel = "All Relay Alpha"
                iRequestType = 45
            Case 70
                sLabel = "Location Alpha"
                iRequestType = 70
                iLabelLength = 32
            Case 81
                sLabel = "All Console Alpha"
                iRequestType = 81
            Case 80
                sLabel = "Console Alpha"
                iRequestType = 80
            Case 11
                sLabel = "Local Source Alpha"
                iRequestType = 11
            Case 21
                sLabel = "Local Destination Alpha"
                iRequestType = 21
            Case 50
                sLabel = "Event Trigger Alpha"
                iRequestType = 50
            Case 55
                sLabel = "All Event Trigger Alpha"
                iRequestType = 55
            Case Else
                sLabel = "Unknown Alpha (" & iSeq & ")"
        End Select
        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            ' Every handler in this module checks the same trailer. For a decode count N, the
            ' checksum sits in the two bytes starting at N-3, and GetByteCheckSum is given N and 3
            ' to match that position. On a mismatch the whole kind is requested again with
            ' SendRIONumericInfoRequest.
            DiskWork.LogError("RIO Check Sum Error " & sLabel & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(iRequestType, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            ' The four-byte field at N-7 must equal N-1, the index of the 255 terminator. A
            ' 40-byte message, for example, carries 39 at offsets 33 to 36, its checksum at 37 and
            ' 38, and the terminator at 39.
            DiskWork.LogError("RIO Message Length Error " & sLabel)
            SendRIONumericInfoRequest(iRequestType, 0, gcNOTDEFINED)
            Return
        End If

        ' Forward Switcher message to connected clients
        Dim i1 As Short
        ' A client receives the raw message if it still needs system data, has this request type
        ' open, or has a type of gcSOFTPANEL or higher. It is sent only while
        ' gviConnected(gcCLIENT) is 1, and forwarding clears that client's open request. Clients
        ' in system restore are only noted here for the cleanup near the end.
        For i1 = 0 To gviMaxClient - 1
            With Clients(i1)
                If .tNeedSysData = True Or .OpenInfoRequests.FindRequest(iRequestType) = True Or .Type >= gcSOFTPANEL Then
                    If gviConnected(gcCLIENT) = 1 Then
                        .ForwardSwitcherDecodeBuffer()
                        .OpenInfoRequests.RemoveRequest(iRequestType)
                    End If
                End If
                If .tSystemRestore = True Then
                    tRestorePending = True
                End If
            End With
        Next

        ' Get the switcher info from the rest of the message
        iCount = rxReadShort(bData, 7)
        ' After the header come the entry count at 7 and one label-length byte at 9. Entries
        ' follow from offset 10, each a five-byte channel number followed by the label. With a
        ' label length of 8 each entry is 13 bytes, so the second entry starts at 23.
        iLabelLength = bData(9)
        lLength = 10

        ' Both trackers start as gcNOTDEFINED, so the first entry normally triggers the
        ' block-change branch and opens the first block.
        iType = gcNOTDEFINED
        iSystemNumber = gcNOTDEFINED
        iChannelCount = 0
        lChannelCount = 0

        For bIndex = 0 To iCount - 1
            ' The True form of rxReadInteger is the five-byte channel encoding. Throughout this
            ' module a True read advances the offset by 5 and a False read by 4.
            lFullChanNum = rxReadInteger(bData, lLength, True)
            lLength = lLength + 5
            tmpAlpha.FullNumber = lFullChanNum
            tmpAlpha.Label = rxReadString(bData, lLength, iLabelLength, sLabel)
            lLength = lLength + iLabelLength
            ' Both counters are bumped before the block test. At a system change, lChannelCount
            ' therefore holds the number of entries of the system just finished. For an entry that
            ' stays in the current system, it equals that entry's index within the system's list.
            iChannelCount = iChannelCount + 1
            lChannelCount = lChannelCount + 1

            ' Messages of fewer than 16 entries are treated as updates and patch labels in place.
            ' Messages of 16 or more replace whole lists in the block after the loop.
            If iCount < 16 Then
                ' Small requests are stored directly into the system alphas.
                StorePartialAlphas(iSeq, tmpAlpha)
            End If

            ' tmpAlpha.Type and tmpAlpha.System come from the channel number just assigned. Trace
            ' for system 0 with types A, A, B: the first entry resets lChannelCount to 0 and
            ' starts a block at 0. The second entry lands at index 1. The third is a type change
            ' within the same system, so lChannelCount stays at 2 and a block starts at index 2.
            If tmpAlpha.Type <> iType Or tmpAlpha.System <> iSystemNumber Then

                ' Save counts of previous system source/destination and the opto/relay type for that system
                If tmpAlpha.System <> iSystemNumber Then
                    RecordChannelTypeCount(iSystemNumber, iSeq, lChannelCount)
                    ' Reset counts
                    lChannelCount = 0
                    iChannelCount = 0
                End If

                ' Save counts of previous system source/destination and the channel type for that system
                RecordChannelBlockCount(iSystemNumber, iType, iChannelCount)

                ' Reset counts
                iChannelCount = 0

                ' Alpha information for another channel block.
                iType = tmpAlpha.Type
                ' The trackers move to the new block only after the counts for the old block are
                ' recorded, so the start recorded next uses the new system and type.
                iSystemNumber = tmpAlpha.System

                ' Add This block to the running total of channel per system 
                RecordChannelBlockStart(iSystemNumber, iType, lChannelCount)
            End If
            ' Add grows the system's list to lChannelCount + 1 items, so the two writes that
            ' follow fill the item just added.
            aSystemTempAlphas(iSystemNumber).Alphas.Add(New uAlphas)
            aSystemTempAlphas(iSystemNumber).Alphas(lChannelCount).FullNumber = tmpAlpha.FullNumber
            aSystemTempAlphas(iSystemNumber).Alphas(lChannelCount).Label = tmpAlpha.Label
        Next

        ' The log entry is written only when more than one error was counted.
        If gvlErrorCount > 1 Then
            DiskWork.LogError("Invalid Characters in labels (" & gvlErrorCount & ") " & sLabel)
        End If

        ' Out of the loop: end of channel block

        If iCount > 15 Then

            ' Save total channels for the last block and for the channel type of the last system
            RecordChannelBlockCount(iSystemNumber, iType, iChannelCount + 1)
            ' After the loop, the counters hold the index of the final entry rather than a count,
            ' hence the + 1 for the last block and the last system.
            RecordChannelTypeCount(iSystemNumber, iSeq, lChannelCount + 1)

            ' Each full-list kind copies every system's temporary list into the matching
            ' gvaSystemAlphas table. A system with no entries in this message receives an empty
            ' list, replacing what it held.
            If iSeq = 10 Or iSeq = 10 + 5 Then
                ' gviSwitcherIn only grows; a shorter list leaves the larger count in place.
                If gviSwitcherIn < iCount Then
                    gviSwitcherIn = iCount

                    ' Increase the number of channel info elements if needed.
                    ReDim Preserve gvaInChanInfo(gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount)
                End If

                ' gvaInChanInfo is resized from the local system's input channel count, not from
                ' iCount, and Preserve keeps the existing entries.
                If UBound(gvaInChanInfo) < iCount Then
                    ReDim Preserve gvaInChanInfo(gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount)
                End If

                For i1 = 0 To MaxSystems
                    gvaSystemAlphas(i1).InAlphas = aSystemTempAlphas(i1).Alphas
                    ' Resize is called with each system's current output and input counts once its
                    ' list has been replaced.
                    gvaSystems(i1).Resize(gvaSystems(i1).iOutputChannelCount, gvaSystems(i1).iInputChannelCount)
                Next

                BuildLegacyData(10)

            ElseIf iSeq = 20 Or iSeq = 20 + 5 Then

                ' Destination mute settings are reset only when the destination count grows.
                If gviSwitcherOut < iCount Then
                    gviSwitcherOut = iCount
                    If UBound(gvaOutChanInfo) < iCount Then
                        ' Increase the number of channel info elements if needed.
                        ReDim Preserve gvaOutChanInfo(gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount)
                    End If

                    ' Clear the previous settings.
                    For i = 0 To gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount
                        gvaOutChanInfo(i).Mutes.Init()
                    Next
                End If

                For i1 = 0 To MaxSystems
                    gvaSystemAlphas(i1).OutAlphas = aSystemTempAlphas(i1).Alphas
                    gvaSystems(i1).Resize(gvaSystems(i1).iOutputChannelCount, gvaSystems(i1).iInputChannelCount)
                Next

                BuildLegacyData(20)

            ElseIf iSeq = 30 Or iSeq = 30 + 5 Then

                ' Opto and trigger counts are set outright from iCount, while the relay and
                ' destination counts only ever grow.
                gviOptoCount = iCount
                For i1 = 0 To MaxSystems
                    gvaSystemAlphas(i1).OptoAlphas = aSystemTempAlphas(i1).Alphas
                Next
                BuildLegacyData(30)

            ElseIf iSeq = 40 Or iSeq = 40 + 5 Then
                If gviRelayCount < iCount Then
                    gviRelayCount = iCount
                End If

                For i1 = 0 To MaxSystems
                    gvaSystemAlphas(i1).RelayAlphas = aSystemTempAlphas(i1).Alphas
                Next

                BuildLegacyData(40)

            ElseIf iSeq = 50 Or iSeq = 50 + 5 Then
                gviTriggerCount = iCount

                For i1 = 0 To MaxSystems
                    gvaSystemAlphas(i1).TriggerAlphas = aSystemTempAlphas(i1).Alphas
                Next

                BuildLegacyData(50)

            ElseIf iSeq = 70 Then
                ' Location labels come only from the local system's list.
                gvaLocationAlphas = aSystemTempAlphas(gvaLocalSystem.iSystemNumber).Alphas
            ElseIf iSeq = 80 Or iSeq = 80 + 1 Then
                For i1 = 0 To MaxSystems
                    gvaSystemAlphas(i1).ConsoleAlphas = aSystemTempAlphas(i1).Alphas
                Next
                ' Console labels rebuild legacy data with kind 70, not 80.
                BuildLegacyData(70)
            ElseIf iSeq = 11 Then
                ' Local source and destination labels are copied by position from the local
                ' system's list into the channel info arrays. StorePartialAlphas has no case for
                ' kinds 11 and 21, so a message of fewer than 16 such entries stores nothing.
                For bIndex = 0 To iCount - 1
                    gvaInChanInfo(bIndex).sLocalAlpha = aSystemTempAlphas(gvaLocalSystem.iSystemNumber).Alphas(bIndex).Label
                Next
            ElseIf iSeq = 21 Then
                For i = 0 To iCount - 1
                    gvaOutChanInfo(i).sLocalAlpha = aSystemTempAlphas(gvaLocalSystem.iSystemNumber).Alphas(i).Label
                Next
            End If

        End If

        ' Every legacy client of gcSOFTPANEL type or higher has this kind added to its open
        ' requests, keyed by the sequence value.
        For i1 = 0 To gviMaxLegacyClient - 1
            With LegacyClients(i1)
                If .Type >= gcSOFTPANEL Then
                    .OpenInfoRequests.AddRequest(iSeq)
                End If
            End With
        Next

        ' Clearing the global open request marks this kind as received. A failed checksum or
        ' length check returns earlier and leaves it open.
        gvaOpenInfoRequests.RemoveRequest(iSeq)

        ' Clients in system restore have the request cleared whether or not the forwarding test
        ' above matched them.
        If tRestorePending = True Then
            For i1 = 0 To gviMaxClient - 1
                If Clients(i1).tSystemRestore = True Then
                    Clients(i1).OpenInfoRequests.RemoveRequest(iRequestType)
                End If
            Next
        End If

        ' The activity text reads, for example, 'Received 3 Source Alphas'; the plural s is added
        ' only for counts above 1.
        sLabel = "Received " & iCount & " " & sLabel
        If iCount > 1 Then sLabel = sLabel & "s"
        DiskWork.DisplayActivity(sLabel, gvsSwitcherLabel, True)

        Return

CommandError:

        ' Any runtime error while parsing, such as an index beyond a table, lands here after some
        ' globals may already have been updated, and the open request is not cleared.
        message = "Error Processing " & sLabel
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles link values for source or destination channels. After validation, the raw message is
    ''' forwarded to clients that want it. Each entry then sets the bLink byte of one channel in
    ''' gvaSystems, and legacy data for sources (10) or destinations (20) is rebuilt.
    ''' </summary>
    Public Sub ProcessRIOLinks()

        Dim iType As Short

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim i, iSeq As Short
        Dim lChannels As Short
        Dim bIndex As Byte
        Dim iSystem As Short
        Dim iChannel As Short
        Dim iBlockStart As Short
        Dim lLength As Integer
        Dim sLabel As String = ""
        Dim message As String

        bData = gvbDecodeBuffer

        iSystem = rxReadShort(bData, 1)
        iSystem = rxReadShort(bData, 3)
        iSeq = rxReadShort(bData, 5)

        ' Sequences 0 and 5 are source links (requests 100 and 105); sequences 10 and 15 are
        ' destination links (110 and 115). An unknown sequence keeps iType at 0.
        If iSeq = 0 Then
            sLabel = "Source Link"
            iType = 100
            iBlockStart = 444
        ElseIf iSeq = 5 Then
            sLabel = "All Source Link"
            iType = 105
        ElseIf iSeq = 10 Then
            sLabel = "Destination Link"
            iType = 110
            iBlockStart = 468
        ElseIf iSeq = 15 Then
            sLabel = "All Destination Link"
            iType = 115
        Else
            sLabel = "Unknown Link (" & iSeq & ")"
            iBlockStart = 444
        End If

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            SendRIONumericInfoRequest(iType, 0, gcNOTDEFINED)
            DiskWork.LogError("RIO Check Sum Error " & sLabel & "(" & gvlSwitcherDecodeCount & ")")

            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            ' Unlike a checksum error, a length error here is only logged and is not requested
            ' again.
            DiskWork.LogError("RIO Message Length Error " & sLabel)
            Return
        End If

        ' Forward Switcher message to connected clients
        Dim tSetRestoreFlag As Boolean
        For i = 0 To gviMaxClient - 1
            With Clients(i)
                ' Fader and multi types are forwarded regardless of open requests. A client in
                ' system restore is never forwarded the message here; it is only flagged.
                If .tNeedSysData = True Or .OpenInfoRequests.FindRequest(iType) = True Or .Type = gcFADER Or .Type = gcMULTIEX Then
                    If gviConnected(gcCLIENT) = 1 Then
                        If .tSystemRestore = False Then
                            .ForwardSwitcherDecodeBuffer()
                            .OpenInfoRequests.RemoveRequest(iType)
                        Else
                            tSetRestoreFlag = True
                        End If
                    End If
                End If
                If .tSystemRestore = True Then
                    tSetRestoreFlag = True
                End If
            End With
        Next

        ' Get the link info from the rest of the message
        lChannels = rxReadShort(bData, 7)
        ' Entries start at 9 and are four bytes each: a system byte, a two-byte channel and a link
        ' byte. Three entries occupy offsets 9 to 20.
        lLength = 9

        For i = 0 To lChannels - 1
            iSystem = bData(lLength)
            lLength = lLength + 1
            iChannel = rxReadShort(bData, lLength)
            lLength = lLength + 2
            bIndex = bData(lLength)
            lLength += 1
            ' The system and channel index come straight from the message. They must lie within
            ' gvaSystems and its channel arrays, or the error handler runs.
            If iSeq = 0 Or iSeq = 5 Then
                gvaSystems(iSystem).InChanInfo(iChannel).bLink = bIndex
            ElseIf iSeq = 10 Or iSeq = 15 Then
                gvaSystems(iSystem).OutChanInfo(iChannel).bLink = bIndex
            End If
        Next

        gvaOpenInfoRequests.RemoveRequest(iType)

        sLabel = "Received " & lChannels & " " & sLabel
        If lChannels > 1 Then sLabel = sLabel & "s"
        DiskWork.DisplayActivity(sLabel, gvsSwitcherLabel, True)

        If iSeq = 0 Or iSeq = 5 Then
            BuildLegacyData(10)
        ElseIf iSeq = 10 Or iSeq = 15 Then
            BuildLegacyData(20)
        End If

        Return


CommandError:

        message = "Error Processing " & sLabel
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles a block of source (subtype 0) or destination (subtype 1) channel configuration
    ''' records for consecutive indexes of gvaInChanInfo or gvaOutChanInfo. Each record begins with
    ''' a notes string whose length is given once in the header, followed by a fixed run of fields.
    ''' The target array is grown first when the block reaches past the local channel count. Source
    ''' blocks are then pushed to every connected legacy client.
    ''' </summary>
    Public Sub ProcessRIOChannelInfo()

        Dim iOpenInfoReqType As Short
        Dim iType As Short

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim bIndex As Byte
        Dim label As String
        Dim info As String

        Dim lLength As Integer
        Dim lLocation As UInteger
        Dim iSeq As Short
        Dim iChannels As Short
        Dim iStartIndex As Short
        Dim iSubType As Short

        bData = gvbDecodeBuffer

        iType = rxReadShort(bData, 1)
        iType = rxReadShort(bData, 3)

        iSubType = rxReadShort(bData, 5)
        ' Subtype 0 answers request 130 and subtype 1 request 135; any other subtype leaves the
        ' request type at 0.
        If iSubType = 0 Then
            info = "Source Channel Configuration"
            iOpenInfoReqType = 130
        ElseIf iSubType = 1 Then
            info = "Destination Channel Configuration"
            iOpenInfoReqType = 135
        Else
            info = "Unknown Channel Configuration"
        End If
        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(iOpenInfoReqType, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        ' Get the the info from the rest of the message
        lLength = 7

        ' From offset 7 the header holds the first channel index, the channel count and, at 11,
        ' the notes length (kept in iSeq). Records start at 13.
        iStartIndex = rxReadShort(bData, lLength)
        lLength = lLength + 2
        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        iSeq = rxReadShort(bData, lLength)
        lLength = lLength + 2


        If iSubType = 0 Then
            ' ReDim Preserve grows the array up to the last index of the block while keeping
            ' earlier entries. The test compares against the local system's channel count, not
            ' against the array bound.
            If iStartIndex + iChannels - 1 > gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount Then
                ReDim Preserve gvaInChanInfo(iStartIndex + iChannels - 1)
            End If
        ElseIf iSubType = 1 Then
            If iStartIndex + iChannels - 1 > gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount Then
                ReDim Preserve gvaOutChanInfo(iStartIndex + iChannels - 1)
            End If
        Else
            ' An unknown subtype is reported and nothing is stored or cleared.
            DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)
            Return
        End If

        ' Load information for each channel.
        For i As Short = iStartIndex To iStartIndex + iChannels - 1

            label = ""

            ' With a notes length L, a source record is L + 97 bytes and a destination record L +
            ' 60. For L = 16 the second source record therefore begins at 13 + 113 = 126.
            label = rxReadString(bData, lLength, iSeq, info)
            lLength += iSeq

            If iSubType = 0 Then
                ' Save the input channel information.
                gvaInChanInfo(i).sChannelNotes = label

                bIndex = bData(lLength)
                lLength = lLength + 1
                gvaInChanInfo(i).bLink = bIndex

                bIndex = bData(lLength)
                ' Only source records carry a sample rate conversion byte, right after the link
                ' byte.
                gvaInChanInfo(i).bSampleRateConversion = bIndex
                lLength += 1

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lLocation = lLocation
                lLength = lLength + 5

                iType = rxReadShort(bData, lLength)
                gvaInChanInfo(i).iType = iType
                lLength = lLength + 2

                lLocation = rxReadInteger(bData, lLength, False)
                gvaInChanInfo(i).lOptions = lLocation
                lLength = lLength + 4

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lIFBChan = lLocation
                lLength = lLength + 5


                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).MixMinus.lDeviceOut = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lAssocOptoOn = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lAssocOptoOff = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lAssocOptoCueOn = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lAssocOptoOffLED = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lAssocOptoCough = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lAssocRelayOn = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).lAssocRelayOff = lLocation
                lLength = lLength + 5

                iType = rxReadShort(bData, lLength)
                gvaInChanInfo(i).SilenceDetect.iThreshold = iType
                lLength = lLength + 2

                iType = rxReadShort(bData, lLength)
                gvaInChanInfo(i).SilenceDetect.iTimeIn = iType
                lLength = lLength + 2

                iType = rxReadShort(bData, lLength)
                gvaInChanInfo(i).SilenceDetect.iTimeOut = iType
                lLength = lLength + 2

                lLocation = rxReadInteger(bData, lLength, False)
                gvaInChanInfo(i).SilenceDetect.lSilenceOptions = lLocation
                lLength = lLength + 4

                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).SilenceDetect.lSilenceDevice = lLocation
                lLength = lLength + 5


                iType = rxReadShort(bData, lLength)
                gvaInChanInfo(i).SilenceDetect.iPeakThreshold = iType
                lLength = lLength + 2

                iType = rxReadShort(bData, lLength)
                ' The two bytes between peak threshold and hold time advance the offset like the
                ' stored fields, so the fields after them stay aligned.
                lLength = lLength + 2

                iType = rxReadShort(bData, lLength)
                gvaInChanInfo(i).SilenceDetect.iHoldTime = iType
                lLength = lLength + 2

                lLocation = rxReadInteger(bData, lLength, False)
                gvaInChanInfo(i).SilenceDetect.lPeakOptions = lLocation
                lLength = lLength + 4


                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).SilenceDetect.lPeakDevice = lLocation
                lLength = lLength + 5

                ' The remote channel and remote options close a source record; destination records
                ' end after the peak device.
                lLocation = rxReadInteger(bData, lLength, True)
                gvaInChanInfo(i).RemoteSystem.lRemoteChannel = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, False)
                gvaInChanInfo(i).RemoteSystem.lOptions = lLocation
                lLength = lLength + 4

            ElseIf iSubType = 1 Then

                ' Save the output channel information.
                gvaOutChanInfo(i).sChannelNotes = label

                bIndex = bData(lLength)
                lLength = lLength + 1
                gvaOutChanInfo(i).bLink = bIndex

                lLocation = rxReadInteger(bData, lLength, True)
                gvaOutChanInfo(i).lLocation = lLocation
                lLength = lLength + 5


                iType = rxReadShort(bData, lLength)
                gvaOutChanInfo(i).iBusType = iType
                lLength = lLength + 2

                lLocation = rxReadInteger(bData, lLength, False)
                gvaOutChanInfo(i).lOptions = lLocation
                lLength = lLength + 4

                lLocation = rxReadInteger(bData, lLength, False)
                gvaOutChanInfo(i).MixMinus.lOptions = lLocation
                lLength = lLength + 4

                lLocation = rxReadInteger(bData, lLength, True)
                gvaOutChanInfo(i).MixMinus.lMasterOut = lLocation
                lLength = lLength + 5

                lLocation = rxReadInteger(bData, lLength, False)
                gvaOutChanInfo(i).Mutes.lOptions = lLocation
                lLength = lLength + 4

                lLocation = rxReadInteger(bData, lLength, True)
                gvaOutChanInfo(i).Mutes.lMuteDevice = lLocation
                lLength = lLength + 5


                iType = rxReadShort(bData, lLength)
                gvaOutChanInfo(i).SilenceDetect.iThreshold = iType
                lLength = lLength + 2

                iType = rxReadShort(bData, lLength)
                gvaOutChanInfo(i).SilenceDetect.iTimeIn = iType
                lLength = lLength + 2

                iType = rxReadShort(bData, lLength)
                gvaOutChanInfo(i).SilenceDetect.iTimeOut = iType
                lLength = lLength + 2

                lLocation = rxReadInteger(bData, lLength, False)
                gvaOutChanInfo(i).SilenceDetect.lSilenceOptions = lLocation
                lLength = lLength + 4


                lLocation = rxReadInteger(bData, lLength, True)
                gvaOutChanInfo(i).SilenceDetect.lSilenceDevice = lLocation
                lLength = lLength + 5


                iType = rxReadShort(bData, lLength)
                gvaOutChanInfo(i).SilenceDetect.iPeakThreshold = iType
                lLength = lLength + 2

                iType = rxReadShort(bData, lLength)
                lLength = lLength + 2

                iType = rxReadShort(bData, lLength)
                gvaOutChanInfo(i).SilenceDetect.iHoldTime = iType
                lLength = lLength + 2


                lLocation = rxReadInteger(bData, lLength, False)
                gvaOutChanInfo(i).SilenceDetect.lPeakOptions = lLocation
                lLength = lLength + 4


                lLocation = rxReadInteger(bData, lLength, True)
                gvaOutChanInfo(i).SilenceDetect.lPeakDevice = lLocation
                lLength = lLength + 5


            End If
        Next


        ' The request is cleared for every block received, including a block that covers only part
        ' of the channels.
        gvaOpenInfoRequests.RemoveRequest(iOpenInfoReqType)

        info = "Received " & iChannels & " " & info
        If iChannels > 0 Then
            If iChannels > 1 Then info = info & "s"
            ' The starting channel is shown 1-based. For example, start 0 with 4 channels gives
            ' 'Received 4 Source Channel Configurations, Starting with 1'.
            info = info & ", Starting with " & iStartIndex + 1
        End If
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        If iSubType = 0 Then
            ' Only source configuration is sent to legacy clients, with one call per connected
            ' client.
            For i As Short = 0 To gviMaxLegacyClient - 1
                If LegacyClients(i).tConnected Then ToLegacy.SendLegacyInChanConfig(i)
            Next

        End If
        Return

CommandError:

        DiskWork.ErrorMessage(info, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles a block of console configuration records indexed from a start value into
    ''' gvaConsoles. Each record holds a 16-byte name, a dim value, a location, options, ten
    ''' five-byte bus and timer channel numbers, and a counted list of meter buses. The dispatcher
    ''' clears gviWaitReply(2) once this returns.
    ''' </summary>
    Public Sub ProcessRIOConsoleConfig()

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim iData, i, j, iStartIndex, iChannels, iSeq As Short
        Dim iType As Short
        Dim lLocation As UInteger
        Dim info As String = "Console Configuration"
        Dim lLength As Integer
        Dim iNameLength As Short
        Dim sName As String

        bData = gvbDecodeBuffer

        iData = rxReadShort(bData, 1)
        iData = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)
        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            ' Console configuration is request 230, used both for the retry and for the
            ' completion.
            SendRIONumericInfoRequest(230, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        ' Get the console info from the rest of the message
        lLength = 7

        ' The start index is at 7 and the record count at 9; records begin at 11.
        iStartIndex = rxReadShort(bData, lLength)
        lLength = lLength + 2
        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        iNameLength = 16

        For i = iStartIndex To iStartIndex + iChannels - 1
            sName = ""
            ' The fixed part of a record is 79 bytes, plus five bytes per meter bus, so a console
            ' with three meters takes 94 bytes.
            sName = rxReadString(bData, lLength, iNameLength, info)
            lLength = lLength + iNameLength

            iSeq = rxReadShort(bData, lLength)
            gvaConsoles(i).iDimValue = iSeq
            lLength = lLength + 2

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lLocation = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, False)
            gvaConsoles(i).lOptions = lLocation
            lLength = lLength + 4

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lMic = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lMonitorbus = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lTalkbackBus = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lCueBus = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lCueMasterBus = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lHeadphonesBus = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lHeadphonesMasterBus = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lTimerStart = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lTimerStop = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaConsoles(i).lTimerReset = lLocation
            lLength = lLength + 5

            ' The meter count from the message drives the inner loop. lMeterBus must already be
            ' sized for that many entries, or the error handler runs.
            iData = rxReadShort(bData, lLength)
            gvaConsoles(i).iMeterCount = iData
            lLength = lLength + 2

            ' Record each meter bus for this console.
            For j = 0 To iData - 1
                lLocation = rxReadInteger(bData, lLength, True)
                gvaConsoles(i).lMeterBus(j) = lLocation
                lLength = lLength + 5
            Next


        Next


        gvaOpenInfoRequests.RemoveRequest(230)

        info = "Received " & iChannels & " " & info
        If iChannels > 0 Then
            If iChannels > 1 Then info = info & "s"
            info = info & ", Starting with " & iStartIndex + 1
        End If
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        DiskWork.ErrorMessage(info, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles panel configuration records. Each record names its own port and address, so records
    ''' may arrive in any order and the loop index only counts them. Per-port state and type are
    ''' overwritten by every record for that port; the remaining fields go to
    ''' gvaPorts(port).Address(address).
    ''' </summary>
    Public Sub ProcessRIOPanelConfig()

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim bAddress, bPort, bState As Byte
        Dim iChannels, iSeq As Short
        Dim iType As Short
        Dim lLocation As UInteger
        Dim info As String = "Panel Configuration"
        Dim lLength As Integer
        Dim iNameLength As Short
        Dim sName As String

        bData = gvbDecodeBuffer

        iSeq = rxReadShort(bData, 1)
        iSeq = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(190, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        ' Get the panel info from the rest of the message
        lLength = 7

        ' Records start at 11 and are 151 bytes each with the fixed 32-byte panel name, so the
        ' third record begins at 11 + 302 = 313.
        Dim iStartIndex As Short = rxReadShort(bData, lLength)
        lLength = lLength + 2
        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        iNameLength = 32

        For i As Short = iStartIndex To iStartIndex + iChannels - 1
            ' Port and address are single bytes from the message that index gvaPorts and its
            ' Address array directly.
            bPort = bData(lLength)
            lLength = lLength + 1

            bAddress = bData(lLength)
            lLength = lLength + 1

            bState = bData(lLength)
            gvaPorts(bPort).bState = bState
            lLength = lLength + 1

            iType = rxReadShort(bData, lLength)
            gvaPorts(bPort).iType = iType
            lLength = lLength + 2

            Dim bAddressState As Byte
            bAddressState = bData(lLength)
            gvaPorts(bPort).Address(bAddress).bState = bAddressState
            lLength = lLength + 1

            sName = ""
            sName = rxReadString(bData, lLength, iNameLength, info)
            gvaPorts(bPort).Address(bAddress).sPanelAlpha = sName
            lLength = lLength + iNameLength

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lInChan = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lOutChan = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lBussChan = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lOpto = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lRelay = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lTrigger = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lActive = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lLocation = lLocation
            lLength = lLength + 5

            iType = rxReadShort(bData, lLength)
            gvaPorts(bPort).Address(bAddress).iInDisplayList = iType
            lLength = lLength + 2

            iType = rxReadShort(bData, lLength)
            gvaPorts(bPort).Address(bAddress).iOutDisplayList = iType
            lLength = lLength + 2

            iType = rxReadShort(bData, lLength)
            gvaPorts(bPort).Address(bAddress).iButTemplate = iType
            lLength = lLength + 2

            lLocation = rxReadInteger(bData, lLength, False)
            gvaPorts(bPort).Address(bAddress).lAddressOptions = lLocation
            lLength = lLength + 4

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lConsole = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lDeviceID = lLocation
            lLength = lLength + 5

            iType = rxReadShort(bData, lLength)
            gvaPorts(bPort).Address(bAddress).iRemoteControlType = iType
            lLength = lLength + 2

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lRemoteDeviceID = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lRemoteConsole = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, False)
            gvaPorts(bPort).Address(bAddress).lConsoleOptions = lLocation
            lLength = lLength + 4

            lLocation = rxReadInteger(bData, lLength, False)
            gvaPorts(bPort).Address(bAddress).lMFDOptions = lLocation
            lLength = lLength + 4

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lFaderDisableTrigger = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lExternalSwitcherIn = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lExternalSwitcherOut = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lMixMinusOn = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, True)
            gvaPorts(bPort).Address(bAddress).lMixMinusOff = lLocation
            lLength = lLength + 5

            lLocation = rxReadInteger(bData, lLength, False)
            gvaPorts(bPort).Address(bAddress).lIcomOptions = lLocation
            lLength = lLength + 4

            iType = rxReadShort(bData, lLength)
            gvaPorts(bPort).Address(bAddress).iComDelayTime = iType
            lLength = lLength + 2

            iType = rxReadShort(bData, lLength)
            gvaPorts(bPort).Address(bAddress).iDimValue = iType
            lLength = lLength + 2

        Next

        ' Clearing request 190 marks panel configuration as received.
        gvaOpenInfoRequests.RemoveRequest(190)

        info = "Received " & iChannels & " " & info
        If iChannels > 0 Then
            If iChannels > 1 Then info = info & "s"
            info = info & ", Starting with " & iStartIndex + 1
        End If
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        DiskWork.ErrorMessage(info, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles panel status and version for every port in use. Ports are numbered by their order in
    ''' the message, not by a transmitted port number. Each port lists its addresses in order, each
    ''' with a status byte, a type and a version string whose length is shared across the message.
    ''' </summary>
    Public Sub ProcessRIOPanelStatus()

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim bAddress, bPort, bPortsInUse As Byte
        Dim iSeq, i As Short
        Dim iType As Short
        Dim info As String = "Panel Status and Version"
        Dim lLength As Integer
        Dim iNameLength As Short

        bData = gvbDecodeBuffer

        iSeq = rxReadShort(bData, 1)
        iSeq = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(150, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        ' Get the panel status from the rest of the message
        lLength = 7

        ' The version string length is one byte at 7 and the number of ports one byte at 8. Each
        ' port then starts with its address count byte.
        iNameLength = bData(lLength)
        lLength = lLength + 1

        bPortsInUse = bData(lLength)
        lLength = lLength + 1

        For i = 0 To bPortsInUse - 1
            ' bPort holds the address count for port i. Example with version length 8 and one port
            ' of two addresses: the count byte sits at 9, address 0 at 10 to 20, and address 1 at
            ' 21 to 31, 11 bytes each.
            bPort = bData(lLength)
            lLength += 1

            For j As Short = 0 To bPort - 1
                bAddress = bData(lLength)
                gvaPortStatus(i).AddressStatus(j).bStatus = bAddress

                lLength += 1
                iType = rxReadShort(bData, lLength)
                gvaPortStatus(i).AddressStatus(j).iType = iType
                lLength += 2
                Dim label As String = ""
                label = rxReadString(bData, lLength, iNameLength, info)
                gvaPortStatus(i).AddressStatus(j).sVersion = label
                lLength += iNameLength
            Next

        Next

        gvaOpenInfoRequests.RemoveRequest(150)

        info = "Received " & info
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)
        Return


CommandError:

        DiskWork.ErrorMessage(info, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles slot configuration for the local system. It writes first channels, channel counts,
    ''' options and type into gvaLocalSystem.Slots for a run of slot indexes.
    ''' </summary>
    Public Sub ProcessRIOSlotConfig()

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim info As String = "Slot Configuration and Type"
        Dim message As String
        Dim bSlotStart As Byte
        Dim bSlots As Byte
        Dim i As Short
        Dim iType As Short
        Dim lType As UInteger
        Dim lLength As Integer

        bData = gvbDecodeBuffer

        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)

        ' This message can describe more than one system. Each block of info
        ' decribes a single system.
        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(225, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        ' Get the switcher info from the rest of the message
        bSlotStart = rxReadShort(bData, 7)
        ' The start and count are two-byte fields stored into Byte variables. With Option Strict
        ' Off, a value above 255 raises an overflow and ends in the error handler.
        bSlots = rxReadShort(bData, 9)
        lLength = 11

        ' Each slot record is 18 bytes from offset 11: first input 2, first output 2, options 5,
        ' input count 2, output count 2, type 5. In a block starting at slot 2, slot 4 is the
        ' third record, at 11 + 36 = 47.
        For i = bSlotStart To bSlotStart + bSlots - 1

            iType = rxReadShort(bData, lLength)
            gvaLocalSystem.Slots(i).iFirstInChan = iType
            lLength = lLength + 2

            iType = rxReadShort(bData, lLength)
            gvaLocalSystem.Slots(i).iFirstOutChan = iType
            lLength = lLength + 2

            lType = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.Slots(i).lOptions = lType
            lLength = lLength + 5

            iType = rxReadShort(bData, lLength)
            gvaLocalSystem.Slots(i).iInChanCount = iType
            lLength = lLength + 2

            iType = rxReadShort(bData, lLength)
            gvaLocalSystem.Slots(i).iOutChanCount = iType
            lLength = lLength + 2

            lType = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.Slots(i).lType = lType
            lLength = lLength + 5

        Next

        gvaOpenInfoRequests.RemoveRequest(225)

        info = "Received " & info
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)
        Return

CommandError:

        message = info
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles the system description. It sets the local system number, the switcher type and, for
    ''' the two known types, the channel range start globals. It then reads the name, firmware
    ''' version and MAC address strings, the local capability counts and the device table.
    ''' </summary>
    Public Sub ProcessRIODescription()

        On Error GoTo CommandError


        Dim bData() As Byte
        Dim i As Short
        Dim iType As Short
        Dim iChannels As Short
        Dim iLength As Short
        Dim info As String = "System Description"
        Dim lLength As Integer
        Dim message As String

        bData = gvbDecodeBuffer

        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)
        ' The local system number is set from offset 3 before the checksum and length checks run.
        gvaLocalSystem.iSystemNumber = i

        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(140, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        ' Get the system info from the rest of the message
        iType = rxReadShort(bData, 7)
        gvaLocalSystem.iType = CType(iType, UShort)
        ' The type is read as a short and stored unsigned. The If below picks one set of range
        ' starts, and any other type leaves all of them unchanged.
        gviSwitcherType = gvaLocalSystem.iType

        ' System types: 0 = NVISION, 2 = NVISION II (8100)
        If gviSwitcherType = gcRIOBRAVO Then
            gviUserInputStart = gcUSERINPUTSTART_RB
            gviMixBusInputStart = gcMIXBUSINPUTSTART_RB
            gviNetworkInputStart = gcNETWORKINPUTSTART_RB
            gviDSPFXInputStart = gcDSPFXINPUTSTART_RB
            gviUserOutputStart = gcUSEROUTPUTSTART_RB
            gviMixBusOutputStart = gcMIXBUSOUTPUTSTART_RB
            gviNetworkOutputStart = gcNETWORKOUTPUTSTART_RB
            gviFixedOutputStart = gcFIXEDOUTPUTSTART_RB
            gviDSPFXOutputStart = gcDSPFXOUTPUTSTART_RB
        ElseIf gviSwitcherType = gcNUCLEUS Then
            gviUserInputStart = gcUSERINPUTSTART_NUCL
            gviMixBusInputStart = gcMIXBUSINPUTSTART_NUCL
            gviNetworkInputStart = gcNETWORKINPUTSTART_NUCL
            gviDSPFXInputStart = gcDSPFXINPUTSTART_NUCL
            gviUserOutputStart = gcUSEROUTPUTSTART_NUCL
            gviMixBusOutputStart = gcMIXBUSOUTPUTSTART_NUCL
            gviNetworkOutputStart = gcNETWORKOUTPUTSTART_NUCL
            gviFixedOutputStart = gcFIXEDOUTPUTSTART_NUCL
            gviDSPFXOutputStart = gcDSPFXOUTPUTSTART_NUCL
        End If

        ' Each string that follows is prefixed by its two-byte length: the name from offset 11,
        ' then the version, then the MAC address. Each is read at the offset where the previous
        ' one ended.
        iLength = rxReadShort(bData, 9)
        lLength = 11


        message = ""
        message = rxReadString(bData, lLength, iLength, info)
        gvaLocalSystem.sAlpha = message
        lLength += iLength

        ' Read firmware version
        iLength = rxReadShort(bData, lLength)
        lLength = lLength + 2
        message = ""
        message = rxReadString(bData, lLength, iLength, info)
        gvaLocalSystem.sVersion = message
        lLength += iLength

        ' Read mac adddress str version
        iLength = rxReadShort(bData, lLength)
        lLength = lLength + 2
        message = ""
        message = rxReadString(bData, lLength, iLength, info)
        gvaLocalSystem.sMacAddress = message
        lLength = lLength + iLength

        ' Read the system capabilities.
        iLength = rxReadShort(bData, lLength)
        ' Five capability counts follow as two-byte values (inputs, outputs, optos, relays,
        ' triggers), then the device ID count and the device count.
        gvaLocalSystem.iLocalInputCount = CType(iLength, UShort)
        lLength += 2
        iLength = rxReadShort(bData, lLength)
        gvaLocalSystem.iLocalOutputCount = CType(iLength, UShort)
        lLength += 2
        iLength = rxReadShort(bData, lLength)
        gvaLocalSystem.iLocalOptoCount = CType(iLength, UShort)
        lLength += 2
        iLength = rxReadShort(bData, lLength)
        gvaLocalSystem.iLocalRelayCount = CType(iLength, UShort)
        lLength += 2
        iLength = rxReadShort(bData, lLength)
        gvaLocalSystem.iLocalTriggerCount = CType(iLength, UShort)
        lLength += 2

        iLength = rxReadShort(bData, lLength)
        gvaLocalSystem.iDeviceIDCount = iLength
        lLength += 2

        iLength = rxReadShort(bData, lLength)
        gvaLocalSystem.iDeviceCount = iLength
        lLength += 2

        ' ReDim without Preserve discards the old device table and gives an upper bound equal to
        ' the count, one slot more than is filled. A count of zero keeps the previous table.
        If iLength > 0 Then ReDim gvaLocalSystem.Devices(iLength)

        ' One version-string length, shared by all devices, precedes the device records. Each
        ' record is 7 bytes plus that length.
        iType = rxReadShort(bData, lLength)
        lLength += 2

        For i = 0 To iLength - 1

            Dim bValidFlag As Byte
            bValidFlag = bData(lLength)
            gvaLocalSystem.Devices(i).tValid = bValidFlag

            lLength += 1

            iChannels = rxReadShort(bData, lLength)
            gvaLocalSystem.Devices(i).iDevice = iChannels
            lLength = lLength + 2

            iChannels = rxReadShort(bData, lLength)
            gvaLocalSystem.Devices(i).iVersion = iChannels
            lLength = lLength + 2

            iChannels = rxReadShort(bData, lLength)
            gvaLocalSystem.Devices(i).iType = iChannels
            lLength = lLength + 2

            message = ""
            message = rxReadString(bData, lLength, iType, info)
            gvaLocalSystem.Devices(i).sVersion = message
            lLength = lLength + iType

        Next


        gvaOpenInfoRequests.RemoveRequest(140)

        info = "Received " & info
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)


        Return

CommandError:

        message = info
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles either the local network configuration (type 0, request 141) or the list of remote
    ''' connections (type 1, request 142), storing the fields on gvaLocalSystem. Any other type is
    ''' validated and only reported.
    ''' </summary>
    Public Sub ProcessRIONetworkConfig()

        Dim openInfoReq As Short

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim i As Short
        Dim iType As Short
        Dim iSeq As Short
        Dim iLength As Short
        Dim info As String
        Dim lLength As Integer
        Dim message As String
        Dim lValue As UInteger
        Dim bValue As Byte

        bData = gvbDecodeBuffer

        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)
        ' As in the description handler, the local system number is taken from offset 3 before
        ' validation.
        gvaLocalSystem.iSystemNumber = i

        iType = rxReadShort(bData, 5)
        lLength = 7
        If iType = 0 Then
            info = "Network Configuration"
            openInfoReq = 141
        ElseIf iType = 1 Then
            info = "Network Connection Info"
            openInfoReq = 142
        Else
            info = "Unknown Network Configuration"
        End If
        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(openInfoReq, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If


        ' Get the system info from the rest of the message
        If iType = 0 Then
            ' Type 0 layout, in order: a length-prefixed MAC, options 4, update rate 5, time
            ' offset 2, and five-byte addresses for IP, mask, gateway, two DNS and two SNTP
            ' servers. Six four-byte ports come next, then five length-prefixed strings.
            iLength = rxReadShort(bData, lLength)
            lLength = lLength + 2


            message = ""
            message = rxReadString(bData, lLength, iLength, info)
            gvaLocalSystem.sMacAddress = message
            lLength = lLength + iLength

            lValue = rxReadInteger(bData, lLength, False)
            gvaLocalSystem.lOptions = lValue
            lLength = lLength + 4

            lValue = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.lUpdateRate = lValue
            lLength = lLength + 5

            iSeq = rxReadShort(bData, lLength)
            lLength = lLength + 2
            ' The time offset is an 8-bit signed value carried in two bytes. Values 128 to 255 are
            ' converted by two's complement: 250 gives Not 250 = 5, plus 1 = 6, negated to -6.
            ' Values above 255 overflow the Byte conversion and raise.
            If iSeq > 127 Then
                bValue = CType(iSeq, Byte)
                iSeq = CType((CType(Not bValue, Byte) + 1) * (-1), Short)
            End If
            gvaLocalSystem.iTimeOffset = iSeq

            lValue = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.lIPAddress = lValue
            lLength = lLength + 5

            lValue = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.lMask = lValue
            lLength = lLength + 5

            lValue = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.lGateway = lValue
            lLength = lLength + 5

            lValue = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.lPrimaryDNS = lValue
            lLength = lLength + 5

            lValue = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.lSecondaryDNS = lValue
            lLength = lLength + 5

            lValue = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.lPrimarySNTP = lValue
            lLength = lLength + 5

            lValue = rxReadInteger(bData, lLength, True)
            gvaLocalSystem.lSecondarySNTP = lValue
            lLength = lLength + 5

            lValue = rxReadInteger(bData, lLength, False)
            gvaLocalSystem.lAdminPort = lValue
            lLength = lLength + 4

            lValue = rxReadInteger(bData, lLength, False)
            gvaLocalSystem.lUSIPort = lValue
            lLength = lLength + 4

            lValue = rxReadInteger(bData, lLength, False)
            gvaLocalSystem.lAutoDiscoveryPort = lValue
            lLength = lLength + 4

            lValue = rxReadInteger(bData, lLength, False)
            gvaLocalSystem.lCommandPort1 = lValue
            lLength = lLength + 4

            lValue = rxReadInteger(bData, lLength, False)
            gvaLocalSystem.lCommandPort2 = lValue
            lLength = lLength + 4

            lValue = rxReadInteger(bData, lLength, False)
            gvaLocalSystem.lCommandPort3 = lValue
            lLength = lLength + 4

            iLength = rxReadShort(bData, lLength)
            lLength += 2

            message = ""
            message = rxReadString(bData, lLength, iLength, info)
            gvaLocalSystem.sWebUname = message
            lLength = lLength + iLength

            iLength = rxReadShort(bData, lLength)
            lLength += 2
            message = ""
            message = rxReadString(bData, lLength, iLength, info)
            gvaLocalSystem.sWebPword = message
            lLength += iLength

            iLength = rxReadShort(bData, lLength)
            lLength += 2
            message = ""
            message = rxReadString(bData, lLength, iLength, info)
            gvaLocalSystem.sSMTPMailServer = message
            lLength += iLength

            iLength = rxReadShort(bData, lLength)
            lLength += 2
            message = ""
            message = rxReadString(bData, lLength, iLength, info)
            gvaLocalSystem.sSMTPUname = message
            lLength += iLength

            iLength = rxReadShort(bData, lLength)
            lLength += 2
            message = ""
            message = rxReadString(bData, lLength, iLength, info)
            gvaLocalSystem.sSMTPPword = message
            lLength += iLength

        ElseIf iType = 1 Then
            iLength = rxReadShort(bData, lLength)
            ' The connection count is also kept as a Byte, so a count above 255 raises.
            gvaLocalSystem.bConnectionCount = CType(iLength, Byte)
            lLength = lLength + 2

            ' The connection array is sized exactly to the count; with zero connections it is left
            ' as it was. Each connection is 13 bytes: IP 5, port 4, type 2, system ID 2.
            If iLength > 0 Then ReDim gvaLocalSystem.RemoteConnections(iLength - 1)
            For i = 0 To iLength - 1

                lValue = rxReadInteger(bData, lLength, True)
                gvaLocalSystem.RemoteConnections(i).lIPAddress = lValue
                lLength = lLength + 5

                lValue = rxReadInteger(bData, lLength, False)
                gvaLocalSystem.RemoteConnections(i).lIPPort = lValue
                lLength = lLength + 4

                iSeq = rxReadShort(bData, lLength)
                gvaLocalSystem.RemoteConnections(i).iType = iSeq
                lLength = lLength + 2

                iSeq = rxReadShort(bData, lLength)
                gvaLocalSystem.RemoteConnections(i).iSystemID = iSeq
                lLength = lLength + 2

            Next
        End If

        gvaOpenInfoRequests.RemoveRequest(openInfoReq)

        info = "Received " & info
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        message = info
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles a batch of system messages. Each message is stored in gvaLastError together with a
    ''' time of day and a date, then logged by DiskWork according to its type range. gvaLastError
    ''' therefore ends up holding the last message of the batch.
    ''' </summary>
    Public Sub ProcessRIOError()

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim i, iMessages As Short
        Dim iType As Short
        Dim info As String = "System Message"
        Dim lLength As Integer
        Dim seconds As Integer
        Dim iLength As Short
        Dim timeStr As String
        Dim message As String

        bData = gvbDecodeBuffer

        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)

        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            ' Unlike the other handlers, a rejected system message is not requested again.
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If


        Dim iMsgType As Short
        Dim sErrorText As String

        lLength = 7

        ' Get the error message from the rest of the message
        iMessages = rxReadShort(bData, lLength)
        lLength = lLength + 2

        ' Each message is a type (2 bytes), a text length (2 bytes) and the text; the message
        ' count comes from offset 7.
        For i = 0 To iMessages - 1

            iMsgType = rxReadShort(bData, lLength)
            gvaLastError.iType = iMsgType
            lLength = lLength + 2

            iLength = rxReadShort(bData, lLength)
            lLength = lLength + 2

            sErrorText = ""
            sErrorText = rxReadString(bData, lLength, iLength, info)
            gvaLastError.sMessage = sErrorText
            lLength = lLength + iLength

            timeStr = Format(Now(), "HH:mm:ss")

            ' This computes seconds since midnight from the HH:mm:ss text; 13:05:09, for example,
            ' gives 13*3600 + 5*60 + 9 = 47109.
            seconds = CInt(Val(Left(timeStr, 2)) * 60 * 60)
            seconds = CInt(seconds + (Val(Mid(timeStr, 4, 2)) * 60))
            seconds = CInt(seconds + Val(Right(timeStr, 2)))
            gvaLastError.Time = seconds

            gvaLastError.sDate = Format(Now(), "MMM dd yyyy")

            ' The ranges are half-open. [gcSYSTEMINITMSG, gcSYSTEMINFOMSG) are init messages and
            ' [gcSYSTEMINFOMSG, gcSYSTEMERRORMSG) are system messages. Anything else, including
            ' types below gcSYSTEMINITMSG, is a switcher error, logged only when
            ' gvtLogSwitcherError is set.
            If iMsgType >= gcSYSTEMINITMSG And iMsgType < gcSYSTEMINFOMSG Then
                DiskWork.LogInitMessage(iMsgType, gvaLastError.sMessage)
            ElseIf iMsgType >= gcSYSTEMINFOMSG And iMsgType < gcSYSTEMERRORMSG Then
                DiskWork.LogSystemMessage(iMsgType, gvaLastError.sMessage)
            Else
                If gvtLogSwitcherError = True Then DiskWork.LogSwitcherError(iMsgType, gvaLastError.sMessage)
            End If
        Next

        Return


CommandError:

        message = info
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles crosspoint state for a set of outputs. Each output is parsed into a temporary map
    ''' that starts from a copy of its current gvaCrosspoint entry, so levels not in the message
    ''' keep their sources. A second pass installs each output at its channel base index, logs
    ''' details or changes for small messages, and sends a legacy tally for every output.
    ''' </summary>
    Public Sub ProcessRIOXpointMap()

        Dim tmpOut As uOutputs
        Dim tmpXpoint As New uXPoint
        Dim bData() As Byte
        Dim iOutputCount As Short
        Dim i, j As Short
        Dim iFirstLevel As Short
        Dim iLevelCount As Short
        Dim iSeq As Short
        Dim iData As Short
        Dim iSourceCount As Short
        Dim lData As UInteger
        Dim tempChan As New Channel

        On Error GoTo CommandError

        Dim lPos As Integer
        Dim label As String
        Dim info As String = "Crosspoint Map"

        bData = gvbDecodeBuffer


        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)
        iData = rxReadShort(bData, 5)


        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(1, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        lPos = 7

        ' Get the crosspoint info from the rest of the message
        iOutputCount = rxReadShort(bData, lPos)
        lPos = lPos + 2

        ' The temporary map holds iOutputCount outputs, ordered as in the message rather than by
        ' channel index.
        tmpXpoint.Init(iOutputCount)

        ' Extract full number, level and source information for each output channel
        For i = 0 To iOutputCount - 1

            lData = rxReadInteger(bData, lPos, True)
            tempChan.FullNumber = lData

            ' iSeq first holds the channel base index, used to copy the current state of that
            ' output.
            iSeq = CType(tempChan.ChannelBaseIndex, Short)
            tmpXpoint.Out(i).lChannel = lData

            lPos += 5

            ' Both levels (0 and 1) and source slots 0 to 64 are copied from the current table
            ' before the message overrides its level range.
            For j = 0 To 1
                For k As Integer = 0 To 64
                    tmpXpoint.Out(i).bSumCount(j) = gvaCrosspoint.Out(iSeq).bSumCount(j)
                    tmpXpoint.Out(i).Crosspoint(j, k) = gvaCrosspoint.Out(iSeq).Crosspoint(j, k)
                Next
            Next

            ' The first level and the level count are single bytes; only the levels in that range
            ' are replaced.
            iFirstLevel = bData(lPos)
            lPos = lPos + 1
            iLevelCount = bData(lPos)
            lPos = lPos + 1
            tmpXpoint.Out(i).iPlevelChangeFirst = iFirstLevel
            tmpXpoint.Out(i).iPlevelChangeCount = iLevelCount

            For j = iFirstLevel To iFirstLevel + iLevelCount - 1

                ' Each source is 50 bytes: source 5, device 5, aux ID 2, gain 2, seven two-byte
                ' audit fields from origin to button, IP 5, port 5, and six two-byte time parts.
                ' One output with two sources on one level takes 5 + 1 + 1 + 2 + 100 = 109 bytes.
                iSourceCount = rxReadShort(bData, lPos)
                lPos = lPos + 2
                ' The source count is narrowed to a Byte, so a count above 255 raises.
                tmpXpoint.Out(i).bSumCount(j) = CType(iSourceCount, Byte)
                For k As Integer = 0 To iSourceCount - 1

                    lData = rxReadInteger(bData, lPos, True)
                    tmpXpoint.Out(i).Crosspoint(j, k).lSource = lData

                    lPos = lPos + 5

                    lData = rxReadInteger(bData, lPos, True)
                    tmpXpoint.Out(i).Crosspoint(j, k).lDeviceID = lData

                    lPos = lPos + 5


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).iAuxID = iSeq

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).iGain = iSeq

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.iOrigin = iSeq

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.iSysID = CType(iSeq, UShort)

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.iFrame = CType(iSeq, UShort)

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.iSlot = CType(iSeq, UShort)

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.iPort = CType(iSeq, UShort)

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.iAddress = CType(iSeq, UShort)

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.iButton = CType(iSeq, UShort)

                    lPos = lPos + 2


                    lData = rxReadInteger(bData, lPos, True)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.lIPAddress = lData

                    lPos = lPos + 5


                    lData = rxReadInteger(bData, lPos, True)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.lIPPort = lData

                    lPos = lPos + 5


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.Time.iYear = iSeq

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.Time.iMonth = iSeq

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.Time.iDay = iSeq

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.Time.iHour = iSeq

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.Time.iMinute = iSeq

                    lPos = lPos + 2


                    iSeq = rxReadShort(bData, lPos)
                    tmpXpoint.Out(i).Crosspoint(j, k).AuditInfo.Time.iSecond = iSeq

                    lPos = lPos + 2


                Next
            Next
        Next

        ' Display the crosspoint info in the log file
        For i = 0 To iOutputCount - 1

            tempChan.FullNumber = tmpXpoint.Out(i).lChannel
            iSeq = CType(tempChan.ChannelBaseIndex, Short)
            ' The label format is system+1, type, channel+1; system 0, type 2, channel 4 gives
            ' 001.002.0005.
            label = Format(tempChan.System + 1, "000") & "." & Format(tempChan.Type, "000") & "." & Format(tempChan.Channel + 1, "0000")

            ' The global map grows to the base index when a channel beyond its current output
            ' count appears.
            If iSeq > gvaCrosspoint.iOutputCount Then
                ' New System has been added. Increase the size to hold all crosspoint information
                gvaCrosspoint.Resize(iSeq)
            End If

            ' The previous entry is kept in tmpOut so the change display can compare it with the
            ' new one.
            tmpOut = gvaCrosspoint.Out(iSeq)
            gvaCrosspoint.Out(iSeq) = tmpXpoint.Out(i)
            label = "Output " & label & " - Source Count: " & tmpXpoint.Out(i).bSumCount(tmpXpoint.Out(i).iPlevelChangeFirst)

            ' Per-output logging happens only for messages of 32 outputs or fewer, while the
            ' legacy tally below is sent for every output.
            If iOutputCount <= 32 Then
                If gvtLogXpointDetails Then
                    DiskWork.DisplayCrosspointDetails(tempChan.FullNumber)
                ElseIf gvtLogXpointChanges Then
                    ' Changes to just the 1st level are displayed.
                    DiskWork.DisplayCrosspointChanges(tempChan.FullNumber, tmpOut)
                End If

                DiskWork.DisplayActivity(label, gvsSwitcherLabel, True)
            End If

            ToLegacy.SendLegacyCrosspointTally(CShort(tempChan.ChannelBaseIndex))

        Next

        ' Request 1 is the crosspoint map.
        gvaOpenInfoRequests.RemoveRequest(1)

        info = "Received " & iOutputCount & " " & info
        If iOutputCount > 0 Then
            If iOutputCount > 1 Then info = info & "s"
        End If
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        label = info
        DiskWork.ErrorMessage(label, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles GPIO tallies (sequence 1), opto, relay and trigger states (10 to 12) and their
    ''' configuration (15 to 17). A valid message goes to every client first. States are then
    ''' written into the state tables by channel type and base index, and configurations into the
    ''' opto, relay or trigger config tables.
    ''' </summary>
    Public Sub ProcessRIOGpio()

        Dim iModeRequested As Short
        Dim tmpChan As New Channel

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim lPos As Integer
        Dim bSeq As Short
        Dim iChannels, i, j As Short
        Dim iData, iDataArray(0) As Short
        Dim lChanDataArray(0) As UInteger
        Dim lData As UInteger
        Dim iChanIndex As Short
        Dim iChanType As Short
        Dim info, label As String
        Dim iNoteLength As Short
        Dim tmpChanGPIO(0) As uGPIOConfig

        bData = gvbDecodeBuffer


        j = rxReadShort(bData, 1)
        j = rxReadShort(bData, 3)
        bSeq = rxReadShort(bData, 5)

        ' Sequence 1 and unknown sequences leave iModeRequested at 0, and 0 is what the final
        ' RemoveRequest clears.
        If bSeq = 1 Then
            info = "GPIO "
        ElseIf bSeq = 10 Then
            info = "Opto State"
            iModeRequested = 245
        ElseIf bSeq = 11 Then
            info = "Relay State"
            iModeRequested = 246
        ElseIf bSeq = 12 Then
            info = "Trigger State"
            iModeRequested = 247
        ElseIf bSeq = 15 Then
            info = "Opto Configuration"
            iModeRequested = 240
        ElseIf bSeq = 16 Then
            info = "Relay Configuration"
            iModeRequested = 241
        ElseIf bSeq = 17 Then
            info = "Trigger Configuration"
            iModeRequested = 242
        Else
            info = "GPIO "
        End If

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            ' A bad checksum here also empties the receive ring by zeroing both indexes, which
            ' drops any bytes not yet decoded. No retry is sent.
            gvlSwitcherRxBufIn = 0
            gvlSwitcherRxBufOut = 0
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        For j = 0 To gviMaxClient - 1
            ' Forwarding here is unconditional, to every client slot up to gviMaxClient.
            Clients(j).ForwardSwitcherDecodeBuffer()
        Next

        lPos = 7

        ' Get the gpio info from the rest of the message
        If bSeq > 12 Then
            ' Configuration layout: a start value at 7, the count at 9 and the note length at 11.
            ' Records follow, each with in, out and slave channels (5 bytes each), a two-byte
            ' control and the note, so 17 bytes plus the note.
            iData = rxReadShort(bData, lPos)
            lPos = lPos + 2
            iChannels = rxReadShort(bData, lPos)
            lPos = lPos + 2

            ' The temporary config array is sized exactly to the count; with zero channels it
            ' keeps its single default slot.
            If iChannels > 0 Then ReDim tmpChanGPIO(iChannels - 1)

            iNoteLength = rxReadShort(bData, lPos)
            lPos += 2

            For i = 0 To iChannels - 1
                lData = rxReadInteger(bData, lPos, True)
                tmpChanGPIO(i).lInChannel = lData
                lPos += 5

                lData = rxReadInteger(bData, lPos, True)
                tmpChanGPIO(i).lOutChannel = lData
                lPos += 5

                lData = rxReadInteger(bData, lPos, True)
                tmpChanGPIO(i).lSlave = lData
                lPos += 5

                tmpChanGPIO(i).iControl = rxReadShort(bData, lPos)
                lPos += 2

                label = ""
                label = rxReadString(bData, lPos, iNoteLength, info)
                tmpChanGPIO(i).sNote = label
                lPos += iNoteLength
            Next
        Else
            ' State layout: the count at 7, then seven-byte records of a channel number and a
            ' two-byte state. Here the start value is 0, so the apply loop covers every record.
            iData = 0
            ' Get the gpio info from the rest of the message
            iChannels = rxReadShort(bData, lPos)
            lPos = lPos + 2

            If iChannels > 0 Then ReDim lChanDataArray(iChannels - 1)
            If iChannels > 0 Then ReDim iDataArray(iChannels - 1)

            For i = 0 To iChannels - 1
                lData = rxReadInteger(bData, lPos, True)
                lChanDataArray(i) = lData
                lPos = lPos + 5

                iDataArray(i) = rxReadShort(bData, lPos)
                lPos = lPos + 2
            Next
        End If

        info = "Received " & iChannels & " " & info
        If bSeq = 1 Then
            If iChannels > 1 Then
                info = info & "Tallies"
            Else
                info = info & "Tally"
            End If
        Else
            If iChannels > 1 Then info = info & "s"
        End If

        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        ' Compose the response
        For i = iData To iChannels - 1

            ' The apply loop runs from the start value to count - 1 and uses the same index for
            ' the parsed records and for the global config tables.
            If bSeq > 12 Then

                If bSeq = 15 Then
                    gvaOptoConfig(i) = tmpChanGPIO(i)
                    ' An empty note gets a default name built from the 1-based index; index 0
                    ' gives 'Note for Opto 0001'.
                    If gvaOptoConfig(i).sNote = "" Then gvaOptoConfig(i).sNote = "Note for Opto " & Format(i + 1, "0000")
                ElseIf bSeq = 16 Then
                    gvaRelayConfig(i) = tmpChanGPIO(i)
                    If gvaRelayConfig(i).sNote = "" Then gvaRelayConfig(i).sNote = "Note for Relay " & Format(i + 1, "0000")
                ElseIf bSeq = 17 Then
                    gvaTriggerConfig(i) = tmpChanGPIO(i)
                    If gvaTriggerConfig(i).sNote = "" Then gvaTriggerConfig(i).sNote = "Note for Trigger " & Format(i + 1, "0000")
                End If

            Else
                ' For states, the channel number supplies both the table index and the type. A
                ' type other than opto, relay or trigger updates nothing.
                tmpChan.FullNumber = lChanDataArray(i)
                iChanIndex = tmpChan.ChannelBaseIndex
                iChanType = tmpChan.Type
                ' The label is system+1 and channel+1. An opto on system 0, channel 2, with state
                ' 1 gives 'Opto 001.0003 - On'.
                label = Format(tmpChan.System + 1, "000") & "." & Format(tmpChan.Channel + 1, "0000")

                Select Case iChanType
                    Case gcOPTOTYPE ' Opto
                        gviOptoState(iChanIndex) = iDataArray(i)
                        label = "Opto " & label
                        If iDataArray(i) = 1 Then
                            label = label & " - On"
                        ElseIf iDataArray(i) = 0 Then
                            label = label & " - Off"
                        End If
                    Case gcRELAYTYPE ' Relay
                        gviRelayState(iChanIndex) = iDataArray(i)
                        label = "Relay " & label
                        If iDataArray(i) = 1 Then
                            label = label & " - Latch"
                        ElseIf iDataArray(i) = 0 Then
                            label = label & " - Release"
                        End If
                    Case gcTRIGGERTYPE ' Trigger
                        gviTriggerState(iChanIndex) = iDataArray(i)
                        label = "Trigger " & label
                        If iDataArray(i) = 1 Then
                            label = label & " - Active"
                        ElseIf iDataArray(i) = 0 Then
                            label = label & " - Inactive"
                        End If
                End Select

                ' Only live tallies (sequence 1) are shown per channel and forwarded to legacy
                ' clients; state replies just update the tables.
                If bSeq = 1 Then
                    DiskWork.DisplayActivity(label, gvsSwitcherLabel, True)
                    ToLegacy.SendLegacyGPIOTally(iChanType, iChanIndex, iDataArray(i))
                End If
            End If

        Next

        gvaOpenInfoRequests.RemoveRequest(iModeRequested)

        Return

CommandError:

        label = info
        DiskWork.ErrorMessage(label, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles console channel on/off and cue actions. Each 12-byte record (console channel 5,
    ''' channel 5, state 2) is reported as activity and forwarded to legacy clients as a console
    ''' tally, using the console's channel number. No table is updated and no open request is
    ''' cleared.
    ''' </summary>
    Public Sub ProcessRIOConsoleControlMessage()

        Dim iData As Short
        Dim tOutput As New Channel
        Dim tmpChan As New Channel

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim lPos As Integer
        Dim iChannels As Short
        Dim i As Short
        Dim iSystem As Short
        Dim iType As Short
        Dim iState As Short
        Dim info As String = "Console Control Message"

        bData = gvbDecodeBuffer

        iSystem = rxReadShort(bData, 1)
        iSystem = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            ' A checksum failure requests 210, the same request the button template handler uses.
            SendRIONumericInfoRequest(210, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        lPos = 7

        ' Get the console info from the rest of the message
        iChannels = rxReadShort(bData, lPos)
        lPos = lPos + 2

        For i = iData To iData + iChannels - 1

            tOutput.FullNumber = rxReadInteger(bData, lPos, True)
            lPos = lPos + 5

            tmpChan.FullNumber = rxReadInteger(bData, lPos, True)
            lPos = lPos + 5

            iState = rxReadShort(bData, lPos)

            lPos = lPos + 2

            info = "Channel " & Format(tmpChan.Type, "000") & "." & Format(tmpChan.System + 1, "000") & "." & Format(tmpChan.Channel + 1, "0000")
            info = info & ", Console " & Format(tOutput.System + 1, "000") & "." & Format(tOutput.Channel + 1, "0000")

            ' States 0 to 3 are Off, On, Cue Off and Cue On. Other values are reported as unknown
            ' and are still forwarded.
            If iState = 0 Then
                info = info & " Off"
            ElseIf iState = 1 Then
                info = info & " On"
            ElseIf iState = 2 Then
                info = info & " Cue Off"
            ElseIf iState = 3 Then
                info = info & " Cue On"
            Else
                info = info & " Unkown Action"
            End If

            DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)
            ToLegacy.SendLegacyConsoleTally(tmpChan.FullNumber, CType(tOutput.Channel, Short), iState)
        Next

        Return

CommandError:

        DiskWork.ErrorMessage(info, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles button templates. Each template has a label and exactly 64 button definitions,
    ''' written into gvsTemplateAlphas and gvaSwitcherButtons at the template index.
    ''' </summary>
    Public Sub ProcessRIOButtons()

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim iStartIndex, iDataLength, iChannels As Short
        Dim j, i As Short
        Dim iData As Short
        Dim lData As UInteger
        Dim info As String = "Button Template"
        Dim label As String
        Dim lLength As Integer

        bData = gvbDecodeBuffer

        j = rxReadShort(bData, 1)
        j = rxReadShort(bData, 3)
        iData = rxReadShort(bData, 5)


        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(210, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            Return
        End If

        lLength = 7

        iStartIndex = rxReadShort(bData, lLength)
        lLength = lLength + 2
        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        ' The label length is one byte at 11, and templates start at 12.
        iDataLength = bData(lLength)
        lLength += 1

        For i = iStartIndex To iStartIndex + iChannels - 1
            label = ""
            label = rxReadString(bData, lLength, iDataLength, info)
            gvsTemplateAlphas(i) = label
            lLength += iDataLength

            ' Each button is 27 bytes plus five per group item. A template with no group items is
            ' therefore the label plus 64 * 27 = 1728 bytes.
            For j = 0 To 63
                iData = rxReadShort(bData, lLength)
                gvaSwitcherButtons(i, j).iPrimaryType = iData
                lLength = lLength + 2

                iData = rxReadShort(bData, lLength)
                gvaSwitcherButtons(i, j).iSecondaryType = iData
                lLength = lLength + 2

                iData = rxReadShort(bData, lLength)
                gvaSwitcherButtons(i, j).iTallyType = iData
                lLength = lLength + 2

                lData = rxReadInteger(bData, lLength, False)
                gvaSwitcherButtons(i, j).lOptions = lData
                lLength = lLength + 4

                lData = rxReadInteger(bData, lLength, True)
                gvaSwitcherButtons(i, j).lItem1 = lData
                lLength = lLength + 5

                lData = rxReadInteger(bData, lLength, True)
                gvaSwitcherButtons(i, j).lItem2 = lData
                lLength = lLength + 5

                lData = rxReadInteger(bData, lLength, True)
                gvaSwitcherButtons(i, j).lTallyChannel = lData
                lLength = lLength + 5

                iData = rxReadShort(bData, lLength)
                gvaSwitcherButtons(i, j).GroupItems.iCount = iData
                lLength = lLength + 2

                ' The group count comes from the message. lItem must hold that many entries, or
                ' the error handler runs.
                For k As Integer = 0 To iData - 1
                    lData = rxReadInteger(bData, lLength, True)
                    gvaSwitcherButtons(i, j).GroupItems.lItem(k) = lData
                    lLength = lLength + 5
                Next
            Next
        Next


        gvaOpenInfoRequests.RemoveRequest(210)

        info = "Received " & iChannels & " " & info
        If iChannels > 0 Then
            If iChannels > 1 Then info = info & "s"
            info = info & ", Starting with " & iStartIndex + 1
        End If

        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        label = info
        DiskWork.ErrorMessage(label, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles inhibit maps. Display sequence 0 carries full maps for a run of outputs, written
    ''' byte by byte into gvaInhibitMaps. Sequence 2 carries single inhibit changes, each setting or
    ''' clearing one bit. Other sequences are validated and then ignored.
    ''' </summary>
    Public Sub ProcessRIOInhibitMaps()

        Dim iStartIndex As Short
        Dim tempTarget As New Channel
        Dim tempChan As New Channel

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim bDisplaySeq As Short
        Dim iChannels, i, j, iDataLength As Short
        Dim iScreen As Short
        Dim iData As Short
        Dim label As String
        Dim info As String = "Inhibit Map"
        Dim lFullChanNum, lTargetChanNum As UInteger
        Dim bIndex As UInteger
        Dim iBit As Short
        Dim bInhibits As Short
        Dim bSystemIndex, iType As Short
        Dim sTarget As String

        bData = gvbDecodeBuffer

        j = rxReadShort(bData, 1)
        j = rxReadShort(bData, 3)
        bDisplaySeq = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            info = "Inhibit Map"
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(8, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            info = "Inhibit Map"
            DiskWork.LogError("RIO Message Length Error " & info)

            ' Request a complete inhibit update.
            SendRIONumericInfoRequest(8, 0, gcNOTDEFINED)
            Return
        End If

        ' bIndex is the running byte offset into the message, starting just past the header.
        bIndex = 7

        ' Get the inhibit info from the rest of the message
        iChannels = rxReadShort(bData, bIndex)
        bIndex = bIndex + 2

        If bDisplaySeq = 0 Then

            ' Full-map layout: the count at 7, the per-system byte count at 9 and the big-system
            ' count at 11, with records from 13.
            iDataLength = rxReadShort(bData, bIndex)
            bIndex = bIndex + 2
            bInhibits = rxReadShort(bData, bIndex)
            bIndex = bIndex + 2

            For i = 0 To iChannels - 1

                lFullChanNum = rxReadInteger(bData, bIndex, True)
                bIndex = bIndex + 5
                tempChan.FullNumber = lFullChanNum
                iType = CType(tempChan.ChannelBaseIndex, Short)
                ' The base index of the first record is kept so the code below can tell whether
                ' the last page has arrived.
                If i = 0 Then
                    iStartIndex = iType
                End If

                bSystemIndex = bData(bIndex)
                ' The off-inhibit byte comes first in each record, right after the channel number.
                gvaInhibitMaps(iType).bOffInhibit = CType(bSystemIndex, Byte)
                bIndex = bIndex + 1

                ' All 32 system rows are always sent, and each value arrives as two bytes but is
                ' stored as one. A record is 6 + 64 * per-system count + 2 * big count bytes, for
                ' example 262 bytes for counts 4 and 0.
                For k As Integer = 0 To 31
                    For l As Integer = 0 To iDataLength - 1
                        iScreen = rxReadShort(bData, bIndex)
                        gvaInhibitMaps(iType).bSystemInhibits(k).bInhibits(l) = CType(iScreen, Byte)
                        bIndex = bIndex + 2
                    Next
                Next
                For l As Integer = 0 To bInhibits - 1
                    iScreen = rxReadShort(bData, bIndex)
                    gvaInhibitMaps(iType).bBigSystemInhibits(l) = CType(iScreen, Byte)
                    bIndex = bIndex + 2
                Next

            Next

            ' The request stays open until a page reaches the local output count; start 96 with 32
            ' records against 128 outputs, for example, clears it.
            If iStartIndex + iChannels >= gvaLocalSystem.iLocalOutputCount Then gvaOpenInfoRequests.RemoveRequest(8)

            info = "Received " & iChannels & " " & info
            If iChannels > 0 Then
                If iChannels > 1 Then info = info & "s"
                info = info & ", Starting with " & iStartIndex + 1
            End If

            DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        ElseIf bDisplaySeq = 2 Then

            For i = 0 To iChannels - 1

                ' Change records are 12 bytes: source channel 5, target channel 5, state 2. The
                ' target's base index picks the map that is changed.
                lFullChanNum = rxReadInteger(bData, bIndex, True)
                tempChan.FullNumber = lFullChanNum
                bIndex = bIndex + 5
                info = Format(tempChan.Type, "000") & "." & Format(tempChan.System + 1, "000") & "." & Format(tempChan.Channel + 1, "0000")

                lTargetChanNum = rxReadInteger(bData, bIndex, True)
                tempTarget.FullNumber = lTargetChanNum
                iType = CType(tempTarget.ChannelBaseIndex, Short)
                bIndex = bIndex + 5
                sTarget = Format(tempTarget.Type, "000") & "." & Format(tempTarget.System + 1, "000") & "." & Format(tempTarget.Channel + 1, "0000")


                iData = rxReadShort(bData, bIndex)
                bIndex = bIndex + 2

                ' A silence-type source sets the target's off-inhibit byte straight to the state
                ' value.
                If tempChan.Type = gcSILENCETYPE Then
                    info = "Silence"

                    gvaInhibitMaps(iType).bOffInhibit = CType(iData, Byte)

                Else
                    bSystemIndex = tempChan.System
                    ' The source's base index selects a byte and a bit; base index 13 gives byte
                    ' 1, bit 5 and mask 32. Clearing ANDs with Not 32 and setting ORs with 32, so
                    ' only that bit changes.
                    bInhibits = CType((tempChan.ChannelBaseIndex \ 8), Short)
                    iBit = CType((tempChan.ChannelBaseIndex Mod 8), Short)
                    iScreen = CType(2 ^ iBit, Short)
                    If iData = 0 Then
                        iScreen = Not iScreen
                    End If
                    ' A source whose system type is 1 uses the big-system table; any other uses
                    ' the row of the source's system.
                    If gvaSystems(bSystemIndex).iType = 1 Then
                        If iData = 0 Then
                            gvaInhibitMaps(iType).bBigSystemInhibits(bInhibits) = CType((gvaInhibitMaps(iType).bBigSystemInhibits(bInhibits) And iScreen), Byte)
                        Else
                            gvaInhibitMaps(iType).bBigSystemInhibits(bInhibits) = CType((gvaInhibitMaps(iType).bBigSystemInhibits(bInhibits) Or iScreen), Byte)
                        End If
                    Else
                        If iData = 0 Then
                            gvaInhibitMaps(iType).bSystemInhibits(bSystemIndex).bInhibits(bInhibits) = CType((gvaInhibitMaps(iType).bSystemInhibits(bSystemIndex).bInhibits(bInhibits) And iScreen), Byte)
                        Else
                            gvaInhibitMaps(iType).bSystemInhibits(bSystemIndex).bInhibits(bInhibits) = CType((gvaInhibitMaps(iType).bSystemInhibits(bSystemIndex).bInhibits(bInhibits) Or iScreen), Byte)
                        End If
                    End If
                End If

                ' The activity reads, for example, 'Inhibit 002.001.0014 to 002.001.0003', using
                ' type, system+1 and channel+1. For silence sources the word Silence replaces the
                ' source number.
                info = info & " to " & sTarget
                If iData = 0 Then
                    info = "Clear Inhibit " & info
                Else
                    info = "Inhibit " & info
                End If

                DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)
            Next
        End If

        Return

CommandError:

        label = info
        DiskWork.ErrorMessage(label, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles source (sequence 0, request 120) or destination (sequence 10, request 125) display
    ''' lists. Each list has a count, options, a label and that many channel numbers.
    ''' </summary>
    Public Sub ProcessRIODisplayLists()

        Dim iType As Short

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim iStartIndex, iDataLength As Short
        Dim iSeq, iChannels As Short
        Dim iOptions As Short
        Dim iData As Short
        Dim lData As UInteger
        Dim info As String
        Dim label As String
        Dim i, j As Short
        Dim lLength As UInteger

        bData = gvbDecodeBuffer

        j = rxReadShort(bData, 1)
        j = rxReadShort(bData, 3)
        iData = rxReadShort(bData, 5)

        If iData = 0 Then
            info = "Source Display List"
            iType = 120
        ElseIf iData = 10 Then
            info = "Destination Display List"
            iType = 125
        Else
            info = "Unkown Display List"
        End If

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(iType, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            SendRIONumericInfoRequest(iType, 0, gcNOTDEFINED)
            Return
        End If

        lLength = 7

        iStartIndex = rxReadShort(bData, lLength)
        lLength = lLength + 2
        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        ' The label length is one byte at 11. Each list is count 2, options 2, the label, then
        ' count five-byte channels; 3 channels with a 16-byte label take 35 bytes.
        iDataLength = bData(lLength)
        lLength += 1

        For i = iStartIndex To iStartIndex + iChannels - 1

            iSeq = rxReadShort(bData, lLength)
            lLength = lLength + 2
            iOptions = rxReadShort(bData, lLength)
            lLength = lLength + 2
            label = ""
            label = rxReadString(bData, lLength, iDataLength, info)
            ' Other sequences parse the same layout but store nothing.
            If iData = 0 Then
                gvaInDispList(i).sLabel = label
                gvaInDispList(i).iOptions = iOptions
                gvaInDispList(i).iCount = iSeq
            ElseIf iData = 10 Then
                gvaOutDispList(i).sLabel = label
                gvaOutDispList(i).iOptions = iOptions
                gvaOutDispList(i).iCount = iSeq
            End If
            lLength = lLength + iDataLength

            For k As Integer = 0 To iSeq - 1
                lData = rxReadInteger(bData, lLength, True)
                lLength = lLength + 5
                If iData = 0 Then
                    gvaInDispList(i).lList(k) = lData
                ElseIf iData = 10 Then
                    gvaOutDispList(i).lList(k) = lData
                End If
            Next
        Next

        gvaOpenInfoRequests.RemoveRequest(iType)

        info = "Received " & iChannels & " " & info
        If iChannels > 0 Then
            If iChannels > 1 Then info = info & "s"
            info = info & ", Starting with " & iStartIndex + 1
        End If
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        label = info
        DiskWork.ErrorMessage(label, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles mute device lists per output. Each record's channel base index selects the
    ''' gvaOutChanInfo entry whose mute count and device IDs are replaced.
    ''' </summary>
    Public Sub ProcessRIOLocationMutes()

        Dim tChan As New Channel

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim bDeviceCount As Byte
        Dim iChannels As Short
        Dim i, j, iType As Short
        Dim lData As UInteger
        Dim info As String = "Location Mute"
        Dim label As String
        Dim lLength As Integer

        bData = gvbDecodeBuffer

        iType = rxReadShort(bData, 1)
        iType = rxReadShort(bData, 3)
        j = rxReadShort(bData, 5)


        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(350, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            SendRIONumericInfoRequest(350, 0, gcNOTDEFINED)
            Return
        End If

        lLength = 7

        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        For i = 0 To iChannels - 1

            lData = rxReadInteger(bData, lLength, True)
            lLength = lLength + 5
            tChan.FullNumber = lData
            iType = CType(tChan.ChannelBaseIndex, Short)
            ' The two-byte device count is stored as a Byte, so a count above 255 raises. Each
            ' record is 7 bytes plus five per device.
            bDeviceCount = CType(rxReadShort(bData, lLength), Byte)
            gvaOutChanInfo(iType).Mutes.bMuteCount = bDeviceCount
            lLength = lLength + 2

            For k As Integer = 0 To bDeviceCount - 1
                lData = rxReadInteger(bData, lLength, True)
                lLength = lLength + 5
                gvaOutChanInfo(iType).Mutes.lDeviceID(k) = lData

            Next


            ' Per-output lines are shown only when the message has fewer than 32 records.
            If iChannels < 32 Then

                label = Format(tChan.Type, "000") & "." & Format(tChan.System + 1, "000") & "." & Format(tChan.Channel + 1, "0000")

                label = "Mute Location for Output " & label & "(" & bDeviceCount & ")"

                DiskWork.DisplayActivity(label, gvsSwitcherLabel, True)
            End If
        Next

        gvaOpenInfoRequests.RemoveRequest(350)

        info = "Received " & iChannels & " " & info
        If iChannels > 0 Then
            If iChannels > 1 Then info = info & "s"
        End If
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        label = info
        DiskWork.ErrorMessage(label, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles gains in two forms. Type 2 is a block of trim or mixer gains for consecutive channel
    ''' indexes. Type 1 is a list of gain tallies, each naming its channel; they update the tables
    ''' and are then forwarded to legacy clients. Other types are validated only.
    ''' </summary>
    Public Sub ProcessRIOGains()

        Dim iData As Short
        Dim iGainType As Short
        Dim openInfoRequestType As Short
        Dim lOutChan As UInteger
        Dim tmpChan As New Channel

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim iId As Short
        Dim iChannels As Short
        Dim lIndex As UInteger
        Dim info As String = "Gain"
        Dim iType, i, j As Short
        Dim iFlag As Integer
        Dim lLength As Integer
        Dim sLabel As String
        Dim iGainTally(,) As Short
        Dim iGainOptions As Integer

        Dim lInChan As UInteger
        Dim iGain As Integer

        bData = gvbDecodeBuffer

        iId = rxReadShort(bData, 1)
        iId = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)


        ' #### Start decoding ####
        lLength = 7


        ' The header is parsed before validation so that the log text and the retry request
        ' reflect the gain type. Tallies and unknown gain types keep openInfoRequestType at 0.
        If iType = 2 Then
            iData = rxReadShort(bData, lLength)
            lLength = lLength + 2
            iChannels = rxReadShort(bData, lLength)
            lLength = lLength + 2

            iGainType = rxReadShort(bData, lLength)
            lLength += 2

            If iGainType = 1 Then
                info = "Input Trim Gain"
                openInfoRequestType = 300
            ElseIf iGainType = 2 Then
                info = "Output Trim Gain"
                openInfoRequestType = 310
            ElseIf iGainType = 15 Then
                info = "Mixer Output Level"
                openInfoRequestType = 311
            Else
                info = "Unkown Gains"
            End If
        Else

            ' Get the gain tally count from the rest of the message
            iChannels = rxReadShort(bData, lLength)
            lLength = lLength + 2

            info = "Gain Tally"


        End If
        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(openInfoRequestType, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            SendRIONumericInfoRequest(openInfoRequestType, 0, gcNOTDEFINED)
            Return
        End If


        ' Get the Gain info from the rest of the message

        If iType = 2 Then

            ' Block gains start at 13, two bytes each; start 4 with 3 channels fills indexes 4, 5
            ' and 6.
            For i = iData To iData + iChannels - 1

                iGain = rxReadShort(bData, lLength)
                lLength = lLength + 2

                If iGainType = 1 Then
                    gvaInChanInfo(i).iTrimGain = CType(iGain, Int16)
                ElseIf iGainType = 2 Then
                    gvaOutChanInfo(i).iTrimGain = CType(iGain, Int16)
                ElseIf iGainType = 15 Then
                    gvaOutChanInfo(i).iDSPOutputGain = CType(iGain, Int16)
                End If

            Next


            gvaOpenInfoRequests.RemoveRequest(openInfoRequestType)

            info = "Received " & iChannels & " " & info
            If iChannels > 0 Then
                If iChannels > 1 Then info = info & "s"
                info = info & ", Starting with " & iData + 1
            End If

            DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        ElseIf iType = 1 Then

            ' The table has rows 0 to iChannels, with columns for index and stage. Only rows 0 to
            ' iChannels - 1 are filled and forwarded.
            ReDim iGainTally(iChannels, 1)  'index, stage
            For i = 0 To iChannels - 1

                ' A tally record is options 2, gain type 2, gain 2 and channel 5. Five more bytes
                ' follow if options bit 2 is set, and two more if bit 4 is set, so records are 11,
                ' 16, 13 or 18 bytes.
                iGainOptions = rxReadShort(bData, lLength)
                lLength = lLength + 2


                iGainType = rxReadShort(bData, lLength)
                lLength = lLength + 2

                iGain = rxReadShort(bData, lLength)
                lLength = lLength + 2

                lIndex = rxReadInteger(bData, lLength, True)
                lLength = lLength + 5

                ' Options bit 1 marks the channel as an input; otherwise it is an output.
                If (iGainOptions And 1) = 1 Then
                    lInChan = lIndex
                Else
                    lOutChan = lIndex
                End If

                If (iGainOptions And 2) = 2 Then
                    lIndex = rxReadInteger(bData, lLength, True)
                    lLength = lLength + 5
                End If

                If (iGainOptions And 4) = 4 Then
                    iFlag = rxReadShort(bData, lLength)
                    lLength = lLength + 2
                End If


                tmpChan.FullNumber = If((iGainOptions And 1) = 1, lInChan, lOutChan)

                iFlag = tmpChan.ChannelBaseIndex

                ' The stage forwarded is 1 for input trim, 3 for output trim and 15 for mixer
                ' output. An unknown gain type leaves its row at 0, 0, and that row is still
                ' forwarded.
                If iGainType = 1 Then
                    gvaInChanInfo(iFlag).iTrimGain = CType(iGain, Int16)
                    iGainTally(i, 0) = CType(iFlag, Short)
                    iGainTally(i, 1) = 1

                ElseIf iGainType = 2 Then
                    gvaOutChanInfo(iFlag).iTrimGain = CType(iGain, Int16)
                    iGainTally(i, 0) = CType(iFlag, Short)
                    iGainTally(i, 1) = 3

                ElseIf iGainType = 15 Then
                    gvaOutChanInfo(iFlag).iDSPOutputGain = CType(iGain, Int16)
                    iGainTally(i, 0) = CType(iFlag, Short)
                    iGainTally(i, 1) = 15
                End If
            Next

            ' Legacy forwarding starts only after every tally in the message has been stored.
            For j = 0 To iChannels - 1
                ToLegacy.ForwardLegacyGain(iGainTally(j, 0), iGainTally(j, 1))
            Next

        End If

        Return

CommandError:

        sLabel = info
        DiskWork.ErrorMessage(sLabel, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles device ID records for a run of indexes into gvaDeviceID. Each record holds channel
    ''' assignments, options, trim, fader, pan and eight aux bus entries.
    ''' </summary>
    Public Sub ProcessRIODeviceIDInfo()
        On Error GoTo CommandError

        Dim bData() As Byte
        Dim iStartIndex As Short
        Dim iSeq, iChannels As Short
        Dim iData As Short
        Dim iType As Short
        Dim i, j As Short
        Dim iDeviceSeq As Byte
        Dim lData As UInteger
        Dim info As String = "Device ID"
        Dim lLength As Integer
        Dim tStr As String

        bData = gvbDecodeBuffer

        j = rxReadShort(bData, 1)
        j = rxReadShort(bData, 3)
        iSeq = rxReadShort(bData, 5)
        iType = 155

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(iType, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            SendRIONumericInfoRequest(iType, 0, gcNOTDEFINED)
            Return
        End If

        lLength = 7

        iStartIndex = rxReadShort(bData, lLength)
        lLength = lLength + 2
        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        ' Each record is 153 bytes: five channels (25), two option words (8), four two-byte values
        ' (8) and eight aux entries of 14 bytes (112). There are always eight aux entries,
        ' whatever the aux count says.
        For i = iStartIndex To iStartIndex + iChannels - 1

            lData = rxReadInteger(bData, lLength, True)
            gvaDeviceID(i).lInChan = lData
            lLength = lLength + 5

            lData = rxReadInteger(bData, lLength, True)
            gvaDeviceID(i).lOutChan = lData
            lLength = lLength + 5

            lData = rxReadInteger(bData, lLength, True)
            gvaDeviceID(i).lOpto = lData
            lLength += 5

            lData = rxReadInteger(bData, lLength, True)
            gvaDeviceID(i).lRelay = lData
            lLength = lLength + 5

            lData = rxReadInteger(bData, lLength, True)
            gvaDeviceID(i).lTrigger = lData
            lLength = lLength + 5

            lData = rxReadInteger(bData, lLength, False)
            gvaDeviceID(i).lGeneralOptions = lData
            lLength = lLength + 4

            lData = rxReadInteger(bData, lLength, False)
            gvaDeviceID(i).lInputOptions = lData
            lLength = lLength + 4

            iData = rxReadShort(bData, lLength)
            gvaDeviceID(i).iTrim = iData
            lLength = lLength + 2

            iData = rxReadShort(bData, lLength)
            gvaDeviceID(i).iFader = iData
            lLength = lLength + 2

            iData = rxReadShort(bData, lLength)
            gvaDeviceID(i).iPan = iData
            lLength = lLength + 2

            iData = rxReadShort(bData, lLength)
            gvaDeviceID(i).iAuxCount = iData
            lLength = lLength + 2

            For k As Integer = 0 To 7
                lData = rxReadInteger(bData, lLength, False)
                gvaDeviceID(i).AuxBuss(k).lOptions = lData
                lLength = lLength + 4

                lData = rxReadInteger(bData, lLength, True)
                gvaDeviceID(i).AuxBuss(k).lChannel = lData
                lLength = lLength + 5

                iData = rxReadShort(bData, lLength)
                gvaDeviceID(i).AuxBuss(k).iGain = iData
                lLength = lLength + 2

                iData = rxReadShort(bData, lLength)
                gvaDeviceID(i).AuxBuss(k).iType = iData
                lLength = lLength + 2

                iDeviceSeq = bData(lLength)
                gvaDeviceID(i).AuxBuss(k).bScreenIndex = iDeviceSeq
                lLength += 1

            Next k
        Next i

        gvaOpenInfoRequests.RemoveRequest(iType)

        info = "Received " & iChannels & " " & info
        If iChannels > 0 Then
            If iChannels > 1 Then info = info & "s"
            info = info & ", Starting with " & iStartIndex + 1
        End If
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        tStr = info
        DiskWork.ErrorMessage(tStr, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Validates a mix minus configuration message, reads the channel count at offset 7, clears
    ''' request 235 and reports the count.
    ''' </summary>
    Public Sub ProcessRIOMixMinusControl()

        Dim iStartIndex As Short
        Dim tmpChan As New Channel

        On Error GoTo CommandError

        Dim bData() As Byte

        Dim iChannels As Short
        Dim iType, i As Short

        Dim info As String = "Mix Minus Config"
        Dim message As String
        Dim lLength As Integer
        Dim iSeqNum As Short

        bData = gvbDecodeBuffer

        iSeqNum = 235

        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(iSeqNum, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            SendRIONumericInfoRequest(iSeqNum, 0, gcNOTDEFINED)
            Return
        End If

        ' Get the mix minus info from the rest of the message
        lLength = 7

        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        gvaOpenInfoRequests.RemoveRequest(iSeqNum)

        info = "Received " & iChannels & " " & info
        If iChannels > 1 Then info = info & "s"
        info = info & ", Starting with " & iStartIndex + 1
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        message = info
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles automation events for a run of indexes into gvaSystemAutoEvents. Each event carries
    ''' a title, a day byte, trigger fields and counted lists of conditions and actions, which
    ''' replace the event's arrays.
    ''' </summary>
    Public Sub ProcessRIOAutomationEvents()

        Dim tmpChan As New Channel

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim iStartIndex, iDataLength As Short
        Dim iChannels As Short
        Dim iCount As Short
        Dim iType As Short
        Dim lData As UInteger
        Dim i, j As Short
        Dim bVal As Byte

        Dim info As String = "Automation Event"
        Dim message As String
        Dim lLength As Integer
        Dim iSeq As Short
        Dim bSeq As Short

        bData = gvbDecodeBuffer

        iSeq = 250

        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(iSeq, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            SendRIONumericInfoRequest(iSeq, 0, gcNOTDEFINED)
            Return
        End If

        ' #### Start processing ####


        lLength = 7

        iStartIndex = rxReadShort(bData, lLength)
        lLength = lLength + 2
        iChannels = rxReadShort(bData, lLength)
        lLength = lLength + 2

        ' An event is 35 fixed bytes plus the title, 25 bytes per condition and 35 per action. An
        ' event with a 10-byte title, one condition and two actions is 35 + 10 + 25 + 70 = 140
        ' bytes.
        For i = iStartIndex To iStartIndex + iChannels - 1

            bSeq = rxReadShort(bData, lLength)
            gvaSystemAutoEvents(i).iEventID = bSeq
            lLength = lLength + 2
            bSeq = rxReadShort(bData, lLength)
            gvaSystemAutoEvents(i).iEventType = bSeq
            lLength = lLength + 2

            ' Each event carries its own two-byte title length.
            iDataLength = rxReadShort(bData, lLength)
            lLength += 2

            gvaSystemAutoEvents(i).sTitle = rxReadString(bData, lLength, iDataLength, info)
            lLength += iDataLength

            bVal = bData(lLength)
            gvaSystemAutoEvents(i).bDays = bVal
            lLength += 1

            lData = rxReadInteger(bData, lLength, True)
            gvaSystemAutoEvents(i).lEventOptions = lData
            lLength += 5

            lData = rxReadInteger(bData, lLength, True)
            gvaSystemAutoEvents(i).lChan_Main = lData
            lLength += 5

            lData = rxReadInteger(bData, lLength, True)
            gvaSystemAutoEvents(i).lChan_Aux = lData
            lLength += 5

            lData = rxReadInteger(bData, lLength, False)
            gvaSystemAutoEvents(i).lTriggerTime = lData
            lLength += 4

            lData = rxReadInteger(bData, lLength, True)
            gvaSystemAutoEvents(i).lTriggerOptions = lData
            lLength += 5

            iCount = rxReadShort(bData, lLength)
            gvaSystemAutoEvents(i).iConditionCount = iCount
            lLength += 2

            ' The arrays are sized exactly. With a count of 0 the previous array is kept, although
            ' the stored count is set to 0.
            If iCount > 0 Then
                ReDim gvaSystemAutoEvents(i).aConditions(iCount - 1)
            End If

            For j = 0 To iCount - 1
                bSeq = rxReadShort(bData, lLength)
                gvaSystemAutoEvents(i).aConditions(j).iType = bSeq
                lLength += 2

                lData = rxReadInteger(bData, lLength, True)
                gvaSystemAutoEvents(i).aConditions(j).lConditionOptions = lData
                lLength += 5

                lData = rxReadInteger(bData, lLength, True)
                gvaSystemAutoEvents(i).aConditions(j).lChan_Main = lData
                lLength += 5

                lData = rxReadInteger(bData, lLength, True)
                gvaSystemAutoEvents(i).aConditions(j).lChan_Aux = lData
                lLength += 5

                lData = rxReadInteger(bData, lLength, False)
                gvaSystemAutoEvents(i).aConditions(j).lTime_Start = lData
                lLength += 4

                lData = rxReadInteger(bData, lLength, False)
                gvaSystemAutoEvents(i).aConditions(j).lTime_End = lData
                lLength += 4
            Next

            iCount = rxReadShort(bData, lLength)
            gvaSystemAutoEvents(i).iActionCount = iCount
            lLength += 2

            If iCount > 0 Then
                ReDim gvaSystemAutoEvents(i).aActions(iCount - 1)
            End If

            For j = 0 To iCount - 1
                bSeq = rxReadShort(bData, lLength)
                gvaSystemAutoEvents(i).aActions(j).iType = bSeq
                lLength += 2

                lData = rxReadInteger(bData, lLength, True)
                gvaSystemAutoEvents(i).aActions(j).lActionOptions = lData
                lLength += 5

                lData = rxReadInteger(bData, lLength, True)
                gvaSystemAutoEvents(i).aActions(j).lChan_Main = lData
                lLength += 5

                lData = rxReadInteger(bData, lLength, True)
                gvaSystemAutoEvents(i).aActions(j).lChan_Aux = lData
                lLength += 5

                lData = rxReadInteger(bData, lLength, True)
                gvaSystemAutoEvents(i).aActions(j).lChan_DeviceID = lData
                lLength += 5

                lData = rxReadInteger(bData, lLength, True)
                gvaSystemAutoEvents(i).aActions(j).lChan_Console = lData
                lLength += 5

                lData = rxReadInteger(bData, lLength, False)
                gvaSystemAutoEvents(i).aActions(j).lDelay = lData
                lLength += 4

                bSeq = rxReadShort(bData, lLength)
                gvaSystemAutoEvents(i).aActions(j).iGain_Type = bSeq
                lLength += 2

                bSeq = rxReadShort(bData, lLength)
                gvaSystemAutoEvents(i).aActions(j).iGain = bSeq
                lLength += 2

            Next

        Next

        ' #### End Processing ####

        gvaOpenInfoRequests.RemoveRequest(iSeq)

        ' Unlike most handlers, the 'Starting with' text is added even when no events arrive.
        info = "Received " & iChannels & " " & info
        If iChannels > 1 Then
            info = info & "s"
        End If
        info = info & ", Starting with " & iStartIndex + 1

        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)


        Return

CommandError:

        message = info
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")


    End Sub

    ''' <summary>
    ''' Writes one label straight into gvaSystemAlphas at the system and channel taken from the
    ''' alpha's channel number, choosing the table by alpha kind. Kinds 70, 11, 21 and unknown kinds
    ''' are ignored. The table must already hold that channel, otherwise the error is reported.
    ''' </summary>
    Public Sub StorePartialAlphas(ByVal iType As Short, ByVal TempAlphas As uAlphas)

        On Error GoTo CommandError
        Dim iSystem As Short
        Dim iChannel As Short

        iSystem = TempAlphas.System
        ' The channel is narrowed to a Short, so values above 32767 raise.
        iChannel = CType(TempAlphas.Channel, Short)
        Select Case iType
            Case 10, 10 + 5
                gvaSystemAlphas(iSystem).InAlphas(iChannel).Label = TempAlphas.Label
            Case 20, 20 + 5
                gvaSystemAlphas(iSystem).OutAlphas(iChannel).Label = TempAlphas.Label
            Case 40, 40 + 5
                gvaSystemAlphas(iSystem).RelayAlphas(iChannel).Label = TempAlphas.Label
            Case 30, 30 + 5
                gvaSystemAlphas(iSystem).OptoAlphas(iChannel).Label = TempAlphas.Label
            Case 50, 50 + 5
                gvaSystemAlphas(iSystem).TriggerAlphas(iChannel).Label = TempAlphas.Label
            Case 80, 80 + 1
                gvaSystemAlphas(iSystem).ConsoleAlphas(iChannel).Label = TempAlphas.Label
        End Select

        Return

CommandError:

        Dim sLabel As String = "Error Saving Partial Alphas"

        DiskWork.ErrorMessage(sLabel, "RIO Bravo Command Error")

    End Sub

    ''' <summary>
    ''' Handles silence and peak detect status. Each 7-byte record (channel 5, status 2) stores its
    ''' status into the output channel found by the channel base index, and is reported with a text
    ''' for known status values.
    ''' </summary>
    Public Sub ProcessRIOSilenceDetect()

        Dim tmpChan As New Channel

        On Error GoTo CommandError

        Dim bData() As Byte
        Dim iChannels, i As Short

        Dim iType As Short
        Dim lData As UInteger
        Dim iChan As Short
        Dim info As String = "Silence Detect Status"
        Dim message As String
        Dim lLength As Integer
        Dim iSeq As Short
        Dim tempString As String

        bData = gvbDecodeBuffer


        iSeq = 235

        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            ' Checksum and length failures request 235, the same value the mix minus handler uses.
            SendRIONumericInfoRequest(iSeq, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            SendRIONumericInfoRequest(iSeq, 0, gcNOTDEFINED)
            Return
        End If

        ' Get the silence detect info from the rest of the message
        lLength = 7
        iChannels = rxReadShort(bData, lLength)
        lLength += 2

        For i = 0 To iChannels - 1
            lData = rxReadInteger(bData, lLength, True)
            lLength += 5
            tmpChan.FullNumber = lData
            iType = rxReadShort(bData, lLength)
            lLength += 2
            iChan = CType(tmpChan.ChannelBaseIndex, Short)

            ' The status is kept as a Byte, so values above 255 raise.
            gvaOutChanInfo(iChan).SilenceDetect.bStatus = CType(iType, Byte)

            tempString = Format(tmpChan.System + 1, "000") & "." & Format(tmpChan.Type, "000") & "." & Format(tmpChan.Channel + 1, "0000")

            tempString = "Received Silence/Peak Detect - " & tempString

            ' Status values not listed add no text but are still stored and reported.
            Select Case iType
                Case 0
                    tempString = tempString & " Audio Present"
                Case 1
                    tempString = tempString & " Silence Detected"
                Case 2
                    tempString = tempString & " Peak Off"
                Case 3
                    tempString = tempString & " Peak On"
                Case 68
                    tempString = tempString & " Silence Active"
                Case 72
                    tempString = tempString & " Peak Active"
                Case 76
                    tempString = tempString & " Silence and Peak Active"
            End Select


            DiskWork.DisplayActivity(tempString, gvsSwitcherLabel, True)

        Next


        info = "Received " & iChannels & " " & info
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        Return

CommandError:

        message = info
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub

    ''' <summary>
    ''' Handles output meter levels. For each level it builds a channel of type 5 on the system
    ''' taken from header offset 3 and reports it. It then passes the whole decode buffer to legacy
    ''' clients.
    ''' </summary>
    Public Sub ProcessRIOMetering()

        Dim tmpChan As New Channel

        On Error GoTo CommandError


        Dim bData() As Byte
        Dim iChannels, iStartChannel, i, j As Short

        Dim iType As Short
        Dim info As String = "Output Meter Status"
        Dim message As String
        Dim lLength As Integer
        Dim iSeq As Short
        Dim tempString As String

        bData = gvbDecodeBuffer


        iSeq = 400

        i = rxReadShort(bData, 1)
        i = rxReadShort(bData, 3)
        iType = rxReadShort(bData, 5)

        ' Verify checksum
        If GetByteCheckSum(bData, gvlSwitcherDecodeCount, 3) <> rxReadShort(bData, gvlSwitcherDecodeCount - 3) Then
            DiskWork.LogError("RIO Check Sum Error " & info & "(" & gvlSwitcherDecodeCount & ")")
            SendRIONumericInfoRequest(iSeq, 0, gcNOTDEFINED)
            Return
        End If

        ' Verify message length is correct
        If gvlSwitcherDecodeCount - 1 <> rxReadInteger(bData, gvlSwitcherDecodeCount - 7, False) Then
            DiskWork.LogError("RIO Message Length Error " & info)
            SendRIONumericInfoRequest(iSeq, 0, gcNOTDEFINED)
            Return
        End If

        ' Get the meter levels from the rest of the message
        lLength = 7

        iStartChannel = rxReadShort(bData, lLength)
        lLength = lLength + 2
        iChannels = rxReadShort(bData, lLength)
        lLength += 2

        ' The system number is the value from offset 3, narrowed to a Byte.
        tmpChan.System = CType(i, Byte)
        tmpChan.Type = 5

        ' Levels start at offset 11, two bytes each, for channels start, start + 1, and so on.
        For j = 0 To iChannels - 1
            iType = rxReadShort(bData, lLength)
            lLength += 2
            tmpChan.Channel = CType(iStartChannel + j, UShort)

            ' Levels of 100 or more are shifted down by 16383, so 16380 becomes -3; smaller values
            ' pass unchanged.
            iType = CShort(IIf(iType < 100, iType, iType - 16383))

            tempString = Format(tmpChan.System + 1, "000") & "." & Format(tmpChan.Type, "000") & "." & Format(tmpChan.Channel + 1, "0000")

            tempString = "Received Level - " & tempString & "(" & iType & ")"

            DiskWork.DisplayActivity(tempString, gvsSwitcherLabel, False)
        Next

        info = "Received " & iChannels & " " & info
        DiskWork.DisplayActivity(info, gvsSwitcherLabel, True)

        ' The raw message goes to legacy clients after every level has been reported.
        ToLegacy.SendLegacyLevelData(bData)

        Return

CommandError:

        message = info
        DiskWork.ErrorMessage(message, "RIO Bravo Command Error")
    End Sub
End Module
