''' <summary>
''' Builds and sends binary packets to the switcher: info requests, generic commands, alpha tables
''' and single alphas, links, channel info, console and panel configuration, and legacy take, GPIO,
''' gain and crosspoint-modify commands. Each sender that gets past its type check follows the same
''' sequence. It resets the shared gvlTXCount to zero, then loads a command byte, the local system
''' number and gcNOTDEFINED, then its own fields, all through the txLoad helpers into the shared
''' gvbTXBuffer. It closes with a length, a byte checksum of everything loaded so far and &amp;HFF,
''' and SendtoSwitcher then hands the buffer off. Because the buffer and count are module-wide
''' state, one packet must be finished and sent before the next sender starts. Data comes from
''' global tables such as gvaSystemAlphas, gvaInChanInfo, gvaConsoles, gvaPorts and the legacy
''' channel arrays. A runtime error jumps to a handler that reports it through ErrorMessage; an
''' error raised before SendtoSwitcher leaves the packet unsent.
''' </summary>
Module ToRIO

    ''' <summary>
    ''' Asks the switcher for numeric table iType. The packet carries the table type, a first index
    ''' fixed at zero and iCount. The lFirst value follows only when iCount is above zero, so a
    ''' count of zero or less yields a shorter packet with no value field. After sending, the
    ''' request is recorded as open in gvaOpenInfoRequests.
    ''' </summary>
    Public Sub SendRIONumericInfoRequest(ByVal iType As Short, ByVal iCount As Short, ByVal lFirst As UInteger)

        On Error GoTo ErrHandler

        Dim b As Byte
        Dim s As Short
        Dim l As Integer

        ' The txLoad calls fill gvbTXBuffer from this count, so resetting it starts the new packet
        ' at the front of the buffer instead of after the previous one.
        gvlTXCount = 0

        'tx_begin_SendMultiNUMERICData:
        b = &HE7
        ' &HE7 opens this frame; SendGenericCommandtoSwitcher uses the same opener and field
        ' order, differing only in the value field.
        txLoadByte(b)

        'iSystem and iMuxNumber
        txLoadShort(gvaLocalSystem.iSystemNumber)

        'iDeviceType/Number
        txLoadShort(gcNOTDEFINED)

        'iSpare and iSpare2
        s = 0
        ' The spare pair goes out as 0 then 1, the same pair the generic command and the legacy
        ' senders load after the device field.
        txLoadShort(s)

        s = 1
        txLoadShort(s)

        'iTableType
        txLoadShort(iType)

        'iFirst
        s = 0
        ' iFirst is zero in every request; only lFirst, loaded after the count, carries a starting
        ' value.
        txLoadShort(s)

        'Count
        txLoadShort(iCount)
        ' With iCount of 0 or below, lFirst is dropped and the payload ends at the count field.
        If iCount > 0 Then
            txLoadFullInteger(lFirst)
        End If

        ' The length is the bytes loaded so far plus 6, so it has to be computed after the last
        ' payload field; a field added after this point would be missing from both the length and
        ' the checksum.
        l = gvlTXCount + 6
        txLoadInteger(l)

        ' The checksum runs over gvbTXBuffer from offset 0 for gvlTXCount bytes, which now
        ' includes the length just loaded, so the length must be loaded before this call.
        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)        'Calculate byte check sum
        txLoadShort(s)

        'tx_end_SendMultiNUMERICData:
        b = &HFF
        ' The closing &HFF is loaded after the checksum is taken, so it lies outside the
        ' checksummed span.
        txLoadByte(b)

        'Send out data
        SendtoSwitcher(gvbTXBuffer)

        'Add an element to the list of open Info Requests
        Call gvaOpenInfoRequests.AddRequest(iType)
        ' iWait belongs to gvaOpenInfoRequests as a whole, so each new request sets it back to
        ' 1200 regardless of earlier requests.
        gvaOpenInfoRequests.iWait = 1200

        Exit Sub

ErrHandler:
        ' Reached from any failing step; if the failure happens before SendtoSwitcher, nothing is
        ' sent and nothing is recorded as open.
        Call ErrorMessage("Error Sending Info Request", "32KD Error")


    End Sub

    ''' <summary>
    ''' Sends command iType in the info request frame. Unlike a request, the value always goes out,
    ''' and nothing is recorded as open, because no reply comes.
    ''' </summary>
    Public Sub SendGenericCommandtoSwitcher(ByVal iType As Short, ByVal iCount As Short, ByVal lValue As UInteger)

        On Error GoTo ErrHandler

        gvlTXCount = 0

        txLoadByte(&HE7)
        txLoadShort(gvaLocalSystem.iSystemNumber)
        txLoadShort(gcNOTDEFINED)
        txLoadShort(0)
        txLoadShort(1)
        'iTableType carries the command
        txLoadShort(iType)
        txLoadShort(0)
        txLoadShort(iCount)
        ' Because lValue is loaded even when iCount is zero, this packet has one fixed layout,
        ' unlike the request packet.
        txLoadFullInteger(lValue)

        txLoadInteger(gvlTXCount + 6)
        txLoadShort(GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0))
        txLoadByte(&HFF)

        SendtoSwitcher(gvbTXBuffer)
        ' Only the command number is shown in the activity line; iCount and lValue are not
        ' displayed.
        Call DisplayActivity("Sent Command " & iType, gvsSwitcherLabel, True)

        Exit Sub

ErrHandler:
        Call ErrorMessage("Error Sending Command", "32KD Error")

    End Sub

    ''' <summary>
    ''' Sends a whole alpha table chosen by iType. The If chain picks a display name, an entry count
    ''' iMax and the list to read. Types 11 and 21 fill a list through GetAllAlphas; the others take
    ''' a stored list from gvaSystemAlphas for the local system, or gvaLocationAlphas. The packet
    ''' then holds iMax entries, each a label loaded at length 8 followed by a split index.
    ''' </summary>
    Public Sub SendRIOAlphas(ByVal iType As Short)

        On Error GoTo ErrHandler

        Dim b As Byte
        Dim s As Short
        Dim s2 As Short
        Dim l As UInteger
        Dim sName As String
        Dim sLabel As String
        Dim bAlphaLen As Byte, iMax As Short
        Dim aAlphas As New List(Of uAlphas)


        ' Entry counts by type: 444 sources, 468 destinations, 2080 optos and 2080 relays, 32
        ' locations; the remapped local tables reuse the source and destination counts.
        If iType = 10 Then
            sName = "Source Alpha Table"
            iMax = 444
            bAlphaLen = 8
            ' Assigning the stored list replaces the New List from the declaration, so that empty
            ' list is used only for types 11, 21, 80 and unknown types.
            aAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).InAlphas
        ElseIf iType = 20 Then
            sName = "Destination Alpha Table"
            iMax = 468
            bAlphaLen = 8
            aAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OutAlphas
        ElseIf iType = 30 Then
            sName = "Opto Alpha Table"
            iMax = 2080
            bAlphaLen = 8
            aAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OptoAlphas
        ElseIf iType = 40 Then
            sName = "Relay Alpha Table"
            iMax = 2080
            bAlphaLen = 8
            aAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).RelayAlphas
        ElseIf iType = 70 Then
            sName = "Location Alpha Table"
            iMax = 32
            bAlphaLen = 8
            aAlphas = gvaLocationAlphas
        ElseIf iType = 80 Then
            ' Type 80 sets only the name, so iMax stays 0 and the list stays empty: the count
            ' field goes out as 0 and the loop below runs no times.
            sName = "Console Alpha Table"
        ElseIf iType = 11 Then    'Remapped
            sName = "Local Source Alpha Table"
            iMax = 444
            bAlphaLen = 8
            GetAllAlphas(aAlphas, 11S)
        ElseIf iType = 21 Then    'Remapped
            sName = "Local Destination Alpha Table"
            iMax = 468
            bAlphaLen = 8
            GetAllAlphas(aAlphas, 21S)
        Else
            ' An unknown type still sends 444 entries, and since aAlphas is still the empty list
            ' from the declaration, every entry goes out blank.
            sName = "Unknown Alpha Table (" & iType & ")"
            iMax = 444      'Not valid -- just set to something for now!
            bAlphaLen = 8
        End If

        ' The buffer reset comes after the table is chosen, so GetAllAlphas has run before the
        ' shared buffer is touched.
        gvlTXCount = 0

        'tx_begin_SendMultiALPHAData:
        b = &HFC
        txLoadByte(b)

        'iSystem and iMuxNumber
        txLoadShort(gvaLocalSystem.iSystemNumber)

        'iDeviceType/Number
        txLoadShort(gcNOTDEFINED)

        'iTableType
        txLoadShort(iType)

        'iCount
        txLoadShort(iMax)

        'bMaxAlphaLen 
        b = 8
        ' The header declares the literal 8 rather than bAlphaLen; each branch that sends entries
        ' sets bAlphaLen to 8 too, so the two agree.
        txLoadByte(b)

        ' Each entry is the label followed by its two-byte index. The single-label packet puts the
        ' number before the label. Entries past the stored labels go out blank.
        For s = 0 To iMax - 1
            ' The If operator evaluates only the chosen branch, so aAlphas(s) is never read at or
            ' past Count.
            sLabel = If(s < aAlphas.Count, aAlphas(s).Label, "")
            txLoadString(sLabel, bAlphaLen)

            ' The index is split into 7-bit parts, low 7 bits first. For s = 300: 300 And 127 =
            ' 44, then (300 - 44) / 128 = 2, so the bytes are 44 and 2. The largest index sent
            ' here, 2079, gives 31 and 16.
            s2 = s And &H7F
            b = s2
            txLoadByte(b)

            ' Subtracting the low part first makes the division exact, so the Double that /
            ' returns converts to Byte with no rounding.
            b = (s - s2) / 128
            txLoadByte(b)
        Next s

        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)        'Calculate byte check sum
        txLoadShort(s)

        'tx_end_SendMultiALPHAData:
        b = &HFF
        txLoadByte(b)

        'Send out data
        SendtoSwitcher(gvbTXBuffer)

        'Display a status message
        Call DisplayActivity("Sent " & sName, gvsSwitcherLabel, True)


        Exit Sub

ErrHandler:
        ' sName is set by every branch of the If chain before any loading, so the message names
        ' the table even for unknown types.
        Call ErrorMessage("Error Sending " & sName, "Send Error")


    End Sub

    ''' <summary>
    ''' Sends one entry of alpha table iType with a count of 1, the FullNumber of aAlpha and then
    ''' its label at length 8. An unknown type exits before the buffer is touched, so nothing is
    ''' sent and no error is shown.
    ''' </summary>
    Public Sub SendRIOSingleAlpha(ByVal iType As Short, ByVal aAlpha As uAlphas)

        On Error GoTo ErrHandler

        Dim b As Byte
        Dim s As Short
        Dim l As UInteger
        Dim sName As String
        Dim sLabel As String, bAlphaLen As Byte

        If iType = 10 Then
            sName = "Source Alpha"
            bAlphaLen = 8
        ElseIf iType = 20 Then
            sName = "Destination Alpha"
            bAlphaLen = 8
        ElseIf iType = 30 Then
            sName = "Opto Alpha"
            bAlphaLen = 8
        ElseIf iType = 40 Then
            sName = "Relay Alpha"
            bAlphaLen = 8
        ElseIf iType = 70 Then
            sName = "Location Alpha"
        ElseIf iType = 80 Then
            sName = "Console Alpha"
        ElseIf iType = 11 Then    'Remapped
            sName = "Local Source Alpha"
        ElseIf iType = 21 Then    'Remapped
            sName = "Local Destination Alpha"
        Else
            sName = "Unknown Alpha Table (" & iType & ")"
            Exit Sub      'Not valid -- just leave
        End If

        gvlTXCount = 0

        'tx_begin_SendMultiALPHAData:
        b = &HFC
        txLoadByte(b)

        'iSystem and iMuxNumber
        txLoadShort(gvaLocalSystem.iSystemNumber)

        'iDeviceType/Number
        txLoadShort(gcNOTDEFINED)

        'iTableType
        txLoadShort(iType)

        'iCount = 1
        txLoadShort(1)

        'bMaxAlphaLen 
        b = 8
        txLoadByte(b)

        ' Setting 8 here covers types 70, 80, 11 and 21, whose branches leave bAlphaLen at 0.
        bAlphaLen = 8
        ' The entry number is the whole FullNumber of aAlpha, not a 7-bit split index as in the
        ' table packet.
        l = aAlpha.FullNumber
        txLoadFullInteger(l)

        sLabel = aAlpha.Label
        txLoadString(sLabel, bAlphaLen)


        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)        'Calculate byte check sum
        txLoadShort(s)

        'tx_end_SendMultiALPHAData:
        b = &HFF
        txLoadByte(b)

        'Send out data
        SendtoSwitcher(gvbTXBuffer)

        'Display a status message
        Call DisplayActivity("Sent Single " & sName, gvsSwitcherLabel, True)


        Exit Sub

