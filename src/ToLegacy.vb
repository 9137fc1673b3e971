''' <summary>
''' Builds binary frames for legacy clients and sends them either to one client, chosen by iIndex,
''' or to every connected client for tallies and forwarded changes. Each sender resets a write
''' counter and appends a command byte, a subtype byte and a payload. Per-client frames go through
''' the txLegacyLoad helpers into that client's bTxBuffer, and broadcast frames go through
''' txAllLegacyLoad into the shared gvbAllLegacyTXBuffer. Every frame then gets a checksum from
''' GetLegacyCheckSum, covering everything written so far, followed by 255, and the buffer is passed
''' to SendtoSingleLegacyIP. Most single-client replies afterwards clear the matching code from that
''' client's OpenInfoRequests. The broadcast buffer and its counter are shared by several routines,
''' so interleaving two broadcasts would mix their bytes.
''' </summary>
Module ToLegacy
    ''' <summary>
    ''' Sends a three-byte body (129, 100, 0) with checksum and 255 to one client; unlike most
    ''' replies here it clears nothing from OpenInfoRequests.
    ''' </summary>
    Public Sub SendLegacyTypeRequest(ByVal iIndex As Short)
        'Build and send a Legacy Type Request
        On Error GoTo ErrorHandler

        ' Resetting the count starts the new frame at the front of the client's buffer; without it
        ' the bytes would follow the previous frame and the checksum would cover both.
        LegacyClients(iIndex).lTXCount = 0

        Dim x As Byte = 129 '0x81
        txLegacyLoadByte(iIndex, x)
        x = 100
        txLegacyLoadByte(iIndex, x)
        x = 0
        txLegacyLoadByte(iIndex, x)

        ' The checksum is taken before it and the 255 are appended, so it covers only the command,
        ' subtype and payload bytes written above.
        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)

        ' Per-client sends use the two-argument form, while the broadcast routines below also pass
        ' gvlAllLegacyTXCount.
        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)


        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Type Request", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Replies with &amp;HE5 and 1, then the board fields 1, 0, the short &amp;H547 and two zero
    ''' bytes, framed with checksum and 255; no open request is cleared.
    ''' </summary>
    Public Sub SendLegacySwitcherType(ByVal iIndex As Short)
        'Build and send a Legacy Switcher Type
        On Error GoTo ErrorHandler

        LegacyClients(iIndex).lTXCount = 0

        Dim x As Byte = &HE5
        txLegacyLoadByte(iIndex, x)
        x = 1
        txLegacyLoadByte(iIndex, x)

        'Get Board Info - Assume first board for now
        txLegacyLoadByte(iIndex, 1)
        txLegacyLoadByte(iIndex, 0)
        txLegacyLoadShort(iIndex, &H547)


        txLegacyLoadByte(iIndex, 0)
        txLegacyLoadByte(iIndex, 0)

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)


        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Type Request", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Sends every label of one category as a single frame: 252, iType, the label width, the count
    ''' and a zero short, then each label at that fixed width followed by its index. iType chooses
    ''' both where the count comes from and which array the labels are read from.
    ''' </summary>
    Public Sub SendLegacyAlphas(ByVal iIndex As Short, ByVal iType As Short)
        On Error GoTo ErrorHandler

        Dim iCount As Short
        Dim LabelLength As Byte
        Dim LegacyType As Byte
        Dim sLabel As String = ""
        Dim vLabels As New List(Of uAlphas)
        Dim x As Byte
        Dim i As Short

        ' Any runtime error below jumps to ErrorHandler, so neither the send nor the RemoveRequest
        ' runs.
        LegacyClients(iIndex).lTXCount = 0

        ' An iType with no matching branch leaves iCount, LabelLength and LegacyType at zero, so a
        ' header with no entries is sent and RemoveRequest is called with 0.
        If iType = 10 Then      'In Sources
            iCount = GetChannelCounts(CShort(5))
            LabelLength = 8
            LegacyType = 8
        ElseIf iType = 20 Then  'OutDestinations
            iCount = GetChannelCounts(CShort(15))
            LabelLength = 8
            LegacyType = 9
        ElseIf iType = 12 Then      'Input Channels
            iCount = gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount
            LabelLength = 8
            LegacyType = 47
        ElseIf iType = 22 Then       'Output Channels
            iCount = gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount
            LabelLength = 8
            LegacyType = 48
        ElseIf iType = 30 Then      'Trigger Outputs
            iCount = GetChannelCounts(CShort(30))
            LabelLength = 8
            LegacyType = 24
        ElseIf iType = 40 Then  'Relay Outputs
            iCount = GetChannelCounts(CShort(40))
            LabelLength = 8
            LegacyType = 25
        ElseIf iType = 30 Then  'Opto Inputs
            iCount = GetChannelCounts(CShort(30))
            LabelLength = 8
            LegacyType = 24
        ElseIf iType = 35 Then  'Relay Inputs
            iCount = GetChannelCounts(CShort(50))
            LabelLength = 8
            LegacyType = 65
        ElseIf iType = 70 Then  'ICOM Label
            iCount = GetChannelCounts(CShort(80))
            LabelLength = 16
            LegacyType = 28
        ElseIf iType = 60 Then  'Location Label
            iCount = GetChannelCounts(CShort(70))
            LabelLength = 16
            LegacyType = 27
        End If

        x = 252
        txLegacyLoadByte(iIndex, x)
        ' iType is narrowed into the Byte x; the handled values 10 to 70 fit in a byte.
        x = iType
        txLegacyLoadByte(iIndex, x)
        txLegacyLoadByte(iIndex, LabelLength)
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, 0)            'This is a dummy field which would normally be the level data
        ' With iCount 0 the loop runs no times, because For 0 To -1 is empty. Indexes are
        ' zero-based and each is sent after its label, so the fourth label carries index 3.
        For i = 0 To iCount - 1
            If iType = 10 Then      'In Sources
                sLabel = gvaLegacyInData(i).sAlphas
            ElseIf iType = 20 Then  'OutDestinations
                sLabel = gvaLegacyOutData(i).sAlphas
            ElseIf iType = 12 Then      'Input Channels
                sLabel = gvaInChanInfo(i).sLocalAlpha
            ElseIf iType = 22 Then       'Output Channels
                sLabel = gvaOutChanInfo(i).sLocalAlpha
            ElseIf iType = 40 Then
                sLabel = gvaLegacyRelayData(i).sAlphas
            ElseIf iType = 30 Then
                sLabel = gvaLegacyOptoData(i).sAlphas
            ElseIf iType = 70 Then
                sLabel = gvaLegacyConsoleData(i).sAlphas
            ElseIf iType = 60 Then  'Location Label
                sLabel = gvaLocationAlphas(i).Label
            ElseIf iType = 35 Then
                sLabel = gvaLegacyTriggerData(i).sAlphas
            End If
            ' The width is passed explicitly, so all entries in one frame share one label size: 8
            ' for channel categories and 16 for ICOM and location labels.
            txLegacyLoadString(iIndex, sLabel, LabelLength)
            txLegacyLoadShort(iIndex, i)
        Next


        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        ' LegacyType is never written into the frame; its only use is to pick the open request
        ' cleared here, for example 8 for sources or 27 for location labels.
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(LegacyType)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Alphas", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Sends the output mix table. Called without iFirst it covers all outputs starting at 0;
    ''' called with iFirst it covers only that one output.
    ''' </summary>
    Public Sub SendLegacyCrosspointMap(ByVal iIndex As Short, Optional ByVal iFirst As Short = gcNOTDEFINED)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim i As Short
        Dim n As Short
        Dim iCount As Short
        Dim iLevelCount As Short
        Dim iPLevel As Short
        Dim iSource As Short
        Dim cChannel As Channel = New Channel

        '&HF6 (246)   Sends the Output input mix table as a long list
        '0xf6 0x4a 0x00 0x0c 0x00 0x00 0xf6 0x4a 0x00 0x02 0x00 0x00


        LegacyClients(iIndex).lTXCount = 0

        ' gcNOTDEFINED means no output was given. For example, iFirst = 5 gives iCount 1, and the
        ' loop below runs for i = 5 only.
        If iFirst = gcNOTDEFINED Then      'output inputs
            iFirst = 0
            iCount = GetChannelCounts(CShort(15))
        Else
            iCount = 1
        End If

        x = &HF6
        txLegacyLoadByte(iIndex, x)
        x = &H4A
        txLegacyLoadByte(iIndex, x)
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, iFirst)

        For i = iFirst To iFirst + iCount - 1
            ' An index above the system's output count gets an empty entry, a zero sum count and
            ' level 0, so the frame still holds exactly iCount entries.
            If i > gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount Then
                txLegacyLoadShort(iIndex, 0)
                txLegacyLoadByte(iIndex, 0)
            Else
                ' Only the output's current level is reported. bSumCount at that level gives how
                ' many crosspoint entries follow.
                iPLevel = gvaCrosspoint.Out(i).GetCurrentPLevel
                iLevelCount = gvaCrosspoint.Out(i).bSumCount(iPLevel)
                txLegacyLoadShort(iIndex, iLevelCount)
                txLegacyLoadByte(iIndex, iPLevel)
                ' Each entry is a zero byte, the source as a legacy channel number, the gain, and
                ' the channel part of lDeviceID.
                For n = 0 To iLevelCount - 1
                    txLegacyLoadByte(iIndex, 0)
                    iSource = GetLegacyChannelNumber(gvaCrosspoint.Out(i).Crosspoint(iPLevel, n).lSource)
                    txLegacyLoadShort(iIndex, iSource)
                    iSource = gvaCrosspoint.Out(i).Crosspoint(iPLevel, n).iGain
                    txLegacyLoadShort(iIndex, iSource)
                    ' One Channel instance is reused: FullNumber is set first and Channel is then
                    ' read back from it.
                    cChannel.FullNumber = gvaCrosspoint.Out(i).Crosspoint(iPLevel, n).lDeviceID
                    iSource = cChannel.Channel

                    txLegacyLoadShort(iIndex, iSource)


                Next
            End If
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)

        ' Request 7 is cleared whether the whole map or a single output was sent.
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(7)
        Exit Sub

