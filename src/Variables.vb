''' <summary>
''' Holds the shared state of a server that relays between a switcher connection and several kinds
''' of IP clients, together with the structures that state is built from. The state covers receive,
''' decode and transmit buffers, per-client records, per-system channel counts and alpha lists, and
''' crosspoint, inhibit, GPIO and display-list tables. InitVariables must run before anything else:
''' it reads settings, sizes most arrays and calls Init on the nested structures, which later code
''' indexes without checking. SystemStartup is then called repeatedly, sending one numbered info
''' request per call and moving on only once gvaOpenInfoRequests no longer lists the previous code.
''' The Record routines store per-system counts and starts in gvaSystems. GetChannelCounts,
''' GetAllAlphas and BuildLegacyData read those counts back to flatten the alpha lists of every
''' system into one sequence, with the local system first in the legacy tables.
''' </summary>
Module Variables

    ''' <summary>
    ''' A VB array bound is the highest index, so each of these fixed buffers holds its constant
    ''' plus one byte. Client.ForwardSwitcherDecodeBuffer copies the first gvlSwitcherDecodeCount
    ''' bytes of gvbDecodeBuffer, so that count must never exceed gcDECODEBUFFERSIZE + 1.
    ''' </summary>
    Public gvbSwitcherBuffer(gcRECEIVEBUFFERSIZE) As Byte
    Public gvbDecodeBuffer(gcDECODEBUFFERSIZE) As Byte
    Public gvbUSISwitcherBuffer(gcUSIRECEIVEBUFFERSIZE) As Byte
    Public gvbUSIDecodeBuffer(gcUSIDECODEBUFFERSIZE) As Byte

    ''' <summary>
    ''' These transmit buffers are left unsized here, and each one is paired with the Integer count
    ''' declared after it.
    ''' </summary>
    Public gvbTXBuffer() As Byte
    Public gvlTXCount As Integer
    Public gvbUSISwitcherTXBuffer() As Byte
    Public gvlUSISwitcherTXCount As Integer
    Public gvbAllClientTXBuffer() As Byte
    Public gvlAllClientTXCount As Integer
    Public gvbAllLegacyTXBuffer() As Byte
    Public gvlAllLegacyTXCount As Integer
    Public gvbUSITXBuffer() As Byte
    Public gvlUSITXCount As Integer

    ''' <summary>
    ''' These hold the buffer positions and decode counts for the switcher and USI receive paths.
    ''' Forwarding code reads gvlSwitcherDecodeCount as the length of the message that is currently
    ''' in gvbDecodeBuffer.
    ''' </summary>
    Public gvlSwitcherRxBufIn, gvlSwitcherRxBufOut, gvlSwitcherDecodeCount As Integer
    Public gvlUSISwitcherRxBufIn, gvlUSISwitcherRxBufOut, gvlUSISwitcherDecodeCount As Integer

    Public gvsSwitcherLabel, gvsSwitcherIPAddr As String
    Public gvlSwitcherIPPort, gvlClientIPPort, gvlLegacyIPPort, gvlUSIIPPort As Integer
    Public gvtUSIEnabled As Boolean

    Public gviClientCount, gviUSIClientCount As Short
    Public gviMaxClient, gviMaxLegacyClient, gviMaxUSIClient, gviIPCount As Short
    Public gviPollCount As Integer
    ''' <summary>
    ''' gviWaitReply has three entries (0 to 2) and gviConnected has four (0 to 3), because the
    ''' bound is the last index.
    ''' </summary>
    Public gviWaitReply(2) As Short
    Public gviConnected(3) As Short
    Public gvtClientReceive, gvtSwitcherReceive, gvtUSISwitcherReceive, gvtSkip As Boolean
    Public gviSwitcherType, gviAllowedMisses, gviAllowedClientMisses As Short

    ''' <summary>
    ''' Client, USIClient and uLegacy are Structures, so copying an element into a local variable
    ''' copies it. Any change has to be made through the array element itself (for example
    ''' Clients(i).InitClient()), or it is lost.
    ''' </summary>
    Public Clients() As Client
    Public USIClients() As USIClient
    Public Switcher, USISend As USwitcher
    Public gvaIPClients() As uIPClient
    Public LegacyClients() As uLegacy
    ''' <summary>
    ''' This is the list of info-request codes still waiting for a reply. SystemStartup calls
    ''' FindRequest on it before each step to decide whether it may go on.
    ''' </summary>
    Public gvaOpenInfoRequests As uInfoRequests
    ''' <summary>
    ''' InitInfoRequestValues fills this table with label and code pairs.
    ''' </summary>
    Public gvaInfoRequestValues() As uInfoRequestValues

    Public gvtModuleUpdate, gvtStartup As Boolean
    Public gviStartupStep As Short
    Public gvtSwitcherConnection, gvtUSISwitcherConnection, gvtGotSysData, gvtLostConnect, gvtInfoRequestForm As Boolean
    Public gviInfoRequestCount, gviWakeUpState As Short
    Public gviLastSocket, gviSocketCount, gviBufferError, gviMaxPacketSize As Short
    Public gvsPassword, gvsPanelPassword, gvsMultiEXPassword As String
    Public gvsLocalPath As String

    Public gvtStayOnTop, gvtMinimizetoSysTray, gvtStartMinimized As Boolean
    Public gvtEnabled, gvtLogFile, gvtLogError, gvtLogSwitcherError, gvtLogSystem As Boolean
    Public gvtDisplayUSI, gvtLogUSI, gvtLogGain, gvtDisplayGain As Boolean
    Public gvlMaxLog As Integer
    Public gvtPanelMode, gvtDemoMode, gvtQuickBootMode, gvtTestMode, gvtLogStatus As Boolean
    Public gvtLogXpointChanges, gvtLogXpointDetails, gvtLogMsgFragments As Boolean
    Public gvtLogInGains, gvtLogOutGains As Boolean
    Public gvsTitle As String
    Public gviPollStatus, gviPasswordError, gviPasswordTimeOut, gviPollTimer, gviMaxListSize As Short
    Public gviConnectionCount As Short
    Public gviSwitcherIn, gviSwitcherOut, gviOptoCount, gviRelayCount, gviTriggerCount As Short
    Public gviUserInputStart, gviMixBusInputStart, gviNetworkInputStart, gviDSPFXInputStart As Short
    Public gviUSEROutputStart, gviMixBusOutputStart, gviNetworkOutputStart, gviFixedOutputStart, gviDSPFXOutputStart As Short
    Public gviLegacyRequestFirst, gviLegacyRequestCount As Short

    Public gvsSASPROMPT As String
    ''' <summary>
    ''' gvsTemplateAlphas has 64 entries, indexes 0 to 63.
    ''' </summary>
    Public gvsTemplateAlphas(63) As String
    Public gvsSPTemplateAlphas() As String
    Public gviSPTemplateSort() As Short
    Public gvsSPUserAlphas() As String
    Public gviSPUserSort() As Short
    Public gvaLocalSystem As uLocalSystem

    Public gviSPUserCount, gviSPTemplateCount, gviSPInDispListCount, gviSPOutDispListCount As Short
    Public gviSPOptoDispListCount, gviSPRelayDispListCount As Short
    Public gvbInLinks() As Byte
    Public gvbOutLinks() As Byte
    Public gvaLocationAlphas As New List(Of uAlphas)
    ''' <summary>
    ''' gvaSystems is indexed by system number, 0 to 31. InitVariables calls Init(0, 0) on every
    ''' entry, so each one starts with single-entry InChanInfo and OutChanInfo arrays until
    ''' something resizes them.
    ''' </summary>
    Public gvaSystems(31) As uSystemInfo
    ''' <summary>
    ''' InitVariables adds exactly 32 uSystemAlphas objects to this list, so list index s lines up
    ''' with gvaSystems(s).
    ''' </summary>
    Public gvaSystemAlphas As New List(Of uSystemAlphas)
    Public gvaInChanInfo() As uInputChan
    Public gvaOutChanInfo() As uOutputChan
    Public gvaPorts(15) As uPort
    Public gvaPortStatus(15) As uPortStatus
    Public gvaConsoles(16) As uConsoleData
    Public gviRelayState() As Short
    Public gviOptoState() As Short
    Public gviTriggerState() As Short
    ''' <summary>
    ''' Both display lists have 65 entries (0 to 64), and uList.Init gives each entry a 513-slot
    ''' lList.
    ''' </summary>
    Public gvaInDispList(64) As uList
    Public gvaOutDispList(64) As uList
    Public gvaDeviceID(64) As uDeviceIDInfo

    ''' <summary>
    ''' This two-dimensional array is sized by InitVariables to gcMAXTEMPLATES by gcMAXBUTTONS and
    ''' filled with defaults there.
    ''' </summary>
    Public gvaSwitcherButtons(,) As uButdata
    Public gvaSwitcherGroups() As uGroupData
    Public gvaCrosspoint As uXPoint
    Public gvaInhibitMaps() As uInhibitMaps
    ''' <summary>
    ''' The array holds 1001 events. InitVariables initialises indexes 0 to gcMAXAUTOEVENTS, so that
    ''' constant must not exceed 1000.
    ''' </summary>
    Public gvaSystemAutoEvents(1000) As uRioSystemAutoEvents

    Public gvaLastError As uError
    Public gvlErrorCount As Integer
    Public gvaRelayConfig() As uGPIOConfig
    Public gvaOptoConfig() As uGPIOConfig
    Public gvaTriggerConfig() As uGPIOConfig
    Public gvaSPInDispList() As uPanelList
    Public gvaSPOutDispList() As uPanelList
    Public gvaSPOptoDispList() As uPanelList
    Public gvaSPRelayDispList() As uPanelList

    Public gviFaderReportTime As Short
    Public gvaLegacyInData() As uLegacyChannelData
    Public gvaLegacyOutData() As uLegacyChannelData
    Public gvaLegacyOptoData() As uLegacyChannelData
    Public gvaLegacyRelayData() As uLegacyChannelData
    Public gvaLegacyTriggerData() As uLegacyChannelData
    Public gvaLegacyConsoleData() As uLegacyChannelData

    Public gvaSPButtons() As uPanelButdata
    Public gvaSPUserGroupData() As uUserGroupData

    ''' <summary>
    ''' Client is the per-connection record for a full client: its buffers and counters, an
    ''' open-request list and status flags. InitClient prepares a slot for a new connection and
    ''' Disconnect marks the slot unused with gcNOTDEFINED.
    ''' </summary>
    Public Structure Client

        Public sIPAddress As String
        Public iIndex As Integer
        Public iClientID As Short
        Public iHandle As Integer
        Public bReceiverBuffer() As Byte
        Public bTxBuffer() As Byte
        Public bDecodeBuffer() As Byte
        ''' <summary>
        ''' InitClient zeroes all of these counters. lTXCount is also the next write position that
        ''' LoadByte uses.
        ''' </summary>
        Public lRxBufIn, lRxBufOut, lDecodeCount, lTXCount As Integer
        Public lRecvCount, lDecCount As Long

        'these structures hold status info on the client
        Public OpenInfoRequests As uInfoRequests
        ''' <summary>
        ''' Type, iIndex and iClientID all hold gcNOTDEFINED after Disconnect.
        ''' </summary>
        Public Type As Integer
        Public sTypeLabel As String
        ''' <summary>
        ''' InitClient resets MissedPolls to zero.
        ''' </summary>
        Public MissedPolls As Integer
        Public PasswordError, PasswordTimeOut As Integer
        Public tNeedSysData, tVerified, tConnected, tHaveDescription As Boolean
        Public tSystemRestore, tSysDataRqst As Boolean
        Public tAllowTimeout, tFlashing, tLocked As Boolean

        ''' <summary>
        ''' InitClient resets the counters and most flags, resets OpenInfoRequests and gives the
        ''' transmit buffer gcTRANSMITBUFFERSIZE + 1 zeroed bytes. It does not touch tConnected,
        ''' sIPAddress, iIndex, iClientID or the password fields, so the caller has to set those
        ''' itself.
        ''' </summary>
        Sub InitClient()

            lRxBufIn = 0
            lRxBufOut = 0
            lDecodeCount = 0
            lTXCount = 0
            lRecvCount = 0
            lDecCount = 0
            MissedPolls = 0
            tNeedSysData = False
            tSystemRestore = False
            ' tAllowTimeout starts as True for a fresh client. Disconnect sets it to False.
            tAllowTimeout = True
            tFlashing = False
            tLocked = False
            tVerified = False
            tHaveDescription = False
            tSysDataRqst = False
            tSystemRestore = False
            ' Init leaves iRequests with only slot 0. AddRequest, RemoveRequest and FindRequest
            ' all start at index 1, so slot 0 never holds a request.
            OpenInfoRequests.Init()
            ' This array is replaced as soon as LoadByte runs, because LoadByte resizes it to
            ' exactly lTXCount + 1 entries.
            ReDim bTxBuffer(gcTRANSMITBUFFERSIZE)


        End Sub
        ''' <summary>
        ''' Disconnect clears the connection flags, sets the identity fields to gcNOTDEFINED and
        ''' empties the open-request list. It leaves the buffers and counters alone; the next
        ''' InitClient resets them.
        ''' </summary>
        Sub Disconnect()

            tAllowTimeout = False
            tNeedSysData = False
            tSystemRestore = False
            tConnected = False
            Type = gcNOTDEFINED
            iIndex = gcNOTDEFINED
            iClientID = gcNOTDEFINED
            ' ClearRequest resets bMax and bCount as well, so any requests still pending for this
            ' client are forgotten.
            OpenInfoRequests.ClearRequest()

        End Sub

        ''' <summary>
        ''' LoadByte grows the buffer to exactly one slot past the current count and writes the byte
        ''' there. For example, with lTXCount at 3 the array is resized to indexes 0 to 3, the byte
        ''' goes to index 3 and the count becomes 4. Preserve keeps the bytes already queued. The
        ''' first call after InitClient therefore shrinks the buffer to a single entry.
        ''' </summary>
        Sub LoadByte(ByVal bByte As Byte)

            ' PURPOSE: Adds one Byte to end of transmit buffer
            '          Not used for address polls

            ReDim Preserve bTxBuffer(lTXCount)
            ' This write is always in range, because the ReDim on the line before makes lTXCount
            ' the last valid index.
            bTxBuffer(lTXCount) = bByte
            lTXCount = lTXCount + 1

        End Sub
        '=========================================================================================
        '=========================================================================================
        Sub ForwardSwitcherDecodeBuffer()


            ' This routine forwards the message currently held in the shared switcher decode
            ' buffer to this client. It copies the first gvlSwitcherDecodeCount bytes into an
            ' array of exactly that length and sends it to socket iIndex through
            ' TCPCommunications.SendtoSingleIP.
            Dim i As Integer
            Dim bSendBuffer() As Byte

            ' PURPOSE: Sends an IP  Message

            On Error GoTo Bad_1

            ' The array is sized before the connection check. When the count is zero the bound is
            ' -1, which gives an empty array and no copy.
            ReDim bSendBuffer(gvlSwitcherDecodeCount - 1)
            ' A client that is not connected is skipped without any message.
            If tConnected = False Then Exit Sub

            For i = 0 To gvlSwitcherDecodeCount - 1
                bSendBuffer(i) = gvbDecodeBuffer(i)
            Next


            ' The length is passed separately from the array, and it matches the array size
            ' because both come from gvlSwitcherDecodeCount.
            Call TCPCommunications.SendtoSingleIP(bSendBuffer, iIndex, gvlSwitcherDecodeCount)
            Exit Sub

