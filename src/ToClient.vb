Imports SocketTools
Imports Silver
Imports SASRReports
Imports NS = System.Net.Sockets
''' <summary>
''' Module of subs that each build one reply packet in a client's transmit buffer,
''' Clients(iIndex).bTxBuffer, and send it with SendtoSingleIP. Every sub follows the same sequence.
''' It zeroes lTXCount, then loads a command byte, the local system number and gcNOTDEFINED, then a
''' type word and the payload. It finishes with a length value, a checksum and a closing &amp;HFF
''' byte. Because all subs share one buffer and one counter per client, two builds for the same
''' iIndex must not interleave. Each build starts by zeroing the counter, which discards anything
''' loaded before.
''' </summary>
Module ToClient

 
  ''' <summary>
  ''' Builds the shortest packet in the module. It has no payload, just the command byte, two
  ''' gcNOTDEFINED words and the fixed word &amp;H64, followed by the usual length, checksum and end
  ''' byte.
  ''' </summary>
  Public Sub SendTypeRequest(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iShort As Short
  Dim lLong As Integer
  On Error GoTo sendTypeRequest_Error
  ' Zeroing the counter makes the loaders write from the start of the buffer. The length and
  ' checksum below are computed from this counter, so it has to be reset before anything is
  ' loaded.
  Clients(iIndex).lTXCount = 0
  bByte = &H81
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  iShort = &H64
  txClientLoadShort(iIndex, iShort)
  ' The length value is the buffer count so far plus 6. It is loaded before the checksum is taken,
  ' so the checksum computed next sees the length as part of the packet.
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  ' GetByteCheckSum is given the buffer, the current count and 0. Because it runs after the length
  ' is loaded and before the end byte, the checksum covers everything except itself and the &HFF
  ' that follows.
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  ' Sending is the last step. An error raised while loading jumps to the handler before anything
  ' goes out, so a half-built packet is never sent.
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
sendTypeRequest_Error:
 ' This sub reports under its own caption; the other subs in this module report "Error Sending"
 ' plus the table name held in sMessage.
 ErrorMessage("Error Sending Type Request", "IP Message Error")
 Exit Sub
End Sub
''' <summary>
''' Sends a table of alphas (channel number plus label) whose kind is chosen by iType. The header
''' carries the table type, the entry count and the label size, followed by one record per entry.
''' </summary>
Public Sub SendClientAlphas(ByVal iType As Short, ByVal iIndex As Short)
  Dim bByte As Byte
  Dim bAlphaSize As Byte
  Dim iShort As Short
  Dim iNumAlphas As Short
  Dim iChan As Short
  Dim iSystem As Short
  Dim lNumber As UInteger
  Dim vaAlphas As New List(Of uAlphas)
  Dim sString As String
  Dim sMessage As String
  On Error GoTo sendAlphas_Error
  ' The single-table types (&HA, &H14, &H1E, &H28, &H32, &H46, &H50) read a list and a count from
  ' the local system's global entries. The all and local types (&HF, &H19, &H23, &H2D, &H37, &H51,
  ' &HB, &H15) let GetAllAlphas fill vaAlphas and return the count.
  If iType = &HA Then
    sMessage = "Source Alpha Table"
    ' Entries of this list are only read below, never changed.
    vaAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).InAlphas
    ' The count comes from gvaSystems rather than from the list. If the list holds fewer entries,
    ' the indexing in the loop raises an error and the handler reports it instead of sending.
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &HF Then
    sMessage = "All Source Alpha Table"
    ' The loop below reads vaAlphas after this call, so it relies on GetAllAlphas having filled
    ' the list passed in. 15S selects the set, and the return value becomes the entry count sent
    ' in the header.
    iNumAlphas = GetAllAlphas(vaAlphas, 15S)
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H14 Then
    sMessage = "Destination Alpha Table"
    vaAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OutAlphas
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H19 Then
    sMessage = "All Destination Alpha Table"
    iNumAlphas = GetAllAlphas(vaAlphas, 25S)
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H1E Then
    sMessage = "Opto Alpha Table"
    vaAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OptoAlphas
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iOptoCount
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H23 Then
    sMessage = "All Opto Alpha Table"
    iNumAlphas = GetAllAlphas(vaAlphas, 35S)
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H28 Then
    sMessage = "Relay Alpha Table"
    vaAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).RelayAlphas
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iRelayCount
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H2D Then
    sMessage = "All Relay Alpha Table"
    iNumAlphas = GetAllAlphas(vaAlphas, 45S)
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H32 Then
    sMessage = "Trigger Alpha Table"
    vaAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).TriggerAlphas
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iTriggerCount
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H37 Then
    sMessage = "All Trigger Alpha Table"
    iNumAlphas = GetAllAlphas(vaAlphas, 55S)
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H46 Then
    sMessage = "Location Alpha Table"
    ' Location alphas come from a single global list rather than a per-system entry, and they use
    ' their own label size.
    vaAlphas = gvaLocationAlphas
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iLocationCount
    bAlphaSize = gcLOCATIONALPHASIZE
  ElseIf iType = &H50 Then
    sMessage = "Console Alpha Table"
    vaAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).ConsoleAlphas
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iConsoleAlphaCount
    ' Console tables use gcCONSOLEALPHASIZE, so their records differ in length from the source,
    ' destination, opto, relay and trigger tables.
    bAlphaSize = gcCONSOLEALPHASIZE
  ElseIf iType = &H51 Then
    sMessage = "All Console Alpha Table"
    iNumAlphas = GetAllAlphas(vaAlphas, 81S)
    bAlphaSize = gcCONSOLEALPHASIZE
  ElseIf iType = &HB Then
    sMessage = "Local Source Alpha Table"
    iNumAlphas = GetAllAlphas(vaAlphas, 11S)
    bAlphaSize = gcALPHASIZE
  ElseIf iType = &H15 Then
    sMessage = "Local Destination Alpha Table"
    iNumAlphas = GetAllAlphas(vaAlphas, 21S)
    bAlphaSize = gcALPHASIZE
  Else
    ' An unknown type leaves before the buffer is touched, so no packet is sent and no error is
    ' shown.
    sMessage = "Unknown Alpha Table (" & iType & ")"
    iNumAlphas = 444
    Exit Sub
  End If
  Clients(iIndex).lTXCount = 0
  bByte = &HFC
  txClientLoadByte(iIndex, bByte)
  ' Header order: system number, gcNOTDEFINED, the table type echoed back, then the entry count.
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, iType)
  txClientLoadShort(iIndex, iNumAlphas)
  ' Masking with &H7F keeps the size byte in 0 to 127. The string limit used in the loop is passed
  ' unmasked, so a size of 128 or more would be announced as a different value; for example 130
  ' (&H82) goes out as 2.
  bByte = bAlphaSize And &H7F
  txClientLoadByte(iIndex, bByte)
  ' When the count is 0 the loop body never runs and the packet holds only the header and trailer.
  ' Each record is the full channel number followed by the label loaded with bAlphaSize as its
  ' limit.
  For iChan = 0 To iNumAlphas - 1
    lNumber = vaAlphas(iChan).FullNumber
    txClientLoadFullInteger(iIndex, lNumber, True)
    sString = vaAlphas(iChan).Label
    txClientLoadString(iIndex, sString, bAlphaSize)
  Next iChan
  ' Same trailer as every sender here: length as count plus 6, checksum over all of it, then &HFF.
  lNumber = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lNumber)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
sendAlphas_Error:
  ' sMessage was set by the branch that matched, so the caption names the table that failed.
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends one link record per channel, either for the local system or for every system, depending on
''' iType.
''' </summary>
Public Sub SendClientLinks(ByVal iType As Short, ByVal iIndex As Short)
' This proc sends all the links for a particular type or for all types.  Types can be source or destination.
' iType is the type of alpha table to send.
' iIndex is the client tx buffer we are using
  Dim bByte As Byte
  Dim iNumAlphas As Short
  Dim iChan As Short
  Dim iChanLimit As Short
  Dim iSystem As Short
  Dim iSystemLimit As Short
  Dim iShort As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendLinks_Error