ErrHandler:

        Call ErrorMessage("Error Sending " & sName, "32KD Error")

    End Sub

    ''' <summary>
    ''' Sends one link value for a source (10) or destination (20) channel: a count of 1, then the
    ''' system byte, the channel short and bValue. Any other type leaves before the buffer is reset,
    ''' so nothing is sent.
    ''' </summary>
    Public Sub SendRIOSingleLink(ByVal iType As Short, ByVal bSystem As Byte, ByVal iChannel As Short, ByVal bValue As Byte)

        On Error GoTo ErrHandler

        Dim b As Byte
        Dim s As Short
        Dim l As UInteger
        Dim sName As String


        'Check to see what type of link we are sending
        If iType = 10 Then
            sName = "Source Link"
        ElseIf iType = 20 Then
            sName = "Destination Link"
        Else
            'unknown link type!
            sName = "Unknown Link (" & iType & ")"
            Exit Sub      'Not valid -- just leave
        End If

        gvlTXCount = 0

        'tx_begin_SendMultiLINKData:
        b = &HF8
        txLoadByte(b)

        'iSystem and iMuxNumber
        txLoadShort(gvaLocalSystem.iSystemNumber)

        'iDeviceType/Number
        txLoadShort(gcNOTDEFINED)

        'iTableType
        txLoadShort(iType)

        'iCount
        txLoadShort(1)

        ' And &H7F clears bit 7 and leaves values 0 to 127 unchanged; 133 (&H85) goes out as 5.
        txLoadByte(bSystem And &H7F)        'Turn off MSB of system in case it was 127
        txLoadShort(iChannel)            '16 bit channel number
        txLoadByte(bValue)               '8

        'End of command
        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)        'Calculate byte check sum
        txLoadShort(s)

        'tx_end_SendMultiLINKData
        b = &HFF
        txLoadByte(b)

        'Send out data to switcher
        SendtoSwitcher(gvbTXBuffer)

        'Display a status message
        Call DisplayActivity("Sent Single " & sName, gvsSwitcherLabel, True)

        Exit Sub

ErrHandler:
        Call ErrorMessage("Error Sending " & sName, "32KD Error")

    End Sub

    ''' <summary>
    ''' Sends every stored setting of one source (iType 0) or destination (iType 1) channel from
    ''' gvaInChanInfo or gvaOutChanInfo. After the header come the channel number, a count of 1, the
    ''' notes width 128 and the notes padded to that width. Then comes a fixed field list whose
    ''' order differs between the two types. These type numbers are 0 and 1, not the 10 and 20 that
    ''' the alpha and link senders use.
    ''' </summary>
    Public Sub SendRIOSingleChannelInfo(ByVal iType As Short, ByVal iChannel As Short)

        On Error GoTo ErrHandler

        Dim b As Byte
        Dim s As Short
        Dim l As UInteger
        Dim sName As String
        Dim sNotes As String = ""
        Dim bValue As Byte


        If iType = 0 Then
            sName = "Source Channel Info"
        ElseIf iType = 1 Then
            sName = "Destination Channel Info"
        Else
            sName = "Unknown Channel Info (" & iType & ")"
            Exit Sub      'Not valid -- just leave
        End If

        gvlTXCount = 0

        'tx_begin_SendMultiCHANNELINFO:
        b = &HD3
        txLoadByte(b)

        'iSystem and iMuxNumber
        txLoadShort(gvaLocalSystem.iSystemNumber)

        'iDeviceType/Number
        txLoadShort(gcNOTDEFINED)

        'iTableType
        txLoadShort(iType)

        'iChannel
        txLoadShort(iChannel)

        'iCount
        txLoadShort(1)

        'bAlphaLen
        bValue = 128
        ' The width 128 is loaded as a short, and the same bValue then sets the padding and load
        ' width of the notes below.
        txLoadShort(bValue)

        If iType = 0 Then
            ' iChannel indexes the arrays directly, so a channel past their bounds raises an error
            ' and ErrHandler reports it before anything is sent.
            sNotes = gvaInChanInfo(iChannel).sChannelNotes
        ElseIf iType = 1 Then
            sNotes = gvaOutChanInfo(iChannel).sChannelNotes
        End If

        ' Space adds bValue - Len(sNotes) spaces; 20 characters of notes get 108. Notes longer
        ' than 128 make the count negative, Space raises an error, and ErrHandler reports it with
        ' nothing sent.
        sNotes = sNotes & Space(bValue - Len(sNotes))  'pad label to desired length
        txLoadString(sNotes, bValue)             'Load up the value of the label

        'SOURCECHANNELS
        If iType = 0 Then

            ' Source layout: link and sample-rate bytes, location, type, options, IFB channel,
            ' mix-minus master, the associated opto and relay channels, the silence and peak
            ' detection fields, and finally the two remote system values.
            bValue = gvaInChanInfo(iChannel).bLink
            txLoadByte(bValue)
            bValue = gvaInChanInfo(iChannel).bSampleRateConversion
            txLoadByte(bValue)


            l = gvaInChanInfo(iChannel).lLocation
            txLoadFullInteger(l)


            s = gvaInChanInfo(iChannel).iType
            txLoadShort(s)


            l = gvaInChanInfo(iChannel).lOptions
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).lIFBChan
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).MixMinus.lMasterOut
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).lAssocOptoOn
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).lAssocOptoOff
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).lAssocOptoCueOn
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).lAssocOptoOffLED
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).lAssocOptoCough
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).lAssocRelayOn
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).lAssocRelayOff
            txLoadFullInteger(l)


            ' The destination branch loads the silence and peak fields in this same order, so both
            ' layouts share that block; only the source adds the remote system values after it.
            s = gvaInChanInfo(iChannel).SilenceDetect.iThreshold
            txLoadShort(s)


            s = gvaInChanInfo(iChannel).SilenceDetect.iTimeIn
            txLoadShort(s)


            s = gvaInChanInfo(iChannel).SilenceDetect.iTimeOut
            txLoadShort(s)


            l = gvaInChanInfo(iChannel).SilenceDetect.lSilenceOptions
            txLoadFullInteger(l, False)


            l = gvaInChanInfo(iChannel).SilenceDetect.lSilenceDevice
            txLoadFullInteger(l)


            s = gvaInChanInfo(iChannel).SilenceDetect.iPeakThreshold
            txLoadShort(s)


            s = gvaInChanInfo(iChannel).SilenceDetect.iHoldTime
            txLoadShort(s)


            s = gvaInChanInfo(iChannel).SilenceDetect.iHoldTime
            txLoadShort(s)


            l = gvaInChanInfo(iChannel).SilenceDetect.lPeakOptions
            txLoadFullInteger(l, False)


            l = gvaInChanInfo(iChannel).SilenceDetect.lPeakDevice
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).RemoteSystem.lRemoteChannel
            txLoadFullInteger(l)


            l = gvaInChanInfo(iChannel).RemoteSystem.lOptions
            txLoadFullInteger(l, False)

        ElseIf iType = 1 Then

            'DESTCHANNELS 

            b = gvaOutChanInfo(iChannel).bLink
            ' The destination layout has no sample-rate byte. It carries the bus type, mix-minus
            ' options and mute settings in place of the source's opto and relay fields.
            txLoadByte(b)

            l = gvaOutChanInfo(iChannel).lLocation
            txLoadFullInteger(l)


            s = gvaOutChanInfo(iChannel).iBusType
            txLoadShort(s)


            l = gvaOutChanInfo(iChannel).lOptions
            txLoadFullInteger(l)


            l = gvaOutChanInfo(iChannel).MixMinus.lOptions
            txLoadFullInteger(l, False)


            l = gvaOutChanInfo(iChannel).MixMinus.lMasterOut
            txLoadFullInteger(l)


            l = gvaOutChanInfo(iChannel).Mutes.lOptions
            txLoadFullInteger(l, False)


            l = gvaOutChanInfo(iChannel).Mutes.lMuteDevice
            txLoadFullInteger(l)


            s = gvaOutChanInfo(iChannel).SilenceDetect.iThreshold
            txLoadShort(s)


            s = gvaOutChanInfo(iChannel).SilenceDetect.iTimeIn
            txLoadShort(s)


            s = gvaOutChanInfo(iChannel).SilenceDetect.iTimeOut
            txLoadShort(s)


            l = gvaOutChanInfo(iChannel).SilenceDetect.lSilenceOptions
            txLoadFullInteger(l, False)


            l = gvaOutChanInfo(iChannel).SilenceDetect.lSilenceDevice
            txLoadFullInteger(l)


            s = gvaOutChanInfo(iChannel).SilenceDetect.iPeakThreshold
            txLoadShort(s)


            s = gvaOutChanInfo(iChannel).SilenceDetect.iHoldTime
            txLoadShort(s)


            s = gvaOutChanInfo(iChannel).SilenceDetect.iHoldTime
            txLoadShort(s)


            l = gvaOutChanInfo(iChannel).SilenceDetect.lPeakOptions
            txLoadFullInteger(l, False)


            l = gvaOutChanInfo(iChannel).SilenceDetect.lPeakDevice
            txLoadFullInteger(l)

        End If

        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)        'Calculate byte check sum
        txLoadShort(s)

        'tx_end_SendMultiCHANNELINFO 
        b = &HFF
        txLoadByte(b)

        'Send out data
        SendtoSwitcher(gvbTXBuffer)

        'Display a status message
        Call DisplayActivity("Sent Single " & sName, gvsSwitcherLabel, True)

        Exit Sub

