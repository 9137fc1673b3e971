Module SwitcherUSI

    ''' <summary>
    ''' Drains the receive ring buffer from the saved out pointer up to the in pointer. A byte with
    ''' its high bit set, other than &amp;HFF, rewinds the decode count to 0 and is stored as the
    ''' first byte of a new message.
    ''' </summary>
    Public Sub DecodeUSISwitcherMessage()
        'This routine will parse the USI input buffers and decodes the messages in the buffer.
        'Triggered by tmrUSIDecode

        Dim iBufOut, iTemp As Integer
        Dim bSwitcherDecodeData As Byte
        Dim sErrorMsg As String
        Dim sErrorTitle As String
        Dim sTemp As String = ""

        On Error GoTo ErrorHandler
        iBufOut = gvlUSISwitcherRxBufOut 'First, make a working copy of the buffer out pointer
        ' so that if the buffer wraps, in the meantime, I won't loose anything

        Do While iBufOut <> gvlUSISwitcherRxBufIn '...until the buffer pointers are equal (no more data)
            ' Advance before reading, so gvlUSISwitcherRxBufOut always points at the last byte
            ' consumed, not the next one to read.
            iBufOut = iBufOut + 1 '...bump the output pointer
            If iBufOut > gcUSIRECEIVEBUFFERSIZE Then iBufOut = 0 '...and wraparound if need be
            ' Checked before the store, so the write below never goes past index gcUSIDECODEBUFFERSIZE -
            ' 1.
            If gvlUSISwitcherDecodeCount = gcUSIDECODEBUFFERSIZE Then GoTo BufferOverFlow
            bSwitcherDecodeData = gvbUSISwitcherBuffer(iBufOut)

            'Fist thing to do is to detect the first byte of a message. First byte will have a 1 in HI bit
            'unless it is 255, so test first for a 1 in HI bit and a <>255
            If bSwitcherDecodeData And &H80 And (bSwitcherDecodeData <> &HFF) Then
                '...it is, so reset count to 0
                gvlUSISwitcherDecodeCount = 0
            End If
            gvbUSIDecodeBuffer(gvlUSISwitcherDecodeCount) = bSwitcherDecodeData 'Store this byte in switcher Decode buffer
            gvlUSISwitcherDecodeCount = gvlUSISwitcherDecodeCount + 1 '...and bump the counter
        Loop
        gvlUSISwitcherRxBufOut = iBufOut 'Finished, now save the pointer
        ' A partial message left at the end of this pass is not continued on the next one.
        gvlUSISwitcherDecodeCount = 0 'Added 071106
        Exit Sub

ErrorHandler:
        sErrorMsg = "Error Decoding USI Message"
        sErrorTitle = "Socket Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)
        Exit Sub

BufferOverFlow:
        sErrorMsg = "USI Decode Buffer Overflow"
        sErrorTitle = "Socket Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)
        gvlUSISwitcherRxBufOut = iBufOut
        gvlUSISwitcherDecodeCount = 0 'Added 071106

    End Sub

    ''' <summary>
    ''' Values held zero-based here are sent one-based: local system, console, and the input's
    ''' System and a get +1. gcCONSOLETYPE and the input's Type go out unchanged.
    ''' </summary>
    Public Sub SendAdvancedUSIConsoleCommand(ByVal iInput As Short, ByVal iConsole As Short, ByVal iState As Short)
        'For given input, tie to the console specified
        Dim bOpCode As Byte
        Dim lInput As UInt32
        Dim ciInput As New Channel
        Dim sErrorMsg As String
        Dim sDebug As String
        Dim sErrorTitle As String
        Dim sOutput As String 'Name added 092910

        On Error GoTo ErrorHandler
        sDebug = "USI Console Control Command"
        gvlUSISwitcherTXCount = 0
        bOpCode = &H1A
        txUSISwitcherLoadByte(bOpCode)
        sOutput = "25:" & NumbertoString(iState, 2) & ":" '25=Console II control. state is 0 for release of tie 1 for a new tie
        sOutput = sOutput & NumbertoString(gvaLocalSystem.iSystemNumber + 1, 3) & "."
        sOutput = sOutput & NumbertoString(gcCONSOLETYPE, 3) & "."
        sOutput = sOutput & NumbertoString(iConsole + 1, 4) & ":"
        ' The source is addressed by the full channel stored for this input, not by iInput itself.
        lInput = gvaLegacyInData(iInput).lFullChannel
        ciInput.FullNumber = lInput
        sOutput = sOutput & NumbertoString(ciInput.System + 1, 3) & "."
        sOutput = sOutput & NumbertoString(ciInput.Type, 3) & "."
        sOutput = sOutput & NumbertoString(ciInput.Channel + 1, 4)
        txUSISwitcherLoadString(sOutput, Len(sOutput))
        SendtoUSISwitcher(gvbUSISwitcherTXBuffer)
        Exit Sub

ErrorHandler:
        sErrorMsg = "Error Sending " & sDebug
        sErrorTitle = "32KD Error"
        DiskWork.ErrorMessage(sErrorMsg, sErrorTitle)

    End Sub
End Module