' Figure out what super set of data we are passing
  If iType = 0 Then
    ' Types 0 and 10 make one pass of the system loop starting at the local system number. Types 5
    ' and 15 walk systems 0 through 31 and take the header count from GetChannelCounts.
    sMessage = "Source Alpha Links"
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount
    iSystem = gvaLocalSystem.iSystemNumber
    ' iSystemLimit is a number of systems to visit, not an end index. The loop ends at iSystem
    ' plus iSystemLimit minus 1.
    iSystemLimit = 1
  ElseIf iType = 5 Then 'This is a call to send all local inputs
    sMessage = "All Source Alpha Links"
    iNumAlphas = GetChannelCounts(5S)
    iSystem = 0
    iSystemLimit = 32
  ElseIf iType = 10 Then
    sMessage = "Destination Alpha Links"
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount
    iSystem = gvaLocalSystem.iSystemNumber
    iSystemLimit = 1
  ElseIf iType = 15 Then
    sMessage = "All Destination Alpha Links"
    iNumAlphas = GetChannelCounts(15S)
    iSystem = 0
    iSystemLimit = 32
  Else
    sMessage = "Unknown Links (" & iType & ")"
    iSystem = gvaLocalSystem.iSystemNumber
    iSystemLimit = 0
    iNumAlphas = 0
    ' An unknown type exits before the buffer is reset, so nothing is sent.
    Exit Sub
  End If
  Clients(iIndex).lTXCount = 0
  bByte = &HF8
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, iType)
  ' The loop below does not use this count. It walks each system's own channel count, so the
  ' header value and the number of records come from different sources.
  txClientLoadShort(iIndex, iNumAlphas)
' Now lets load the data
  For iSystem = iSystem To iSystem + (iSystemLimit - 1)
    If iType = 0 Or iType = 5 Then
      ' iChanLimit is set again for every system. Every type that reaches this loop matches one of
      ' these two branches.
      iChanLimit = gvaSystems(iSystem).iInputChannelCount
    ElseIf iType = 10 Or iType = 15 Then
      iChanLimit = gvaSystems(iSystem).iOutputChannelCount
    End If
    For iChan = 0 To iChanLimit - 1
      If iType = 0 Or iType = 5 Then
        ' Each record is the system number, the channel number and the link byte. Carrying the
        ' system in every record lets entries from different systems be told apart in the
        ' all-systems form.
        txClientLoadByte(iIndex, iSystem)
        txClientLoadShort(iIndex, iChan)
        ' Inputs read InChanInfo and outputs read OutChanInfo of the system being visited, not the
        ' local channel tables.
        bByte = gvaSystems(iSystem).InChanInfo(iChan).bLink
        txClientLoadByte(iIndex, bByte)
      ElseIf iType = 10 Or iType = 15 Then
        txClientLoadByte(iIndex, iSystem)
        txClientLoadShort(iIndex, iChan)
        bByte = gvaSystems(iSystem).OutChanInfo(iChan).bLink
        txClientLoadByte(iIndex, bByte)
      End If
    Next iChan
  Next iSystem
' Now lets wrap the packet up
  lLong = Clients(iIndex).lTXCount + 6
  ' Trailer as in the other senders; it is built once after all systems are loaded, so the whole
  ' set goes out in one packet.
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendLinks_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the basic per-channel configuration for every local input (type 0) or output (type 1) in a
''' single packet.
''' </summary>
Public Sub SendClientChannelConfig(ByVal iType As Short, ByVal iIndex As Short)
' This sub send the entire config for an input/ouptput.  It is is not all inclusive.  It's just the basic
' Variables in the structure.  If you need a specific configuration change then you need to send a special
' packet to do that.  Doing this globaly slows down the world.
  Dim bByte As Byte
  Dim bLimit As Byte
  Dim iShort As Short
  Dim iNumAlphas As Short
  Dim iChan As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendChannelConfig_Error
' Figure out what super set of data we are passing
  If iType = 0 Then
    sMessage = "Source Channel Info"
    ' The count comes from gvaSystems while the data comes from gvaInChanInfo. That table must
    ' hold at least this many entries, or the loop raises an error and nothing is sent.
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount
  ElseIf iType = 1 Then
    sMessage = "Destination Channel Info"
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount
  Else
    sMessage = "Unknown Channel Info (" & iType & ")"
    ' An unknown type exits before the buffer is reset.
    Exit Sub
  End If
  ' iShort is cleared because it is sent as the start-index word in the header, ahead of the
  ' channel count.
  sString = ""
  iShort = 0
  Clients(iIndex).lTXCount = 0
  bByte = &HD3
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, iType)
  txClientLoadShort(iIndex, iShort)
  txClientLoadShort(iIndex, iNumAlphas)
  ' 128 goes out in the header as a word and is also the limit applied to every channel's notes
  ' string.
  bLimit = 128
  txClientLoadShort(iIndex, bLimit)
  ' Each record starts with the notes string, followed by fields that differ between input and
  ' output records.
  For iChan = 0 To iNumAlphas - 1
    If iType = 0 Then ' This will send the source config.
      sString = gvaInChanInfo(iChan).sChannelNotes
    ElseIf iType = 1 Then ' This part sends the destination config.
      sString = gvaOutChanInfo(iChan).sChannelNotes
    End If
    txClientLoadString(iIndex, sString, bLimit)
    If iType = 0 Then
      ' Input record order: link byte, sample-rate conversion byte, location, type, options, IFB
      ' channel, mix-minus slave out, the associated opto and relay channels, silence-detect
      ' settings, and the remote-system channel and options.
      bByte = gvaInChanInfo(iChan).bLink
      txClientLoadByte(iIndex, bByte)
      bByte = gvaInChanInfo(iChan).bSampleRateConversion
      txClientLoadByte(iIndex, bByte)
      lLong = gvaInChanInfo(iChan).lLocation
      txClientLoadFullInteger(iIndex, lLong, True)
      iShort = gvaInChanInfo(iChan).iType
      txClientLoadShort(iIndex, iShort)
      lLong = gvaInChanInfo(iChan).lOptions
      ' Option-type values use False as the last argument here, while channel and device
      ' references use True.
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaInChanInfo(iChan).lIFBChan
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).MixMinus.lSlaveOut
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).lAssocOptoOn
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).lAssocOptoOff
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).lAssocOptoCueOn
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).lAssocOptoOffLED
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).lAssocOptoCough
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).lAssocRelayOn
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).lAssocRelayOff
      txClientLoadFullInteger(iIndex, lLong, True)
      iShort = gvaInChanInfo(iChan).SilenceDetect.iThreshold
      txClientLoadShort(iIndex, iShort)
      iShort = gvaInChanInfo(iChan).SilenceDetect.iTimeIn
      txClientLoadShort(iIndex, iShort)
      iShort = gvaInChanInfo(iChan).SilenceDetect.iTimeOut
      txClientLoadShort(iIndex, iShort)
      lLong = gvaInChanInfo(iChan).SilenceDetect.lSilenceOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaInChanInfo(iChan).SilenceDetect.lSilenceDevice
      txClientLoadFullInteger(iIndex, lLong, True)
      iShort = gvaInChanInfo(iChan).SilenceDetect.iPeakThreshold
      txClientLoadShort(iIndex, iShort)
      iShort = gvaInChanInfo(iChan).SilenceDetect.iHoldTime
      txClientLoadShort(iIndex, iShort)
      iShort = gvaInChanInfo(iChan).SilenceDetect.iHoldTime
      txClientLoadShort(iIndex, iShort)
      lLong = gvaInChanInfo(iChan).SilenceDetect.lPeakOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaInChanInfo(iChan).SilenceDetect.lPeakDevice
      txClientLoadFullInteger(iIndex, lLong, True)
      ' Only input records carry the remote-system fields. Output records end at the peak device,
      ' so the two record layouts have different lengths.
      lLong = gvaInChanInfo(iChan).RemoteSystem.lRemoteChannel
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iChan).RemoteSystem.lOptions
      txClientLoadFullInteger(iIndex, lLong, False)
    ElseIf iType = 1 Then
      ' Output record order: link byte, location, bus type, options, mix-minus options and master
      ' out, mute options and device, then the same silence and peak block as the inputs.
      bByte = gvaOutChanInfo(iChan).bLink
      txClientLoadByte(iIndex, bByte)
      lLong = gvaOutChanInfo(iChan).lLocation
      txClientLoadFullInteger(iIndex, lLong, True)
      iShort = gvaOutChanInfo(iChan).iBusType
      txClientLoadShort(iIndex, iShort)
      lLong = gvaOutChanInfo(iChan).lOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaOutChanInfo(iChan).MixMinus.lOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaOutChanInfo(iChan).MixMinus.lMasterOut
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaOutChanInfo(iChan).Mutes.lOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaOutChanInfo(iChan).Mutes.lMuteDevice
      txClientLoadFullInteger(iIndex, lLong, True)
      iShort = gvaOutChanInfo(iChan).SilenceDetect.iThreshold
      txClientLoadShort(iIndex, iShort)
      iShort = gvaOutChanInfo(iChan).SilenceDetect.iTimeIn
      txClientLoadShort(iIndex, iShort)
      iShort = gvaOutChanInfo(iChan).SilenceDetect.iTimeOut
      txClientLoadShort(iIndex, iShort)
      lLong = gvaOutChanInfo(iChan).SilenceDetect.lSilenceOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaOutChanInfo(iChan).SilenceDetect.lSilenceDevice
      txClientLoadFullInteger(iIndex, lLong, True)
      iShort = gvaOutChanInfo(iChan).SilenceDetect.iPeakThreshold
      txClientLoadShort(iIndex, iShort)
      iShort = gvaOutChanInfo(iChan).SilenceDetect.iHoldTime
      txClientLoadShort(iIndex, iShort)
      iShort = gvaOutChanInfo(iChan).SilenceDetect.iHoldTime
      txClientLoadShort(iIndex, iShort)
      lLong = gvaOutChanInfo(iChan).SilenceDetect.lPeakOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaOutChanInfo(iChan).SilenceDetect.lPeakDevice
      txClientLoadFullInteger(iIndex, lLong, True)
    End If
  Next iChan