ErrHandler:

        Call ErrorMessage("Error Sending " & sName, "32KD Error")

    End Sub

    ''' <summary>
    ''' Sends configuration for bCount consoles starting at bFirst. Each entry holds the console
    ''' alpha at width gcCONSOLEALPHASIZE, the dim value, location, options, microphone and bus
    ''' channels, the three timer triggers, and a meter count followed by that many meter buses, so
    ''' entries differ in length. A bCount of 0 sends a header with no entries.
    ''' </summary>
    Public Sub SendRIOConsoleConfig(ByVal iType As Short, ByVal bFirst As Byte, ByVal bCount As Byte)

        On Error GoTo ErrHandler

        Dim b As Byte
        Dim iConsole As Short, iMeter As Short, s As Short
        Dim l As UInteger
        Dim sName As String = "Console Configuration"
        Dim sLabel As String
        Dim bAlphaLen As Byte

        gvlTXCount = 0

        'tx_begin_SendMultiCONSOLEDATA:
        b = &HDA
        txLoadByte(b)

        'iSystem and iMuxNumber
        txLoadShort(gvaLocalSystem.iSystemNumber)

        'iDeviceType/Number
        txLoadShort(gcNOTDEFINED)

        'iTableType
        txLoadShort(iType)

        'iFirst
        txLoadShort(bFirst)

        'iCount
        txLoadShort(bCount)

        bAlphaLen = gcCONSOLEALPHASIZE
        For iConsole = bFirst To bFirst + bCount - 1
            ' The label comes from the local system's ConsoleAlphas, indexed by the same console
            ' number as gvaConsoles.
            sLabel = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).ConsoleAlphas(iConsole).Label
            txLoadString(sLabel, bAlphaLen)
            s = gvaConsoles(iConsole).iDimValue
            txLoadShort(s)
            l = gvaConsoles(iConsole).lLocation
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lOptions
            txLoadFullInteger(l, False)
            l = gvaConsoles(iConsole).lMic
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lMonitorbus
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lTalkbackBus
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lCueBus
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lCueMasterBus
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lHeadphonesBus
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lHeadphonesMasterBus
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lTimerStart
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lTimerStop
            txLoadFullInteger(l)
            l = gvaConsoles(iConsole).lTimerReset
            txLoadFullInteger(l)
            ' The meter count goes out just before the meter values and bounds the inner loop: a
            ' console with 3 meters adds 3 values, and one with 0 adds none. s is reused for the
            ' checksum only after both loops end.
            s = gvaConsoles(iConsole).iMeterCount
            txLoadShort(s)
            For iMeter = 0 To s - 1
                l = gvaConsoles(iConsole).lMeterBus(iMeter)
                txLoadFullInteger(l)
            Next
        Next iConsole

        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)        'Calculate byte check sum
        txLoadShort(s)

        'tx_end_SendMultiCONSOLEDATA:
        b = &HFF
        txLoadByte(b)

        'Send out data
        SendtoSwitcher(gvbTXBuffer)

        'Display a status message
        Call DisplayActivity("Sent Single " & sName, gvsSwitcherLabel, True)


        Exit Sub