ErrorHandler:
        ErrorMessage("Error Sending Crosspoint Map", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Broadcast form of a single-output map. It uses the same header and entry layout as
    ''' SendLegacyCrosspointMap with the count fixed at 1, is built in the shared buffer, goes to
    ''' every connected client, and clears no open request.
    ''' </summary>
    Public Sub SendLegacyCrosspointTally(ByVal iFirst As Short)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim i As Short
        Dim n As Short
        Dim iCount As Short
        Dim iLevelCount As Short
        Dim iPLevel As Short
        Dim iSource As Short
        Dim cChannel As Channel = New Channel

        '&HF6 (246)   Sends the Output input mix table as a long list
        '0xf6 0x4a 0x00 0x0c 0x00 0x00 0xf6 0x4a 0x00 0x02 0x00 0x00


        gvlAllLegacyTXCount = 0

        ' A fixed count of 1 makes the loop below run for iFirst alone.
        iCount = 1

        x = &HF6
        txAllLegacyLoadByte(x)
        x = &H4A
        txAllLegacyLoadByte(x)
        txAllLegacyLoadShort(iCount)
        txAllLegacyLoadShort(iFirst)

        For i = iFirst To iFirst + iCount - 1
            ' Indexes above the system's output count get an empty entry, exactly as in
            ' SendLegacyCrosspointMap.
            If i > gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount Then
                txAllLegacyLoadShort(0)
                txAllLegacyLoadByte(0)
            Else
                iPLevel = gvaCrosspoint.Out(i).GetCurrentPLevel
                iLevelCount = gvaCrosspoint.Out(i).bSumCount(iPLevel)
                txAllLegacyLoadShort(iLevelCount)
                txAllLegacyLoadByte(iPLevel)
                For n = 0 To iLevelCount - 1
                    txAllLegacyLoadByte(0)
                    iSource = GetLegacyChannelNumber(gvaCrosspoint.Out(i).Crosspoint(iPLevel, n).lSource)
                    txAllLegacyLoadShort(iSource)
                    iSource = gvaCrosspoint.Out(i).Crosspoint(iPLevel, n).iGain
                    iSource = &H400
                    txAllLegacyLoadShort(iSource)
                    cChannel.FullNumber = gvaCrosspoint.Out(i).Crosspoint(iPLevel, n).lDeviceID
                    iSource = cChannel.Channel

                    txAllLegacyLoadShort(iSource)


                Next
            End If
        Next

        ' The shared buffer and counter are checksummed, because this frame was built with the
        ' txAllLegacyLoad helpers.
        x = GetLegacyCheckSum(gvbAllLegacyTXBuffer, gvlAllLegacyTXCount)
        txAllLegacyLoadByte(x)

        x = 255
        txAllLegacyLoadByte(x)

        ' Clients are indexed 0 to gviMaxLegacyClient - 1, and only those with tConnected set
        ' receive the frame. The same bytes and length go to each of them.
        For i = 0 To gviMaxLegacyClient - 1
            If LegacyClients(i).tConnected Then
                SendtoSingleLegacyIP(gvbAllLegacyTXBuffer, i, gvlAllLegacyTXCount)
            End If
        Next

        Exit Sub

ErrorHandler:
        ErrorMessage("Error Sending Crosspoint Map", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Replies with an empty salvo list, &amp;HEB, &amp;H32 and two zero shorts, then checksum and
    ''' 255, and clears request 14.
    ''' </summary>
    Public Sub SendLegacySalvos(ByVal iIndex As Short)
        On Error GoTo ErrorHandler

        'Send a blank salvo message
        '0xeb 0x32 0x00 0x00 0x00 0x00 0x52 0xff
        LegacyClients(iIndex).lTXCount = 0

        Dim x As Byte = &HEB
        txLegacyLoadByte(iIndex, x)
        x = &H32
        txLegacyLoadByte(iIndex, x)
        txLegacyLoadShort(iIndex, 0)
        txLegacyLoadShort(iIndex, 0)

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(14)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Salvos", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Sends one link byte per source (iType 10) or destination (iType 20) after the header
    ''' &amp;HFA, iType, count and a zero short. It then clears request 10 or 11 respectively.
    ''' </summary>
    Public Sub SendLegacyLinks(ByVal iIndex As Short, ByVal iType As Short)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim i As Short
        Dim iCount As Short
        Dim iInfoToRemove As Short

        LegacyClients(iIndex).lTXCount = 0

        ' Any other iType leaves iCount and iInfoToRemove at 0, so an empty list is sent and
        ' RemoveRequest is called with 0.
        If iType = 10 Then      'In Sources
            iCount = GetChannelCounts(CShort(5))
            iInfoToRemove = 10
        ElseIf iType = 20 Then  'OutDestinations
            iCount = GetChannelCounts(CShort(15))
            iInfoToRemove = 11
        End If

        x = &HFA
        txLegacyLoadByte(iIndex, x)
        x = iType
        txLegacyLoadByte(iIndex, x)
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, 0)

        For i = 0 To iCount - 1
            If iType = 10 Then      'In Sources
                ' bLink is already a Byte, so it is written as stored.
                x = gvaLegacyInData(i).bLink
            ElseIf iType = 20 Then  'OutDestinations
                x = gvaLegacyOutData(i).bLink
            End If
            txLegacyLoadByte(iIndex, x)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(iInfoToRemove)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Links", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Sends the inhibit map in blocks of up to blockCount outputs, each block a frame of its own.
    ''' Every output gets the same pair of shorts: 1 and the local input count.
    ''' </summary>
    Public Sub SendLegacyInhibitMaps(ByVal iIndex As Short)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim i As Short
        Dim n As Integer
        Dim iLastOutput As Short
        Dim iCFGCount As Short
        Dim iValue As Short
        Dim blockCount As Short = &H20

        '0xf8 0x01 0x20 0x00 0x00 0x00 0x01 0x00 0x08 0x00 
        '0x61
        '0xf8 0x01 0x20 0x00 0x20 0x00 0x01 0x00 0x08 0x00 
        '0x01
        '0xf8 0x01 0x20 0x00 0x40 0x00 0x01 0x00 0x08 0x00 
        '0x21
        '0xf8 0x01 0x20 0x00 0x60 0x00 0x01 0x00 0x08 0x00 
        '0x41
        '0xf8 0x01 0x20 0x00 0x80 0x00 0x01 0x00 0x08 0x00 
        '0x61
        '0xf8 0x01 0x20 0x00 0xa0 0x00 0x01 0x00 0x08 
        'Input Number Group To Set = 0x0001, 0x0008
        '2 2 Byte Words

        iLastOutput = gvaLocalSystem.iLocalOutputCount

        ' With 70 outputs the blocks start at 0, 32 and 64 and hold 32, 32 and 6 entries.
        For i = 0 To iLastOutput - 1 Step blockCount
            ' The counter is reset inside the loop because each block is a separate frame with its
            ' own checksum and 255.
            LegacyClients(iIndex).lTXCount = 0

            x = &HF8
            txLegacyLoadByte(iIndex, x)
            x = 1
            txLegacyLoadByte(iIndex, x)

            ' With exactly 64 outputs the blocks start at 0 and 32. At i = 32 the sum 64 is not
            ' greater than 64, so that block holds a full 32.
            iCFGCount = IIf(CShort(blockCount + i) > iLastOutput, CShort(iLastOutput - i), blockCount)
            txLegacyLoadShort(iIndex, iCFGCount)
            ' The block's first output index follows the count in the header.
            txLegacyLoadShort(iIndex, i)

            For n = i To i + iCFGCount - 1
                iValue = 1
                txLegacyLoadShort(iIndex, iValue)
                iValue = gvaLocalSystem.iLocalInputCount
                txLegacyLoadShort(iIndex, iValue)
            Next

            x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
            txLegacyLoadByte(iIndex, x)

            x = 255
            txLegacyLoadByte(iIndex, x)

            SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)

        Next

        ' Request 12 is cleared once, after all blocks. With zero local outputs the loop sends
        ' nothing, but the request is still cleared.
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(12)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Inhibits", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Sends &amp;HDE and 0, a count from GetChannelCounts(5), then gcNOTDEFINED for every entry,
    ''' so no entry carries a setting. It then clears request 41.
    ''' </summary>
    Public Sub SendLegacyICOMConfiguration(ByVal iIndex As Short)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim i As Short
        Dim iConfigCount As Short
        Dim iConfigValue As Short

        'Send a blank ICOM configuration message
        '0xde 0x00 0x28 0x00 0xff 0x3f ...0xff 0x3f 0xff 0x3f
        LegacyClients(iIndex).lTXCount = 0
        x = &HDE
        txLegacyLoadByte(iIndex, x)
        x = 0
        txLegacyLoadByte(iIndex, x)
        iConfigCount = GetChannelCounts(CShort(5))
        txLegacyLoadShort(iIndex, iConfigCount)
        For i = 0 To iConfigCount - 1
            iConfigValue = gcNOTDEFINED
            txLegacyLoadShort(iIndex, iConfigValue)
        Next
        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)
        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(41)
        Exit Sub

ErrorHandler:
        ErrorMessage("Error Sending Legacy Salvos", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Reports every trigger (iType 30) or relay (iType 40) state as an index short plus a state
    ''' byte, after &amp;HF7, iType and the count. It then clears request 17 or 16.
    ''' </summary>
    Public Sub SendLegacyOptoRelayState(ByVal iIndex As Short, ByVal iType As Short)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim iSourceCount As Short
        Dim i As Short
        Dim aArray() As Short
        Dim iInfoToRemove As Short

        LegacyClients(iIndex).lTXCount = 0

        If iType = 30 Then      'Triggers
            iSourceCount = gvaLocalSystem.iLocalTriggerCount
            ' Arrays are reference types, so aArray refers to the global array itself, and the
            ' states sent are whatever it holds at send time.
            aArray = gviTriggerState
            iInfoToRemove = 17
        ElseIf iType = 40 Then  'Relays
            iSourceCount = gvaLocalSystem.iLocalRelayCount
            aArray = gviRelayState
            iInfoToRemove = 16
        Else
            Exit Sub
        End If

        x = &HF7
        txLegacyLoadByte(iIndex, x)
        x = iType
        txLegacyLoadByte(iIndex, x)
        txLegacyLoadShort(iIndex, iSourceCount)
        For i = 0 To iSourceCount - 1
            txLegacyLoadShort(iIndex, i)
            ' Each Short state is narrowed into the Byte x before it is written.
            x = aArray(i)
            txLegacyLoadByte(iIndex, x)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(iInfoToRemove)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Opto/Relay State", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Broadcasts one GPIO state change. Incoming types 8 and 10 map to wire type 30, type 9 maps
    ''' to 40, and any other type is dropped. The frame holds &amp;HF7, the wire type, count 1, the
    ''' channel and the state byte.
    ''' </summary>
    Public Sub SendLegacyGPIOTally(ByVal iType As Short, ByVal iChannel As Short, ByVal iState As Short)
        ' 0xf7, 0x1e, 0x00, 0x28 & F9, 0x00, F9
        '0xf7, "2",  0x02 0x00,  0x04,  0x00, 0x40,  checksum,  0xff
        On Error GoTo ErrorHandler

        Dim x As Byte

        ' The shared counter is cleared before the type check, so it is zeroed even when the
        ' routine exits without sending.
        gvlAllLegacyTXCount = 0

        If iType = 8 Then
            iType = 30
        ElseIf iType = 9 Then
            iType = 40
        ElseIf iType = 10 Then
            iType = 30
        Else
            Exit Sub
        End If

        x = &HF7
        txAllLegacyLoadByte(x)
        x = iType
        txAllLegacyLoadByte(x)
        txAllLegacyLoadShort(1)
        txAllLegacyLoadShort(iChannel)
        ' iState is narrowed into a Byte.
        x = iState
        txAllLegacyLoadByte(x)

        x = GetLegacyCheckSum(gvbAllLegacyTXBuffer, gvlAllLegacyTXCount)
        txAllLegacyLoadByte(x)
        x = 255
        txAllLegacyLoadByte(x)

        Dim i As Short

        For i = 0 To gviMaxLegacyClient - 1
            If LegacyClients(i).tConnected Then
                SendtoSingleLegacyIP(gvbAllLegacyTXBuffer, i, gvlAllLegacyTXCount)
            End If
        Next

        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Opto/Relay Tally", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Sends &amp;HF2 and 1, then nine zero bytes in runs of five and four, then checksum and 255.
    ''' No open request is cleared, and iIndex is an Integer here rather than a Short.
    ''' </summary>
    Public Sub SendLegacyPasswordRequest(ByVal iIndex As Integer)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim i As Short

        LegacyClients(iIndex).lTXCount = 0

        x = &HF2
        txLegacyLoadByte(iIndex, x)
        x = 1
        txLegacyLoadByte(iIndex, x)

        For i = 0 To 4
            x = 0       'fill in dummy info
            txLegacyLoadByte(iIndex, x)
        Next

        For i = 0 To 3
            x = 0       'fill in dummy info
            txLegacyLoadByte(iIndex, x)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = 255
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Password Rqst", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Sends default settings, four shorts per opto or relay: priority 0, then three gcNOTDEFINED
    ''' fields. Types 30 and 10 both go out as 30 with the opto count, 40 uses the relay count, and
    ''' other types send nothing. It then clears request 23.
    ''' </summary>
    Public Sub SendLegacyGPIOConfig(ByVal iIndex As Short, ByVal iType As Short)
        On Error GoTo ErrorHandler

        ' 0xf9, 0x00, 0x28 & F9, 0x00, F9
        '0xf7, "2",  0x02 0x00,  0x04,  0x00, 0x40,  checksum,  0xff
        Dim x As Byte
        Dim i As Short
        Dim iCount As Short

        LegacyClients(iIndex).lTXCount = 0

        If iType = 30 Then      'Triggers
            iType = 30
            iCount = gvaLocalSystem.iLocalOptoCount
        ElseIf iType = 40 Then  'Relays
            iType = 40
            iCount = gvaLocalSystem.iLocalRelayCount
        ElseIf iType = 10 Then
            iType = 30
            iCount = gvaLocalSystem.iLocalOptoCount
        Else
            Exit Sub
        End If

        x = &HF9
        txLegacyLoadByte(iIndex, x)
        x = iType
        txLegacyLoadByte(iIndex, x)
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, 0)

        ' With a count of 0 only the header, checksum and 255 are sent.
        For i = 0 To iCount - 1
            txLegacyLoadShort(iIndex, 0)        'Lowest priority
            txLegacyLoadShort(iIndex, gcNOTDEFINED)        'No Blinking
            txLegacyLoadShort(iIndex, gcNOTDEFINED)        'No Interrupt
            txLegacyLoadShort(iIndex, gcNOTDEFINED)        'No Interrupt Off
        Next i

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)
        x = 255
        txLegacyLoadByte(iIndex, x)
        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(23)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Opto/Relay Tally", "IP Message Error")
    End Sub

    ''' <summary>
    ''' Sends five separate gain frames to one client. Each holds 227, 1, a stage byte, a count, a
    ''' zero start short and one short per channel. Stages 0 (inputs) and 2 (outputs) use the fixed
    ''' &amp;H400 for every channel, stages 1 and 3 carry input and output trim, and stage 15
    ''' carries the output DSP gain.
    ''' </summary>
    Public Sub SendLegacyGains(ByVal iIndex As Short)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim i As Short
        Dim iCount As Short
        Dim iGain As Short

        LegacyClients(iIndex).lTXCount = 0

        x = 227
        txLegacyLoadByte(iIndex, x)
        x = 1
        txLegacyLoadByte(iIndex, x)
        x = 0
        txLegacyLoadByte(iIndex, x)

        iCount = gvaLocalSystem.iLocalInputCount
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, &H0)

        For i = 0 To iCount - 1

            txLegacyLoadShort(iIndex, &H400)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = &HFF
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)

        ' Resetting between stages gives each stage its own frame and checksum. If an error occurs
        ' partway, the stages already sent stay sent, the rest are skipped, and request 15 is not
        ' cleared.
        LegacyClients(iIndex).lTXCount = 0

        'Send Trim Gains for Inputs
        x = 227
        txLegacyLoadByte(iIndex, x)
        x = 1
        txLegacyLoadByte(iIndex, x)
        x = 1
        txLegacyLoadByte(iIndex, x)

        ' Input stages use the local input count, and the three output stages below use the local
        ' output count.
        iCount = gvaLocalSystem.iLocalInputCount
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, &H0)

        For i = 0 To iCount - 1

            iGain = gvaInChanInfo(i).iTrimGain
            txLegacyLoadShort(iIndex, iGain)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = &HFF
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).lTXCount = 0

        'Send Fader Gains for Outputs
        x = 227
        txLegacyLoadByte(iIndex, x)
        x = 1
        txLegacyLoadByte(iIndex, x)
        x = 2
        txLegacyLoadByte(iIndex, x)

        iCount = gvaLocalSystem.iLocalOutputCount
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, &H0)

        For i = 0 To iCount - 1

            txLegacyLoadShort(iIndex, &H400)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = &HFF
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).lTXCount = 0

        'Send Trim Gains for Outputs
        x = 227
        txLegacyLoadByte(iIndex, x)
        x = 1
        txLegacyLoadByte(iIndex, x)
        x = 3
        txLegacyLoadByte(iIndex, x)

        iCount = gvaLocalSystem.iLocalOutputCount
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, &H0)

        For i = 0 To iCount - 1

            iGain = gvaOutChanInfo(i).iTrimGain
            txLegacyLoadShort(iIndex, iGain)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = &HFF
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).lTXCount = 0

        'Send DSP Gains for Outputs
        x = 227
        txLegacyLoadByte(iIndex, x)
        x = 1
        txLegacyLoadByte(iIndex, x)
        x = 15
        txLegacyLoadByte(iIndex, x)

        iCount = gvaLocalSystem.iLocalOutputCount
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, &H0)

        For i = 0 To iCount - 1
            iGain = gvaOutChanInfo(i).iDSPOutputGain
            txLegacyLoadShort(iIndex, iGain)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = &HFF
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)


        ' Request 15 is cleared only after all five frames have gone out.
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(15)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Gain", "Client Message Error")
    End Sub

    ''' <summary>
    ''' Broadcasts one channel's gain in the SendLegacyGains layout, with count 1 and iChannel as
    ''' the start index. Stages 1, 3 and 15 read the stored value; any other stage leaves iGain at
    ''' 0, and 0 is sent.
    ''' </summary>
    Public Sub ForwardLegacyGain(ByVal iChannel As Short, ByVal iGainStage As Short)
        On Error GoTo ErrorHandler

        Dim x As Byte
        Dim i As Short
        Dim iGain As Short

        gvlAllLegacyTXCount = 0

        x = &HE3
        txAllLegacyLoadByte(x)
        x = 1
        txAllLegacyLoadByte(x)
        ' iGainStage is narrowed into the stage byte.
        x = iGainStage
        txAllLegacyLoadByte(x)


        'Send the gain for the channel in question
        txAllLegacyLoadShort(1)
        txAllLegacyLoadShort(iChannel)
        If iGainStage = 1 Then
            iGain = gvaInChanInfo(iChannel).iTrimGain
        ElseIf iGainStage = 3 Then
            iGain = gvaOutChanInfo(iChannel).iTrimGain
        ElseIf iGainStage = 15 Then
            iGain = gvaOutChanInfo(iChannel).iDSPOutputGain
        End If

        txAllLegacyLoadShort(iGain)

        x = GetLegacyCheckSum(gvbAllLegacyTXBuffer, gvlAllLegacyTXCount)
        txAllLegacyLoadByte(x)
        x = &HFF
        txAllLegacyLoadByte(x)


        For i = 0 To gviMaxLegacyClient - 1
            If LegacyClients(i).tConnected Then
                SendtoSingleLegacyIP(gvbAllLegacyTXBuffer, i, gvlAllLegacyTXCount)
            End If
        Next


        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Gain", "Client Message Error")
    End Sub

    ''' <summary>
    ''' Sends a fixed 64 device ID entries under the header &amp;HD9, &amp;H7F, 0, count 64, start 0
    ''' and the bytes 4 and 2. Each entry holds the source as a legacy channel number, then trim,
    ''' fader and pan as shorts, then two bytes taken from lInputOptions.
    ''' </summary>
    Public Sub SendLegacyDeviceIDInfo(ByVal iIndex As Short)
        On Error GoTo ErrorHandler
        Dim x As Byte
        Dim i As Short
        Dim iCount As Short
        Dim iValue As Short
        Dim cChannel As New Channel

        LegacyClients(iIndex).lTXCount = 0

        x = &HD9
        txLegacyLoadByte(iIndex, x)
        x = &H7F
        txLegacyLoadByte(iIndex, x)
        x = 0
        txLegacyLoadByte(iIndex, x)

        iCount = 64
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, 0)
        txLegacyLoadByte(iIndex, 4)
        txLegacyLoadByte(iIndex, 2)

        For i = 0 To iCount - 1
            iValue = GetLegacyChannelNumber(gvaDeviceID(i).lInChan)
            txLegacyLoadShort(iIndex, iValue)       'Load Source

            iValue = gvaDeviceID(i).iTrim
            txLegacyLoadShort(iIndex, iValue)       'Load Trim

            iValue = gvaDeviceID(i).iFader
            txLegacyLoadShort(iIndex, iValue)       'Load Fader

            iValue = gvaDeviceID(i).iPan
            txLegacyLoadShort(iIndex, iValue)       'Load Pan

            ' Masking with &HF keeps the low four bits, giving 0 to 15.
            x = gvaDeviceID(i).lInputOptions And &HF
            txLegacyLoadByte(iIndex, x)

            ' This byte is 0 or 64, not 0 or 1. For example, lInputOptions = &H4B gives 11 in the
            ' byte above and 64 here.
            x = gvaDeviceID(i).lInputOptions And &H40
            txLegacyLoadByte(iIndex, x)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = &HFF
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        ' Request 36 is cleared after the send.
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(36)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Device ID", "Client Message Error")
    End Sub

    ''' <summary>
    ''' Broadcasts one console tally: &amp;HD6, &amp;H7F, 0, then a count of 1 written as a single
    ''' byte rather than a short, then the legacy channel number, the console and the state byte.
    ''' </summary>
    Public Sub SendLegacyConsoleTally(ByVal lChannel As UInteger, ByVal iConsole As Short, ByVal iState As Short)
        On Error GoTo ErrorHandler
        Dim x As Byte
        Dim i As Short
        Dim iCount As Short
        Dim iSource As Short
        Dim cChannel As New Channel

        gvlAllLegacyTXCount = 0

        iCount = 1

        x = &HD6
        txAllLegacyLoadByte(x)
        x = &H7F
        txAllLegacyLoadByte(x)
        x = 0
        txAllLegacyLoadByte(x)

        x = iCount
        txAllLegacyLoadByte(x)

        iSource = GetLegacyChannelNumber(lChannel)
        txAllLegacyLoadShort(iSource)
        txAllLegacyLoadShort(iConsole)
        txAllLegacyLoadByte(iState)



        x = GetLegacyCheckSum(gvbAllLegacyTXBuffer, gvlAllLegacyTXCount)
        txAllLegacyLoadByte(x)

        x = &HFF
        txAllLegacyLoadByte(x)

        For i = 0 To gviMaxLegacyClient - 1
            If LegacyClients(i).tConnected Then
                SendtoSingleLegacyIP(gvbAllLegacyTXBuffer, i, gvlAllLegacyTXCount)
            End If
        Next

        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Console Change", "Client Message Error")
    End Sub

    ''' <summary>
    ''' Sends every input channel's configuration to one client as a &amp;HD0 frame: a short 10, the
    ''' count and a zero start. Each channel then gets a header byte 11, location, type and options
    ''' mapped through GetLegacyChannelNumber, the IFB partner, seven opto and relay indices, and a
    ''' closing zero byte. Request 30 is cleared afterwards.
    ''' </summary>
    Public Sub SendLegacyInChanConfig(ByVal iIndex As Short)
        On Error GoTo ErrorHandler
        Dim x As Byte
        Dim i As Short
        Dim iCount As Short
        Dim iSource As Short
        Dim cChannel As New Channel

        LegacyClients(iIndex).lTXCount = 0

        iCount = gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount

        x = &HD0
        txLegacyLoadByte(iIndex, x)

        txLegacyLoadShort(iIndex, 10)
        txLegacyLoadShort(iIndex, iCount)
        txLegacyLoadShort(iIndex, 0)

        ' iCount comes from the system's input channel count, so gvaInChanInfo is read for indexes
        ' 0 to that count minus 1.
        For i = 0 To iCount - 1
            txLegacyLoadByte(iIndex, 11)        'header
            'Send Location
            iSource = GetLegacyChannelNumber(gvaInChanInfo(i).lLocation)
            txLegacyLoadShort(iIndex, iSource)

            'Send Type
            iSource = GetLegacyChannelNumber(gvaInChanInfo(i).iType)
            txLegacyLoadShort(iIndex, iSource)

            'Send Options
            iSource = GetLegacyChannelNumber(gvaInChanInfo(i).lOptions)
            txLegacyLoadShort(iIndex, iSource)

            'Send IFB Partner
            iSource = GetLegacyChannelNumber(gvaInChanInfo(i).MixMinus.lDeviceOut)      'This is an output device ID

            ' The mix-minus output device is tried first, and lIFBChan is used only when that maps
            ' to gcNOTDEFINED. The fallback result is sent even if it is gcNOTDEFINED too.
            If iSource = gcNOTDEFINED Then    'Try an IFB
                iSource = GetLegacyChannelNumber(gvaInChanInfo(i).lIFBChan)
            End If
            txLegacyLoadShort(iIndex, iSource)

            ' Each associated GPIO is loaded into the reused Channel through FullNumber and sent
            ' as its ChannelBaseIndex. The seven always follow in one fixed order, from opto on
            ' through relay off.
            cChannel.FullNumber = gvaInChanInfo(i).lAssocOptoOn
            iSource = cChannel.ChannelBaseIndex
            txLegacyLoadShort(iIndex, iSource)      'Opto On

            cChannel.FullNumber = gvaInChanInfo(i).lAssocOptoOff
            iSource = cChannel.ChannelBaseIndex
            txLegacyLoadShort(iIndex, iSource)      'Opto Off

            cChannel.FullNumber = gvaInChanInfo(i).lAssocOptoCough
            iSource = cChannel.ChannelBaseIndex
            txLegacyLoadShort(iIndex, iSource)      'Opto Cough

            cChannel.FullNumber = gvaInChanInfo(i).lAssocOptoCueOn
            iSource = cChannel.ChannelBaseIndex
            txLegacyLoadShort(iIndex, iSource)      'Opto Cue on Sets

            cChannel.FullNumber = gvaInChanInfo(i).lAssocOptoOffLED
            iSource = cChannel.ChannelBaseIndex
            txLegacyLoadShort(iIndex, iSource)      'Opto Cue off Sets

            cChannel.FullNumber = gvaInChanInfo(i).lAssocRelayOn
            iSource = cChannel.ChannelBaseIndex
            txLegacyLoadShort(iIndex, iSource)      'Relay On

            cChannel.FullNumber = gvaInChanInfo(i).lAssocRelayOff
            iSource = cChannel.ChannelBaseIndex
            txLegacyLoadShort(iIndex, iSource)      'Relay Off

            txLegacyLoadByte(iIndex, 0)
        Next

        x = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount)
        txLegacyLoadByte(iIndex, x)

        x = &HFF
        txLegacyLoadByte(iIndex, x)

        SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex)
        LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(30)
        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Legacy Inchan", "Client Message Error")
    End Sub

    ''' <summary>
    ''' Relays level data from a received buffer to every connected client. It reads a start index
    ''' at offset 7, then a count, then that many level shorts, advancing the read offset by 2 after
    ''' each.
    ''' </summary>
    Public Sub SendLegacyLevelData(ByVal bDecode As Byte())
        On Error GoTo ErrorHandler
        Dim x As Byte
        Dim i As Short
        ' The initial 1 is always replaced by the count read from bDecode.
        Dim iCount As Short = 1
        Dim iValue As Short
        Dim iLevel As Short
        Dim iStartPtr As Integer

        gvlAllLegacyTXCount = 0


        x = &HC3
        txAllLegacyLoadByte(x)

        x = 0
        txAllLegacyLoadByte(x)

        'Read start 
        iStartPtr = 7

        iValue = rxReadShort(bDecode, iStartPtr)
        ' When gviSwitcherType is 0 the start is shifted by the system's iBusOutputStart. For
        ' example, start 3 with iBusOutputStart 16 goes out as 19.
        If gviSwitcherType = 0 Then
            iValue += gvaSystems(gvaLocalSystem.iSystemNumber).iBusOutputStart
        End If
        iStartPtr += 2

        iCount = rxReadShort(bDecode, iStartPtr)
        iStartPtr += 2

        ' The count is written before the start, the reverse of the order in which they were read.
        txAllLegacyLoadShort(iCount)

        txAllLegacyLoadShort(iValue)

        ' The levels are copied unchanged and in received order, so the frame holds exactly iCount
        ' of them.
        For i = 0 To iCount - 1
            iLevel = rxReadShort(bDecode, iStartPtr)
            iStartPtr += 2
            txAllLegacyLoadShort(iLevel)
        Next

        x = GetLegacyCheckSum(gvbAllLegacyTXBuffer, gvlAllLegacyTXCount)
        txAllLegacyLoadByte(x)
        x = &HFF
        txAllLegacyLoadByte(x)

        For i = 0 To gviMaxLegacyClient - 1
            If LegacyClients(i).tConnected Then
                SendtoSingleLegacyIP(gvbAllLegacyTXBuffer, i, gvlAllLegacyTXCount)
            End If
        Next

        Exit Sub
ErrorHandler:
        ErrorMessage("Error Sending Console Change", "Client Message Error")
    End Sub

End Module