' Now lets wrap the packet up
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendChannelConfig_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the local system's identity, the device counts and one record per installed device.
''' </summary>
Public Sub SendClientSystemDescription(ByVal iType As Short, ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iDevice As Short
  Dim iDeviceCount As Short
  Dim iShort As Short
  Dim iLimit As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendSystemDescription_Error
  sMessage = "System Description"
  Clients(iIndex).lTXCount = 0
  bByte = &HDF
  txClientLoadByte(iIndex, bByte)
  ' The local system number is loaded twice, then a 0 word, then the system type.
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  iShort = 0
  txClientLoadShort(iIndex, iShort)
  iShort = gvaLocalSystem.iType
  txClientLoadShort(iIndex, iShort)
  ' Each string goes out as its length word followed by the string, loaded with that same length
  ' as its limit. An empty or unset alpha therefore produces a length of 0 and no characters.
  iLimit = Len(gvaLocalSystem.sAlpha)
  txClientLoadShort(iIndex, iLimit)
  sString = gvaLocalSystem.sAlpha
  txClientLoadString(iIndex, sString, iLimit)
' Version
  iLimit = Len(gvaLocalSystem.sVersion)
  txClientLoadShort(iIndex, iLimit)
  sString = gvaLocalSystem.sVersion
  txClientLoadString(iIndex, sString, iLimit)
' MAC
  iLimit = Len(gvaLocalSystem.sMacAddress)
  txClientLoadShort(iIndex, iLimit)
  sString = gvaLocalSystem.sMacAddress
  txClientLoadString(iIndex, sString, iLimit)
' Dev Count
  iShort = gvaLocalSystem.iLocalInputCount
  txClientLoadShort(iIndex, iShort)
  iShort = gvaLocalSystem.iLocalOutputCount
  txClientLoadShort(iIndex, iShort)
  iShort = gvaLocalSystem.iLocalOptoCount
  txClientLoadShort(iIndex, iShort)
  iShort = gvaLocalSystem.iLocalRelayCount
  txClientLoadShort(iIndex, iShort)
  iShort = gvaLocalSystem.iLocalTriggerCount
  txClientLoadShort(iIndex, iShort)
  iShort = gvaLocalSystem.iDeviceIDCount
  txClientLoadShort(iIndex, iShort)
  ' The device count is both sent and used as the loop bound, so the header always matches the
  ' number of device records.
  iDeviceCount = gvaLocalSystem.iDeviceCount
  txClientLoadShort(iIndex, iDeviceCount)
  ' 128 is sent as a word and then used as the limit for every device's version string.
  iLimit = 128
  txClientLoadShort(iIndex, iLimit)
  For iDevice = 0 To iDeviceCount - 1
    ' The valid flag becomes a 1 or 0 byte. Each record is that byte, then device, version and
    ' type words, then the version string.
    bByte = IIf(gvaLocalSystem.Devices(iDevice).tValid, 1, 0)
    txClientLoadByte(iIndex, bByte)
    iShort = gvaLocalSystem.Devices(iDevice).iDevice
    txClientLoadShort(iIndex, iShort)
    iShort = gvaLocalSystem.Devices(iDevice).iVersion
    txClientLoadShort(iIndex, iShort)
    iShort = gvaLocalSystem.Devices(iDevice).iType
    txClientLoadShort(iIndex, iShort)
    sString = gvaLocalSystem.Devices(iDevice).sVersion
    txClientLoadString(iIndex, sString, iLimit)
  Next iDevice
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendSystemDescription_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the configuration of a fixed block of 45 panel addresses, each spread over four addresses
''' per port.
''' </summary>
Public Sub SendClientPanelConfiguration(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim bPort As Byte
  Dim bAddress As Byte
  Dim iShort As Short
  Dim iPort As Short
  Dim iAddress As Short
  Dim iNumberOfAddresses As Short
  Dim iMaxAlphaSize As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendPanelConfiguration_Error
  sMessage = "Panel Configuration"
' create the command
  Clients(iIndex).lTXCount = 0
  bByte = &HE2
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  iShort = 0
  txClientLoadShort(iIndex, iShort)
  ' Address numbering starts at iPort, which is 0 and also sent in the header as the first
  ' address.
  iPort = 0
  txClientLoadShort(iIndex, iPort)
  ' 45 records are always sent, whatever the number of configured ports.
  iNumberOfAddresses = 45
  txClientLoadShort(iIndex, iNumberOfAddresses)
  iMaxAlphaSize = 32
  For iAddress = iPort To iPort + iNumberOfAddresses - 1
    ' Integer division and Mod split the running address into a port and a slot of four. For
    ' example, address 13 gives port 3, address 1, and the last address, 44, gives port 11,
    ' address 0.
    bPort = iAddress \ 4
    txClientLoadByte(iIndex, bPort)
    bAddress = iAddress Mod 4
    txClientLoadByte(iIndex, bAddress)
    ' The port's state byte and type word are repeated in each of its address records rather than
    ' sent once per port.
    bByte = gvaPorts(bPort).bState
    txClientLoadByte(iIndex, bByte)
    iShort = gvaPorts(bPort).iType
    txClientLoadShort(iIndex, iShort)
    bByte = gvaPorts(bPort).Address(bAddress).bState
    txClientLoadByte(iIndex, bByte)
    sString = gvaPorts(bPort).Address(bAddress).sPanelAlpha
    ' The 32-character label limit is not written into the packet; only this code fixes it.
    txClientLoadString(iIndex, sString, iMaxAlphaSize)
    ' The remaining fields follow in fixed order: channel, bus, GPIO, location and device
    ' references, display lists, template, options, remote and console settings, switcher and
    ' mix-minus channels, intercom options, delay and dim value.
    lLong = gvaPorts(bPort).Address(bAddress).lInChan
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lOutChan
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lBussChan
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lOpto
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lRelay
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lTrigger
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lActive
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lLocation
    txClientLoadFullInteger(iIndex, lLong, True)
    iShort = gvaPorts(bPort).Address(bAddress).iInDisplayList
    txClientLoadShort(iIndex, iShort)
    iShort = gvaPorts(bPort).Address(bAddress).iOutDisplayList
    txClientLoadShort(iIndex, iShort)
    iShort = gvaPorts(bPort).Address(bAddress).iButTemplate
    txClientLoadShort(iIndex, iShort)
    lLong = gvaPorts(bPort).Address(bAddress).lAddressOptions
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaPorts(bPort).Address(bAddress).lConsole
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lDeviceID
    txClientLoadFullInteger(iIndex, lLong, True)
    iShort = gvaPorts(bPort).Address(bAddress).iRemoteControlType
    txClientLoadShort(iIndex, iShort)
    lLong = gvaPorts(bPort).Address(bAddress).lRemoteDeviceID
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lRemoteConsole
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lConsoleOptions
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaPorts(bPort).Address(bAddress).lMFDOptions
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaPorts(bPort).Address(bAddress).lFaderDisableTrigger
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lExternalSwitcherIn
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lExternalSwitcherOut
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lMixMinusOn
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lMixMinusOff
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaPorts(bPort).Address(bAddress).lIcomOptions
    txClientLoadFullInteger(iIndex, lLong, False)
    iShort = gvaPorts(bPort).Address(bAddress).iComDelayTime
    txClientLoadShort(iIndex, iShort)
    iShort = gvaPorts(bPort).Address(bAddress).iDimValue
    txClientLoadShort(iIndex, iShort)
  Next iAddress
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendPanelConfiguration_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the status of 16 ports with four addresses each, a fixed 64 records.
''' </summary>
Public Sub SendClientPanelStatus(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim bPort As Byte
  Dim bAddress As Byte
  Dim iShort As Short
  Dim iPort As Short
  Dim iAddress As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendPanelStatus_Error
  sMessage = "Panel Status"
' create the command
  Clients(iIndex).lTXCount = 0
  bByte = &HE1
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  iShort = 0
  txClientLoadShort(iIndex, iShort)
  ' The 32 matches the limit used for each version string below. The 16 matches the number of
  ' ports in the loop.
  bByte = 32
  txClientLoadByte(iIndex, bByte)
  bByte = 16
  txClientLoadByte(iIndex, bByte)
  ' Every port is sent whether or not it is in use, so the packet length does not depend on
  ' configuration.
  For iPort = 0 To 15
    ' The 4 sent before each port matches the address loop that follows.
    bByte = 4
    txClientLoadByte(iIndex, bByte)
    For iAddress = 0 To 3
      bByte = gvaPortStatus(iPort).AddressStatus(iAddress).bStatus
      txClientLoadByte(iIndex, bByte)
      iShort = gvaPortStatus(iPort).AddressStatus(iAddress).iType
      txClientLoadShort(iIndex, iShort)
      sString = gvaPortStatus(iPort).AddressStatus(iAddress).sVersion
      ' Each address record is a status byte, a type word and the version string limited to 32.
      txClientLoadString(iIndex, sString, 32)
    Next iAddress
  Next iPort
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendPanelStatus_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the layout of the local system's six slots.
''' </summary>
Public Sub SendClientSlotConfig(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iSlot As Short
  Dim iShort As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendSlotConfig_Error
  sMessage = "Panel Status"
' create the command
  Clients(iIndex).lTXCount = 0
  bByte = &HE0
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  ' Type word 1, then 0 and 6 sent as words even though they are held in a byte. The 6 matches the
  ' slot loop.
  iShort = 1
  txClientLoadShort(iIndex, iShort)
  bByte = 0
  txClientLoadShort(iIndex, bByte)
  bByte = 6
  txClientLoadShort(iIndex, bByte)
  ' Always six slots. Each record holds the first input and output channel, options, the input and
  ' output counts, and the slot type.
  For iSlot = 0 To 5
    iShort = gvaLocalSystem.Slots(iSlot).iFirstInChan
    txClientLoadShort(iIndex, iShort)
    iShort = gvaLocalSystem.Slots(iSlot).iFirstOutChan
    txClientLoadShort(iIndex, iShort)
    lLong = gvaLocalSystem.Slots(iSlot).lOptions
    txClientLoadFullInteger(iIndex, lLong, True)
    iShort = gvaLocalSystem.Slots(iSlot).iInChanCount
    txClientLoadShort(iIndex, iShort)
    iShort = gvaLocalSystem.Slots(iSlot).iOutChanCount
    txClientLoadShort(iIndex, iShort)
    lLong = gvaLocalSystem.Slots(iSlot).lType
    txClientLoadFullInteger(iIndex, lLong, True)
  Next iSlot
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendSlotConfig_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends every console's label, settings and meter list in a single packet.
''' </summary>
Public Sub SendClientConsoleConfiguration(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iShort As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim iStartIndex As Short
  Dim iConsole As Short
  Dim iConsoleCount As Short
  Dim iConsoleNumber As Short
  Dim iMeter As Short
  Dim iAlphaSize As Short
  Dim sMessage As String
  On Error GoTo SendConsoleConfiguration_Error
  sMessage = "Console Configuration"
' create the command
  Clients(iIndex).lTXCount = 0
  bByte = &HDA
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
' Get data ready
  iConsoleNumber = 0
  txClientLoadShort(iIndex, iConsoleNumber)
  iStartIndex = 0
  txClientLoadShort(iIndex, iStartIndex)
  ' The count is gcMAXCONSOLES, so all console slots are sent regardless of how many are in use.
  iConsoleCount = gcMAXCONSOLES
  txClientLoadShort(iIndex, iConsoleCount)
  ' The label size is not written into the packet; it is only used as the string limit.
  iAlphaSize = gcCONSOLEALPHASIZE
  For iConsole = iStartIndex To iStartIndex + iConsoleCount - 1
    ' Labels come from the local system's console alpha list at the same index as gvaConsoles, so
    ' both tables must have at least gcMAXCONSOLES entries.
    sString = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).ConsoleAlphas(iConsole).Label
    txClientLoadString(iIndex, sString, iAlphaSize)
    iConsoleNumber = gvaConsoles(iConsole).iDimValue
    txClientLoadShort(iIndex, iConsoleNumber)
    lLong = gvaConsoles(iConsole).lLocation
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lOptions
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaConsoles(iConsole).lMic
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lMonitorbus
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lTalkbackBus
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lCueBus
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lCueMasterBus
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lHeadphonesBus
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lHeadphonesMasterBus
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lTimerStart
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lTimerStop
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaConsoles(iConsole).lTimerReset
    txClientLoadFullInteger(iIndex, lLong, True)
    ' Each console record ends with a variable-length list: its meter count, then that many meter
    ' bus channels. The records therefore differ in length.
    iConsoleNumber = gvaConsoles(iConsole).iMeterCount
    txClientLoadShort(iIndex, iConsoleNumber)
    ' The loop bound is read once at entry. A meter count of 0 sends no bus entries.
    For iMeter = 0 To iConsoleNumber - 1
      lLong = gvaConsoles(iConsole).lMeterBus(iMeter)
      txClientLoadFullInteger(iIndex, lLong, True)
    Next iMeter
  Next iConsole
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  ' The checksum reuses the scratch variable, which by now holds nothing needed.
  iConsoleNumber = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iConsoleNumber)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendConsoleConfiguration_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the crosspoint state of every local output, including the audit trail kept for each