ErrHandler:
        Call ErrorMessage("Error Sending " & sName, "32KD Error")


    End Sub

    ''' <summary>
    ''' Sends bCount panel addresses starting at flat index bFirst. Each flat index is split into a
    ''' panel in gvaPorts and one of four addresses on it. An entry carries both numbers, the panel
    ''' state, and then the address type, state and alpha at width 32, followed by its channel,
    ''' trigger, console, remote-control, option, mix-minus, intercom and dim fields.
    ''' </summary>
    Public Sub SendRIOPanelConfig(ByVal iType As Short, ByVal bFirst As Byte, ByVal bCount As Byte)

        On Error GoTo ErrHandler

        Dim b As Byte
        Dim s As Short, s2 As Short, i As Byte, j As Byte
        Dim l As UInteger
        Dim sName As String = "Panel Configuration"
        Dim sLabel As String
        Dim bValue As Byte

        gvlTXCount = 0

        'tx_begin_SendMultiPANELDATA:
        bValue = &HE2
        txLoadByte(bValue)

        'iSystem and iMuxNumber
        txLoadShort(gvaLocalSystem.iSystemNumber)

        'iDeviceType/Number
        txLoadShort(gcNOTDEFINED)

        'iTableType
        txLoadShort(iType)

        'iFirst
        txLoadShort(bFirst)

        'iCount
        txLoadShort(bCount)

        ' bValue moves from the start byte to the alpha width 32 here, and is set to &HFF again
        ' before the frame is closed.
        bValue = 32
        For s = bFirst To bFirst + bCount - 1
            ' Flat index 9 gives panel 9 \ 4 = 2 and address 9 Mod 4 = 1; indexes 8 to 11 all fall
            ' on panel 2.
            i = s \ 4            'panel number
            txLoadByte(i)
            j = s Mod 4
            txLoadByte(j)
            ' The panel-level state is repeated in each of that panel's address entries.
            b = gvaPorts(i).bState
            txLoadByte(b)

            s2 = gvaPorts(i).Address(j).iType
            txLoadShort(s2)
            b = gvaPorts(i).Address(j).bState
            txLoadByte(b)

            sLabel = gvaPorts(i).Address(j).sPanelAlpha

            txLoadString(sLabel, bValue)

            l = gvaPorts(i).Address(j).lInChan
            txLoadFullInteger(l)

            l = gvaPorts(i).Address(j).lOutChan
            txLoadFullInteger(l)

            l = gvaPorts(i).Address(j).lBussChan
            txLoadFullInteger(l)

            l = gvaPorts(i).Address(j).lOpto
            txLoadFullInteger(l)

            'lRelay
            l = gvaPorts(i).Address(j).lRelay
            txLoadFullInteger(l)

            'lTrigger
            l = gvaPorts(i).Address(j).lTrigger
            txLoadFullInteger(l)

            l = gvaPorts(i).Address(j).lActive
            txLoadFullInteger(l)

            'lLocation
            l = gvaPorts(i).Address(j).lLocation
            txLoadFullInteger(l)

            'iInDisplayList
            s2 = gvaPorts(i).Address(j).iInDisplayList
            txLoadShort(s2)

            'iOutDisplayList
            s2 = gvaPorts(i).Address(j).iOutDisplayList
            txLoadShort(s2)

            'iButTemplate
            s2 = gvaPorts(i).Address(j).iButTemplate
            txLoadShort(s2)

            'lPanelOptions
            l = gvaPorts(i).Address(j).lAddressOptions
            txLoadFullInteger(l, False)

            'lConsole
            l = gvaPorts(i).Address(j).lConsole
            txLoadFullInteger(l)

            'lDeviceID
            l = gvaPorts(i).Address(j).lDeviceID
            txLoadFullInteger(l)

            'iRemoteControlType
            s2 = gvaPorts(i).Address(j).iRemoteControlType
            txLoadShort(s2)

            'lRemoteDeviceID
            l = gvaPorts(i).Address(j).lRemoteDeviceID
            txLoadFullInteger(l)

            'lRemoteConsole
            l = gvaPorts(i).Address(j).lRemoteConsole
            txLoadFullInteger(l)

            'lConsoleOptions
            l = gvaPorts(i).Address(j).lConsoleOptions
            txLoadFullInteger(l, False)

            'lMFDOptions
            l = gvaPorts(i).Address(j).lMFDOptions
            txLoadFullInteger(l, False)

            'lFaderDisableTrigger
            l = gvaPorts(i).Address(j).lFaderDisableTrigger
            txLoadFullInteger(l)

            'lExternalSwitcherIn
            l = gvaPorts(i).Address(j).lExternalSwitcherIn
            txLoadFullInteger(l)

            'lExternalSwitcherOut
            l = gvaPorts(i).Address(j).lExternalSwitcherOut
            txLoadFullInteger(l)

            'lMixMinusOn
            l = gvaPorts(i).Address(j).lMixMinusOn
            txLoadFullInteger(l)

            'lMixMinusOff
            l = gvaPorts(i).Address(j).lMixMinusOff
            txLoadFullInteger(l)

            'lIcomOptions
            l = gvaPorts(i).Address(j).lIcomOptions
            txLoadFullInteger(l, False)

            'iComDelayTime
            s2 = gvaPorts(i).Address(j).iComDelayTime
            txLoadShort(s2)

            'iDimValue
            s2 = gvaPorts(i).Address(j).iDimValue
            txLoadShort(s2)
        Next s

        l = gvlTXCount + 6
        txLoadInteger(l)

        s2 = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)        'Calculate byte check sum
        txLoadShort(s2)

        'tx_end_SendMultiPANELDATA:
        bValue = &HFF
        txLoadByte(bValue)

        'Send out data
        SendtoSwitcher(gvbTXBuffer)

        'Display a status message
        Call DisplayActivity("Sent Single " & sName, gvsSwitcherLabel, True)


        Exit Sub