' Any runtime error in the copy or the send lands here. The message names the client's address,
' and the sub returns normally, so the caller never sees the error.
Bad_1:
            ErrorMessage("Error Sending to Client " & sIPAddress, "IP Error")
            Exit Sub

        End Sub
        '=========================================================================================
        '=========================================================================================
        Sub ForwardClientDecodeBuffer(ByVal bBuffer() As Byte, ByVal iLength As Short)


            ' This routine sends bytes received from this client on to the switcher. It copies the
            ' first iLength bytes of bBuffer into an exact-size array and passes it to
            ' TCPCommunications.SendtoSwitcher. bBuffer must hold at least iLength bytes;
            ' otherwise the error handler below runs.
            Dim i As Short
            Dim bSendBuffer() As Byte

            ' PURPOSE: forwards IP message to the switcher

            On Error GoTo Bad_1

            ' With iLength at zero this makes an empty array. A Short length caps a single forward
            ' at 32767 bytes.
            ReDim bSendBuffer(iLength - 1)
            ' Nothing is sent for a client whose tConnected flag is False.
            If tConnected = False Then Exit Sub

            For i = 0 To iLength - 1
                bSendBuffer(i) = bBuffer(i)
            Next

            Call TCPCommunications.SendtoSwitcher(bSendBuffer)
            Exit Sub

' Errors in the copy or the send end here with a message that uses the client's address, and the
' sub then returns normally.
Bad_1:
            ErrorMessage("Error Sending to Client " & sIPAddress, "IP Error")
            Exit Sub


        End Sub

    End Structure

    ''' <summary>
    ''' USIClient is a lighter connection record with no open-request list and no password or poll
    ''' state. Its InitClient does not allocate any buffers.
    ''' </summary>
    Public Structure USIClient

        Public sIPAddress As String
        Public iIndex As Integer
        Public iClientID As Short
        Public iHandle As Integer
        Public bReceiverBuffer() As Byte
        Public bTxBuffer() As Byte
        Public bDecodeBuffer() As Byte
        Public lRxBufIn, lRxBufOut, lDecodeCount, lTXCount As Integer
        Public lRecvCount, lDecCount As Long

        'these structures hold status info on the client

        Public tConnected, tReplies As Boolean
        Public Tally As Short
        Public Protocol As Short

        ''' <summary>
        ''' InitClient zeroes the counters, enables replies and sets Tally and Protocol to fixed
        ''' starting values. It leaves tConnected and the identity fields to the caller.
        ''' </summary>
        Sub InitClient()

            lRxBufIn = 0
            lRxBufOut = 0
            lDecodeCount = 0
            lTXCount = 0
            lRecvCount = 0
            lDecCount = 0
            tReplies = True

            ' These starting values are plain constants. Nothing in this module changes them after
            ' InitClient.
            Tally = 9
            Protocol = 2

        End Sub
        ''' <summary>
        ''' Disconnect only drops the connection flag and sets iIndex and iClientID to gcNOTDEFINED.
        ''' The buffers and counters stay until the next InitClient.
        ''' </summary>
        Sub Disconnect()

            tConnected = False
            iIndex = gcNOTDEFINED
            iClientID = gcNOTDEFINED

        End Sub

    End Structure

    ''' <summary>
    ''' USwitcher holds only an address, two buffers and an index, and has no methods. The globals
    ''' Switcher and USISend both use it.
    ''' </summary>
    Public Structure USwitcher

        Public sIPAddress As String
        Public bReceiverBuffer() As Byte
        Public bTxBuffer() As Byte
        Public iIndex As Integer

    End Structure
    '=========================================================================================
    '=========================================================================================