''' crosspoint.
''' </summary>
Public Sub SendClientCrosspointMap(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim bSourceCount As Byte
  Dim iShort As Short
  Dim iProgress As Short
  Dim iChan As Short
  Dim iDest As Short
  Dim iSource As Short
  Dim iLimit As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendCrosspointMap_Error
  sMessage = "Crosspoint Map"
' create the command
  Clients(iIndex).lTXCount = 0
  bByte = &HFE
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  iShort = 0
  txClientLoadShort(iIndex, iShort)
' Figure out how many channel we have
  iLimit = gvaLocalSystem.iLocalOutputCount
  txClientLoadShort(iIndex, iLimit)
  For iDest = 0 To iLimit - 1
    ' Each destination starts with its channel number, a 0 byte and the source-slot count.
    lLong = gvaCrosspoint.Out(iDest).lChannel
    txClientLoadFullInteger(iIndex, lLong, True)
    bByte = 0
    txClientLoadByte(iIndex, bByte)
    ' Always two source slots, matching the first index of the Crosspoint array.
    bSourceCount = 2
    txClientLoadByte(iIndex, bSourceCount)
    For iSource = 0 To bSourceCount - 1
      ' The sum count for the slot is widened to a word, sent, and used as the bound for its
      ' records. A count of 0 sends the word and nothing else. For example, counts 3 and 0 give
      ' three records under one output.
      iShort = gvaCrosspoint.Out(iDest).bSumCount(iSource)
      txClientLoadShort(iIndex, iShort)
      For iChan = 0 To iShort - 1
        ' Record order: source, device ID, aux ID, gain, then audit origin, system, frame, slot,
        ' port, address, button, IP address and port, and the timestamp from year down to second.
        ' iProgress is only scratch here.
        lLong = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).lSource
        txClientLoadFullInteger(iIndex, lLong, True)
        lLong = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).lDeviceID
        txClientLoadFullInteger(iIndex, lLong, True)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).iAuxID
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).iGain
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.iOrigin
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.iSysID
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.iFrame
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.iSlot
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.iPort
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.iAddress
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.iButton
        txClientLoadShort(iIndex, iProgress)
        lLong = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.lIPAddress
        txClientLoadFullInteger(iIndex, lLong, True)
        lLong = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.lIPPort
        txClientLoadFullInteger(iIndex, lLong, True)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.Time.iYear
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.Time.iMonth
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.Time.iDay
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.Time.iHour
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.Time.iMinute
        txClientLoadShort(iIndex, iProgress)
        iProgress = gvaCrosspoint.Out(iDest).Crosspoint(iSource, iChan).AuditInfo.Time.iSecond
        txClientLoadShort(iIndex, iProgress)
      Next iChan
    Next iSource
  Next iDest
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendCrosspointMap_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends either the live state or the configuration of the local optos, relays or triggers, chosen
''' by iType.
''' </summary>
Public Sub SendClientGPIO(ByVal iType As Short, ByVal iIndex As Short)
  Dim bByte As Byte
  Dim bChanType As Byte
  Dim iShort As Short
  Dim iIOLimit As Short
  Dim iChan As Short
  Dim iSize As Short
  ' These one-element arrays are replaced by a global array in the branch that matches. Array
  ' assignment shares the array, so the loop reads the global data directly.
  Dim vaStateArray(0) As Short
  Dim vaConfigArray(0) As uGPIOConfig
  Dim xChannel As New Channel
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendGPIO_Error
' Figure out what the input type is
  If iType = 1 Then
    ' Type 1 and any unknown type leave before the buffer is touched, so no packet is sent.
    sMessage = "GPIO "
    Exit Sub
  ElseIf iType = 10 Then
    ' Types 10 to 12 send states; 15 to 17 send configurations. bChanType is used only when
    ' building the channel numbers for state records.
    sMessage = "Opto State"
    vaStateArray = gviOptoState
    iIOLimit = gvaLocalSystem.iLocalOptoCount
    bChanType = gcOPTOTYPE
  ElseIf iType = 11 Then
    sMessage = "Relay State"
    vaStateArray = gviRelayState
    iIOLimit = gvaLocalSystem.iLocalRelayCount
    bChanType = gcRELAYTYPE
  ElseIf iType = 12 Then
    sMessage = "Trigger State"
    vaStateArray = gviTriggerState
    iIOLimit = gvaLocalSystem.iLocalTriggerCount
    bChanType = gcTRIGGERTYPE
  ElseIf iType = 15 Then
    sMessage = "Opto Configuration"
    vaConfigArray = gvaOptoConfig
    iIOLimit = gvaLocalSystem.iLocalOptoCount
    bChanType = gcOPTOTYPE
  ElseIf iType = 16 Then
    sMessage = "Relay Configuration"
    vaConfigArray = gvaRelayConfig
    iIOLimit = gvaLocalSystem.iLocalRelayCount
    bChanType = gcRELAYTYPE
  ElseIf iType = 17 Then
    sMessage = "Trigger Configuration"
    vaConfigArray = gvaTriggerConfig
    iIOLimit = gvaLocalSystem.iLocalTriggerCount
    bChanType = gcTRIGGERTYPE
  Else
    sMessage = "GPIO "
    Exit Sub
  End If
  Clients(iIndex).lTXCount = 0
  bByte = &HFD
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, iType)
  ' State packets carry just the count. Configuration packets carry a 0 start index, the count and
  ' the 128 note limit.
  If iType < 15 Then
    txClientLoadShort(iIndex, iIOLimit)
  Else
    txClientLoadShort(iIndex, 0)
    txClientLoadShort(iIndex, iIOLimit)
    iSize = 128
    txClientLoadShort(iIndex, iSize)
  End If
  ' The loop bound is the local count for the chosen kind, so the selected global array must be at
  ' least that long.
  For iChan = 0 To iIOLimit - 1
    If iType < 15 Then
      ' One Channel object is refilled for each state record. Its FullNumber is read only after
      ' System, Channel and Type are all set.
      xChannel.System = gvaLocalSystem.iSystemNumber
      xChannel.Channel = iChan
      xChannel.Type = bChanType
      lLong = xChannel.FullNumber
      txClientLoadFullInteger(iIndex, lLong, True)
      ' Each state record is the full channel number and the state word for that index.
      iShort = vaStateArray(iChan)
      txClientLoadShort(iIndex, iShort)
    Else
      ' Each configuration record is the in, out and slave channels, the control word and the note
      ' limited to 128.
      lLong = vaConfigArray(iChan).lInChannel
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = vaConfigArray(iChan).lOutChannel
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = vaConfigArray(iChan).lSlave
      txClientLoadFullInteger(iIndex, lLong, True)
      iShort = vaConfigArray(iChan).iControl
      txClientLoadShort(iIndex, iShort)
      sString = vaConfigArray(iChan).sNote
      txClientLoadString(iIndex, sString, iSize)
    End If
  Next iChan
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendGPIO_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends all 64 button templates, each with its alpha and 64 button definitions, in one packet.
''' </summary>
Public Sub SendClientButtons(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iShort As Short
  Dim iItemLoop As Short
  Dim iIndexPass As Short
  Dim iBlankLoop As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendButtons_Error
  sMessage = "Buttons"
' create the command
  Clients(iIndex).lTXCount = 0
  bByte = &HFB
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  iShort = 0
  txClientLoadShort(iIndex, iShort)
  txClientLoadShort(iIndex, 0) 'This is just a place holder because the index usually is used in a subsequent group of data.
  ' 64 goes into the header as the template count.
  iIndexPass = 64
  txClientLoadShort(iIndex, iIndexPass)
  ' 32 is sent as the label size. bByte keeps this value through both loops and serves as the
  ' string limit, since it is not reassigned until the trailer.
  bByte = 32
  txClientLoadByte(iIndex, bByte)
' OK, Send some Alphas
  For iItemLoop = 0 To iIndexPass - 1
    sString = gvsTemplateAlphas(iItemLoop)
    txClientLoadString(iIndex, sString, bByte)
    For iIndexPass = 0 To 63
      ' Button record order: primary, secondary and tally types, options, two item channels, tally
      ' channel, then the group item list.
      iShort = gvaSwitcherButtons(iItemLoop, iIndexPass).iPrimaryType
      txClientLoadShort(iIndex, iShort)
      iShort = gvaSwitcherButtons(iItemLoop, iIndexPass).iSecondaryType
      txClientLoadShort(iIndex, iShort)
      iShort = gvaSwitcherButtons(iItemLoop, iIndexPass).iTallyType
      txClientLoadShort(iIndex, iShort)
      lLong = gvaSwitcherButtons(iItemLoop, iIndexPass).lOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaSwitcherButtons(iItemLoop, iIndexPass).lItem1
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaSwitcherButtons(iItemLoop, iIndexPass).lItem2
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaSwitcherButtons(iItemLoop, iIndexPass).lTallyChannel
      txClientLoadFullInteger(iIndex, lLong, True)
      ' The group count is sent and then bounds the item list, so button records vary in length. A
      ' count of 0 sends only the count.
      iShort = gvaSwitcherButtons(iItemLoop, iIndexPass).GroupItems.iCount
      txClientLoadShort(iIndex, iShort)
      For iBlankLoop = 0 To iShort - 1
        lLong = gvaSwitcherButtons(iItemLoop, iIndexPass).GroupItems.lItem(iBlankLoop)
        txClientLoadFullInteger(iIndex, lLong, True)
      Next iBlankLoop
    Next iIndexPass
  Next iItemLoop
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendButtons_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the input (type 0) or output (type 10) display lists with their labels and members.
''' </summary>
Public Sub SendClientDisplayLists(ByVal iType As Short, ByVal iIndex As Short)
  Dim bByte As Byte
  Dim bSize As Byte
  Dim iNumAlphas As Short
  Dim iChan As Short
  Dim iCount As Short
  Dim iShort As Short
  Dim iVal As UInteger
  Dim iItem As Short
  Dim sName As String
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendDispList_Error
  sName = ""