ErrHandler:
        Call ErrorMessage("Error Sending " & sName, "32KD Error")


    End Sub

    ''' <summary>
    ''' Translates a legacy take into a &amp;HFE packet. It holds the take type, then the source and
    ''' destination as full channel numbers looked up in gvaLegacyInData and gvaLegacyOutData, then
    ''' optional gain and device fields selected by bits of iType.
    ''' </summary>
    Public Sub SendLegacyTakeCommandtoSwitcher(ByVal iType As Short, ByVal aCrosspointData As uLegacyAdvancedTake)

        On Error GoTo ErrHandler

        Dim b As Byte, s As Short
        Dim l As UInteger
        Dim sActivity As String
        Dim cx As New Channel
        Dim sError As String
        sActivity = "Take Command"
        gvlTXCount = 0
        b = &HFE
        txLoadByte(b)
        txLoadShort(gvaLocalSystem.iSystemNumber)    'iSystem and iMuxNumber
        txLoadShort(gcNOTDEFINED)                        'iDeviceType/Number
        txLoadShort(0)                             'SPARE
        txLoadShort(1)                             'spare and spare

        'Take type
        txLoadShort(iType)

        'iSource
        If aCrosspointData.iInput <= UBound(gvaLegacyInData) Then
            l = gvaLegacyInData(aCrosspointData.iInput).lFullChannel
        Else
            l = gcNOTDEFINED
        End If
        txLoadFullInteger(l)

        'iDest
        l = gvaLegacyOutData(aCrosspointData.iOutput).lFullChannel
        txLoadFullInteger(l)

        'iGain
        If iType And gcWITHGAIN Then
            ' Gain is present only when gcWITHGAIN of the take type is set, and the device block only
            ' when gcWITHMULTIGAIN is set, so the packet length depends on both bits.
            s = aCrosspointData.iGain
            txLoadShort(s)
        End If

        'DEVICE INFO
        If iType And gcWITHMULTIGAIN Then

            ' The device number is built as a type 30 channel on the local system from iDeviceID,
            ' and its FullNumber goes out as one value.
            cx.Channel = aCrosspointData.iDeviceID
            cx.Type = 30
            cx.System = CByte(gvaLocalSystem.iSystemNumber)     'Local Controlling system so state 0
            l = cx.FullNumber
            txLoadFullInteger(l)

            s = aCrosspointData.iAuxID
            s = gcNOTDEFINED
            txLoadShort(s)                       'iDeviceAuxID

            s = aCrosspointData.iTrim    'iDeviceTrim
            s = BIT10
            txLoadShort(s)

            s = aCrosspointData.iFader
            s = BIT10                                 'ForceTakeDestDevice
            txLoadShort(s)

            s = aCrosspointData.iAux    'iDeviceAux
            s = BIT10
            txLoadShort(s)

            s = aCrosspointData.iPan    'iDevicePan
            s = BIT10                      'LevelTakeLast TakeAddPrevCommand
            txLoadShort(s)
            l = aCrosspointData.bChannelConfig 'bDeviceLevels1
            txLoadFullInteger(l)
            l = aCrosspointData.bChannelConfig   'bDeviceLevels2 Options
            txLoadFullInteger(l)
            l = aCrosspointData.bChannelConfig   'bDeviceLevels3 MuteGPO
            txLoadFullInteger(l)

        End If

        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)      'Calculate byte check sum
        txLoadShort(s)
        b = &HFF
        txLoadByte(b)
        SendtoSwitcher(gvbTXBuffer)

        Exit Sub
ErrHandler:

        sError = "Error Sending " & sActivity
        Call ErrorMessage(sError, "32KD Error")
    End Sub

    ''' <summary>
    ''' Sends a legacy GPIO action as a &amp;HFD packet holding one full channel and a 3-bit action
    ''' value, both derived from iType. Bits 5 and 6 pick the table: when both are set it is a
    ''' trigger (type 30) from gvaLegacyTriggerData by iInput, otherwise a relay (type 40) from
    ''' gvaLegacyRelayData by iOutput.
    ''' </summary>
    Public Sub SendLegacyGPIOCommandtoSwitcher(ByVal iType As Short, ByVal iInput As Short, ByVal iOutput As Short)

        On Error GoTo ErrHandler

        Dim b As Byte, s As Short, s2 As Short, s3 As Short
        Dim l As UInteger
        Dim sActivity As String
        Dim cx As Channel
        Dim sError As String

        sActivity = "GPIO Command"
        ' For iType = &H6C (108): 108 >> 2 = 27, and 27 And 7 = 3 is the action. 108 >> 5 = 3, and
        ' 3 And 3 = 3 selects the trigger table.
        s2 = (iType >> 2) And &H7
        s3 = (iType >> 5) And &H3
        ' s only picks the table here and is overwritten by the checksum later.
        s = IIf(s3 = 3, 30S, 40S)
        If s = 40 Then
            l = gvaLegacyRelayData(iOutput).lFullChannel
        Else
            l = gvaLegacyTriggerData(iInput).lFullChannel
        End If

        gvlTXCount = 0
        b = &HFD
        txLoadByte(b)
        txLoadShort(gvaLocalSystem.iSystemNumber)  'iSystem and iMuxNumber
        txLoadShort(gcNOTDEFINED)                       'iDeviceType/Number
        txLoadShort(0)                            'Spare
        txLoadShort(1)                            'Spare and spare
        txLoadFullInteger(l)                      'iAlpha
        ' After the mask s2 lies between 0 and 7, so the narrowing to a byte cannot overflow.
        ' iType itself is not sent; only this value and the channel are.
        txLoadByte(s2)

        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)      'Calculate byte check sum
        txLoadShort(s)
        b = &HFF
        txLoadByte(b)
        SendtoSwitcher(gvbTXBuffer)        'Send out data

        Exit Sub

ErrHandler:

        sError = "Error Sending " & sActivity
        Call ErrorMessage(sError, "32KD Error")

    End Sub

    ''' <summary>
    ''' Maps a legacy gain change onto a &amp;HE3 packet. The legacy iStage picks the outgoing stage
    ''' number s, a source channel (plus a destination for stage 10) and a kind value s2. The packet
    ''' then carries s2, s, the gain and the source, plus the destination when s2 has bit 1 set.
    ''' </summary>
    Public Sub SendLegacyGainToSwitcher(ByVal aGain As uLegacyGainChange)

        On Error GoTo ErrHandler

        Dim b As Byte, s As Short, s2 As Short
        Dim lSource As UInteger, lDest As UInteger
        Dim l As UInteger
        Dim sActivity As String
        Dim cx As New Channel
        sActivity = "Gain Command"
        s = aGain.iStage

        ' Stage 1 stays 1 with its source from the input table. Stage 3 becomes 2 and stage 15
        ' stays 15, both taking the source from the output table. All three use kind 64.
        If s = 1 Then

            'No longer one-to-one mapping from Legacy Gain to SystemTalk Gain

            s = 1
            'iSource
            If aGain.iChan1 <= UBound(gvaLegacyInData) Then
                lSource = gvaLegacyInData(aGain.iChan1).lFullChannel
            End If

            s2 = 64

        ElseIf s = 3 Then

            s = 2
            'iSource
            If aGain.iChan1 <= UBound(gvaLegacyOutData) Then
                lSource = gvaLegacyOutData(aGain.iChan1).lFullChannel
            End If

            s2 = 64


        ElseIf s = 15 Then

            s = 15      'GAIN_CALL_HEADPHONE_ADJUST
            'iSource
            If aGain.iChan1 <= UBound(gvaLegacyOutData) Then
                lSource = gvaLegacyOutData(aGain.iChan1).lFullChannel
            End If

            s2 = 64

        ElseIf s = 10 Then

            ' Stage 10 takes its source from the outputs by iChan1 and its destination from the
            ' inputs by iChan2, with kind 66.
            s = 10
            'iSource
            If aGain.iChan2 <= UBound(gvaLegacyInData) Then
                lDest = gvaLegacyInData(aGain.iChan2).lFullChannel
            End If

            If aGain.iChan1 <= UBound(gvaLegacyOutData) Then
                lSource = gvaLegacyOutData(aGain.iChan1).lFullChannel
            End If

            s2 = 66
        ElseIf s = 20 Or s = 24 Then
            ' Stages 20 and 24 keep their number and treat iChan1 as a type 30 device on the local
            ' system with kind 65, but only when iChan1 is at most &H40 (64); above that s2 stays
            ' 0 and lSource stays 0.
            If aGain.iChan1 <= &H40 Then
                With cx

                    .Channel = aGain.iChan1
                    .System = CByte(gvaLocalSystem.iSystemNumber)   'local system, but no state field for gain changes.
                    .Type = 30

                    lSource = .FullNumber
                End With

                s2 = 65

            End If

        End If

        ' An unlisted stage leaves s2 and lSource at 0, and a channel index past its table leaves
        ' that channel at 0; in both cases the packet is still built and sent.
        gvlTXCount = 0
        b = &HE3
        txLoadByte(b)
        txLoadShort(gvaLocalSystem.iSystemNumber)  'iSystem and iMuxNumber
        txLoadShort(gcNOTDEFINED)               '                  iDeviceType/Number
        txLoadShort(0)                    '                  spare
        txLoadShort(1)                    '                  spare and spare
        txLoadShort(s2)
        txLoadShort(s)
        txLoadShort((aGain.iGain))
        txLoadFullInteger(lSource)

        ' Of the kinds set above, only 66 has bit 1 set (64 and 65 do not), so only stage 10 sends
        ' a destination.
        If s2 And 2 Then
            txLoadFullInteger(lDest)
        End If

        'End of command
        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)      'Calculate byte check sum
        txLoadShort(s)
        b = &HFF
        txLoadByte(b)
        SendtoSwitcher(gvbTXBuffer)        'Send out data

        Exit Sub