#Region "Legacy Data Structures"


    '=========================================================================================
    '=========================================================================================
    '=========================================================================================
    Public Structure uLegacy

        ''' <summary>
        ''' uLegacy mirrors Client for legacy connections. It has no tFlashing flag, its InitClient
        ''' also clears PasswordError, and its transmit buffer uses gcLEGACYTRANSMITBUFFERSIZE.
        ''' </summary>
        Public sIPAddress As String
        Public iIndex As Integer
        Public iClientID As Short
        Public iHandle As Integer
        Public bReceiverBuffer() As Byte
        Public bTxBuffer() As Byte
        Public bDecodeBuffer() As Byte
        Public lRxBufIn, lRxBufOut, lDecodeCount, lTXCount As Integer
        Public lRecvCount, lDecCount As Long

        'these structures hold status info on the client
        Public OpenInfoRequests As uInfoRequests
        Public Type As Integer
        Public sTypeLabel As String
        Public MissedPolls As Integer
        Public PasswordError, PasswordTimeOut As Integer
        Public tNeedSysData, tVerified, tConnected, tHaveDescription As Boolean
        Public tSystemRestore, tSysDataRqst As Boolean
        Public tAllowTimeout, tLocked As Boolean

        ''' <summary>
        ''' This InitClient works like Client.InitClient, with the addition of resetting
        ''' PasswordError. tConnected and the identity fields are still left to the caller.
        ''' </summary>
        Sub InitClient()

            lRxBufIn = 0
            lRxBufOut = 0
            lDecodeCount = 0
            lTXCount = 0
            lRecvCount = 0
            lDecCount = 0
            MissedPolls = 0
            PasswordError = 0
            tNeedSysData = False
            tSystemRestore = False
            tAllowTimeout = True
            tLocked = False
            tVerified = False
            tHaveDescription = False
            tSysDataRqst = False
            tSystemRestore = False
            OpenInfoRequests.Init()
            ' As in Client, the next LoadByte call resizes this buffer to the queued length.
            ReDim bTxBuffer(gcLEGACYTRANSMITBUFFERSIZE)
        End Sub
        ''' <summary>
        ''' Disconnect clears flags, sets the identity fields to gcNOTDEFINED and clears the
        ''' open-request list. The buffers stay as they are.
        ''' </summary>
        Sub Disconnect()

            tAllowTimeout = False
            tNeedSysData = False
            tSystemRestore = False
            tConnected = False
            Type = gcNOTDEFINED
            iIndex = gcNOTDEFINED
            iClientID = gcNOTDEFINED
            OpenInfoRequests.ClearRequest()
        End Sub

        ''' <summary>
        ''' LoadByte appends one byte by resizing the buffer to end at index lTXCount and then
        ''' advancing the count. With lTXCount at 0, one call leaves a single-byte buffer and a
        ''' count of 1.
        ''' </summary>
        Sub LoadByte(ByVal bByte As Byte)

            ' PURPOSE: Adds one Byte to end of transmit buffer
            '          Not used for address polls

            ReDim Preserve bTxBuffer(lTXCount)
            bTxBuffer(lTXCount) = bByte
            lTXCount = lTXCount + 1

        End Sub

        '=========================================================================================
        '=========================================================================================
        Sub ForwardSwitcherDecodeBuffer()

            Dim i As Integer
            Dim bSendBuffer() As Byte

            ' PURPOSE: Sends an IP  Message

            On Error GoTo Bad_1

            ' A decode count of zero gives bound -1, which is an empty array.
            ReDim bSendBuffer(gvlSwitcherDecodeCount - 1)
            If tConnected = False Then Exit Sub

            For i = 0 To gvlSwitcherDecodeCount - 1
                bSendBuffer(i) = gvbDecodeBuffer(i)
            Next

            Exit Sub

Bad_1:
            ErrorMessage("Error Sending to Client " & sIPAddress, "IP Error")
            Exit Sub
        End Sub
        '=========================================================================================
        '=========================================================================================
        Sub ForwardClientDecodeBuffer(ByVal bBuffer() As Byte, ByVal iLength As Short)


            Dim i As Integer
            Dim bSendBuffer() As Byte

            On Error GoTo Bad_1

            ReDim bSendBuffer(iLength - 1)
            If tConnected = False Then Exit Sub

            For i = 0 To iLength - 1
                bSendBuffer(i) = bBuffer(i)
            Next

            Exit Sub

Bad_1:
            ErrorMessage("Error Sending to Client " & sIPAddress, "IP Error")
            Exit Sub

        End Sub


    End Structure


    '=========================================================================================
    '=========================================================================================

#End Region

    ''' <summary>
    ''' uInfoRequestData wraps an array of CheckBox controls. Init replaces the array with a single
    ''' empty slot.
    ''' </summary>
    Public Structure uInfoRequestData
        Public chkRequest() As CheckBox
        Public Sub Init()
            ReDim chkRequest(0)
        End Sub
    End Structure
    ''' <summary>
    ''' uInfoRequests keeps pending info-request codes in slots 1 to bMax. Slot 0 is a placeholder.
    ''' A removed entry leaves a gcNOTDEFINED hole that AddRequest reuses before the array grows,
    ''' and bCount counts only the live entries.
    ''' </summary>
    Public Structure uInfoRequests

        Public bCount As Byte ' Count of active requests
        Public bMax As Byte ' highest active request in list
        Public iWait As Short
        ''' <summary>
        ''' AddRequest and RemoveRequest set tChange to True when they change the list. None of the
        ''' routines in this structure set it back to False.
        ''' </summary>
        Public tChange As Boolean
        ''' <summary>
        ''' The array is always indexed from 1. Its upper bound equals bMax, except that after Init
        ''' it is 0 no matter what bMax holds.
        ''' </summary>
        Public iRequests() As Short

        ''' <summary>
        ''' Init only replaces the array. bCount, bMax and tChange keep their values; ClearRequest
        ''' is the routine that also zeroes the counters.
        ''' </summary>
        Public Sub Init()
            ReDim iRequests(0)
        End Sub

        ''' <summary>
        ''' A code already in the list is ignored. Otherwise the code goes into the first
        ''' gcNOTDEFINED hole, or onto a new slot at the end. For example, with slots 1 to 3 holding
        ''' 140, gcNOTDEFINED and 25: adding 15 fills slot 2; adding 35 after that raises bMax to 4
        ''' and stores it in the new slot 4. Each add increases bCount by one.
        ''' </summary>
        Public Sub AddRequest(ByVal iRequest As Short)
            ' PURPOSE : Adds an Outstanding Info Request to list

            Dim i As Short
            Dim tFound As Boolean = False

            'Do not update info request if it is already there
            tFound = FindRequest(iRequest)

            ' This guard keeps every code in the list unique, which RemoveRequest relies on when
            ' it clears only the first match.
            If tFound = False Then 'Only add if it is not there

                ' With bMax at 0 this loop does not run, so the first request always goes through
                ' the append path below.
                For i = 1 To bMax
                    ' Holes are left by RemoveRequest whenever other requests are still pending.
                    If iRequests(i) = gcNOTDEFINED Then
                        iRequests(i) = iRequest
                        bCount += 1
                        tFound = True
                        Exit For
                    End If
                Next i

                If tFound = False Then
                    'if it is not there - just add to the end
                    bMax += 1
                    ' bMax is a Byte, so the list can grow to 255 slots. Incrementing past that
                    ' raises an overflow error.
                    ReDim Preserve iRequests(bMax)


                    iRequests(bMax) = iRequest
                    bCount += 1

                End If
                ' tChange is raised only when a code was actually added, not when a duplicate was
                ' ignored.
                tChange = True

            End If


        End Sub

        ''' <summary>
        ''' RemoveRequest clears the first slot holding the code and decrements bCount. When bCount
        ''' reaches zero the array collapses back to slot 0 and bMax to 0. For example, with only
        ''' 140 pending at slot 1, removing 140 leaves bCount at 0 and the list empty. A code that
        ''' is not in the list changes nothing, apart from that reset when bCount is already zero.
        ''' </summary>
        Public Sub RemoveRequest(ByVal iRequest As Short)
            ' PURPOSE : Removes an Outstanding Info Request from the list

            Dim i As Short
            Dim tFound As Boolean = False

            ' The scan stops at the first match. Codes are unique because AddRequest refuses
            ' duplicates.
            For i = 1 To bMax
                If iRequests(i) = iRequest Then

                    iRequests(i) = gcNOTDEFINED
                    ' bCount is a Byte, so decrementing it from zero would raise an overflow
                    ' error. The guard also ensures tChange only signals a real change.
                    If bCount > 0 Then
                        bCount -= 1
                        tChange = True

                    End If
                    Exit For
                End If
            Next i

            ' The array is compacted only once it is completely empty. Until then, holes stay in
            ' place for AddRequest to reuse.
            If bCount = 0 Then
                ReDim iRequests(0)
                bMax = 0
                iRequests(0) = gcNOTDEFINED
            End If

        End Sub

        ''' <summary>
        ''' FindRequest does a linear scan of slots 1 to bMax and returns True on the first slot
        ''' equal to the code. When bMax is 0 it returns False without looking at the array.
        ''' </summary>
        Public Function FindRequest(ByVal iRequest As Short) As Boolean

            Dim i As Short
            FindRequest = False

            ' Holes hold gcNOTDEFINED, so searching for that value would match a hole.
            For i = 1 To bMax
                If iRequests(i) = iRequest Then
                    FindRequest = True
                    Exit For
                End If
            Next

        End Function
        ''' <summary>
        ''' ClearRequest resets the list to its empty state: one placeholder slot, bMax 0, bCount 0.
        ''' It always returns True and does not touch tChange.
        ''' </summary>
        Public Function ClearRequest() As Boolean

            ReDim iRequests(0)
            bMax = 0
            iRequests(0) = gcNOTDEFINED
            bCount = 0
            Return True
        End Function

    End Structure


    ''' <summary>
    ''' uLocalSystem holds the settings and inventory of the local unit. Init sizes Devices to 16
    ''' entries, Slots to 6 and RemoteConnections to 1; the counts declared here are stored
    ''' separately from those array sizes.
    ''' </summary>
    Public Structure uLocalSystem

        Public iType As UInt16
        Public sVersion As String
        Public iSystemNumber As Short
        Public sAlpha As String
        Public sWebUname As String
        Public sWebPword As String
        Public sSMTPMailServer As String
        Public sSMTPUname As String
        Public sSMTPPword As String
        Public sMacAddress As String
        Public sIPAddress As String
        ''' <summary>
        ''' The addresses, mask, gateway, SNTP and DNS servers are kept as UInt32 values, while
        ''' sIPAddress keeps the address as text.
        ''' </summary>
        Public lIPAddress As UInt32
        Public lMask As UInt32
        Public lGateway As UInt32
        Public lPrimarySNTP As UInt32
        Public lSecondarySNTP As UInt32
        Public lPrimaryDNS As UInt32
        Public lSecondaryDNS As UInt32
        Public lAdminPort As Integer
        Public lUSIPort As Integer
        Public lEnhancedUSIPort As Integer
        Public lRemoteSystemPort As Integer
        Public lAutoDiscoveryPort As Integer
        Public lCommandPort1 As Integer
        Public lCommandPort2 As Integer
        Public lCommandPort3 As Integer
        Public iDeviceIDCount As Integer
        Public iLocalInputCount As UInt16
        Public iLocalOutputCount As UInt16
        Public iLocalOptoCount As UInt16
        Public iLocalRelayCount As UInt16
        Public iLocalTriggerCount As UInt16
        Public lUpdateRate As UInt32
        Public lOptions As Integer
        Public iTimeOffset As Integer
        Public iDeviceCount As Short
        Public bConnectionCount As Byte
        Public RemoteConnections() As uRemoteConnections
        Public Devices() As uDevice
        Public Slots() As uSlots

        ''' <summary>
        ''' Init uses ReDim without Preserve, so calling it again discards all device, slot and
        ''' connection entries.
        ''' </summary>
        Public Sub Init()

            ReDim Devices(15)
            ReDim Slots(5)
            ReDim RemoteConnections(0)
        End Sub

    End Structure
    ''' <summary>
    ''' uSystemInfo stores per-system channel counts and block starts, which the Record routines
    ''' fill. InChanInfo and OutChanInfo carry a link byte per channel, and BuildLegacyData reads
    ''' them for every index below the matching count.
    ''' </summary>
    Public Structure uSystemInfo
        Public iSystemNumber As Short
        Public iType As UInt16
        Public sIPAddress As String
        Public sVersion As String
        Public iOptions As Short
        Public iInputChannelCount As Short
        Public iUserInputCount As Short
        Public iNetworkInputCount As Short
        Public iBusInputCount As Short
        Public iFxInputCount As Short
        Public iUserInputStart As Short
        Public iNetworkInputStart As Short
        Public iBusInputStart As Short
        Public iFxInputStart As Short
        Public iOutputChannelCount As Short
        Public iUserOutputCount As Short
        Public iNetworkOutputCount As Short
        Public iBusOutputCount As Short
        Public iFixedOutputCount As Short
        Public iOutputChannelStart As Short
        Public iUserOutputStart As Short
        Public iNetworkOutputStart As Short
        Public iBusOutputStart As Short
        Public iFixedOutputStart As Short
        Public iOptoCount As Short
        Public iRelayCount As Short
        Public iTriggerCount As Short
        Public iDeviceIDCount As Short
        Public iConsoleAlphaCount As Short
        Public iLocationCount As Short
        ''' <summary>
        ''' BuildLegacyData indexes these arrays from 0 up to the channel count minus one. They must
        ''' therefore be sized at least that far before it runs; after Init(0, 0) only index 0
        ''' exists.
        ''' </summary>
        Public InChanInfo() As uRemoteInputChan
        Public OutChanInfo() As uRemoteOutputChan

        ''' <summary>
        ''' Init takes the output bound first and the input bound second, and it discards any
        ''' existing entries.
        ''' </summary>
        Public Sub Init(ByVal iOutCount As Short, ByVal iInCount As Short)

            ReDim OutChanInfo(iOutCount)
            ReDim InChanInfo(iInCount)

        End Sub
        ''' <summary>
        ''' Resize keeps existing link bytes and adds zeroed entries up to the new bounds. A smaller
        ''' bound drops the entries above it.
        ''' </summary>
        Public Sub Resize(ByVal iOutCount As Short, ByVal iInCount As Short)

            ReDim Preserve OutChanInfo(iOutCount)
            ReDim Preserve InChanInfo(iInCount)

        End Sub

    End Structure
    ''' <summary>
    ''' uSystemTempAlpha wraps a single list of uAlphas objects, created with each instance.
    ''' </summary>
    Public Class uSystemTempAlpha
        Public Alphas As New List(Of uAlphas)
    End Class
    ''' <summary>
    ''' Alpha lists for one system. BuildLegacyData and GetAllAlphas read as many entries as the
    ''' counts in the matching gvaSystems entry.
    ''' </summary>
    Public Class uSystemAlphas
        Public InAlphas As New List(Of uAlphas)
        Public OutAlphas As New List(Of uAlphas)
        Public OptoAlphas As New List(Of uAlphas)
        Public RelayAlphas As New List(Of uAlphas)
        Public TriggerAlphas As New List(Of uAlphas)
        Public ConsoleAlphas As New List(Of uAlphas)
    End Class
    ''' <summary>
    ''' uLocationMutes holds the mute settings for one output channel. Init gives lDeviceID 8 slots
    ''' (0 to 7), and InitVariables calls it for the local output channels.
    ''' </summary>
    Public Structure uLocationMutes
        Public bStatus As Byte 'broadcast notes
        Public bMuteCount As Byte
        Public lOptions As UInt32
        Public lMuteDevice As UInt32
        Public lDeviceID() As UInt32

        ''' <summary>
        ''' bMuteCount is separate from the array size, which stays at 8 unless something else
        ''' resizes it.
        ''' </summary>
        Public Sub Init()
            ReDim lDeviceID(7)

        End Sub

    End Structure

    ''' <summary>
    ''' uXPoint holds the crosspoint state: one uOutputs entry per output, each with a 2-by-65 grid
    ''' of uConnectionInfo and a two-entry bSumCount array.
    ''' </summary>
    Public Structure uXPoint

        Public iOutputCount As Short

        Public Out() As uOutputs

        ''' <summary>
        ''' For example, Init(500) stores 468 in iOutputCount and allocates Out(0) to Out(468).
        ''' Every output then gets Crosspoint(1, 64) and bSumCount(1).
        ''' </summary>
        Public Sub Init(ByVal iOutCount As Short)

            Dim i As Short

            ' Output counts above 468 are silently capped, so callers may pass larger values
            ' without an error.
            If iOutCount > 468 Then iOutCount = 468

            iOutputCount = iOutCount
            ReDim Out(iOutputCount)


            For i = 0 To iOutputCount


                ' Preserve keeps whatever crosspoints an entry already holds. Because the bounds
                ' never change, the two-dimensional ReDim Preserve is allowed, and for an entry
                ' with no array yet it simply creates one.
                ReDim Preserve Out(i).Crosspoint(1, 64), Out(i).bSumCount(1)

            Next i

        End Sub

        ''' <summary>
        ''' Resize works like Init but keeps existing outputs and their crosspoint grids. New
        ''' outputs get fresh arrays in the loop, and shrinking drops the outputs above the new
        ''' count.
        ''' </summary>
        Public Sub Resize(ByVal iOutCount As Short)

            Dim i As Short

            If iOutCount > 468 Then iOutCount = 468

            iOutputCount = iOutCount
            ' Preserve keeps existing outputs. Entries added by a larger count start with no
            ' arrays until the loop below allocates them.
            ReDim Preserve Out(iOutputCount)


            For i = 0 To iOutputCount

                ' Existing grids are kept as they are; only the new entries get zeroed arrays.
                ReDim Preserve Out(i).Crosspoint(1, 64), Out(i).bSumCount(1)

            Next i

        End Sub

    End Structure


    ''' <summary>
    ''' uOutputs is one output's crosspoint record. GetCurrentPLevel needs bSumCount to exist, which
    ''' uXPoint.Init and uXPoint.Resize guarantee.
    ''' </summary>
    Public Structure uOutputs

        Public lChannel As UInt32
        Public iPlevelChangeCount As Short
        Public iPlevelChangeFirst As Short
        Public PriorityLevel As Byte
        ''' <summary>
        ''' bSumCount has two entries, 0 and 1, and GetCurrentPLevel looks only at index 1.
        ''' </summary>
        Public bSumCount() As Byte
        Public Crosspoint(,) As uConnectionInfo
        Public DSPMixGain As Short

        ''' <summary>
        ''' The priority level is derived from bSumCount(1): a count above zero gives 1 and anything
        ''' else gives 0. The result is also written back to PriorityLevel. For example,
        ''' bSumCount(1) = 3 returns 1 and sets PriorityLevel to 1.
        ''' </summary>
        Public Function GetCurrentPLevel() As Short
            Dim temp As Short

            ' If bSumCount was never allocated, this line raises a null reference error, because
            ' the method has no error handler.
            If (bSumCount(1) > 0) Then
                temp = 1

            Else
                temp = 0

            End If
            PriorityLevel = temp
            Return temp
        End Function

    End Structure



    ''' <summary>
    ''' uPort holds one physical port's state. Init gives Address four entries (0 to 3), independent
    ''' of bAddressCount.
    ''' </summary>
    Public Structure uPort

        Public bState As Byte
        Public bAddressCount As Byte
        Public iType As Short
        Public Address() As uAddress

        Sub Init()
            ReDim Address(3)
        End Sub

    End Structure
    ''' <summary>
    ''' Init gives AddressStatus four entries, matching the four addresses of uPort.
    ''' </summary>
    Public Structure uPortStatus
        Public bAddressCount As Byte
        Public AddressStatus() As uAddressStatus

        Sub Init()
            ReDim AddressStatus(3)
        End Sub

    End Structure
    ''' <summary>
    ''' uIPPortType describes one IP-configured port. Init allocates only FilterParams (8 entries, 0
    ''' to 7); the Connections array is left unsized.
    ''' </summary>
    Public Structure uIPPortType

        Public Type As Short            'type of port defined in definitions
        Public PortNumber As Integer    'com port number
        Public BaudRate As Short
        Public Filter As Short
        Public FilterParams() As Short
        Public ConnectionCount As Short
        Public Connections() As uIPConnections
        Public Options As Byte              'support for dynamic pw and on config

        Public Sub Init()
            ReDim FilterParams(7)
        End Sub

    End Structure
    ''' <summary>
    ''' uConsoleData holds one console's bus and timer channels plus a meter-bus list sized by Init.
    ''' </summary>
    Public Structure uConsoleData
        Public lOptions As UInt32
        Public lLocation As UInt32
        Public lMic As UInt32
        Public lMonitorbus As UInt32
        Public lTalkbackBus As UInt32
        Public lCueBus As UInt32
        Public lCueMasterBus As UInt32
        Public lHeadphonesBus As UInt32
        Public lHeadphonesMasterBus As UInt32
        Public iMeterCount As Short
        Public lMeterBus() As UInt32
        Public lTimerStart As UInt32
        Public lTimerStop As UInt32
        Public lTimerReset As UInt32
        Public iDimValue As Short

        ''' <summary>
        ''' Init takes the bound as an Object and converts it with CInt, so a value CInt cannot
        ''' convert raises an error. Preserve keeps meter buses already stored when Init is called
        ''' again.
        ''' </summary>
        Public Sub Init(ByVal bValue As Object)

            ReDim Preserve lMeterBus(CInt(bValue))
        End Sub
    End Structure
    ''' <summary>
    ''' uGroupData holds a member count and an item list. Init allocates lItem with 17 entries (0 to
    ''' 16) but leaves iCount unchanged.
    ''' </summary>
    Public Structure uGroupData

        Public iCount As Short
        Public lItem() As UInt32

        Public Sub Init()
            ReDim lItem(16)
        End Sub

    End Structure


    ''' <summary>
    ''' uInhibitMaps holds one output's inhibit data. init creates 32 per-system maps of 57 bytes
    ''' each plus one 1025-byte map, all zeroed.
    ''' </summary>
    Public Structure uInhibitMaps

        Public bSystemInhibits() As uSystemInibitMap
        Public bBigSystemInhibits() As Byte
        Public bOffInhibit As Byte

        ''' <summary>
        ''' This method is named init in lower case. InitVariables calls it under that name for
        ''' every map it prepares.
        ''' </summary>
        Public Sub init()
            Dim i As Short
            ReDim bSystemInhibits(31)
            ReDim bBigSystemInhibits(1024)

            For i = 0 To 31
                bSystemInhibits(i).init()

            Next i
        End Sub

    End Structure
    ''' <summary>
    ''' Each per-system map has 57 bytes, indexes 0 to 56.
    ''' </summary>
    Public Structure uSystemInibitMap
        Public bInhibits() As Byte
        Public Sub init()
            ReDim bInhibits(56)

        End Sub

    End Structure

    ''' <summary>
    ''' uList is one display list. Init allocates lList with 513 entries (0 to 512), and iCount is
    ''' kept separately.
    ''' </summary>
    Public Structure uList

        Public iCount As Short
        Public iOptions As Short
        Public sLabel As String
        Public lList() As UInt32

        Public Sub Init()
            ReDim lList(512)
        End Sub

    End Structure
#Region "DeviceID"

    ''' <summary>
    ''' uDeviceIDInfo groups the channels, gains and aux buses for one device ID. Init gives AuxBuss
    ''' 9 entries (0 to 8).
    ''' </summary>
    Public Structure uDeviceIDInfo
        Public Options As Byte
        Public lInChan As UInt32
        Public lOutChan As UInt32
        Public lBussChan As UInt32
        Public lOpto As UInt32
        Public lRelay As UInt32
        Public lTrigger As UInt32
        Public iTrim As Short
        Public iFader As Short
        Public iPan As Short
        Public iAuxCount As Short
        Public lGeneralOptions As Integer
        Public lInputOptions As Integer
        Public AuxBuss() As uAuxChannel

        Public Sub Init()

            ReDim AuxBuss(8)

        End Sub
    End Structure

#End Region
#Region "Auto Events"

    ''' <summary>
    ''' this structure defines an automation event that is stored in the rio
    ''' </summary>
    Public Structure uRioSystemAutoEvents
        Public iEventID As Short
        Public sTitle As String
        Public iEventType As Short
        Public bDays As Byte 'each bit represents a day of the week 1=Sunday, 7=Saturday 0=disable
        Public lEventOptions As UInt32
        Public lTriggerOptions As UInt32
        Public lChan_Main As UInt32
        Public lChan_Aux As UInt32
        Public lTriggerTime As UInt32
        Public iActionCount As Short
        ''' <summary>
        ''' aActions and aConditions start with one entry each from Init. iActionCount and
        ''' iConditionCount are kept separately from the array sizes.
        ''' </summary>
        Public aActions() As uAutoActions
        Public iConditionCount As Short
        Public aConditions() As uAutoConditions

        ''' <summary>
        ''' sets up the arrays
        ''' </summary>
        Public Sub Init()
            ReDim aActions(0)
            ReDim aConditions(0)

        End Sub
    End Structure

#End Region

#Region "Fx"

    ''' <summary>
    ''' this holds information about the plugin's connections and its parameters
    ''' </summary>
    Public Structure uFXPluginInfo
        ''' <summary>
        ''' uFXPluginInfo holds one plugin's parameter state. Init sizes all four parallel arrays to
        ''' 17 entries (0 to 16), so parameter index k addresses the same slot in each array.
        ''' </summary>
        Public Type As Short
        Public Id As Short
        Public ParameterCount As Short
        Public Value() As Short
        Public Names() As String
        Public ChangeCount As Short
        Public CustomValue() As Short
        Public ParameterInfoIndex() As Short

        Public Sub Init()
            ReDim Value(16)
            ReDim Names(16)
            ReDim CustomValue(16)
            ReDim ParameterInfoIndex(16)

        End Sub

    End Structure
    ''' <summary>
    ''' this holds information about the plugin's connections and its parameters
    ''' </summary>
    Public Structure uFXEffectInfo


        ''' <summary>
        ''' uFXEffectInfo describes one effect and its plugins. Init makes room for five plugins (0
        ''' to 4).
        ''' </summary>
        Public Name As String
        Public WhereAssigned As UInt32
        Public InputCount As Short
        Public OutputCount As Short
        Public PluginCount As Short
        Public Plugins() As uFXPluginInfo

        Public Sub Init()

            ReDim Plugins(4)

        End Sub

    End Structure
    ''' <summary>
    ''' this holds information about the plugin's connections and its parameters
    ''' </summary>
    Public Structure uFXParameterInfo

        ''' <summary>
        ''' uFXParameterInfo describes one plugin parameter. Init gives ValueLabels a single entry,
        ''' independent of ValueCount.
        ''' </summary>
        Public PluginType As Short

        Public PluginParameterIndex As Short
        Public ParameterName As String
        Public ValueCount As Short
        Public ValueLabels() As String

        Public Sub Init()

            ReDim ValueLabels(0)

        End Sub

    End Structure
#End Region

#Region "Panel Buttons"
    ''' <summary>
    ''' uSPButdata holds one panel button. Its setup method is named Initialize rather than Init,
    ''' and it gives Item two entries.
    ''' </summary>
    Public Structure uSPButdata
        Public Type As Short
        Public Options As Short
        Public Name As String
        Public Item() As Short

        Public Sub Initialize()
            ReDim Item(1)
        End Sub
    End Structure
#End Region


    '=========================================================================================
    '=========================================================================================
    Public Structure uTextbox

        ''' <summary>
        ''' Every validation routine reads TextBox.Text, so TextBox must be assigned first.
        ''' Otherwise the call raises a null reference error.
        ''' </summary>
        Public TextBox As System.Windows.Forms.TextBox

        ''' <summary>
        ''' ValidateIPPort returns False only when the text is longer than five characters; the
        ''' characters themselves are not examined.
        ''' </summary>
        Public Function ValidateIPPort() As Boolean

            Dim iLength As Short

            ValidateIPPort = True

            iLength = Len(TextBox.Text)
            If iLength > 5 Then ValidateIPPort = False

        End Function
        Public Function ValidateIPAddress() As String

            Dim iPoint As Short
            Dim iArrayPoint As Short
            Dim iData As Short
            Dim sEntered As String
            Dim sTemp As String

            ' This default is what every Exit Function below returns.
            ValidateIPAddress = "0.0.0.0"
            sEntered = TextBox.Text


            ' InStr counts from 1 and returns 0 when there is no dot. A missing dot, or a first
            ' part outside 1 to 3 characters, therefore fails the check below.
            iPoint = InStr(sEntered, ".")      'find first decimal point

            'bounce if period is wrong place (before 2 characters) or if address too long
            '15 characters= 4 chars * 3 breaks + 3 periods
            If iPoint < 2 Or iPoint > 4 Then Exit Function

            iData = CType(Val(Left(sEntered, (iPoint - 1))), Short)
            If iData < 0 Or iData > 255 Then Exit Function
            ' The rebuilt address gets each part as plain digits followed by its dot.
            sTemp = CStr(iData) & "."

            iArrayPoint = iPoint + 1
            iPoint = InStr(iArrayPoint, sEntered, ".")
            ' The next dot must lie one to three characters after the previous one. For example,
            ' "1..2.3" fails here because the second dot sits immediately after the first.
            If iPoint < iArrayPoint + 1 Or iPoint > iArrayPoint + 3 Then Exit Function

            ' Mid takes exactly the characters between the two dots, and the range test that
            ' follows rejects values such as 300.
            iData = CType(Val(Mid(sEntered, iArrayPoint, iPoint - iArrayPoint)), Short)
            If iData < 0 Or iData > 255 Then Exit Function
            sTemp = sTemp & CStr(iData) & "."

            iArrayPoint = iPoint + 1
            iPoint = InStr(iArrayPoint, sEntered, ".")
            If iPoint < iArrayPoint + 1 Or iPoint > iArrayPoint + 3 Then Exit Function

            iData = CType(Val(Mid(sEntered, iArrayPoint, iPoint - iArrayPoint)), Short)
            If iData < 0 Or iData > 255 Then Exit Function
            sTemp = sTemp & CStr(iData) & "."

            iArrayPoint = iPoint + 1
            ' The last part runs to the end of the text. Val stops at the first character that
            ' cannot belong to a number, so trailing text is ignored. A value past 255 is refused
            ' before the conversion, where many digits would overflow the Short.
            If Math.Abs(Val(Mid(sEntered, iArrayPoint))) > 255 Then Exit Function
            iData = CType(Val(Mid(sEntered, iArrayPoint)), Short)
            If iData < 0 Or iData > 255 Then Exit Function

            ' The fourth part is appended without a trailing dot, completing the four-part
            ' address.
            Return sTemp & CStr(iData)

        End Function
        ''' <summary>
        ''' Returns -1 when the text is longer than five characters, is not a number or its value
        ''' is above lMax. Otherwise it returns the value from CInt.
        ''' </summary>
        Public Function ValidateValue(ByVal lMax As Integer) As Integer

            Dim iLength As Short

            ValidateValue = -1

            iLength = Len(TextBox.Text)
            ' Five characters is the longest text accepted, so the largest accepted value has five
            ' digits.
            If iLength > 5 Then Return -1

            If Not IsNumeric(TextBox.Text) Then Return -1
            If Val(TextBox.Text) > lMax Then Return -1
            ' CInt rounds text that contains a fraction, so "2.5" returns 2. Text that passes
            ' IsNumeric in a form CInt cannot convert raises an error, because the function has no
            ' handler.
            Return CInt(TextBox.Text)


        End Function
        ''' <summary>
        ''' ValidateSize returns True unless the text is longer than iSize characters. An empty box
        ''' always passes.
        ''' </summary>
        Public Function ValidateSize(ByVal iSize As Short) As Boolean

            Dim iLength As Short

            ValidateSize = True

            iLength = Len(TextBox.Text)
            If iLength > iSize Then

                ValidateSize = False

            End If


        End Function

    End Structure

    '=========================================================================================
    '=========================================================================================
    '=========================================================================================
    '=========================================================================================
    Public Class Channel
        ''' <summary>
        ''' Channel packs a channel identifier into one UInt32: the channel number in the low 16
        ''' bits, the system in bits 16 to 23 and the type in the top 8 bits. Every setter updates
        ''' both the packed value and the matching field, so the two stay in step. For example,
        ''' FullNumber &amp;H0203000A gives Channel 10, System 3 and Type 2.
        ''' </summary>
        Private m_FullNumber As UInt32
        Private m_Channel As UInt16
        Private m_System As Byte
        Private m_Type As Byte
        Private m_BlockStart As UInt16
        Private m_Offset As UInt16

        ''' <summary>
        ''' Assigning FullNumber is the only way to set all three parts at once; it splits the value
        ''' into m_Channel, m_System and m_Type.
        ''' </summary>
        Public Property FullNumber() As UInt32
            Get
                Return m_FullNumber
            End Get
            Set(ByVal Value As UInt32)
                ' The masks and shifts below extract the low 16 bits, the next 8 bits and the top
                ' 8 bits of the value.
                m_FullNumber = Value
                m_Channel = CType((Value And &HFFFFUL), UInt16)
                m_System = CType(((Value >> 16) And &HFFUL), Byte)
                m_Type = CType((Value >> 24), Byte)
            End Set
        End Property

        Public Property Channel() As UInt16
            Get
                Return m_Channel
            End Get
            Set(ByVal Value As UInt16)
                ' The mask keeps the system and type bits and the new channel replaces the low 16.
                ' For example, with &H0203000A, setting Channel to 7 gives &H02030007.
                m_FullNumber = CType((m_FullNumber And &HFFFF0000) + Value, UInt32)
                m_Channel = Value
            End Set
        End Property

        Public Property System() As Byte
            Get
                Return m_System
            End Get
            Set(ByVal Value As Byte)
                Dim temp As Integer
                ' This clears only bits 16 to 23, so adding the shifted system value cannot carry
                ' into the type byte. For example, setting System to 5 on &H0203000A gives
                ' &H0205000A.
                m_FullNumber = m_FullNumber And &HFF00FFFFUL
                temp = Value
                temp = temp << 16
                m_FullNumber += CType(temp, UInt32)
                m_System = Value
            End Set
        End Property
        Public Property Type() As Byte
            Get
                Return m_Type
            End Get
            Set(ByVal Value As Byte)
                Dim temp As UInt32
                ' This keeps the low 24 bits and clears the type byte before the new type is
                ' added, shifted up by 24.
                m_FullNumber = m_FullNumber And &HFFFFFFUL
                temp = Value
                temp = temp << 24
                m_FullNumber += temp
                m_Type = Value
            End Set
        End Property

        ''' <summary>
        ''' BlockStart asks GetChannelOffset for the block start of the current type each time it is
        ''' read; the cached m_BlockStart is refreshed on every read.
        ''' </summary>
        Public ReadOnly Property BlockStart() As UInt16
            Get
                m_BlockStart = GetChannelOffset()
                Return m_BlockStart
            End Get
        End Property

        Public ReadOnly Property ChannelBaseIndex() As UInt16
            Get


                ' The offset is recalculated from the current global block starts on every read,
                ' so changes to those globals take effect at once.
                m_BlockStart = GetChannelOffset()

                ' The base index is the type's block start plus the channel number. For example, a
                ' block start of 100 and channel 5 give 105.
                m_Offset = CType((m_BlockStart + m_Channel), UInt16)
                ' The result is capped at 16383. IIf returns an Object, which is why the value is
                ' converted back to UInt16.
                m_Offset = CType(IIf(m_Offset > 16383, 16383S, m_Offset), UInt16)

                Return m_Offset

            End Get
        End Property
        ''' <summary>
        ''' GetChannelOffset maps the type byte to the first index of its block, using the start
        ''' globals that InitVariables sets from the constants. Opto and relay types map to 0 and
        ''' the DVC_TRIGGER type to 16383. Any type not listed also returns 0, because iReturn
        ''' starts at zero.
        ''' </summary>
        Public Function GetChannelOffset() As UInt16

            Dim iReturn As Short

            Select Case m_Type
                Case gcUSERINPUTTYPE : iReturn = gviUserInputStart
                Case gcMIXBUSINPUTTYPE : iReturn = gviMixBusInputStart
                Case gcNETWORKINPUTTYPE : iReturn = gviNetworkInputStart
                Case gcDSPFXINPUTTYPE : iReturn = gviDSPFXInputStart

                Case gcUSEROUTPUTTYPE : iReturn = gviUSEROutputStart
                Case gcMIXBUSOUTPUTTYPE : iReturn = gviMixBusOutputStart
                Case gcNETWORKOUTPUTTYPE : iReturn = gviNetworkOutputStart
                Case gcFIXEDOUTPUTTYPE : iReturn = gviFixedOutputStart

                Case gcDSPFXOUTPUTTYPE : iReturn = gviDSPFXOutputStart

                ' These types start their blocks at index 0, so their base index equals the
                ' channel number.
                Case gcOPTOTYPE : iReturn = 0
                Case gcRELAYTYPE : iReturn = 0

                Case Chan.DVC_OPTO : iReturn = 0
                Case Chan.DVC_RELAY : iReturn = 0
                Case Chan.DVC_TRIGGER : iReturn = 16383

            End Select

            Return CType(iReturn, UInt16)

        End Function

    End Class


    '=========================================================================================
    '=========================================================================================
    '=========================================================================================
    '=========================================================================================
    Public Class uAlphas
        Inherits Channel

        ''' <summary>
        ''' uAlphas adds a text label to a Channel. GetAllAlphas copies both FullNumber and Label
        ''' into new objects, so the copies are independent of the source entries.
        ''' </summary>
        Private sLabel As String

        Public Property Label() As String
            Set(ByVal Value As String)
                sLabel = Value
            End Set
            Get
                Return sLabel
            End Get
        End Property
    End Class

    '=========================================================================================
    '=========================================================================================
    Public Structure u32KDSystemAutoEvents
        Public EventType As Short
        Public Title As String
        Public lTriggerInput As UInt32
        Public lTriggerOutput As UInt32
        Public lTriggerOptions As UInt32
        Public CommandType As UInt32
        Public lInput As UInt32 'main
        Public lOutput As UInt32
        Public Aux As Short
        Public ConditionalControl As Short
        Public ConditionalInput As Short
        Public ConditionalOutput As Short
        Public ConditionalOpto As Short
        Public ConditionalRelay As Short

    End Structure

    ''' <summary>
    ''' uAddress holds the configuration of one port address: its channels and GPIO, device ID,
    ''' display lists, console links, option words and button count. InitVariables does not set it
    ''' up beyond uPort.Init creating four entries.
    ''' </summary>
    Public Structure uAddress


        Public bState As Byte
        Public iType As UInt32

        Public lInChan As UInt32
        Public lOutChan As UInt32
        Public lBussChan As UInt32
        Public lOpto As UInt32
        Public lRelay As UInt32
        Public lTrigger As UInt32
        Public lActive As UInt32

        Public lDeviceID As UInt32

        ' Address Information
        Public lRemoteDeviceID As UInt32
        Public iInDisplayList As Short
        Public iOutDisplayList As Short

        Public lLocation As UInt32
        Public lConsole As UInt32
        Public lRemoteConsole As UInt32

        Public iButTemplate As Short

        Public lFaderDisableTrigger As UInt32
        Public iRemoteControlType As Short


        Public lAddressOptions As Int32
        Public lConsoleOptions As Int32
        Public lIcomOptions As Int32
        Public lExternalSwitcherOut As UInt32
        Public lExternalSwitcherIn As UInt32
        Public lMixMinusOn As UInt32
        Public lMixMinusOff As UInt32
        Public lMFDOptions As Int32
        Public iComDelayTime As Short
        Public iDimValue As Short

        ' Button Information
        Public bButtonCount As Byte
        Public sPanelAlpha As String

    End Structure

    ''' <summary>
    ''' uAddressStatus holds the reported status, type and version text of one port address;
    ''' uPortStatus.Init creates four of them.
    ''' </summary>
    Public Structure uAddressStatus
        Public bStatus As Byte
        Public iType As Short
        Public sVersion As String

    End Structure
    ''' <summary>
    ''' uAuditInfo records where a command came from, both as a frame, slot, port, address and
    ''' button path and as a socket address and port, together with a time stamp.
    ''' </summary>
    Public Structure uAuditInfo

        ' Identifies a Command
        Public iOrigin As Short
        Public iSysID As UInt16
        Public iFrame As UInt16
        Public iSlot As UInt16
        Public iPort As UInt16
        Public iAddress As UInt16
        Public iButton As UInt16

        ' Identifies a Socket
        Public lIPAddress As UInt32
        Public lIPPort As UInt32

        ' Timestamp
        Public Time As uAuditTime

    End Structure
    ''' <summary>
    ''' uAuditTime keeps the time stamp broken into separate Short fields rather than a single date
    ''' value.
    ''' </summary>
    Public Structure uAuditTime

        Public iYear As Short
        Public iMonth As Short
        Public iDay As Short
        Public iHour As Short
        Public iMinute As Short
        Public iSecond As Short

    End Structure
    ''' <summary>
    ''' uAutoActions is one automation action. The channel fields are filled according to iType, and
    ''' lDelay is stored as a UInt32.
    ''' </summary>
    Public Structure uAutoActions

        Public iType As Short
        Public lDelay As UInt32

        ' union
        Public lChan_Main As UInt32 ' source, gpio, etc.
        Public lChan_Aux As UInt32
        Public lChan_DeviceID As UInt32
        Public lChan_Console As UInt32

        Public iGain_Type As Short
        Public iGain As Short

        Public lActionOptions As UInt32

    End Structure

    ''' <summary>
    ''' uAutoConditions is one condition of an automation event, with a start and end time held as
    ''' UInt32 values.
    ''' </summary>
    Public Structure uAutoConditions
        Public iType As Short ' input type, silence, meter, snapshot...
        Public lChan_Main As UInt32 ' union 'main1, gpio, timer
        Public lChan_Aux As UInt32 ' union 'main...
        Public lTime_Start As UInt32
        Public lTime_End As UInt32
        Public lConditionOptions As UInt32
    End Structure
    ''' <summary>
    ''' uAuxChannel is one aux bus entry within uDeviceIDInfo.AuxBuss.
    ''' </summary>
    Public Structure uAuxChannel
        Public lChannel As UInt32
        Public lOptions As Int32
        Public iGain As Short
        Public iType As Short
        Public bScreenIndex As Short
    End Structure
    ' Public structure copy of cbutdata.
    Public Structure uButdata

        ''' <summary>
        ''' InitVariables sets every button's three type fields to gcbsMUTE and both items to
        ''' gcNOTDEFINED, and calls GroupItems.Init.
        ''' </summary>
        Public sLabel As String
        Public iPrimaryType As Short
        Public iSecondaryType As Short
        Public iTallyType As Short
        Public lItem1 As UInt32
        Public lItem2 As UInt32
        Public lTallyChannel As UInt32
        Public lOptions As UInt32

        ''' <summary>
        ''' GroupItems is a Structure inside each button, so it has to be initialised through the
        ''' array element itself, as InitVariables does.
        ''' </summary>
        Public GroupItems As uGroupData

    End Structure

    ''' <summary>
    ''' uConnectionInfo is one cell of the crosspoint grid: source channel, device, gain and aux ID,
    ''' plus the audit record of the command that set it.
    ''' </summary>
    Public Structure uConnectionInfo

        Public lSource As UInt32
        Public lDeviceID As UInt32
        Public iGain As Short
        Public iAuxID As Short
        Public AuditInfo As uAuditInfo

    End Structure


    ''' <summary>
    ''' uDSPAllocation records how one plugin uses DSP loops and tasks. EffectID is left unsized
    ''' here.
    ''' </summary>
    Public Structure uDSPAllocation

        Public PluginID As Short     'plugin id found in the dsp bundle info or Pan/Sum is a constant
        Public LoopCount As Short    'Number of Sample Loops Used for 1 sample period
        Public TaskCount As Short    '0,1,2 or 3 tasks (1 task = 450 k0ops/s)
        Public EffectID() As Short   'array for each task

    End Structure

    ''' <summary>
    ''' uDSPAssignment holds one DSP assignment, with one EffectID entry per chain. Nothing here
    ''' sizes that array.
    ''' </summary>
    Public Structure uDSPAssignment

        Public iType As Short
        Public lAssocID As UInt32 'Mixcore=card number,Fxc=effect id
        Public Options As Short 'bit mapped flags indicating Fxc definition
        Public ChainCount As Short  'Number of plugin chains
        Public EffectID() As Short  'array for each chain in an fxc

    End Structure
    ''' <summary>
    ''' uDSPBundleInfo pairs a code ID with its version number.
    ''' </summary>
    Public Structure uDSPBundleInfo
        Public CodeID As Short
        Public Version As Short
    End Structure

    ' Public structure copy of cdevice.
    Public Structure uDevice

        ''' <summary>
        ''' uDevice holds one entry of uLocalSystem.Devices, which Init sizes to 16.
        ''' </summary>
        Public tValid As Boolean
        Public iType As Short
        Public iDevice As Short
        Public iVersion As Short
        Public sVersion As String

    End Structure

    'Public structure copy of cerror.
    Public Structure uError

        ''' <summary>
        ''' uError is the shape of gvaLastError, holding a numeric time, a type, date text and a
        ''' message.
        ''' </summary>
        Public Time As Integer
        Public iType As Short
        Public sDate As String
        Public sMessage As String

    End Structure


    ''' <summary>
    ''' uGPIOConfig holds the configuration of one opto, relay or trigger. InitVariables sizes the
    ''' three config arrays from the local maximum constants, with 1025 entries for triggers.
    ''' </summary>
    Public Structure uGPIOConfig

        Public lInChannel As UInt32
        Public lOutChannel As UInt32
        Public lSlave As UInt32
        Public iControl As Short
        Public sNote As String

    End Structure

    ''' <summary>
    ''' uIPClient records a client's type, its index and whether it is connected.
    ''' </summary>
    Public Structure uIPClient

        Public iType As Short
        Public iIndex As Short
        Public tConnected As Boolean

    End Structure

    ' Public structure copy of cipconnections.
    Public Structure uIPConnections

        ''' <summary>
        ''' uIPConnections is one remote address and port within uIPPortType.Connections.
        ''' </summary>
        Public IPAddress As String
        Public RemotePort As Integer

    End Structure


    '=========================================================================================
    '=========================================================================================

    Public Structure uInfoRequestValues

        ''' <summary>
        ''' uInfoRequestValues is one entry of gvaInfoRequestValues: a label and its request code.
        ''' </summary>
        Public sLabel As String
        Public iValue As Short

    End Structure
    ''' <summary>
    ''' uInputChan holds the local configuration of one input channel. InitVariables sizes
    ''' gvaInChanInfo to gcMAXLOCALINPUTS + 1 entries, and GetAllAlphas takes local labels from
    ''' sLocalAlpha.
    ''' </summary>
    Public Structure uInputChan
        Public lChannel As UInt32

        Public bLink As Byte
        Public bSampleRateConversion As Byte

        Public iType As Short
        Public iTrimGain As Short '+- gain
        Public lLocation As UInt32

        Public lIFBChan As UInt32

        ' Relay associated with the input channel.
        Public lAssocRelayOn As UInt32
        Public lAssocRelayOff As UInt32

        ' Opto associated with the input channel.
        Public lAssocOptoOn As UInt32
        Public lAssocOptoOff As UInt32
        Public lAssocOptoCough As UInt32
        Public lAssocOptoCueOn As UInt32
        Public lAssocOptoOffLED As UInt32

        Public lOptions As UInt32
        Public RemoteSystem As uRemoteSystem
        Public sLocalAlpha As String
        Public sChannelNotes As String
        Public MixMinus As uMixMinusInputInfo
        Public SilenceDetect As uSilenceDetect

    End Structure

    ''' <summary>
    ''' uLegacyAdvancedTake carries the fields of one advanced take command as separate values.
    ''' </summary>
    Public Structure uLegacyAdvancedTake
        Public iDeviceID As Short
        Public iInput As Short
        Public iOutput As Short
        Public iGain As Short
        Public iTrim As Short
        Public iFader As Short
        Public iPan As Short
        Public iAux As Short
        Public iAuxID As Short
        Public iType As Short
        Public bInMode As Byte
        Public bSourceOptions As Byte
        Public bDestinationOptions As Byte
        Public bChannelConfig As Byte

    End Structure

    ''' <summary>
    ''' uLegacyChannelData is one row of the flattened tables that BuildLegacyData builds. bLink is
    ''' copied only for inputs and outputs and stays 0 in the other tables.
    ''' </summary>
    Public Structure uLegacyChannelData
        Public lFullChannel As UInt32
        Public sAlphas As String
        Public bLink As Byte
    End Structure
    ''' <summary>
    ''' Every field in uLegacyGainChange is a Short.
    ''' </summary>
    Public Structure uLegacyGainChange

        ' PURPOSE: Transfers Legacy Relative Gain Change commands from the CAudit
        '          to forwarding functions in the legacy and client classes
        Public iDeviceID As Short
        Public iChan1 As Short
        Public iChan2 As Short
        Public iGain As Short
        Public iAuxID As Short
        Public iStage As Short
        Public iOpt As Short

    End Structure
    ''' <summary>
    ''' uMixMinusInputInfo holds the mix-minus routing of one input: device, master and slave
    ''' outputs, plus device ID, console and options.
    ''' </summary>
    Public Structure uMixMinusInputInfo

        Public lDeviceOut As UInt32
        Public lMasterOut As UInt32
        Public lSlaveOut As UInt32
        Public lDeviceID As UInt32
        Public lConsole As UInt32
        Public lOptions As UInt32


    End Structure

    ''' <summary>
    ''' uMixMinusOutputInfo holds the mix-minus source channel and master output of one output
    ''' channel.
    ''' </summary>
    Public Structure uMixMinusOutputInfo

        Public lSourceChannel As UInt32
        Public lMasterOut As UInt32
        Public lOptions As UInt32


    End Structure

    '=========================================================================================
    '=========================================================================================
    Public Structure uOutputChan

        ''' <summary>
        ''' uOutputChan holds the local configuration of one output channel. InitVariables calls
        ''' Mutes.Init for indexes 0 to gcMAXLOCALOUTPUTS - 1.
        ''' </summary>
        Public lChannel As UInt32
        Public bLink As Byte
        Public iBusType As Short
        Public lLocation As UInt32
        Public lOptions As UInt32
        ' Routing info for this channel. 
        Public iAuxId As Short
        Public iTrimGain As Short '0-18k+-gain added to lDSPOutputGain is set
        ' Master and auto inhibit related info.
        Public iDSPOutputGain As Short
        Public sLocalAlpha As String
        Public sChannelNotes As String
        Public MixMinus As uMixMinusOutputInfo
        Public SilenceDetect As uSilenceDetect
        Public Mutes As uLocationMutes
    End Structure
    ''' <summary>
    ''' uPanelButdata holds one panel's buttons; Count is stored separately from the Buttons array
    ''' size.
    ''' </summary>
    Public Structure uPanelButdata
        Public Count As Short
        Public Options As Short
        Public Buttons() As uSPButdata
    End Structure
    ''' <summary>
    ''' uPanelList is a labelled list of Short items, with Count stored separately from the array.
    ''' </summary>
    Public Structure uPanelList
        Public Count As Short
        Public Label As String
        Public List() As Short
    End Structure

    '=========================================================================================
    '=========================================================================================
    Public Structure uRemoteConnections
        ''' <summary>
        ''' uRemoteConnections holds one remote connection, with the address stored as a UInt32.
        ''' </summary>
        Public lIPAddress As UInt32
        Public lIPPort As Integer '0 = unconnected
        Public iType As Short
        Public iSystemID As Short
    End Structure
    ''' <summary>
    ''' Only the link byte of a remote input channel is kept, and BuildLegacyData copies it into the
    ''' legacy input table.
    ''' </summary>
    Public Structure uRemoteInputChan
        Public bLink As Byte
    End Structure
    ''' <summary>
    ''' Only the link byte of a remote output channel is kept, and BuildLegacyData copies it into
    ''' the legacy output table.
    ''' </summary>
    Public Structure uRemoteOutputChan
        Public bLink As Byte

    End Structure
    ''' <summary>
    ''' uRemoteSystem gives an input channel its remote channel number and option bits.
    ''' </summary>
    Public Structure uRemoteSystem

        Public lRemoteChannel As UInt32
        Public lOptions As UInt32
    End Structure

    '=========================================================================================
    '=========================================================================================
    Public Structure uSilenceDetect


        ''' <summary>
        ''' uSilenceDetect holds the silence and peak-meter settings of one channel, each with its
        ''' own options and device.
        ''' </summary>
        Public bStatus As Byte 'broadcast notes
        Public lSilenceOptions As UInt32 'broadcast type
        Public iThreshold As Short 'silence threshold constant
        Public iTimeIn As Short 'silence hold constant
        Public iTimeOut As Short 'meter timer constant
        Public lSilenceDevice As UInt32 'single device ID for gang
        Public lPeakOptions As UInt32 'peakmeter options
        Public iPeakThreshold As Short 'silence threshold constant
        Public iHoldTime As Short 'silence threshold constant
        Public lPeakDevice As UInt32 'single device ID for gang
    End Structure
    ''' <summary>
    ''' uSlots describes one entry of uLocalSystem.Slots: its first channels, channel counts,
    ''' options and type.
    ''' </summary>
    Public Structure uSlots

        Public iFirstInChan As Short
        Public iFirstOutChan As Short
        Public iInChanCount As Short
        Public iOutChanCount As Short
        Public lOptions As UInt32 ' slot options
        Public lType As UInt32

    End Structure
    ''' <summary>
    ''' uSnapShotLabels holds a snapshot's label with its console, key and restore delay.
    ''' </summary>
    Public Structure uSnapShotLabels


        Public sLabel As String
        Public lConsole As UInt32
        Public iKey As Short
        Public iRestoreDelay As Short

    End Structure
    '=========================================================================================
    '=========================================================================================
    Public Structure uUserGroupData

        ''' <summary>
        ''' uUserGroupData holds a count and two Short arrays, iItem and iType, which are not sized
        ''' here.
        ''' </summary>
        Public iCount As Short
        Public iItem() As Short
        Public iType() As Short
    End Structure

    ''' <summary>
    ''' uXpointModItems is a fixed set of byte-sized settings plus two channel numbers.
    ''' </summary>
    Public Structure uXpointModItems


        Public Type As Byte
        Public Lock As Byte
        Public TimeIn As Byte
        Public TimeOut As Byte
        Public TransitionControl As Byte
        Public Chan1 As Short
        Public Chan2 As Short
    End Structure

    ''' <summary>
    ''' InitVariables prepares all shared state in a fixed order. It sets the path, reads settings,
    ''' builds the info request table, sets the window title, arms startup, sizes and initialises
    ''' every table, sets the channel block starts, then reads the panel data file. On any error it
    ''' shows a message and stops, and the steps after the failing one do not run.
    ''' </summary>
    Public Sub InitVariables()

        On Error GoTo Bad_Init_Vars

        'These Variables are initialized when the program is started
        ' this proc also sets the initial values for things like
        ' the switcher system number and user interface limits

        Dim iLen As Integer

        ' For example, a directory of C:\App becomes C:\App\, while a path already ending in a
        ' backslash is kept unchanged.
        gvsLocalPath = My.Application.Info.DirectoryPath

        iLen = Len(gvsLocalPath)
        ' IIf returns an Object, so the chosen text is converted back to String before it is
        ' appended.
        gvsLocalPath &= CType(IIf(Mid(My.Application.Info.DirectoryPath, iLen, 1) = "\", "", "\"), String)

        ' The lines below read gvtDemoMode, gvtQuickBootMode, gvsTitle and gvsSwitcherIPAddr, so
        ' those must hold their settings by the time this call returns.
        ReadIniFile()

        InitInfoRequestValues()

        ' GetAllAlphas and BuildLegacyData index gvaSystems and gvaSystemAlphas with this number,
        ' so it has to lie between 0 and 31.
        gvaLocalSystem.iSystemNumber = gciENHANCEDDEVICEADDRESS

        gvsSASPROMPT = csESC & "[2J" & csESC & "[HSAS READY>"

        Dim iIndex As Integer
        Dim sTemp As String

        iIndex = 0
        ' In demo mode the label is fixed text; otherwise the switcher label is simply its IP
        ' address.
        If gvtDemoMode = True Then gvsSwitcherLabel = "Demo Mode" Else gvsSwitcherLabel = gvsSwitcherIPAddr


        ' Demo mode takes precedence over quick boot mode, and the configured title is appended
        ' only in the two non-demo branches.
        If gvtDemoMode = True Then
            sTemp = "GARRETRA RioBravo Server Module - Demo Mode"

        Else

            If gvtQuickBootMode = True Then
                sTemp = "GARRETRA RioBravo Server Module - QBoot "

                If gvsTitle <> "" Then sTemp = sTemp & "- " & gvsTitle


            Else
                sTemp = "GARRETRA RioBravo Server Module "
                If gvsTitle <> "" Then sTemp = sTemp & "- " & gvsTitle

            End If
        End If

        FrmMain.Text = sTemp

        ' Startup is armed here; SystemStartup clears gvtStartup at its last step.
        gvtStartup = True 'forces a send of header at startup
        gviStartupStep = 0


        ' The allowed miss counts come from constants, so they cannot be configured at this point.
        gviAllowedMisses = gcALLOWEDMISSES
        gviAllowedClientMisses = gcALLOWEDCLIENTMISSES

        gvtEnabled = True


        ' System-specific high level info.

        gviSwitcherIn = gcMAXLOCALINPUTS
        ' gviSwitcherOut is passed to gvaCrosspoint.Init just below, which caps the output count
        ' at 468.
        gviSwitcherOut = gcMAXLOCALOUTPUTS


        gviOptoCount = gcMAXLOCALOPTOS
        gviRelayCount = gcMAXLOCALRELAYS

        ' Initialize the array of crosspoint status
        gvaCrosspoint.Init(gviSwitcherOut)

        ' Inhibit Maps
        ReDim gvaInhibitMaps(gcMAXLOCALOUTPUTS)

        Dim m As Integer

        ' Each map gets its 32 system maps of 57 bytes and its 1025-byte map through init.
        For m = 0 To gcMAXLOCALOUTPUTS - 1
            gvaInhibitMaps(m).init()

        Next m

        ' System Objects Initialized

        gvaLocalSystem.Init()

        ' Open information requests.
        gvaOpenInfoRequests.Init()
        Dim s As Integer


        ' Each pass adds one alpha container and resets one system's channel arrays to a single
        ' entry, keeping list index s matched with gvaSystems(s).
        For s = 0 To 31
            gvaSystemAlphas.Add(New uSystemAlphas)
            gvaSystems(s).Init(0, 0)

        Next s

        Dim i As Integer

        ' Each port gets four address entries and four status entries.
        For i = 0 To 15

            ' Physical port status and configuration outside of systems.
            gvaPorts(i).Init()
            gvaPortStatus(i).Init()

        Next i

        For iIndex = 0 To 15
            ' Each console gets a meter bus array of gcMAXMETERS + 1 entries.
            gvaConsoles(iIndex).Init(gcMAXMETERS)
        Next

        ' Relay, Opto and Trigger Status Arrays
        ReDim gviRelayState(gcMAXLOCALRELAYS)
        ' The opto and relay state arrays follow the local maximum constants, while the trigger
        ' array is fixed at 1025 entries.
        ReDim gviOptoState(gcMAXLOCALOPTOS)
        ReDim gviTriggerState(1024)

        ' Relay, Opto and Trigger config Array
        ReDim gvaRelayConfig(gcMAXLOCALRELAYS)
        ReDim gvaOptoConfig(gcMAXLOCALOPTOS)
        ReDim gvaTriggerConfig(1024)


        ' These arrays hold one entry per local channel index, 0 to the maximum constant.
        ReDim gvaInChanInfo(gcMAXLOCALINPUTS)
        ReDim gvaOutChanInfo(gcMAXLOCALOUTPUTS)


        ' Each output channel's mute list gets 8 device slots.
        For i = 0 To gcMAXLOCALOUTPUTS - 1
            gvaOutChanInfo(i).Mutes.Init()

        Next i


        ' The array is sized by count, so valid indexes run from 0 to gcMAXTEMPLATES - 1 and from
        ' 0 to gcMAXBUTTONS - 1.
        ReDim gvaSwitcherButtons(gcMAXTEMPLATES - 1, gcMAXBUTTONS - 1)

        Dim iButton As Integer

        For i = 0 To gcMAXTEMPLATES - 1

            For iButton = 0 To gcMAXBUTTONS - 1

                ' Every button starts with mute types and both items set to gcNOTDEFINED.
                gvaSwitcherButtons(i, iButton).iPrimaryType = gcbsMUTE
                gvaSwitcherButtons(i, iButton).iSecondaryType = gcbsMUTE
                gvaSwitcherButtons(i, iButton).iTallyType = gcbsMUTE
                gvaSwitcherButtons(i, iButton).lItem1 = gcNOTDEFINED
                gvaSwitcherButtons(i, iButton).lItem2 = gcNOTDEFINED
                gvaSwitcherButtons(i, iButton).GroupItems.Init()

            Next iButton
        Next i

        ' The display lists were declared with 65 entries, so gcMAXDISPLAYLISTS must not exceed
        ' 64.
        For i = 0 To gcMAXDISPLAYLISTS
            gvaInDispList(i).Init()
            gvaOutDispList(i).Init()
        Next i


        ' gvaDeviceID has 65 entries, so gcMAXDEVICEID must not exceed 64.
        For i = 0 To gcMAXDEVICEID
            gvaDeviceID(i).Init()
        Next

        ' gvaSystemAutoEvents has 1001 entries, so gcMAXAUTOEVENTS must not exceed 1000.
        For i = 0 To gcMAXAUTOEVENTS
            gvaSystemAutoEvents(i).Init()
        Next i


        ' The switcher type stays unknown until something else sets it.
        gviSwitcherType = GARRETRA_TYPE_UNKNOWN

        ' These block starts are what Channel.GetChannelOffset returns for each channel type, so
        ' they must be set before any Channel base index is read.
        gviUserInputStart = gcUSERINPUTSTART_RB


        gviMixBusInputStart = gcMIXBUSINPUTSTART_RB
        gviNetworkInputStart = gcNETWORKINPUTSTART_RB
        gviDSPFXInputStart = gcDSPFXINPUTSTART_RB


        gviUSEROutputStart = gcUSEROUTPUTSTART_RB

        gviMixBusOutputStart = gcMIXBUSOUTPUTSTART_RB
        gviNetworkOutputStart = gcNETWORKOUTPUTSTART_RB
        gviFixedOutputStart = gcFIXEDOUTPUTSTART_RB

        gviDSPFXOutputStart = gcDSPFXOUTPUTSTART_RB

        ' Step 2 of SystemStartup sets this back to False.
        gvtLostConnect = True

        ' The panel data file is read last, after the tables it may fill have been sized.
        ReadMultiPanelEXDatFile()

        If gvtDemoMode = True Then


        End If

        Exit Sub

' Execution lands here from any step above, so a failure leaves every later array unsized and
' every later structure uninitialised.
Bad_Init_Vars:
        ErrorMessage("Error Initializing Variables", "Init Error")
    End Sub
    ''' <summary>
    ''' RecordChannelBlockCount stores the channel count of one block type in that system's
    ''' gvaSystems entry. Opto, relay and trigger types are accepted but change nothing. System
    ''' numbers above gcMAXSYSTEMS are dropped without a message.
    ''' </summary>
    Public Sub RecordChannelBlockCount(ByVal iSystem As Short, ByVal iChannelType As Short, ByVal iCount As Short)

        'called any time we receive an XX,a,b command
        'need to check value a

        If iSystem > gcMAXSYSTEMS Then Exit Sub

        ' Only the eight input and output block types change anything. A type not listed here is
        ' ignored.
        Select Case iChannelType

            Case gcUSERINPUTTYPE : gvaSystems(iSystem).iUserInputCount = iCount
            Case gcMIXBUSINPUTTYPE : gvaSystems(iSystem).iBusInputCount = iCount
            Case gcNETWORKINPUTTYPE : gvaSystems(iSystem).iNetworkInputCount = iCount
            Case gcDSPFXINPUTTYPE : gvaSystems(iSystem).iFxInputCount = iCount

            Case gcUSEROUTPUTTYPE : gvaSystems(iSystem).iUserOutputCount = iCount
            Case gcMIXBUSOUTPUTTYPE : gvaSystems(iSystem).iBusOutputCount = iCount
            Case gcNETWORKOUTPUTTYPE : gvaSystems(iSystem).iNetworkOutputCount = iCount
            Case gcFIXEDOUTPUTTYPE : gvaSystems(iSystem).iFixedOutputCount = iCount
            ' These cases exist only so the types are accepted without changing any stored count.
            Case gcOPTOTYPE
            Case gcRELAYTYPE

            Case Chan.DST_OPTO
            Case Chan.DST_RELAY


            Case Chan.DVC_OPTO
            Case Chan.DVC_RELAY
            Case Chan.DVC_TRIGGER

        End Select


    End Sub

    ''' <summary>
    ''' RecordChannelBlockStart stores the first index of one block type for a system. Because
    ''' gvaSystems ends at index 31, the guard below keeps writes in range only while gcMAXSYSTEMS
    ''' is 31 or less.
    ''' </summary>
    Public Sub RecordChannelBlockStart(ByVal iSystem As Short, ByVal iChannelType As Short, ByVal iStart As Short)

        ' System numbers above gcMAXSYSTEMS are dropped without a message.
        If iSystem > gcMAXSYSTEMS Then Exit Sub

        ' Opto, relay and trigger types are accepted without storing anything.
        Select Case iChannelType

            Case gcUSERINPUTTYPE : gvaSystems(iSystem).iUserInputStart = iStart
            Case gcMIXBUSINPUTTYPE : gvaSystems(iSystem).iBusInputStart = iStart
            Case gcNETWORKINPUTTYPE : gvaSystems(iSystem).iNetworkInputStart = iStart
            Case gcDSPFXINPUTTYPE : gvaSystems(iSystem).iFxInputStart = iStart

            ' The user output start is stored in iOutputChannelStart; iUserOutputStart is not
            ' written here.
            Case gcUSEROUTPUTTYPE : gvaSystems(iSystem).iOutputChannelStart = iStart
            Case gcMIXBUSOUTPUTTYPE : gvaSystems(iSystem).iBusOutputStart = iStart
            Case gcNETWORKOUTPUTTYPE : gvaSystems(iSystem).iNetworkOutputStart = iStart
            Case gcFIXEDOUTPUTTYPE : gvaSystems(iSystem).iFixedOutputStart = iStart

            Case gcOPTOTYPE
            Case gcRELAYTYPE

            Case Chan.DST_OPTO
            Case Chan.DST_RELAY

            Case Chan.DVC_OPTO
            Case Chan.DVC_RELAY
            Case Chan.DVC_TRIGGER

        End Select

    End Sub


    ''' <summary>
    ''' RecordChannelTypeCount stores a per-system total by info request code. Both codes of each
    ''' pair, such as 10 and 15, set the same field. For example, (2, 25, 48) sets
    ''' gvaSystems(2).iOutputChannelCount to 48. GetChannelCounts, GetAllAlphas and BuildLegacyData
    ''' read these totals.
    ''' </summary>
    Public Sub RecordChannelTypeCount(ByVal iSystem As Short, ByVal iChannelType As Short, ByVal iCount As Short)

        'called any time we receive a XX,cc command where cc=count
        'need to check value c

        If iSystem > gcMAXSYSTEMS Then Exit Sub

        ' Codes follow the info request table: 10s are inputs, 20s outputs, 30s optos, 40s relays,
        ' 50s triggers, 70 locations, and 80 and 81 console alphas.
        Select Case iChannelType

            Case 10, 15 : gvaSystems(iSystem).iInputChannelCount = iCount
            Case 20, 25 : gvaSystems(iSystem).iOutputChannelCount = iCount
            Case 30, 35 : gvaSystems(iSystem).iOptoCount = iCount
            Case 40, 45 : gvaSystems(iSystem).iRelayCount = iCount
            Case 50, 55 : gvaSystems(iSystem).iTriggerCount = iCount
            ' Code 14 is accepted and ignored, the same as any code not listed.
            Case 14

            Case 70 : gvaSystems(iSystem).iLocationCount = iCount
            Case 80, 81 : gvaSystems(iSystem).iConsoleAlphaCount = iCount

        End Select

    End Sub


    ''' <summary>
    ''' InitInfoRequestValues fills the table of selectable info requests, pairing each label with
    ''' the numeric code sent to the switcher. It writes 46 entries at indexes 0 to 45, so slot 46
    ''' keeps its default empty label and code 0. One more entry fits without changing the ReDim; a
    ''' second would need a larger bound.
    ''' </summary>
    Public Sub InitInfoRequestValues()

        Dim i As Short


        ' This ReDim clears any earlier contents, so the table can be rebuilt without leftovers.
        ReDim gvaInfoRequestValues(46)
        i = 0

        ' Alpha and link codes come in pairs: the lower code asks for the local system and the
        ' code 5 higher asks for all systems.
        gvaInfoRequestValues(i).sLabel = "Source Alphas - Local System"
        gvaInfoRequestValues(i).iValue = 10
        i += 1

        gvaInfoRequestValues(i).sLabel = "Source Alphas - All Systems"
        gvaInfoRequestValues(i).iValue = 15
        i += 1


        gvaInfoRequestValues(i).sLabel = "Destination Alphas - Local System"
        gvaInfoRequestValues(i).iValue = 20
        i += 1

        gvaInfoRequestValues(i).sLabel = "Destination Alphas - All Systems"
        gvaInfoRequestValues(i).iValue = 25
        i += 1

        gvaInfoRequestValues(i).sLabel = "Opto Alphas - Local System"
        gvaInfoRequestValues(i).iValue = 30
        i += 1


        gvaInfoRequestValues(i).sLabel = "Opto Alphas - All Systems"
        gvaInfoRequestValues(i).iValue = 35
        i += 1


        gvaInfoRequestValues(i).sLabel = "Relay Alphas - Local System"
        gvaInfoRequestValues(i).iValue = 40
        i += 1


        gvaInfoRequestValues(i).sLabel = "Relay Alphas - All Systems"
        gvaInfoRequestValues(i).iValue = 45
        i += 1

        gvaInfoRequestValues(i).sLabel = "Event Trigger Alphas - Local System"
        gvaInfoRequestValues(i).iValue = 50
        i += 1

        gvaInfoRequestValues(i).sLabel = "Event Trigger Alphas - All Systems"
        gvaInfoRequestValues(i).iValue = 55
        i += 1

        ' Codes 11 and 21 are the local-only alpha requests that GetAllAlphas serves from the
        ' local channel labels.
        gvaInfoRequestValues(i).sLabel = "Local Source Alphas"
        gvaInfoRequestValues(i).iValue = 11
        i += 1


        gvaInfoRequestValues(i).sLabel = "Local Destination Alphas"
        gvaInfoRequestValues(i).iValue = 21
        i += 1

        gvaInfoRequestValues(i).sLabel = "Location Alphas"
        gvaInfoRequestValues(i).iValue = 70
        i += 1

        gvaInfoRequestValues(i).sLabel = "Console Alphas - Local System"
        gvaInfoRequestValues(i).iValue = 80
        i += 1

        gvaInfoRequestValues(i).sLabel = "Console Alphas - All Systems"
        gvaInfoRequestValues(i).iValue = 81

        i += 1

        gvaInfoRequestValues(i).sLabel = "Source Links - Local System"
        gvaInfoRequestValues(i).iValue = 100
        i += 1

        gvaInfoRequestValues(i).sLabel = "Source Links - All Systems"
        gvaInfoRequestValues(i).iValue = 105
        i += 1

        gvaInfoRequestValues(i).sLabel = "Destination Links - Local System"
        gvaInfoRequestValues(i).iValue = 110
        i += 1

        gvaInfoRequestValues(i).sLabel = "Destination Links - All Systems"
        gvaInfoRequestValues(i).iValue = 115
        i += 1

        gvaInfoRequestValues(i).sLabel = "Source Channel Configuration"
        gvaInfoRequestValues(i).iValue = 130
        i += 1

        gvaInfoRequestValues(i).sLabel = "Destination Channel Configuration"
        gvaInfoRequestValues(i).iValue = 135
        i += 1

        gvaInfoRequestValues(i).sLabel = "Console Configuration"
        gvaInfoRequestValues(i).iValue = 230
        i += 1


        gvaInfoRequestValues(i).sLabel = "Panel Configuration"
        gvaInfoRequestValues(i).iValue = 190
        i += 1

        gvaInfoRequestValues(i).sLabel = "Crosspoint Map"
        gvaInfoRequestValues(i).iValue = 1
        i += 1

        gvaInfoRequestValues(i).sLabel = "Opto States"
        gvaInfoRequestValues(i).iValue = 245
        i += 1

        gvaInfoRequestValues(i).sLabel = "Relay States"
        gvaInfoRequestValues(i).iValue = 246
        i += 1

        gvaInfoRequestValues(i).sLabel = "Trigger States"
        gvaInfoRequestValues(i).iValue = 247
        i += 1


        gvaInfoRequestValues(i).sLabel = "Opto Config"
        gvaInfoRequestValues(i).iValue = 240
        i += 1

        gvaInfoRequestValues(i).sLabel = "Relay Config"
        gvaInfoRequestValues(i).iValue = 241
        i += 1

        gvaInfoRequestValues(i).sLabel = "Trigger Config"
        gvaInfoRequestValues(i).iValue = 242
        i += 1

        gvaInfoRequestValues(i).sLabel = "Panel Status and Version"
        gvaInfoRequestValues(i).iValue = 150
        i += 1

        gvaInfoRequestValues(i).sLabel = "Slot Configuration and Type"
        gvaInfoRequestValues(i).iValue = 225
        i += 1

        gvaInfoRequestValues(i).sLabel = "System Description"
        gvaInfoRequestValues(i).iValue = 140
        i += 1


        gvaInfoRequestValues(i).sLabel = "Button templates"
        gvaInfoRequestValues(i).iValue = 210
        i += 1

        gvaInfoRequestValues(i).sLabel = "Inhibit Maps"
        gvaInfoRequestValues(i).iValue = 8
        i += 1

        gvaInfoRequestValues(i).sLabel = "Input Display List"
        gvaInfoRequestValues(i).iValue = 120
        i += 1

        gvaInfoRequestValues(i).sLabel = "Output Display List"
        gvaInfoRequestValues(i).iValue = 125
        i += 1

        gvaInfoRequestValues(i).sLabel = "Location Mutes"
        gvaInfoRequestValues(i).iValue = 350
        i += 1

        gvaInfoRequestValues(i).sLabel = "Device ID"
        gvaInfoRequestValues(i).iValue = 155
        i += 1

        gvaInfoRequestValues(i).sLabel = "Network Configuration"
        gvaInfoRequestValues(i).iValue = 141
        i += 1

        gvaInfoRequestValues(i).sLabel = "Network Connection Info"
        gvaInfoRequestValues(i).iValue = 142
        i += 1


        gvaInfoRequestValues(i).sLabel = "Mix Minus Info"
        gvaInfoRequestValues(i).iValue = 235
        i += 1

        gvaInfoRequestValues(i).sLabel = "Input Trim Gains"
        gvaInfoRequestValues(i).iValue = 300
        i += 1

        gvaInfoRequestValues(i).sLabel = "Output Trim Gains"
        gvaInfoRequestValues(i).iValue = 310
        i += 1

        gvaInfoRequestValues(i).sLabel = "Mixer Output Levels"
        gvaInfoRequestValues(i).iValue = 311
        i += 1

        ' No increment follows this last assignment, so i ends at 45.
        gvaInfoRequestValues(i).sLabel = "Automation Events"
        gvaInfoRequestValues(i).iValue = 250
        i += 1


    End Sub

    '=========================================================================================
    '=========================================================================================
    Public Sub SystemStartup()


        'called from the 50msec clock timer
        'if gvtStartup= true then send a series of info requests to complete local system info

        Select Case gviStartupStep

            ' Each call sends at most one request. Every later step first checks that the previous
            ' code is no longer in gvaOpenInfoRequests, and only then sends the next code and
            ' advances. A request that never appears in the list therefore lets the next step
            ' follow on the next call. A full run takes at least 40 calls.
            Case 0 'Send Initial Wakeup
                ToRIO.SendRIONumericInfoRequest(140, 0, 0) 'Switcher Title

                gviStartupStep += 1
            Case 1
                If gvaOpenInfoRequests.FindRequest(140) = False Then
                    ToRIO.SendRIONumericInfoRequest(15, 0, 0)
                    gviStartupStep += 1

                End If
            Case 2
                If gvaOpenInfoRequests.FindRequest(15) = False Then
                    ToRIO.SendRIONumericInfoRequest(25, 0, 0)
                    gviStartupStep += 1
                    ' gvtLostConnect is cleared once the all-systems source alpha request (15) has
                    ' finished and the destination request goes out.
                    gvtLostConnect = False

                End If
            Case 3
                If gvaOpenInfoRequests.FindRequest(25) = False Then
                    ToRIO.SendRIONumericInfoRequest(35, 0, 0)
                    gviStartupStep += 1

                End If
            Case 4
                If gvaOpenInfoRequests.FindRequest(35) = False Then
                    ToRIO.SendRIONumericInfoRequest(45, 0, 0)  'relay Alphas
                    gviStartupStep += 1

                End If
            Case 5
                If gvaOpenInfoRequests.FindRequest(45) = False Then
                    ToRIO.SendRIONumericInfoRequest(55, 0, 0)
                    gviStartupStep += 1
                End If
            Case 6
                If gvaOpenInfoRequests.FindRequest(55) = False Then
                    ToRIO.SendRIONumericInfoRequest(81, 0, 0)
                    gviStartupStep += 1
                End If
            Case 7
                If gvaOpenInfoRequests.FindRequest(81) = False Then
                    ToRIO.SendRIONumericInfoRequest(70, 0, 0)
                    gviStartupStep += 1

                End If
            Case 8
                If gvaOpenInfoRequests.FindRequest(70) = False Then
                    ToRIO.SendRIONumericInfoRequest(105, 0, 0)
                    gviStartupStep += 1

                End If
            Case 9
                If gvaOpenInfoRequests.FindRequest(105) = False Then
                    ToRIO.SendRIONumericInfoRequest(115, 0, 0)
                    gviStartupStep += 1

                End If
            Case 10
                If gvaOpenInfoRequests.FindRequest(115) = False Then
                    ToRIO.SendRIONumericInfoRequest(130, 0, 0)
                    gviStartupStep += 1

                End If
            Case 11
                If gvaOpenInfoRequests.FindRequest(130) = False Then
                    ToRIO.SendRIONumericInfoRequest(135, 0, 0)
                    gviStartupStep += 1

                End If
            Case 12
                If gvaOpenInfoRequests.FindRequest(135) = False Then
                    ToRIO.SendRIONumericInfoRequest(11, 0, 0)
                    gviStartupStep += 1

                End If
            Case 13
                If gvaOpenInfoRequests.FindRequest(11) = False Then
                    ToRIO.SendRIONumericInfoRequest(21, 0, 0)
                    gviStartupStep += 1

                End If
            Case 14
                'Need to Send the below two requests prior to the Cinfo Requests if you want the Mixminus Channel data 
                If gvaOpenInfoRequests.FindRequest(21) = False Then
                    ToRIO.SendRIONumericInfoRequest(190, 0, 0)
                    gviStartupStep += 1

                End If
            Case 15
                If gvaOpenInfoRequests.FindRequest(190) = False Then
                    ToRIO.SendRIONumericInfoRequest(230, 0, 0)
                    gviStartupStep += 1

                End If
            Case 16
                If gvaOpenInfoRequests.FindRequest(230) = False Then
                    ToRIO.SendRIONumericInfoRequest(1, 0, 0)
                    gviStartupStep += 1

                End If
            Case 17
                If gvaOpenInfoRequests.FindRequest(1) = False Then

                    ToRIO.SendRIONumericInfoRequest(245, 0, 0)
                    gviStartupStep += 1

                End If
            Case 18
                If gvaOpenInfoRequests.FindRequest(245) = False Then
                    ToRIO.SendRIONumericInfoRequest(246, 0, 0)
                    gviStartupStep += 1

                End If
            Case 19
                If gvaOpenInfoRequests.FindRequest(246) = False Then
                    ToRIO.SendRIONumericInfoRequest(247, 0, 0)
                    gviStartupStep += 1

                End If
            Case 20
                If gvaOpenInfoRequests.FindRequest(247) = False Then
                    ToRIO.SendRIONumericInfoRequest(240, 0, 0)
                    gviStartupStep += 1

                End If
            Case 21
                If gvaOpenInfoRequests.FindRequest(240) = False Then
                    ToRIO.SendRIONumericInfoRequest(241, 0, 0)
                    gviStartupStep += 1

                End If
            Case 22
                If gvaOpenInfoRequests.FindRequest(241) = False Then
                    ToRIO.SendRIONumericInfoRequest(242, 0, 0)
                    gviStartupStep += 1

                End If
            Case 23
                If gvaOpenInfoRequests.FindRequest(242) = False Then
                    ToRIO.SendRIONumericInfoRequest(150, 0, 0)
                    gviStartupStep += 1

                End If
            ' Step 24 waits for code 150 but sends nothing itself.
            Case 24
                If gvaOpenInfoRequests.FindRequest(150) = False Then
                    gviStartupStep += 1

                End If
            ' Step 25 checks code 225, which this sequence never sends, before it requests 210.
            Case 25
                If gvaOpenInfoRequests.FindRequest(225) = False Then
                    ToRIO.SendRIONumericInfoRequest(210, 0, 0)
                    gviStartupStep += 1

                End If
            Case 26
                If gvaOpenInfoRequests.FindRequest(210) = False Then
                    ToRIO.SendRIONumericInfoRequest(120, 0, 0)
                    gviStartupStep += 1

                End If
            Case 27
                If gvaOpenInfoRequests.FindRequest(120) = False Then
                    ToRIO.SendRIONumericInfoRequest(125, 0, 0)
                    gviStartupStep += 1

                End If
            Case 28
                If gvaOpenInfoRequests.FindRequest(125) = False Then
                    ToRIO.SendRIONumericInfoRequest(350, 0, 0)
                    gviStartupStep += 1

                End If
            Case 29
                If gvaOpenInfoRequests.FindRequest(350) = False Then
                    ToRIO.SendRIONumericInfoRequest(155, 0, 0)
                    gviStartupStep += 1

                End If
            Case 30
                If gvaOpenInfoRequests.FindRequest(155) = False Then
                    ToRIO.SendRIONumericInfoRequest(141, 0, 0)
                    gviStartupStep += 1

                End If
            Case 31
                If gvaOpenInfoRequests.FindRequest(141) = False Then
                    ToRIO.SendRIONumericInfoRequest(142, 0, 0)


                    gviStartupStep += 1

                End If
            Case 32
                If gvaOpenInfoRequests.FindRequest(142) = False Then
                    ToRIO.SendRIONumericInfoRequest(8, 0, 0)
                    gviStartupStep += 1

                End If
            Case 33
                If gvaOpenInfoRequests.FindRequest(8) = False Then
                    ToRIO.SendRIONumericInfoRequest(235, 0, 0)
                    gviStartupStep += 1

                End If
            Case 34
                If gvaOpenInfoRequests.FindRequest(235) = False Then

                    ToRIO.SendRIONumericInfoRequest(300, 0, 0)
                    gviStartupStep += 1

                End If
            Case 35
                If gvaOpenInfoRequests.FindRequest(300) = False Then
                    ToRIO.SendRIONumericInfoRequest(310, 0, 0)
                    gviStartupStep += 1

                End If
            Case 36
                If gvaOpenInfoRequests.FindRequest(310) = False Then
                    ToRIO.SendRIONumericInfoRequest(311, 0, 0)
                    gviStartupStep += 1

                End If
            ' Step 37 waits for code 311 and sends nothing.
            Case 37
                If gvaOpenInfoRequests.FindRequest(311) = False Then
                    gviStartupStep += 1

                End If

            ' Step 38 checks code 250, which this sequence does not request.
            Case 38
                If gvaOpenInfoRequests.FindRequest(250) = False Then
                    gviStartupStep += 1

                End If
            ' The step counter stays at 39, so further calls just set these two flags again.
            Case 39
                gvtStartup = False
                gvtGotSysData = True

        End Select

    End Sub
    ''' <summary>
    ''' GetAllAlphas appends alphas to aAlphas and returns how many were added. aAlphas is
    ''' late-bound and needs an Add method and an index that returns uAlphas objects, which requires
    ''' Option Strict Off. Because writes start at index 0, the list must be empty on entry. Codes
    ''' 15, 25, 35, 45, 55 and 81 walk systems 0 to gcMAXSYSTEMS - 1; codes 11 and 21 cover the
    ''' local system only. Any other code returns 0.
    ''' </summary>
    Public Function GetAllAlphas(ByVal aAlphas As Object, ByVal iType As Object) As Short

        On Error GoTo Bad_List
        Dim i As Short
        Dim iAlphaCount As Short
        Dim iIndex As Short
        Dim iCount As Short

        ' For example, with 2 inputs in system 0 and 3 in system 1, code 15 adds 5 entries, system
        ' 0's first, and returns 5.
        If iType = 15 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iAlphaCount = gvaSystems(i).iInputChannelCount
                For iIndex = 0 To iAlphaCount - 1
                    aAlphas.Add(New uAlphas)
                    ' Each new object gets copies of the values, so later edits to the source
                    ' entries do not affect the list.
                    aAlphas(iCount).FullNumber = gvaSystemAlphas(i).InAlphas(iIndex).FullNumber
                    aAlphas(iCount).Label = gvaSystemAlphas(i).InAlphas(iIndex).Label
                    iCount += 1
                Next iIndex
            Next i

        ElseIf iType = 25 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iAlphaCount = gvaSystems(i).iOutputChannelCount
                For iIndex = 0 To iAlphaCount - 1
                    aAlphas.Add(New uAlphas)
                    aAlphas(iCount).FullNumber = gvaSystemAlphas(i).OutAlphas(iIndex).FullNumber
                    aAlphas(iCount).Label = gvaSystemAlphas(i).OutAlphas(iIndex).Label
                    iCount += 1
                Next iIndex
            Next i

        ElseIf iType = 35 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iAlphaCount = gvaSystems(i).iOptoCount
                For iIndex = 0 To iAlphaCount - 1
                    aAlphas.Add(New uAlphas)
                    aAlphas(iCount).FullNumber = gvaSystemAlphas(i).OptoAlphas(iIndex).FullNumber
                    aAlphas(iCount).Label = gvaSystemAlphas(i).OptoAlphas(iIndex).Label
                    iCount += 1
                Next iIndex
            Next i

        ElseIf iType = 45 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iAlphaCount = gvaSystems(i).iRelayCount
                For iIndex = 0 To iAlphaCount - 1
                    aAlphas.Add(New uAlphas)
                    aAlphas(iCount).FullNumber = gvaSystemAlphas(i).RelayAlphas(iIndex).FullNumber
                    aAlphas(iCount).Label = gvaSystemAlphas(i).RelayAlphas(iIndex).Label
                    iCount += 1
                Next iIndex
            Next i

        ElseIf iType = 55 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iAlphaCount = gvaSystems(i).iTriggerCount
                For iIndex = 0 To iAlphaCount - 1
                    aAlphas.Add(New uAlphas)
                    aAlphas(iCount).FullNumber = gvaSystemAlphas(i).TriggerAlphas(iIndex).FullNumber
                    aAlphas(iCount).Label = gvaSystemAlphas(i).TriggerAlphas(iIndex).Label
                    iCount += 1
                Next iIndex
            Next i

        ElseIf iType = 81 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iAlphaCount = gvaSystems(i).iConsoleAlphaCount
                For iIndex = 0 To iAlphaCount - 1
                    aAlphas.Add(New uAlphas)
                    aAlphas(iCount).FullNumber = gvaSystemAlphas(i).ConsoleAlphas(iIndex).FullNumber
                    aAlphas(iCount).Label = gvaSystemAlphas(i).ConsoleAlphas(iIndex).Label
                    iCount += 1
                Next iIndex
            Next i

        ElseIf iType = 11 Then
            ' Local codes take channel numbers from the local system's alpha list but labels from
            ' gvaInChanInfo. Both must hold at least the local input count.
            iAlphaCount = gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount
            For iIndex = 0 To iAlphaCount - 1
                aAlphas.Add(New uAlphas)
                aAlphas(iCount).FullNumber = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).InAlphas(iIndex).FullNumber
                ' The local label comes from sLocalAlpha, not from the system alpha list.
                aAlphas(iCount).Label = gvaInChanInfo(iIndex).sLocalAlpha
                iCount += 1
            Next iIndex

        ElseIf iType = 21 Then
            iAlphaCount = gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount
            For iIndex = 0 To iAlphaCount - 1
                aAlphas.Add(New uAlphas)
                aAlphas(iCount).FullNumber = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OutAlphas(iIndex).FullNumber
                aAlphas(iCount).Label = gvaOutChanInfo(iIndex).sLocalAlpha
                iCount += 1
            Next iIndex

        End If

        ' iCount is a Short, so more than 32767 entries would overflow into the error handler.
        Return iCount

