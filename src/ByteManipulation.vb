Module ByteManipulation
    ''' <summary>
    ''' Sums bytes 0 through iCount - iType - 1, so the last iType bytes are left out. An empty
    ''' range gives 0. An index past the array end goes to ByteError, which reports the error and
    ''' returns 0.
    ''' </summary>
    Function GetByteCheckSum(ByVal bByte() As Byte, ByVal iCount As Integer, ByVal iType As Integer) As Integer
        'Function receives an array of Bytes and calculates the checksum of the string
        'it returns it as an integer (14 bit max)
        On Error GoTo ByteError
        Dim i As Integer = 0
        Dim iChecksum As Integer
        For i = 0 To iCount - iType - 1
            iChecksum = iChecksum + bByte(i)
            ' Masking inside the loop keeps every partial sum below &H4000, so the result fits the
            ' 14 bits that two 7-bit bytes can carry.
            iChecksum = iChecksum And &H3FFF
        Next

        Return iChecksum

ByteError:
        Dim sErrorMsg As String = "Error Calculating Checksum"
        Dim sErrorTitle As String = "Byte Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Function

    ''' <summary>
    ''' Like GetByteCheckSum, but it starts at index 1, so byte 0 is left out, and it keeps 7 bits.
    ''' Example: &amp;H70 and &amp;H20 at indexes 1 and 2 give &amp;H90 And &amp;H7F = &amp;H10.
    ''' </summary>
    Function GetLegacyCheckSum(ByVal bByte() As Byte, ByVal iCount As Integer, Optional ByVal iType As Integer = 0) As Integer
        'Function receives an array of Bytes and calculates the checksum of the string
        'it returns it as an integer (7 bit max)
        On Error GoTo ByteError
        Dim i As Integer = 1
        Dim iChecksum As Integer
        For i = 1 To iCount - iType - 1
            iChecksum = iChecksum + bByte(i)
            iChecksum = iChecksum And &H7F
        Next

        Return iChecksum

ByteError:
        Dim sErrorMsg As String = "Error Calculating Legacy Checksum"
        Dim sErrorTitle As String = "Byte Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Function

    ''' <summary>
    ''' bByte1 is the low 7-bit group and bByte2 the high one. Example: &amp;H0F and &amp;H07 give
    ''' 15 + 7*128 = 911.
    ''' </summary>
    Function BytesToInteger(ByVal bByte1 As Byte, ByVal bByte2 As Byte) As Integer
        'Function receives 2 bytes that contain an encoded integer
        'it runs the math operations and returns the integer
        On Error GoTo ByteError
        BytesToInteger = bByte1 + (bByte2 * 128)
        Exit Function

ByteError:
        Dim sErrorMsg As String = "Invalid data in Message"
        Dim sErrorTitle As String = "Integer Conversion Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
        BytesToInteger = gcNOTDEFINED
    End Function

    ''' <summary>
    ''' Returns 1 when bit 6 of bByte2 is set, else 0. Through ByRef it also clears bits 6 and 7 in
    ''' the caller's byte. Example: &amp;H45 returns 1 and leaves &amp;H05.
    ''' </summary>
    Function GetSumType(ByRef bByte2 As Byte) As Short
        'this function pulls off the sum bit and returns it to the function. 1 denotes 
        'a full RIO character checksum, 0 denotes a sysex style checksum 
        GetSumType = CShort(CShort(bByte2 And &H40) / &H40)
        ' This must follow the read above, because the flag is gone once the byte is masked.
        bByte2 = CByte(bByte2 And &H3F)
    End Function

    ''' <summary>
    ''' Grows gvbTXBuffer by one element per call. gvlTXCount must equal the number of bytes already
    ''' loaded on entry, so that after the call the buffer holds exactly gvlTXCount bytes.
    ''' </summary>
    Sub txLoadByte(ByVal bByte As Byte)
        'this sub acts as a ring buffer for the gvbTXBuffer string
        'a byte is sent in and the string is resized and the byte is loaded
        'on error GoTo -1 may be a memory upgrade
        On Error GoTo txError
        ReDim Preserve gvbTXBuffer(gvlTXCount)
        gvbTXBuffer(gvlTXCount) = bByte
        gvlTXCount = gvlTXCount + 1
        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading byte"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    ''' <summary>
    ''' Appends two 7-bit groups, low group first, so values 0 to 16383 round-trip through
    ''' rxReadShort. Example: 1000 loads as 104 (&amp;H68), then 7.
    ''' </summary>
    Sub txLoadShort(ByVal idata As Short)
        'this sub takes in a short and converts it to bytes, then loads the string
        'on error GoTo -1 may be a memory upgrade
        On Error GoTo txError

        Dim bTempByte As Byte       'temporary buffer for byte loading
        ReDim Preserve gvbTXBuffer(gvlTXCount + 1)
        bTempByte = CByte(idata And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1

        ' Subtracting the low group first makes the division exact, so this byte is bits 7-13 even
        ' for a negative value, where \ truncates toward zero. Example: -1 gives 127 here, but -1
        ' \ 128 alone gives 0.
        bTempByte = CByte(((idata - bTempByte) \ 2 ^ 7) And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1
        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading Short"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    ''' <summary>
    ''' Appends four 7-bit groups, low group first, so only bits 0-27 are kept and every byte sent
    ''' stays below &amp;H80. Example: 100000 loads as 32, 13, 6, 0.
    ''' </summary>
    Sub txLoadInteger(ByVal ldata As Integer)
        'this sub takes in a short and converts it to bytes, then loads the string
        'on error GoTo -1 may be a memory upgrade
        On Error GoTo txError

        Dim bTempByte As Byte       'temporary buffer for byte loading
        ReDim Preserve gvbTXBuffer(gvlTXCount + 3)
        bTempByte = CByte(ldata And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1

        bTempByte = CByte((ldata >> 7) And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1

        bTempByte = CByte((ldata >> 14) And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1

        bTempByte = CByte((ldata >> 21) And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1
        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading Integer"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    ''' <summary>
    ''' Without tFull the top 4 bits are dropped. With tFull a fifth byte holds bits 28-31, a value
    ''' from 0 to 15, so a full UInt32 round-trips through rxReadInteger with tFull set. Example:
    ''' &amp;HFFFFFFFF ends with a fifth byte of 15.
    ''' </summary>
    Sub txLoadFullInteger(ByVal ldata As UInt32, Optional ByVal tFull As Boolean = True)
        'this sub takes in an incoming unsigned integer and loads it into the tx buffer
        'the difference here is that tFull loads the full 32 bits instead of 28.  Needed
        'when we are loading a descriptor char in the 4th spot
        On Error GoTo txError

        Dim bTempByte As Byte       'temporary buffer for byte loading
        ReDim Preserve gvbTXBuffer(gvlTXCount + 3)
        bTempByte = CByte(ldata And &H7FUI)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1

        bTempByte = CByte((ldata \ 2 ^ 7) And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1

        bTempByte = CByte((ldata \ 2 ^ 14) And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1

        bTempByte = CByte((ldata \ 2 ^ 21) And &H7F)
        gvbTXBuffer(gvlTXCount) = bTempByte
        gvlTXCount = gvlTXCount + 1

        If tFull Then
            ' The first ReDim reserved room for only four bytes, so the buffer must grow again
            ' before the fifth.
            ReDim Preserve gvbTXBuffer(gvlTXCount)
            bTempByte = CByte((ldata \ 2 ^ 28) And &H7F)
            gvbTXBuffer(gvlTXCount) = bTempByte
            gvlTXCount = gvlTXCount + 1
        End If

        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading Full Integer"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    ''' <summary>
    ''' Pads sString with spaces to exactly iSize characters. sString must not be longer than iSize,
    ''' because Space throws on a negative count and there is no handler here. ASCIIEncoding sends
    ''' any non-ASCII character as "?".
    ''' </summary>
    Sub txLoadString(ByVal sString As String, ByVal iSize As Short)
        'this sub takes in  string of iSize length and converts it into ascii
        'bytes and loads them into the tx String
        Dim bByte() As Byte         'temporary array of bytes
        Dim bTempByte As Byte       'temporary storage of a byte
        Dim i As Short              'counter
        Dim myEncoder As New System.Text.ASCIIEncoding()    'object of the object

        ' Grows the buffer by iSize before the loop, which writes exactly iSize bytes once the
        ' string is padded.
        ReDim Preserve gvbTXBuffer(gvlTXCount + iSize - 1)

        'make sure the string is the proper length
        sString = sString + Space(iSize - Len(sString))
        bByte = myEncoder.GetBytes(sString)
        For i = 0 To UBound(bByte)
            bTempByte = CByte(bByte(i))
            gvbTXBuffer(gvlTXCount) = bTempByte
            gvlTXCount = gvlTXCount + 1
        Next i
    End Sub

    Function rxReadShort(ByVal bByte() As Byte, ByVal iStart As Integer) As Short
        'This function reads 2 bytes starting at iStart and returns a Short
        Return CShort(bByte(iStart) + (bByte(iStart + 1) * 128))
    End Function
    ''' <summary>
    ''' Reads the layout the tx integer loaders write: byte iStart holds bits 0-6, and each
    ''' following byte holds the next 7 bits. Example: 32, 13, 6, 0 gives 32 + 13*128 + 6*16384 =
    ''' 100000.
    ''' </summary>
    Function rxReadInteger(ByVal bByte() As Byte, ByVal iStart As Integer, ByVal tFull As Boolean) As UInt32
        'This function reads 4 bytes starting at iStart and returns a UInt32
        'tFull indicates a 5 byte storage of a full 32 bit integer
        rxReadInteger = CUInt(bByte(iStart) + _
            (bByte(iStart + 1) * (2 ^ 7)) + _
            (bByte(iStart + 2) * (2 ^ 14)) + _
            (bByte(iStart + 3) * (2 ^ 21)))
        If tFull Then
            ' The fifth byte carries bits 28-31, so it must be at most 15. A larger value pushes
            ' the sum past the UInt32 range and CUInt throws, and there is no handler here.
            rxReadInteger = CUInt(rxReadInteger + (bByte(iStart + 4) * (2 ^ 28)))
        End If
    End Function
    ''' <summary>
    ''' Reads at most iSize bytes and stops at the first zero byte, so a label that fills iSize has
    ''' no terminator. Bytes outside &amp;H20-&amp;H7E become "."; only the first one is logged per
    ''' call, but gvlErrorCount counts every one. Reading past the array end throws, as there is no
    ''' handler.
    ''' </summary>
    Function rxReadString(ByVal bByte() As Byte, ByVal lPos As Integer, ByVal iSize As Short, ByVal sLogString As String) As String
        'This function reads from the bByte array, the string beginning at lpos
        'iSize = length of string
        'sLogString = the string to be appended on error logging.  Called With name of Label
        Dim iLabel As Short
        Dim bValue As Boolean               'set once an invalid character has been logged
        Dim sChar As String                 'the character from the buffer
        Dim bByte2 As Byte                  'the byte 
        rxReadString = ""                   'initialize the return string
        For i As Integer = 0 To iSize - 1   'loop for each character in the string
            sChar = Chr(bByte(i + lPos))    'get the char from the array
            bByte2 = CByte(Asc(sChar))      'the byte is the underlying ascii code
            If bByte2 = 0 Then              'if the byte is null, then stop reading
                sChar = ""
                Exit For
            ElseIf bByte2 > &H7E Or bByte2 < &H20 Then  'invalid char
                sChar = "."                 'the char is period
                If Not bValue Then          'log interpretation errors (not every time)
                    Call LogError("Invalid character in alpha label - Chr(" & bByte2 & ") Label #" & (iLabel + 1) & " " & sLogString)
                    bValue = True
                End If
                gvlErrorCount = gvlErrorCount + 1    'increment counter
            End If
            rxReadString = rxReadString & sChar  'append to string
        Next i
    End Function

    ''' <summary>
    ''' This never resizes. Clients(iIndex).bTxBuffer must already have room at lTXCount, and with
    ''' no handler here an index past its end throws to the caller.
    ''' </summary>
    Sub txClientLoadByte(ByVal iIndex As Short, ByVal bByte As Byte)
        'This is a ring buffer
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1
    End Sub
    Sub txClientLoadShort(ByVal iIndex As Short, ByVal iData As Short)
        'Convert the short into 2 bytes and enter into Buffer
        Dim bByte As Byte
        ' If a later byte fails, the bytes already written stay counted in lTXCount; the error is
        ' reported and the sub returns.
        On Error GoTo txError
        bByte = CByte(iData And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1

        bByte = CByte((((iData - bByte) \ 2 ^ 7)) And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1
        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading Short"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    Sub txClientLoadInteger(ByVal iIndex As Short, ByVal lData As Integer)
        'Convert the integer into 4 bytes and enter into Buffer
        Dim bByte As Byte
        On Error GoTo txError
        bByte = CByte(lData And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 7) And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 14) And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 21) And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1
        Exit Sub
txError:
        Dim sErrorMsg As String = "Invalid Loading Integer"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    Sub txClientLoadFullInteger(ByVal iIndex As Short, ByVal lData As UInt32, ByVal tFull As Boolean)
        'this sub takes in an incoming unsigned integer and loads it into the tx buffer
        'the difference here is that tFull loads the full 32 bits instead of 28.  Needed
        'when we are loading a descriptor char in the 4th spot
        Dim bByte As Byte       'temporary buffer for byte loading
        On Error GoTo txError
        bByte = CByte(lData And &H7FUI)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 7) And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 14) And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 21) And &H7F)
        Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
        Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1

        If tFull Then
            bByte = CByte((lData \ 2 ^ 28) And &H7F)
            Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bByte
            Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1
        End If

        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading Full Integer"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    ''' <summary>
    ''' Writes iSize bytes with no resize and no handler, so sString must fit in iSize and the
    ''' client buffer must have iSize free bytes.
    ''' </summary>
    Sub txClientLoadString(ByVal iIndex As Short, ByVal sString As String, ByVal iSize As Short)
        'this sub takes in  string of iSize length and converts it into ascii
        'bytes and loads them into the tx String
        Dim bByte() As Byte         'temporary array of bytes
        Dim bTempByte As Byte       'temporary storage of a byte
        Dim i As Short              'counter
        Dim myEncoder As New System.Text.ASCIIEncoding()    'object of the object

        'make sure the string is the proper length
        sString = sString + Space(iSize - Len(sString))
        bByte = myEncoder.GetBytes(sString)
        For i = 0 To UBound(bByte)
            bTempByte = CByte(bByte(i))
            Clients(iIndex).bTxBuffer(Clients(iIndex).lTXCount) = bTempByte
            Clients(iIndex).lTXCount = Clients(iIndex).lTXCount + 1
        Next i
    End Sub

    ''' <summary>
    ''' Grows gvbAllLegacyTXBuffer by one per call. There is no handler, so any error reaches the
    ''' caller.
    ''' </summary>
    Sub txAllLegacyLoadByte(ByVal bByte As Byte)
        ReDim Preserve gvbAllLegacyTXBuffer(gvlAllLegacyTXCount)
        gvbAllLegacyTXBuffer(gvlAllLegacyTXCount) = bByte
        gvlAllLegacyTXCount = gvlAllLegacyTXCount + 1
    End Sub

    Sub txAllLegacyLoadShort(ByVal iData As Short)
        'this sub takes in a short and converts it to bytes, then loads the string
        'on error GoTo -1 may be a memory upgrade
        On Error GoTo txError
        Dim bTempByte As Byte       'temporary buffer for byte loading
        ReDim Preserve gvbAllLegacyTXBuffer(gvlAllLegacyTXCount + 1)
        bTempByte = CByte(iData And &H7F)
        gvbAllLegacyTXBuffer(gvlAllLegacyTXCount) = bTempByte
        gvlAllLegacyTXCount = gvlAllLegacyTXCount + 1

        bTempByte = CByte(((iData - bTempByte) \ 2 ^ 7) And &H7F)
        gvbAllLegacyTXBuffer(gvlAllLegacyTXCount) = bTempByte
        gvlAllLegacyTXCount = gvlAllLegacyTXCount + 1
        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading Short"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    Sub txAllLegacyLoadInteger(ByVal lData As Integer)
        'this sub takes in an integer and converts it to bytes, then loads the string
        'on error GoTo -1 may be a memory upgrade
        On Error GoTo txError
        Dim bTempByte As Byte       'temporary buffer for byte loading
        ReDim Preserve gvbAllLegacyTXBuffer(gvlAllLegacyTXCount + 3)
        bTempByte = CByte(lData And &H7F)
        gvbAllLegacyTXBuffer(gvlAllLegacyTXCount) = bTempByte
        gvlAllLegacyTXCount = gvlAllLegacyTXCount + 1

        bTempByte = CByte((lData \ 2 ^ 7) And &H7F)
        gvbAllLegacyTXBuffer(gvlAllLegacyTXCount) = bTempByte
        gvlAllLegacyTXCount = gvlAllLegacyTXCount + 1

        bTempByte = CByte((lData \ 2 ^ 14) And &H7F)
        gvbAllLegacyTXBuffer(gvlAllLegacyTXCount) = bTempByte
        gvlAllLegacyTXCount = gvlAllLegacyTXCount + 1

        bTempByte = CByte((lData \ 2 ^ 21) And &H7F)
        gvbAllLegacyTXBuffer(gvlAllLegacyTXCount) = bTempByte
        gvlAllLegacyTXCount = gvlAllLegacyTXCount + 1
        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading Integer"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    ''' <summary>
    ''' sString must not exceed iSize, because the buffer grows by only iSize and Space throws on a
    ''' negative count.
    ''' </summary>
    Sub txAllLegacyLoadString(ByVal sString As String, ByVal iSize As Short)
        'this sub takes in  string of iSize length and converts it into ascii
        'bytes and loads them into the tx String
        Dim bByte() As Byte         'temporary array of bytes
        Dim bTempByte As Byte       'temporary storage of a byte
        Dim i As Short              'counter
        Dim myEncoder As New System.Text.ASCIIEncoding()    'object of the object

        ReDim Preserve gvbAllLegacyTXBuffer(gvlAllLegacyTXCount + iSize - 1)

        'make sure the string is the proper length
        sString = sString + Space(iSize - Len(sString))
        bByte = myEncoder.GetBytes(sString)
        For i = 0 To UBound(bByte)
            bTempByte = CByte(bByte(i))
            gvbAllLegacyTXBuffer(gvlAllLegacyTXCount) = bTempByte
            gvlAllLegacyTXCount = gvlAllLegacyTXCount + 1
        Next i
    End Sub

    ''' <summary>
    ''' Same rule as txClientLoadByte: LegacyClients(iIndex).bTxBuffer must already have room at
    ''' lTXCount.
    ''' </summary>
    Sub txLegacyLoadByte(ByVal iIndex As Short, ByVal bByte As Byte)
        'This is a ring buffer
        LegacyClients(iIndex).bTxBuffer(LegacyClients(iIndex).lTXCount) = bByte
        LegacyClients(iIndex).lTXCount = LegacyClients(iIndex).lTXCount + 1
    End Sub
    Sub txLegacyLoadShort(ByVal iIndex As Short, ByVal iData As Short)
        'Convert the short into 2 bytes and enter into Buffer
        Dim bByte As Byte
        On Error GoTo txError
        bByte = CByte(iData And &H7F)
        LegacyClients(iIndex).bTxBuffer(LegacyClients(iIndex).lTXCount) = bByte
        LegacyClients(iIndex).lTXCount = LegacyClients(iIndex).lTXCount + 1

        bByte = CByte((((iData - bByte) \ 2 ^ 7)) And &H7F)
        LegacyClients(iIndex).bTxBuffer(LegacyClients(iIndex).lTXCount) = bByte
        LegacyClients(iIndex).lTXCount = LegacyClients(iIndex).lTXCount + 1
        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading Short"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    Sub txLegacyLoadInteger(ByVal iIndex As Short, ByVal lData As Integer)
        'Convert the integer into 4 bytes and enter into Buffer
        Dim bByte As Byte
        On Error GoTo txError
        bByte = CByte(lData And &H7F)
        LegacyClients(iIndex).bTxBuffer(LegacyClients(iIndex).lTXCount) = bByte
        LegacyClients(iIndex).lTXCount = LegacyClients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 7) And &H7F)
        LegacyClients(iIndex).bTxBuffer(LegacyClients(iIndex).lTXCount) = bByte
        LegacyClients(iIndex).lTXCount = LegacyClients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 14) And &H7F)
        LegacyClients(iIndex).bTxBuffer(LegacyClients(iIndex).lTXCount) = bByte
        LegacyClients(iIndex).lTXCount = LegacyClients(iIndex).lTXCount + 1

        bByte = CByte((lData \ 2 ^ 21) And &H7F)
        LegacyClients(iIndex).bTxBuffer(LegacyClients(iIndex).lTXCount) = bByte
        LegacyClients(iIndex).lTXCount = LegacyClients(iIndex).lTXCount + 1
        Exit Sub
txError:
        Dim sErrorMsg As String = "Invalid Loading Integer"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    ''' <summary>
    ''' Writes iSize bytes into a buffer that is never resized here, and there is no handler, so
    ''' both the length and the free room must be right before the call.
    ''' </summary>
    Sub txLegacyLoadString(ByVal iIndex As Short, ByVal sString As String, ByVal iSize As Short)
        'this sub takes in  string of iSize length and converts it into ascii
        'bytes and loads them into the tx String use a ring buffer

        Dim bByte() As Byte         'temporary array of bytes
        Dim bTempByte As Byte       'temporary storage of a byte
        Dim i As Short              'counter
        Dim myEncoder As New System.Text.ASCIIEncoding()    'object of the object

        'make sure the string is the proper length
        sString = sString + Space(iSize - Len(sString))
        bByte = myEncoder.GetBytes(sString)
        For i = 0 To UBound(bByte)
            bTempByte = CByte(bByte(i))
            LegacyClients(iIndex).bTxBuffer(LegacyClients(iIndex).lTXCount) = bTempByte
            LegacyClients(iIndex).lTXCount = LegacyClients(iIndex).lTXCount + 1
        Next i
    End Sub

    ''' <summary>
    ''' Grows gvbUSITXBuffer by one per call. Unlike txUSISwitcherLoadByte, this has no handler.
    ''' </summary>
    Sub txUSILoadByte(ByVal bByte As Byte)
        'this sub acts as a ring buffer for the gvbTXBuffer string
        'a byte is sent in and the string is resized and the byte is loaded
        'on error GoTo -1 may be a memory upgrade
        ReDim Preserve gvbUSITXBuffer(gvlUSITXCount)
        gvbUSITXBuffer(gvlUSITXCount) = bByte
        gvlUSITXCount = gvlUSITXCount + 1
    End Sub

    Sub txUSISwitcherLoadByte(ByVal bByte As Byte)
        'this sub acts as a ring buffer for the gvbTXBuffer string
        'a byte is sent in and the string is resized and the byte is loaded
        'on error GoTo -1 may be a memory upgrade
        On Error GoTo txError
        ReDim Preserve gvbUSISwitcherTXBuffer(gvlUSISwitcherTXCount)
        gvbUSISwitcherTXBuffer(gvlUSISwitcherTXCount) = bByte
        gvlUSISwitcherTXCount = gvlUSISwitcherTXCount + 1
        Exit Sub

txError:
        Dim sErrorMsg As String = "Invalid Loading byte"
        Dim sErrorTitle As String = "tx Error"
        Call ErrorMessage(sErrorMsg, sErrorTitle)
    End Sub
    ''' <summary>
    ''' sString must not exceed iSize, because the buffer grows by only iSize and Space throws on a
    ''' negative count.
    ''' </summary>
    Sub txUSISwitcherLoadString(ByVal sString As String, ByVal iSize As Short)
        'this sub takes in  string of iSize length and converts it into ascii
        'bytes and loads them into the tx String
        Dim bByte() As Byte         'temporary array of bytes
        Dim bTempByte As Byte       'temporary storage of a byte
        Dim i As Short              'counter
        Dim myEncoder As New System.Text.ASCIIEncoding()    'object of the object

        ReDim Preserve gvbUSISwitcherTXBuffer(gvlUSISwitcherTXCount + iSize - 1)

        'make sure the string is the proper length
        sString = sString + Space(iSize - Len(sString))
        bByte = myEncoder.GetBytes(sString)
        For i = 0 To UBound(bByte)
            bTempByte = CByte(bByte(i))
            gvbUSISwitcherTXBuffer(gvlUSISwitcherTXCount) = bTempByte
            gvlUSISwitcherTXCount = gvlUSISwitcherTXCount + 1
        Next i
    End Sub

    ''' <summary>
    ''' Finds the range the base channel falls in and returns its offset within that range. Each
    ''' test checks only an upper bound, so each system's start fields must be in ascending order.
    ''' Example: with iUserInputStart 1, iBusInputStart 65 and iNetworkInputStart above 70, input 70
    ''' gives Type 1, Channel 5.
    ''' </summary>
    Function CalculateFullChannelNumber(ByVal iBaseChannel As Short, ByVal iType As Short, Optional ByVal iSystem As Short = gcNOTDEFINED) As Channel
        'This function takes in the base channel and the channel type and returns a structure
        'with the equivalent in FirstNet format
        Dim cChannel As New Channel

        'if the system was not used then use the Local system
        If iSystem = gcNOTDEFINED Then iSystem = gvaLocalSystem.iSystemNumber

        ' iSystem must be 0 to 255, or CByte throws.
        cChannel.System = CByte(iSystem)

        If iType = gcINPUT Then 'user and bus/network input
            If iBaseChannel < gvaSystems(iSystem).iUserInputStart Then 'broadcast
                ' Below the first user channel, and past the end of the fx or fixed range, the
                ' result is Type &HFF with Channel &H3FFF.
                cChannel.Type = gcINVALIDCHANNELTYPE
                cChannel.Channel = gcNOTDEFINED
            ElseIf iBaseChannel < gvaSystems(iSystem).iBusInputStart Then 'user input
                cChannel.Type = gcUSERINPUTTYPE
                cChannel.Channel = CUShort(iBaseChannel - gvaSystems(iSystem).iUserInputStart)
            ElseIf iBaseChannel < gvaSystems(iSystem).iNetworkInputStart Then 'bus input
                cChannel.Type = gcMIXBUSINPUTTYPE
                cChannel.Channel = CUShort(iBaseChannel - gvaSystems(iSystem).iBusInputStart)
            ElseIf iBaseChannel < gvaSystems(iSystem).iFxInputStart Then 'network input
                cChannel.Type = gcNETWORKINPUTTYPE
                cChannel.Channel = CUShort(iBaseChannel - gvaSystems(iSystem).iNetworkInputStart)
            ElseIf iBaseChannel < gvaSystems(iSystem).iFxInputStart + gvaSystems(iSystem).iFxInputCount Then 'fx input
                cChannel.Type = gcDSPFXINPUTTYPE
                cChannel.Channel = CUShort(iBaseChannel - gvaSystems(iSystem).iFxInputStart)
            Else
                cChannel.Type = gcINVALIDCHANNELTYPE
                cChannel.Channel = gcNOTDEFINED
            End If
        ElseIf iType = gcOUTPUT Then 'user and bus/network output
            If iBaseChannel < gvaSystems(iSystem).iUserOutputStart Then 'broadcast
                cChannel.Type = gcINVALIDCHANNELTYPE
                cChannel.Channel = gcNOTDEFINED
            ElseIf iBaseChannel < gvaSystems(iSystem).iBusOutputStart Then 'user Output
                cChannel.Type = gcUSEROUTPUTTYPE
                cChannel.Channel = CUShort(iBaseChannel - gvaSystems(iSystem).iUserOutputStart)
            ElseIf iBaseChannel < gvaSystems(iSystem).iNetworkOutputStart Then 'bus Output
                cChannel.Type = gcMIXBUSOUTPUTTYPE
                cChannel.Channel = CUShort(iBaseChannel - gvaSystems(iSystem).iBusOutputStart)
            ElseIf iBaseChannel < gvaSystems(iSystem).iFixedOutputStart Then 'network Output
                cChannel.Type = gcNETWORKOUTPUTTYPE
                cChannel.Channel = CUShort(iBaseChannel - gvaSystems(iSystem).iNetworkOutputStart)
            ElseIf iBaseChannel < gvaSystems(iSystem).iFixedOutputStart + gvaSystems(iSystem).iFixedOutputCount Then 'fixed Output
                cChannel.Type = gcFIXEDOUTPUTTYPE
                cChannel.Channel = CUShort(iBaseChannel - gvaSystems(iSystem).iFixedOutputStart)
            Else
                cChannel.Type = gcINVALIDCHANNELTYPE
                cChannel.Channel = gcNOTDEFINED
            End If
        End If

        ' For any iType other than 10 or 20, only System is set.
        CalculateFullChannelNumber = cChannel
    End Function
    ''' <summary>
    ''' Pads to at least four digits, then keeps the rightmost iLength characters. Example: 7 with
    ''' iLength 3 gives "007", and 12345 with iLength 4 gives "2345". An iLength above 4 adds no
    ''' extra zeros, and a negative number loses its sign when iLength is 4.
    ''' </summary>
    Function NumbertoString(ByVal iNumber As Short, ByVal iLength As Short) As String
        'This function takes a number (iNumber) and converts to a string prefaced by zeros
        'this is needed to convert channel numbers to system.channel identifiers (1.1007)
        Dim sTemp As String = ""

        'Format to 4 Digits (plus decimal point)
        sTemp = Format(iNumber, "0000")

        'Remove the left most digits to reach desired length.
        sTemp = Right(sTemp, iLength)

        'Return Results
        NumbertoString = sTemp
    End Function
End Module