' Figure out what super set of data we are passing
  If iType = 0 Then
    sMessage = "Input Display Lists"
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount
  ElseIf iType = 10 Then
    sMessage = "Output Display Lists"
    iNumAlphas = gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount
  Else
    sMessage = "Unknown Display Lists (" & iType & ")"
    iNumAlphas = 0
    ' An unknown type exits before the buffer is reset, so nothing is sent.
    Exit Sub
  End If
  Clients(iIndex).lTXCount = 0
  bByte = &HF0
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, iType)
  ' iItem goes out as the start index 0. It is then reused as the inner loop variable, which is
  ' harmless because the outer loop bounds were read at entry.
  iItem = 0
  txClientLoadShort(iIndex, iItem)
  ' The header always states 64 lists, so entries 0 to 63 of the chosen table are sent whatever
  ' the channel count.
  iNumAlphas = 64
  txClientLoadShort(iIndex, iNumAlphas)
  ' Each list label is limited to 16, and that size is sent as a byte.
  bSize = 16
  txClientLoadByte(iIndex, bSize)
  For iChan = iItem To iItem + iNumAlphas - 1
    If iType = 0 Then ' This will send the source config.
      sName = gvaInDispList(iChan).sLabel
      iShort = gvaInDispList(iChan).iOptions
      iCount = gvaInDispList(iChan).iCount
    ElseIf iType = 10 Then ' This part sends the destination config.
      sName = gvaOutDispList(iChan).sLabel
      iShort = gvaOutDispList(iChan).iOptions
      iCount = gvaOutDispList(iChan).iCount
    End If
    ' Record order is member count, options, label, then that many member channel numbers. The
    ' count comes before the options, the reverse of the order in which they are read.
    txClientLoadShort(iIndex, iCount)
    txClientLoadShort(iIndex, iShort)
    txClientLoadString(iIndex, sName, bSize)
    For iItem = 0 To iCount - 1
      If iType = 0 Then
        iVal = gvaInDispList(iChan).lList(iItem)
      ElseIf iType = 10 Then
        iVal = gvaOutDispList(iChan).lList(iItem)
      End If
      txClientLoadFullInteger(iIndex, iVal, True)
    Next iItem
  Next iChan
  iVal = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, iVal)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendDispList_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends, for each local output, its channel number and the device IDs that mute it.