ErrHandler:
        Call ErrorMessage("Error Sending " & sActivity, "32KD Error")
    End Sub

    ''' <summary>
    ''' Sends a &amp;HD2 crosspoint modify for one device. The type comes first, then the device
    ''' number built as a type 30 channel on the local system, then one extra field by type: the
    ''' legacy source for 5, iOptions as a byte for 4 and 6, and nothing for other types.
    ''' </summary>
    Public Sub SendLegacyXpointModToSwitcher(ByVal iType As Short, ByVal iDeviceID As Short, ByVal iChannel As Short, ByVal iOptions As Short)

        On Error GoTo ErrHandler

        Dim b As Byte, s As Short
        Dim l As UInteger, lSource As UInteger
        Dim sActivity As String
        Dim cx As New Channel
        sActivity = "Source Change Command"


        ' The source is looked up on every call but only loaded when iType is 5; an index past the
        ' table leaves it at 0.
        If iChannel <= UBound(gvaLegacyInData) Then
            lSource = gvaLegacyInData(iChannel).lFullChannel
        End If

        gvlTXCount = 0
        b = &HD2
        txLoadByte(b)
        txLoadShort(gvaLocalSystem.iSystemNumber)    'iSystem and iMuxNumber
        txLoadShort(gcNOTDEFINED)                          'iDeviceType/Number
        txLoadShort(0)                               'SPARE
        txLoadShort(1)                                    'spare and spare
        txLoadShort(iType)

        cx.Channel = iDeviceID
        cx.Type = 30
        cx.System = CByte(gvaLocalSystem.iSystemNumber)
        l = cx.FullNumber
        txLoadFullInteger(l)

        If iType = 5 Then
            txLoadFullInteger(lSource)
        ElseIf iType = 6 Then
            ' CByte raises an error when iOptions is outside 0 to 255, which lands in ErrHandler
            ' before anything is sent.
            b = CByte(iOptions)
            txLoadByte(b)

        ElseIf iType = 4 Then
            b = CByte(iOptions)
            txLoadByte(b)
        End If

        l = gvlTXCount + 6
        txLoadInteger(l)

        s = GetByteCheckSum(gvbTXBuffer, gvlTXCount, 0)      'Calculate byte check sum
        txLoadShort(s)
        b = &HFF
        txLoadByte(b)
        SendtoSwitcher(gvbTXBuffer)

        Exit Sub

ErrHandler:
        Call ErrorMessage("Error Sending " & sActivity, "32KD Error")
    End Sub

End Module