' Entries added before the error stay in aAlphas, even though 0 is returned.
Bad_List:
        ErrorMessage("Error Building Alpha List", "32KD Error")
        Return 0

    End Function
    ''' <summary>
    ''' Sums one count over systems 0 to gcMAXSYSTEMS - 1. Its codes differ from the info
    ''' request codes: 5 totals inputs, 15 outputs, 30 optos, 40 relays, 50 triggers, 80 console
    ''' alphas and 70 locations. Any other code returns 0.
    ''' </summary>
    Public Function GetChannelCounts(ByVal iType As Object) As Short

        ' purpose:  Totals the alpha (source or dest) values from above
        On Error GoTo Bad_List
        Dim i As Short
        ' The total is a Short, so sums above 32767 raise an overflow error and go to the handler.
        Dim iCount As Short

        ' iType is an Object, so each comparison is resolved at run time.
        If iType = 5 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iCount = iCount + gvaSystems(i).iInputChannelCount
            Next


        ElseIf iType = 15 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iCount = iCount + gvaSystems(i).iOutputChannelCount
            Next

        ElseIf iType = 40 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iCount = iCount + gvaSystems(i).iRelayCount
            Next

        ElseIf iType = 30 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iCount = iCount + gvaSystems(i).iOptoCount
            Next

        ElseIf iType = 50 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iCount = iCount + gvaSystems(i).iTriggerCount
            Next

        ElseIf iType = 80 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iCount = iCount + gvaSystems(i).iConsoleAlphaCount
            Next

        ElseIf iType = 70 Then
            For i = 0 To gcMAXSYSTEMS - 1
                iCount = iCount + gvaSystems(i).iLocationCount
            Next

        End If


        ' On error the handler shows a message and the function falls off its end, returning the
        ' default Short value 0.
        Return iCount

Bad_List:
        ErrorMessage("Error Building Alpha List", "32KD Error")

    End Function

    ''' <summary>
    ''' BuildLegacyData rebuilds one flattened table: 10 for inputs, 20 outputs, 40 relays, 30
    ''' optos, 50 triggers and 70 console alphas. The local system's entries come first, then every
    ''' other system in number order. For example, with local system 2 holding 4 inputs and system 0
    ''' holding 3, rows 0 to 3 are local and rows 4 to 6 come from system 0. There is no error
    ''' handler, so errors reach the caller.
    ''' </summary>
    Public Sub BuildLegacyData(ByVal iType As Short)

        Dim i As Short
        Dim iSys As Short
        Dim count As Short
        Dim iPoint As Short

        ' Code 70 builds the console table here, while GetChannelCounts(70) counts locations. That
        ' is why the console branch asks GetChannelCounts for 80.
        If iType = 10 Then

            i = 0
            count = GetChannelCounts(5)
            ' Using the total as the bound gives one spare row at the end. The total counts
            ' systems 0 to gcMAXSYSTEMS - 1, so the rows written below fit only when the local
            ' system lies in that range.
            ReDim gvaLegacyInData(count)

            ' gvaSystemAlphas(local).InAlphas and InChanInfo must each hold at least
            ' iInputChannelCount entries, or this loop raises an index error.
            For iPoint = 0 To gvaSystems(gvaLocalSystem.iSystemNumber).iInputChannelCount - 1
                gvaLegacyInData(i).sAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).InAlphas(iPoint).Label
                gvaLegacyInData(i).lFullChannel = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).InAlphas(iPoint).FullNumber
                gvaLegacyInData(i).bLink = gvaSystems(gvaLocalSystem.iSystemNumber).InChanInfo(iPoint).bLink
                i = CType((i + 1), Short)

            Next

            'Do for remaining Systems

            For iSys = 0 To gcMAXSYSTEMS - 1
                ' Skipping the local system here keeps it from appearing twice, because its rows
                ' were written first.
                If iSys <> gvaLocalSystem.iSystemNumber Then

                    For iPoint = 0 To gvaSystems(iSys).iInputChannelCount - 1
                        gvaLegacyInData(i).sAlphas = gvaSystemAlphas(iSys).InAlphas(iPoint).Label
                        gvaLegacyInData(i).lFullChannel = gvaSystemAlphas(iSys).InAlphas(iPoint).FullNumber
                        ' The link byte is copied only for inputs and outputs; the other tables
                        ' keep bLink at 0.
                        gvaLegacyInData(i).bLink = gvaSystems(iSys).InChanInfo(iPoint).bLink
                        i = CType((i + 1), Short)

                    Next
                End If
            Next


        ElseIf iType = 20 Then
            ' Outputs follow the same local-first order, sized by the output total from
            ' GetChannelCounts(15).
            i = 0
            count = GetChannelCounts(15)
            ReDim gvaLegacyOutData(count)

            For iPoint = 0 To gvaSystems(gvaLocalSystem.iSystemNumber).iOutputChannelCount - 1
                gvaLegacyOutData(i).sAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OutAlphas(iPoint).Label
                gvaLegacyOutData(i).lFullChannel = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OutAlphas(iPoint).FullNumber
                gvaLegacyOutData(i).bLink = gvaSystems(gvaLocalSystem.iSystemNumber).OutChanInfo(iPoint).bLink
                i = CType((i + 1), Short)

            Next
            'Do for remaining Systems

            For iSys = 0 To gcMAXSYSTEMS - 1
                If iSys <> gvaLocalSystem.iSystemNumber Then

                    For iPoint = 0 To gvaSystems(iSys).iOutputChannelCount - 1
                        gvaLegacyOutData(i).sAlphas = gvaSystemAlphas(iSys).OutAlphas(iPoint).Label
                        gvaLegacyOutData(i).lFullChannel = gvaSystemAlphas(iSys).OutAlphas(iPoint).FullNumber
                        gvaLegacyOutData(i).bLink = gvaSystems(iSys).OutChanInfo(iPoint).bLink
                        i = CType((i + 1), Short)

                    Next
                End If
            Next
        ElseIf iType = 40 Then
            i = 0
            ' Relay, opto and trigger tables copy only the label and the full channel number.
            count = GetChannelCounts(40)
            ReDim gvaLegacyRelayData(count)

            For iPoint = 0 To gvaSystems(gvaLocalSystem.iSystemNumber).iRelayCount - 1
                gvaLegacyRelayData(i).sAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).RelayAlphas(iPoint).Label
                gvaLegacyRelayData(i).lFullChannel = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).RelayAlphas(iPoint).FullNumber
                i = CType((i + 1), Short)

            Next
            'Do for remaining Systems

            For iSys = 0 To gcMAXSYSTEMS - 1
                If iSys <> gvaLocalSystem.iSystemNumber Then

                    For iPoint = 0 To gvaSystems(iSys).iRelayCount - 1
                        gvaLegacyRelayData(i).sAlphas = gvaSystemAlphas(iSys).RelayAlphas(iPoint).Label
                        gvaLegacyRelayData(i).lFullChannel = gvaSystemAlphas(iSys).RelayAlphas(iPoint).FullNumber
                        i = CType((i + 1), Short)

                    Next
                End If
            Next
        ElseIf iType = 30 Then
            i = 0
            count = GetChannelCounts(30)
            ReDim gvaLegacyOptoData(count)

            For iPoint = 0 To gvaSystems(gvaLocalSystem.iSystemNumber).iOptoCount - 1
                gvaLegacyOptoData(i).sAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OptoAlphas(iPoint).Label
                gvaLegacyOptoData(i).lFullChannel = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OptoAlphas(iPoint).FullNumber
                i = CType((i + 1), Short)

            Next
            'Do for remaining Systems

            For iSys = 0 To gcMAXSYSTEMS - 1
                If iSys <> gvaLocalSystem.iSystemNumber Then

                    For iPoint = 0 To gvaSystems(iSys).iOptoCount - 1
                        gvaLegacyOptoData(i).sAlphas = gvaSystemAlphas(iSys).OptoAlphas(iPoint).Label
                        gvaLegacyOptoData(i).lFullChannel = gvaSystemAlphas(iSys).OptoAlphas(iPoint).FullNumber
                        i = CType((i + 1), Short)

                    Next
                End If
            Next
        ElseIf iType = 50 Then
            i = 0
            count = GetChannelCounts(50)
            ReDim gvaLegacyTriggerData(count)
            For iPoint = 0 To gvaSystems(gvaLocalSystem.iSystemNumber).iTriggerCount - 1
                gvaLegacyTriggerData(i).sAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).TriggerAlphas(iPoint).Label
                gvaLegacyTriggerData(i).lFullChannel = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).TriggerAlphas(iPoint).FullNumber
                i = CType((i + 1), Short)
            Next
            'Do for remaining Systems

            For iSys = 0 To gcMAXSYSTEMS - 1
                If iSys <> gvaLocalSystem.iSystemNumber Then

                    For iPoint = 0 To gvaSystems(iSys).iTriggerCount - 1
                        gvaLegacyTriggerData(i).sAlphas = gvaSystemAlphas(iSys).TriggerAlphas(iPoint).Label
                        gvaLegacyTriggerData(i).lFullChannel = gvaSystemAlphas(iSys).TriggerAlphas(iPoint).FullNumber
                        i = CType((i + 1), Short)
                    Next
                End If
            Next
        ElseIf iType = 70 Then
            i = 0
            ' The console table is sized from the console alpha total (code 80), matching the
            ' counts read in its loops.
            count = GetChannelCounts(80)
            ReDim gvaLegacyConsoleData(count)
            For iPoint = 0 To gvaSystems(gvaLocalSystem.iSystemNumber).iConsoleAlphaCount - 1
                gvaLegacyConsoleData(i).sAlphas = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).ConsoleAlphas(iPoint).Label
                gvaLegacyConsoleData(i).lFullChannel = gvaSystemAlphas(gvaLocalSystem.iSystemNumber).ConsoleAlphas(iPoint).FullNumber
                i = CType((i + 1), Short)
            Next
            'Do for remaining Systems

            For iSys = 0 To gcMAXSYSTEMS - 1
                If iSys <> gvaLocalSystem.iSystemNumber Then

                    For iPoint = 0 To gvaSystems(iSys).iConsoleAlphaCount - 1
                        gvaLegacyConsoleData(i).sAlphas = gvaSystemAlphas(iSys).ConsoleAlphas(iPoint).Label
                        gvaLegacyConsoleData(i).lFullChannel = gvaSystemAlphas(iSys).ConsoleAlphas(iPoint).FullNumber
                        i = CType((i + 1), Short)
                    Next
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' GetLegacyChannelNumber finds the row of a full channel number in the flattened legacy
    ''' tables. Types 0 to 3 are searched in gvaLegacyInData and types 4 to 7 in gvaLegacyOutData.
    ''' The row index is returned boxed as an Object, or gcNOTDEFINED when nothing matches.
    ''' BuildLegacyData must already have built the table with the same counts.
    ''' </summary>
    Public Function GetLegacyChannelNumber(ByVal lChannel As UInt32) As Object

        ' PURPOSE: Checks the status arrays for a match on the full channel number

        Dim i, type, start, total As Short
        Dim cchan As New Channel


        On Error GoTo Bad_Chan_Number
        ' The Channel object splits the number, so type holds the top 8 bits.
        cchan.FullNumber = lChannel
        type = cchan.Type
        ' Types outside the handled ranges keep this value, because total stays 0 and neither
        ' table is searched.
        start = gcNOTDEFINED


        ' Input types are folded to 10 and output types to 20, so the loop below needs to test
        ' only those two values.
        If type < 4 Then

            total = GetChannelCounts(5)
            type = 10

        ElseIf type < 8 Then

            total = GetChannelCounts(15)
            type = 20

        ElseIf type = 20 Then
            ' For a Type of 20 the result starts as the channel's low 16 bits. The single pass at
            ' index 0 replaces it only if output row 0 holds the same full number.
            total = 0
            start = CType(cchan.Channel, Short)

        End If

        ' The loop reaches index total, which exists because BuildLegacyData makes each table one
        ' row larger than the total.
        For i = 0 To total

            If type = 10 Then
                ' The input search stops at the first match.
                If gvaLegacyInData(i).lFullChannel = lChannel Then
                    start = i
                    Exit For 'out of for loop

                End If
            ElseIf type = 20 Then
                ' The output search has no early exit, so a later matching row replaces an earlier
                ' one.
                If gvaLegacyOutData(i).lFullChannel = lChannel Then

                    start = i

                End If
            End If

        Next i
        ' The row index is returned boxed in an Object; callers must convert it back to a number.
        Return start

' After the message the function falls off its end and returns Nothing, not gcNOTDEFINED.
Bad_Chan_Number:
        ErrorMessage("Error Determining Legacy Channel", "IP Message Error")

    End Function

End Module