''' </summary>
Public Sub SendClientLocationMutes(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iShort As Short
  Dim iNumOutputs As Short
  Dim iChan As Short
  Dim iMute As Short
  Dim iMuteLimit As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  Dim xChannel As New Channel
  On Error GoTo SendLocationMutes_Error
  sMessage = "Location Mutes"
' create the command
  Clients(iIndex).lTXCount = 0
  bByte = &HE4
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, 0)
  ' The output count comes from gvaSystems for the local system, while the mute data comes from
  ' gvaOutChanInfo at the same index.
  iNumOutputs = gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount
  txClientLoadShort(iIndex, iNumOutputs)
  For iChan = 0 To iNumOutputs - 1
    ' CalculateFullChannelNumber builds the output's Channel from its index, the output type and
    ' the local system; only its FullNumber is sent.
    xChannel = CalculateFullChannelNumber(iChan, gcOUTPUT, gvaLocalSystem.iSystemNumber)
    lLong = xChannel.FullNumber
    txClientLoadFullInteger(iIndex, lLong, True)
    ' The mute count is widened to a word and sent. That many device IDs follow, so a count of 0
    ' leaves the record as just the channel and the count.
    iMuteLimit = gvaOutChanInfo(iChan).Mutes.bMuteCount
    txClientLoadShort(iIndex, iMuteLimit)
    For iMute = 0 To iMuteLimit - 1
      lLong = gvaOutChanInfo(iChan).Mutes.lDeviceID(iMute)
      txClientLoadFullInteger(iIndex, lLong, True)
    Next iMute
  Next iChan
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendLocationMutes_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the settings of 64 device IDs, each with a fixed block of eight aux buses.
''' </summary>
Public Sub SendClientDeviceIDInfo(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iDevice As Short
  Dim iAux As Short
  Dim iShort As Short
  Dim iLimit As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendDeviceIDInfo_Error
  sMessage = "Device ID Info"
  Clients(iIndex).lTXCount = 0
  bByte = &HD0
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, 0)
  ' The start index 0 is sent, and the loop reads it once at entry even though iDevice is also the
  ' loop variable.
  iDevice = 0
  txClientLoadShort(iIndex, iDevice)
  ' 64 records are always sent.
  iLimit = 64
  txClientLoadShort(iIndex, iLimit)
  For iDevice = iDevice To iDevice + iLimit - 1
    lLong = gvaDeviceID(iDevice).lInChan
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaDeviceID(iDevice).lOutChan
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaDeviceID(iDevice).lOpto
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaDeviceID(iDevice).lRelay
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaDeviceID(iDevice).lTrigger
    txClientLoadFullInteger(iIndex, lLong, True)
    ' The two option fields go out with False as the last argument; the channel references above
    ' them use True.
    lLong = gvaDeviceID(iDevice).lGeneralOptions
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaDeviceID(iDevice).lInputOptions
    txClientLoadFullInteger(iIndex, lLong, False)
    iShort = gvaDeviceID(iDevice).iTrim
    txClientLoadShort(iIndex, iShort)
    iShort = gvaDeviceID(iDevice).iFader
    txClientLoadShort(iIndex, iShort)
    iShort = gvaDeviceID(iDevice).iPan
    txClientLoadShort(iIndex, iShort)
    ' The aux count is sent, but exactly eight aux records always follow, so each device record
    ' has a fixed length whatever this count says.
    iShort = gvaDeviceID(iDevice).iAuxCount
    txClientLoadShort(iIndex, iShort)
    For iAux = 0 To 7 '8!
      lLong = gvaDeviceID(iDevice).AuxBuss(iAux).lOptions
      txClientLoadFullInteger(iIndex, lLong, False)
      lLong = gvaDeviceID(iDevice).AuxBuss(iAux).lChannel
      txClientLoadFullInteger(iIndex, lLong, True)
      iShort = gvaDeviceID(iDevice).AuxBuss(iAux).iGain
      txClientLoadShort(iIndex, iShort)
      iShort = gvaDeviceID(iDevice).AuxBuss(iAux).iType
      txClientLoadShort(iIndex, iShort)
      ' Each aux record ends with a single screen-index byte after its options, channel, gain and
      ' type.
      bByte = gvaDeviceID(iDevice).AuxBuss(iAux).bScreenIndex
      txClientLoadByte(iIndex, bByte)
    Next iAux
  Next iDevice
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendDeviceIDInfo_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the local network settings (type 0) or the list of current remote connections (type 1).
''' </summary>
Public Sub SendClientNetworkInfo(ByVal iType As Short, ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iConn As Short
  Dim iCount As Short
  Dim iShort As Short
  Dim iLimit As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  On Error GoTo SendNetworkInfo_Error
  If iType = 0 Then
    sMessage = "Network Configuration"
  ElseIf iType = 1 Then
    sMessage = "Network Connection Info"
  Else
    sMessage = "Unknown Network Configuration"
    ' Any other type exits before the buffer is reset, so nothing is sent.
    Exit Sub
  End If
  Clients(iIndex).lTXCount = 0
  bByte = &HDE
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, iType)
  ' Type 0 layout: MAC as a length-prefixed string, options, update rate, time offset, IP
  ' settings, ports, then five length-prefixed strings.
  If iType = 0 Then
    sString = gvaLocalSystem.sMacAddress
    ' The length word uses the actual Len of the string, so an empty MAC sends 0 and no
    ' characters.
    iLimit = Len(sString)
    txClientLoadShort(iIndex, iLimit)
    txClientLoadString(iIndex, sString, iLimit)
    lLong = gvaLocalSystem.lOptions
    txClientLoadFullInteger(iIndex, lLong, False)
'---------------------------------------------
' Here is where we load a LONG - or large integer that should be treated as an UNSIGNED large integer
    lLong = gvaLocalSystem.lUpdateRate
    txClientLoadFullInteger(iIndex, lLong, True)
'---------------------------------------------
' Load time offset
    iShort = gvaLocalSystem.iTimeOffset
    ' A negative offset is sent as its two's-complement low byte with a zero high byte. For
    ' example, -5 becomes 5, then 4, and Not 4 gives 251, which is 256 minus 5. Below -256 the
    ' value no longer fits the byte, and the overflow sends control to the handler.
    If iShort < 0 Then
      iShort = iShort * -1
      iShort = iShort - 1
      bByte = iShort
      bByte = Not bByte
      iShort = bByte
    End If
    txClientLoadShort(iIndex, iShort)
'---------------------------------------------
    lLong = gvaLocalSystem.lIPAddress
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaLocalSystem.lMask
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaLocalSystem.lGateway
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaLocalSystem.lPrimaryDNS
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaLocalSystem.lSecondaryDNS
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaLocalSystem.lPrimarySNTP
    txClientLoadFullInteger(iIndex, lLong, True)
    lLong = gvaLocalSystem.lSecondarySNTP
    txClientLoadFullInteger(iIndex, lLong, True)
    ' The six port values go out with False, unlike the address values above them.
    lLong = gvaLocalSystem.lAdminPort
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaLocalSystem.lUSIPort
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaLocalSystem.lAutoDiscoveryPort
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaLocalSystem.lCommandPort1
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaLocalSystem.lCommandPort2
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaLocalSystem.lCommandPort3
    txClientLoadFullInteger(iIndex, lLong, False)
' Web UName
    sString = gvaLocalSystem.sWebUname
    iLimit = Len(sString)
    txClientLoadShort(iIndex, iLimit)
    txClientLoadString(iIndex, sString, iLimit)
' Web PWord
    sString = gvaLocalSystem.sWebPword
    iLimit = Len(sString)
    txClientLoadShort(iIndex, iLimit)
    txClientLoadString(iIndex, sString, iLimit)
' SMTP Mail server
    sString = gvaLocalSystem.sSMTPMailServer
    iLimit = Len(sString)
    txClientLoadShort(iIndex, iLimit)
    txClientLoadString(iIndex, sString, iLimit)
' SMTP UName
    sString = gvaLocalSystem.sSMTPUname
    iLimit = Len(sString)
    txClientLoadShort(iIndex, iLimit)
    txClientLoadString(iIndex, sString, iLimit)
' SMTP PWord
    sString = gvaLocalSystem.sSMTPPword
    iLimit = Len(sString)
    txClientLoadShort(iIndex, iLimit)
    txClientLoadString(iIndex, sString, iLimit)
  ElseIf iType = 1 Then
    ' The connection count is widened to a word and bounds the record loop.
    iCount = gvaLocalSystem.bConnectionCount
    txClientLoadShort(iIndex, iCount)
    For iConn = 0 To iCount - 1
      ' Each connection record is the remote IP address, the port, the connection type and the
      ' remote system ID.
      lLong = gvaLocalSystem.RemoteConnections(iConn).lIPAddress
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaLocalSystem.RemoteConnections(iConn).lIPPort
      txClientLoadFullInteger(iIndex, lLong, False)
      iShort = gvaLocalSystem.RemoteConnections(iConn).iType
      txClientLoadShort(iIndex, iShort)
      iShort = gvaLocalSystem.RemoteConnections(iConn).iSystemID
      txClientLoadShort(iIndex, iShort)
    Next iConn
  End If
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendNetworkInfo_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the inhibit maps of all local outputs, split across several packets of at most 50 outputs
''' each.
''' </summary>
Public Sub SendClientInhibitMap(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iNumOutputs As Short
  Dim iChan As Short
  Dim iSystemMapSize As Short
  Dim iBigMapSize As Short
  Dim iShort As Short
  Dim iProgress As Short
  Dim iSystem As Short
  Dim iInhibit As Short
  Dim iLoopIndex As Short
  Dim iPass As Short
  Dim iLimit As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  Dim xChannel As Channel
  On Error GoTo SendInhibit_Error
' Figure out what super set of data we are passing
  sMessage = "Inhibit Map"
  iNumOutputs = gvaLocalSystem.iLocalOutputCount
' 1 Send Small systems
  iLoopIndex = &H32
  iSystemMapSize = &H38
  iBigMapSize = &H401
  ' Each pass of this loop builds and sends one complete packet. For example, 120 outputs give
  ' chunks starting at 0, 50 and 100.
  For iChan = 0 To iNumOutputs - 1 Step iLoopIndex
    ' The counter is reset per chunk, because every chunk is a separate packet with its own length
    ' and checksum.
    Clients(iIndex).lTXCount = 0
    bByte = &HF1
    txClientLoadByte(iIndex, bByte)
    txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
    txClientLoadShort(iIndex, gcNOTDEFINED)
    iShort = 0
    txClientLoadShort(iIndex, iShort)
    iProgress = iChan
    ' The chunk size is 50, or whatever is left at the end. With 120 outputs the third chunk
    ' starts at 100 and holds 120 minus 100, or 20.
    iLimit = IIf((iProgress + iLoopIndex) > iNumOutputs, iNumOutputs - iProgress, iLoopIndex)
    txClientLoadShort(iIndex, iLimit)
    txClientLoadShort(iIndex, iSystemMapSize)
    txClientLoadShort(iIndex, iBigMapSize)
' ok now load it
    For iPass = iProgress To iProgress + iLimit - 1
' Calculate channel number
      xChannel = CalculateFullChannelNumber(iPass, gcOUTPUT, gvaLocalSystem.iSystemNumber)
      ' The header carries no start index, so each output record begins with its full channel
      ' number to identify it.
      lLong = xChannel.FullNumber
      txClientLoadFullInteger(iIndex, lLong, True)
      bByte = gvaInhibitMaps(iPass).bOffInhibit
      txClientLoadByte(iIndex, bByte)
'-----------------------------------------------
' Now load the in hibit stuff
      For iSystem = 0 To 31
        For iInhibit = 0 To iSystemMapSize - 1
          ' Map entries are widened to words as they are loaded.
          iShort = gvaInhibitMaps(iPass).bSystemInhibits(iSystem).bInhibits(iInhibit)
          txClientLoadShort(iIndex, iShort)
        Next iInhibit
      Next iSystem
      For iInhibit = 0 To iBigMapSize - 1
        iShort = gvaInhibitMaps(iPass).bBigSystemInhibits(iInhibit)
        txClientLoadShort(iIndex, iShort)
      Next iInhibit
    Next iPass
' Now lets wrap the packet up
    lLong = Clients(iIndex).lTXCount + 6
    txClientLoadInteger(iIndex, lLong)
    iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
    txClientLoadShort(iIndex, iShort)
    bByte = &HFF
    txClientLoadByte(iIndex, bByte)
    ' Chunks are sent as they are finished. If a later chunk fails, the handler reports it, but
    ' the earlier chunks have already gone out.
    SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Next iChan
  Exit Sub
SendInhibit_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends the mix-minus setup of each local bus output, along with the linked input's mix-minus
''' settings when a source is set.
''' </summary>
Public Sub SendClientMixMinusInfo(ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iNumOutputs As Short
  Dim iChan As Short
  Dim iShort As Short
  Dim iProgress As Short
  Dim iSystem As Short
  Dim iPass As Short
  Dim iLimit As Short
  Dim lLong As UInteger
  Dim sString As String
  Dim sMessage As String
  Dim xChannel As New Channel
  On Error GoTo SendMixMinusInfo_Error
  sMessage = "Mix Minus Info"
' create the command
  Clients(iIndex).lTXCount = 0
  bByte = &HE9
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, 0)
' Figure out how many channel we have
  iNumOutputs = gvaSystems(gvaLocalSystem.iSystemNumber).iBusOutputCount
  txClientLoadShort(iIndex, iNumOutputs)
  iProgress = gvaSystems(gvaLocalSystem.iSystemNumber).iBusOutputStart
  ' The loop bounds are read once at entry, so reusing iProgress inside the loop for the source
  ' index does not change the range.
  For iPass = iProgress To iProgress + iNumOutputs - 1
' Calculate channel number
    xChannel = CalculateFullChannelNumber(iPass, gcOUTPUT, gvaLocalSystem.iSystemNumber)
    lLong = xChannel.FullNumber
    txClientLoadFullInteger(iIndex, lLong, True)
' Load mix minus info
    lLong = gvaOutChanInfo(iPass).MixMinus.lOptions
    txClientLoadFullInteger(iIndex, lLong, False)
    lLong = gvaOutChanInfo(iPass).MixMinus.lMasterOut
    txClientLoadFullInteger(iIndex, lLong, True)
    ' The source channel is sent, then decoded through the Channel object to find the input index
    ' it refers to.
    lLong = gvaOutChanInfo(iPass).MixMinus.lSourceChannel
    txClientLoadFullInteger(iIndex, lLong, True)
    xChannel.FullNumber = lLong
    iProgress = xChannel.ChannelBaseIndex
    ' A base index of 16383 is treated as no source. It sends a 0 flag byte and no source block;
    ' otherwise the flag is 1 and the block follows.
    bByte = IIf(iProgress <> 16383, 1, 0)
    txClientLoadByte(iIndex, bByte)
    If bByte = 1 Then
      txClientLoadShort(iIndex, iProgress)
      ' The source block is the input index followed by that input's device out, master out, slave
      ' out, device ID, console and options.
      lLong = gvaInChanInfo(iProgress).MixMinus.lDeviceOut
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iProgress).MixMinus.lMasterOut
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iProgress).MixMinus.lSlaveOut
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iProgress).MixMinus.lDeviceID
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iProgress).MixMinus.lConsole
      txClientLoadFullInteger(iIndex, lLong, True)
      lLong = gvaInChanInfo(iProgress).MixMinus.lOptions
      txClientLoadFullInteger(iIndex, lLong, False)
    End If
  Next iPass
' Now lets wrap the packet up
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendMixMinusInfo_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
''' <summary>
''' Sends one gain word per local channel for input trim, output trim or mixer output level, chosen
''' by iType.
''' </summary>
Public Sub SendClientGains(ByVal iType As Short, ByVal iIndex As Short)
  Dim bByte As Byte
  Dim iCmd As Short
  Dim iLimit As Short
  Dim iChan As Short
  Dim iDevice As Short
  Dim iShort As Short
  Dim sString As String
  Dim lLong As UInteger
  Dim sMessage As String
  On Error GoTo SendGains_Error
  ' Type 300 maps to device code 1 (input trims), 310 to 2 (output trims) and 311 to 15 (mixer
  ' output levels). The device code is sent and also picks the source table in the loop.
  If iType = 300 Then
    iDevice = 1
    iLimit = gvaLocalSystem.iLocalInputCount
    sMessage = "Input Trim Gain"
    iCmd = &H12C
  ElseIf iType = 310 Then
    iDevice = 2
    iLimit = gvaLocalSystem.iLocalOutputCount
    sMessage = "Output Trim Gain"
    iCmd = &H136
  ElseIf iType = 311 Then
    iDevice = 15
    iLimit = gvaLocalSystem.iLocalOutputCount
    sMessage = "Mixer Output Level"
    iCmd = &H137
  Else
    sMessage = "Unkown Gains"
  End If
  Clients(iIndex).lTXCount = 0
  bByte = &HE3
  txClientLoadByte(iIndex, bByte)
  txClientLoadShort(iIndex, gvaLocalSystem.iSystemNumber)
  txClientLoadShort(iIndex, gcNOTDEFINED)
  txClientLoadShort(iIndex, 2) 'Info Mode
  txClientLoadShort(iIndex, 0) 'Start
  txClientLoadShort(iIndex, iLimit)
  ' The device code follows the count in the header, so a receiver knows which gain table the
  ' words belong to.
  txClientLoadShort(iIndex, iDevice)
  For iChan = 0 To iLimit - 1
    ' The loop bound is the local input or output count for the chosen type. Each record is a
    ' single gain word.
    If iDevice = 1 Then
      iShort = gvaInChanInfo(iChan).iTrimGain
    ElseIf iDevice = 2 Then
      iShort = gvaOutChanInfo(iChan).iTrimGain
    ElseIf iDevice = 15 Then
      iShort = gvaOutChanInfo(iChan).iDSPOutputGain
    End If
    txClientLoadShort(iIndex, iShort)
  Next iChan
  lLong = Clients(iIndex).lTXCount + 6
  txClientLoadInteger(iIndex, lLong)
  iShort = GetByteCheckSum(Clients(iIndex).bTxBuffer, Clients(iIndex).lTXCount, 0)
  txClientLoadShort(iIndex, iShort)
  bByte = &HFF
  txClientLoadByte(iIndex, bByte)
  SendtoSingleIP(Clients(iIndex).bTxBuffer, iIndex, 0)
  Exit Sub
SendGains_Error:
  ErrorMessage("Error Sending " & sMessage, "32KD Error")
  Exit Sub
End Sub
End Module
