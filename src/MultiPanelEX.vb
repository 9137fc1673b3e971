''' <summary>
''' Saves the multi-panel configuration (a password, four display-list sets, user groups, and
''' templates with their pushbuttons) to a binary dat file under gvsLocalPath, loads it back into
''' shared global arrays, and exchanges the same data with legacy network clients. Each Send routine
''' clears the client's tx buffer, loads a frame through the txLegacyLoad helpers, adds a checksum
''' and an &amp;HFF end byte, sends it to that one client and clears the matching open info request.
''' Each Process routine checks a received frame in the client's decode buffer by checksum and by
''' total length, replaces the globals, rewrites the dat file, and then queues a request on every
''' admin-panel or MultiEX client. The writer and the reader must keep the same field order. Each
''' gviSP count must not exceed the bounds of its gvaSP or gvsSP array, because every loop here runs
''' on the count and not on the array bound.
''' </summary>
Module MultiPanelEx
    ''' <summary>
    ''' Rebuilds the dat file from nothing. It writes three header shorts, then the length-prefixed
    ''' password, then the In, Out, Opto and Relay list blocks in that order, then user groups, then
    ''' templates. Every collection is written as a Short count followed by its items, and labels
    ''' have a fixed width so that ReadMultiPanelEXDatFile can read them into Space(n) buffers with
    ''' no length prefix.
    ''' </summary>
    Public Sub WriteMultiPanelEXDatFile()
        Dim iEXHeader As Short
        Dim iDispLists As Short
        Dim iDlistSize As Short
        Dim iDispCount As Short
        Dim iUserGroups As Short
        Dim iTemplateCount As Short
        Dim iOptCount As Short
        Dim iTempCount As Short
        Dim iCount As Short
        Dim iIndex As Short
        Dim iItem As Short
        Dim iFreeFile As Short
        Dim sCurrentPath As String
        Dim sTemp As String
        On Error GoTo Wrerror

        ' The old file is deleted first because OpenMode.Binary does not truncate an existing
        ' file. Without this, shorter new content would leave stale bytes from the previous file
        ' at the end.
        sCurrentPath = gvsLocalPath & "MultiPanelEX.dat"
        If Dir(sCurrentPath) <> "" Then
            Kill(sCurrentPath)
        End If
        ' Any failure from here on jumps to Wrerror. The file can then be left partly written.
        iFreeFile = FreeFile()
        FileOpen(iFreeFile, sCurrentPath, OpenMode.Binary)
        ' The reader checks for 140 (&H8C) first. &H3FFF tells it that a version short comes next,
        ' and version 3 is the only value for which the reader loads the Opto and Relay blocks.
        iEXHeader = &H8C                          'hdr flag
        FilePut(iFreeFile, iEXHeader)
        iEXHeader = &H3FFF                        ' hdr #2 flag
        FilePut(iFreeFile, iEXHeader)
        iEXHeader = &H3                           ' Version Number 3
        FilePut(iFreeFile, iEXHeader)

        '                Password 
        sTemp = gvsMultiEXPassword
        ' Unlike the labels, the password has no fixed width, so its length goes out as a Short
        ' just before the characters. The reader uses that length to size its buffer.
        iEXHeader = Len(sTemp)
        FilePut(iFreeFile, iEXHeader)
        FilePut(iFreeFile, sTemp, , False)

        '             IN OUT OPTO RELAY Display Lists

        'in lists
        iDispLists = gviSPInDispListCount
        FilePut(iFreeFile, iDispLists)
        ' Each list is written as a 16-character label, a Short item count, and then one Short per
        ' item. For example, "Studio A" (8 characters) gets 8 spaces appended, a 20-character
        ' label keeps only its first 16 characters, and an empty list writes just the label and a
        ' count of 0.
        For iIndex = 0 To iDispLists - 1
            sTemp = gvaSPInDispList(iIndex).Label  ' 16 char space fill
            iEXHeader = Len(sTemp)
            If iEXHeader > 16 Then
                sTemp = Left(sTemp, 16)
            Else
                If iEXHeader < 16 Then
                    sTemp = sTemp & Space(16 - iEXHeader)
                End If
            End If
            FilePut(iFreeFile, sTemp, , False)

            iDispCount = gvaSPInDispList(iIndex).Count
            FilePut(iFreeFile, iDispCount)
            For iItem = 0 To iDispCount - 1
                iEXHeader = gvaSPInDispList(iIndex).List(iItem)
                FilePut(iFreeFile, iEXHeader)
            Next
        Next

        'out lists
        iDispLists = gviSPOutDispListCount
        ' Same layout as the In block. The count comes from gviSPOutDispListCount and not from the
        ' array bound.
        FilePut(iFreeFile, iDispLists)
        For iIndex = 0 To iDispLists - 1
            sTemp = gvaSPOutDispList(iIndex).Label  ' 16 char space fill
            iEXHeader = Len(sTemp)
            If iEXHeader > 16 Then
                sTemp = Left(sTemp, 16)
            Else
                If iEXHeader < 16 Then
                    sTemp = sTemp & Space(16 - iEXHeader)
                End If
            End If
            FilePut(iFreeFile, sTemp, , False)

            iDispCount = gvaSPOutDispList(iIndex).Count
            FilePut(iFreeFile, iDispCount)
            For iItem = 0 To iDispCount - 1
                iEXHeader = gvaSPOutDispList(iIndex).List(iItem)
                FilePut(iFreeFile, iEXHeader)
            Next
        Next

        'opto list
        iDispLists = gviSPOptoDispListCount
        ' Opto block, written in the same layout. The reader expects it only in a version 3 file.
        FilePut(iFreeFile, iDispLists)
        For iIndex = 0 To iDispLists - 1
            sTemp = gvaSPOptoDispList(iIndex).Label  ' 16 char space fill
            iEXHeader = Len(sTemp)
            If iEXHeader > 16 Then
                sTemp = Left(sTemp, 16)
            Else
                If iEXHeader < 16 Then
                    sTemp = sTemp & Space(16 - iEXHeader)
                End If
            End If
            FilePut(iFreeFile, sTemp, , False)

            iDispCount = gvaSPOptoDispList(iIndex).Count
            FilePut(iFreeFile, iDispCount)
            For iItem = 0 To iDispCount - 1
                iEXHeader = gvaSPOptoDispList(iIndex).List(iItem)
                FilePut(iFreeFile, iEXHeader)
            Next
        Next

        ' relay list
        iDispLists = gviSPRelayDispListCount
        ' Relay block, same layout. It must come after Opto because the reader takes the two
        ' blocks in this order.
        FilePut(iFreeFile, iDispLists)
        For iIndex = 0 To iDispLists - 1
            sTemp = gvaSPRelayDispList(iIndex).Label  ' 16 char space fill
            iEXHeader = Len(sTemp)
            If iEXHeader > 16 Then
                sTemp = Left(sTemp, 16)
            Else
                If iEXHeader < 16 Then
                    sTemp = sTemp & Space(16 - iEXHeader)
                End If
            End If
            FilePut(iFreeFile, sTemp, , False)

            iDispCount = gvaSPRelayDispList(iIndex).Count
            FilePut(iFreeFile, iDispCount)
            For iItem = 0 To iDispCount - 1
                iEXHeader = gvaSPRelayDispList(iIndex).List(iItem)
                FilePut(iFreeFile, iEXHeader)
            Next
        Next


        '             USERGROUPS
        iUserGroups = gviSPUserCount
        ' Each user group is a 16-character name padded like the list labels, a Short member
        ' count, and then an (item, type) pair of Shorts per member. The reader reads the pair
        ' back in this same order.
        FilePut(iFreeFile, iUserGroups)
        For iIndex = 0 To iUserGroups - 1
            sTemp = gvsSPUserAlphas(iIndex)   ' 16 char space fill
            iEXHeader = Len(sTemp)
            If iEXHeader > 16 Then
                sTemp = Left(sTemp, 16)
            Else
                If iEXHeader < 16 Then
                    sTemp = sTemp & Space(16 - iEXHeader)
                End If
            End If
            FilePut(iFreeFile, sTemp, , False)

            ' iDispLists is reused here to hold the member count of the current group.
            iDispLists = gvaSPUserGroupData(iIndex).iCount
            FilePut(iFreeFile, iDispLists)
            For iItem = 0 To iDispLists - 1
                iEXHeader = gvaSPUserGroupData(iIndex).iItem(iItem)
                FilePut(iFreeFile, iEXHeader)
                iEXHeader = gvaSPUserGroupData(iIndex).iType(iItem)
                FilePut(iFreeFile, iEXHeader)
            Next
        Next


        '        Template Alphas + pushbuttons
        iTempCount = gviSPTemplateCount
        ' Each template is a padded 16-character title, a template Options short and a button
        ' count. Each button then adds Type, Options, Item(0) and Item(1) as Shorts, plus an
        ' 8-character name. Because the header declares version 3, the reader expects both Options
        ' fields, which it reads only when the version is above 1.
        FilePut(iFreeFile, iTempCount)
        For iIndex = 0 To iTempCount - 1
            sTemp = gvsSPTemplateAlphas(iIndex)
            iEXHeader = Len(sTemp)
            If iEXHeader > 16 Then
                sTemp = Left(sTemp, 16)
            Else
                If iEXHeader < 16 Then
                    sTemp = sTemp & Space(16 - iEXHeader)
                End If
            End If
            FilePut(iFreeFile, sTemp, , False) 'This is the template title

            iEXHeader = gvaSPButtons(iIndex).Options
            FilePut(iFreeFile, iEXHeader)
            iOptCount = gvaSPButtons(iIndex).Count
            FilePut(iFreeFile, iOptCount)
            For iCount = 0 To iOptCount - 1
                iEXHeader = gvaSPButtons(iIndex).Buttons(iCount).Type
                FilePut(iFreeFile, iEXHeader)
                iEXHeader = gvaSPButtons(iIndex).Buttons(iCount).Options
                FilePut(iFreeFile, iEXHeader)
                iEXHeader = gvaSPButtons(iIndex).Buttons(iCount).Item(0)
                FilePut(iFreeFile, iEXHeader)
                iEXHeader = gvaSPButtons(iIndex).Buttons(iCount).Item(1)
                FilePut(iFreeFile, iEXHeader)
                sTemp = gvaSPButtons(iIndex).Buttons(iCount).Name
                iEXHeader = Len(sTemp)
                ' Button names use a width of 8, not 16. For example, "Record" becomes "Record"
                ' plus two spaces, and a 10-character name is cut to 8.
                If iEXHeader > 8 Then
                    sTemp = Left(sTemp, 8)
                Else
                    If iEXHeader < 8 Then
                        sTemp = sTemp & Space(8 - iEXHeader)
                    End If
                End If
                FilePut(iFreeFile, sTemp, , False)
            Next
        Next

        FileClose(iFreeFile)

        Exit Sub
Wrerror:
        ErrorMessage("Error Writing MultiPanelEX File", "File Error")
        ' FileClose with no argument closes every file opened through FileOpen, not only this one.
        FileClose()

    End Sub
    ''' <summary>
    ''' Fills every global with one placeholder entry first, so callers always find at least one
    ''' element even when the file is missing, has a foreign header or is an older version.
    ''' Afterwards it overwrites each section that the file actually contains.
    ''' </summary>
    Public Sub ReadMultiPanelEXDatFile()
        Dim iEXHeader As Short
        Dim iDispLists As Short
        Dim iDlistSize As Short
        Dim iDispCount As Short
        Dim iUserGroups As Short
        Dim iTemplateCount As Short
        Dim iOptCount As Short
        Dim iTempCount As Short
        Dim iCount As Short
        Dim iVersion As Short
        Dim iIndex As Short
        Dim iItem As Short
        Dim sCurrentPath As String
        Dim sTemp As String
        Dim fs As Short
        Dim sException As String

        On Error GoTo rderror

        'need to setup some IN/Out list arrays in the case that the
        'MultiPanelEX.dat file does not have these lists
        gvsMultiEXPassword = "GARRETRADefault"  ' sets default password
        ' A count of 1 paired with an entry whose Count is 0 means the senders and the writer emit
        ' one labelled empty list rather than none.
        gviSPUserCount = 1
        gviSPTemplateCount = 1
        gviSPInDispListCount = 1
        gviSPOutDispListCount = 1
        gviSPOptoDispListCount = 1
        gviSPRelayDispListCount = 1
        ReDim gvsSPUserAlphas(0)
        ReDim gvaSPUserGroupData(0)
        ReDim gvaSPUserGroupData(0).iItem(0)
        ReDim gvaSPUserGroupData(0).iType(0)
        gvsSPUserAlphas(0) = "No Users"
        gvaSPUserGroupData(0).iCount = 0
        ReDim gvaSPInDispList(0)
        ReDim gvaSPInDispList(0).List(0)
        gvaSPInDispList(0).Count = 0
        gvaSPInDispList(0).Label = "First In List"
        ReDim gvaSPOutDispList(0)
        ReDim gvaSPOutDispList(0).List(0)
        gvaSPOutDispList(0).Count = 0
        gvaSPOutDispList(0).Label = "First Out List"
        ReDim gvaSPOptoDispList(0)
        ReDim gvaSPOptoDispList(0).List(0)
        gvaSPOptoDispList(0).Count = 0
        gvaSPOptoDispList(0).Label = "First Opto List"
        ReDim gvaSPRelayDispList(0)
        ReDim gvaSPRelayDispList(0).List(0)
        gvaSPRelayDispList(0).Count = 0
        gvaSPRelayDispList(0).Label = "First Relay List"
        ReDim gvsSPTemplateAlphas(0)
        ReDim gvaSPButtons(0)
        ReDim gvaSPButtons(0).Buttons(0)
        gvsSPTemplateAlphas(0) = "None"
        gvaSPButtons(0).Count = 0

        sCurrentPath = gvsLocalPath & "MultiPanelEX.dat"
        ' When the file is absent, nothing is parsed and the defaults above remain.
        If Dir(sCurrentPath) <> "" Then                   'this file is the new version
            fs = FreeFile()
            FileOpen(fs, sCurrentPath, OpenMode.Binary)


            FileGet(fs, iEXHeader)
            ' 140 is the &H8C that the writer puts first. For any other value, nothing further is
            ' read, the file is closed and the defaults stay.
            If iEXHeader = 140 Then
                ' The second short is either the &H3FFF marker, in which case a version short and
                ' then the password length follow, or it is already the password length and
                ' iVersion stays 0. For example, a file written by WriteMultiPanelEXDatFile starts
                ' 140, &H3FFF, 3, length, so iVersion becomes 3.
                FileGet(fs, iEXHeader)        'hdr flag #2 or version
                If iEXHeader = &H3FFF Then  'Version < 4, multipanelEX ver 1 did not have this element
                    FileGet(fs, iVersion)                         ' Version Number
                    FileGet(fs, iEXHeader)        'hdr flag #2 or version
                End If

                '                 password 
                sTemp = Space(iEXHeader)                    ' space fill
                ' sTemp was sized with Space to the password length just read, so exactly that
                ' many characters are taken from the file.
                FileGet(fs, sTemp, , False)
                gvsMultiEXPassword = sTemp


                'if there are new lists read them in 
                FileGet(fs, iDispLists)
                gviSPInDispListCount = iDispLists
                ' The upper bound is count minus 1 but never below 0. A count of 5 gives ReDim(4),
                ' and a count of 0 still gives a one-element array, so code that uses these arrays
                ' must rely on the count. ReDim without Preserve drops the default entry.
                iTemplateCount = IIf(iDispLists > 0, iDispLists - 1, 0)
                ReDim gvaSPInDispList(iTemplateCount)
                For iIndex = 0 To iDispLists - 1
                    ' Labels are read at a fixed 16 characters, so the padding spaces added by the
                    ' writer stay part of the label.
                    sTemp = Space(16)
                    FileGet(fs, sTemp, , False)
                    gvaSPInDispList(iIndex).Label = sTemp

                    FileGet(fs, iDispCount)
                    gvaSPInDispList(iIndex).Count = iDispCount

                    iTemplateCount = IIf(iDispCount > 0, iDispCount - 1, 0)
                    ReDim gvaSPInDispList(iIndex).List(iTemplateCount)
                    For iItem = 0 To iDispCount - 1
                        ' iTemplateCount is reused as scratch space for each list item value.
                        FileGet(fs, iTemplateCount)
                        gvaSPInDispList(iIndex).List(iItem) = iTemplateCount
                    Next

                Next


                ' Do Out Lists
                FileGet(fs, iDispLists)
                ' Out lists are parsed exactly like In lists.
                gviSPOutDispListCount = iDispLists

                iTemplateCount = IIf(iDispLists > 0, iDispLists - 1, 0)
                ReDim gvaSPOutDispList(iTemplateCount)
                For iIndex = 0 To iDispLists - 1
                    sTemp = Space(16)
                    FileGet(fs, sTemp, , False)
                    gvaSPOutDispList(iIndex).Label = sTemp

                    FileGet(fs, iDispCount)
                    gvaSPOutDispList(iIndex).Count = iDispCount

                    iTemplateCount = IIf(iDispCount > 0, iDispCount - 1, 0)
                    ReDim gvaSPOutDispList(iIndex).List(iTemplateCount)
                    For iItem = 0 To iDispCount - 1
                        FileGet(fs, iTemplateCount)
                        gvaSPOutDispList(iIndex).List(iItem) = iTemplateCount
                    Next

                Next
                ' Need to see if Version 3 and get the opto and relay lists 
                '                 Opto DISPLAY LISTS
                If iVersion = 3 Then
                    ' Only a version of exactly 3 has Opto and Relay blocks. For any other version
                    ' they keep their defaults and the next read is the user-group count.
                    FileGet(fs, iDispLists)
                    gviSPOptoDispListCount = iDispLists

                    iTemplateCount = IIf(iDispLists > 0, iDispLists - 1, 0)
                    ReDim gvaSPOptoDispList(iTemplateCount)
                    For iIndex = 0 To iDispLists - 1
                        sTemp = Space(16)
                        FileGet(fs, sTemp, , False)
                        gvaSPOptoDispList(iIndex).Label = sTemp

                        FileGet(fs, iDispCount)
                        gvaSPOptoDispList(iIndex).Count = iDispCount

                        iTemplateCount = IIf(iDispCount > 0, iDispCount - 1, 0)
                        ReDim gvaSPOptoDispList(iIndex).List(iTemplateCount)
                        For iItem = 0 To iDispCount - 1
                            FileGet(fs, iTemplateCount)
                            gvaSPOptoDispList(iIndex).List(iItem) = iTemplateCount
                        Next

                    Next

                    ' relay list
                    FileGet(fs, iDispLists)
                    gviSPRelayDispListCount = iDispLists

                    iTemplateCount = IIf(iDispLists > 0, iDispLists - 1, 0)
                    ReDim gvaSPRelayDispList(iTemplateCount)
                    For iIndex = 0 To iDispLists - 1
                        sTemp = Space(16)
                        FileGet(fs, sTemp, , False)
                        gvaSPRelayDispList(iIndex).Label = sTemp

                        FileGet(fs, iDispCount)
                        gvaSPRelayDispList(iIndex).Count = iDispCount

                        iTemplateCount = IIf(iDispCount > 0, iDispCount - 1, 0)
                        ReDim gvaSPRelayDispList(iIndex).List(iTemplateCount)
                        For iItem = 0 To iDispCount - 1
                            FileGet(fs, iTemplateCount)
                            gvaSPRelayDispList(iIndex).List(iItem) = iTemplateCount
                        Next

                    Next

                End If
                '                 USERGROUPS
                FileGet(fs, iUserGroups)
                ' User groups follow the display lists in every version.
                gviSPUserCount = iUserGroups

                iTemplateCount = IIf(iUserGroups > 0, iUserGroups - 1, 0)
                ReDim gvsSPUserAlphas(iTemplateCount)
                ' The name array and the member array are sized together, so index i of each
                ' refers to the same group.
                ReDim gvaSPUserGroupData(iTemplateCount)
                For iIndex = 0 To iUserGroups - 1
                    sTemp = Space(16)
                    FileGet(fs, sTemp, , False)
                    gvsSPUserAlphas(iIndex) = sTemp

                    ' iUserGroups is overwritten with the member count. The outer For loop's limit
                    ' was fixed when the loop began, so this does not change how many groups are
                    ' read.
                    FileGet(fs, iUserGroups)        'gvaSPUserGroupData
                    gvaSPUserGroupData(iIndex).iCount = iUserGroups

                    iTemplateCount = IIf(iUserGroups > 0, iUserGroups - 1, 0)
                    ReDim gvaSPUserGroupData(iIndex).iItem(iTemplateCount)
                    ReDim gvaSPUserGroupData(iIndex).iType(iTemplateCount)
                    For iItem = 0 To iUserGroups - 1
                        ' Pairs are read as item and then type, the same order the writer uses.
                        FileGet(fs, iTemplateCount)
                        gvaSPUserGroupData(iIndex).iItem(iItem) = iTemplateCount
                        FileGet(fs, iTemplateCount)
                        gvaSPUserGroupData(iIndex).iType(iItem) = iTemplateCount
                    Next

                Next

                '        Template Alphas + pushbuttons
                FileGet(fs, iTempCount)
                ' The template count sets the size of both the title array and the button array.
                gviSPTemplateCount = iTempCount

                iTemplateCount = IIf(iTempCount > 0, iTempCount - 1, 0)
                ReDim gvsSPTemplateAlphas(iTemplateCount)
                ReDim gvaSPButtons(iTemplateCount)
                For iIndex = 0 To iTempCount - 1
                    sTemp = Space(16)       'Template title
                    FileGet(fs, sTemp, , False)
                    gvsSPTemplateAlphas(iIndex) = sTemp

                    ' The template Options short exists only in files with a version above 1. With
                    ' version 0 or 1 the field keeps whatever ReDim gave it.
                    If iVersion > 1 Then   'checks the version
                        FileGet(fs, iOptCount)
                        gvaSPButtons(iIndex).Options = iOptCount
                    End If

                    ' iOptCount is reused here as the button count.
                    FileGet(fs, iOptCount)
                    gvaSPButtons(iIndex).Count = iOptCount

                    iTemplateCount = IIf(iOptCount > 0, iOptCount - 1, 0)  'Number of buttons
                    ReDim gvaSPButtons(iIndex).Buttons(iTemplateCount)
                    For iCount = 0 To iOptCount - 1
                        gvaSPButtons(iIndex).Buttons(iCount).Initialize()
                        FileGet(fs, iTemplateCount)               'Read the button type
                        gvaSPButtons(iIndex).Buttons(iCount).Type = iTemplateCount

                        ' The per-button Options short is also present only above version 1.
                        ' Without it, Item(0) comes directly after Type.
                        If iVersion > 1 Then   'checks the version
                            FileGet(fs, iTemplateCount)           'Local or Tcp and other options look in base for list
                            gvaSPButtons(iIndex).Buttons(iCount).Options = iTemplateCount
                        End If

                        FileGet(fs, iTemplateCount)               'DB number or IN list number
                        gvaSPButtons(iIndex).Buttons(iCount).Item(0) = iTemplateCount
                        FileGet(fs, iTemplateCount)               'Item number
                        gvaSPButtons(iIndex).Buttons(iCount).Item(1) = iTemplateCount
                        ' Button names are read at the 8-character width the writer uses.
                        sTemp = Space(8)                          'name of the button
                        FileGet(fs, sTemp, , False)
                        gvaSPButtons(iIndex).Buttons(iCount).Name = sTemp

                    Next

                Next

            End If

            FileClose(fs)
        End If


        Exit Sub

rderror:
        ErrorMessage("Error Loading MultiPanelEX File", "File Error")
        ' A read error partway through leaves the sections already parsed in place, and any array
        ' resized but not yet filled keeps its new default elements.
        FileClose(fs)

    End Sub
    ''' <summary>
    ''' iType selects the list set and the request code it answers: 11 In with 60, 21 Out with 61,
    ''' 31 Opto with 62, 41 Relay with 63. The frame is 223, the type byte, the list count, a zero
    ''' short and the label size 16. Each list then adds its item count, its items and a 16-byte
    ''' label, and the checksum and &amp;HFF follow.
    ''' </summary>
    Public Sub SendLegacyPanelDisplayLists(ByVal iIndex As Short, ByRef iType As Short)
        Dim iGroupIn As Short
        Dim iCount As Short
        Dim iItemCount As Short
        Dim iIDListCount As Short
        Dim iIDListItem As Short
        Dim bTemp As Byte
        Dim aLists() As uPanelList
        Dim iResponse As Short
        Dim sText As String
        Dim iListCount As Short
        Dim sLabel As String

        On Error GoTo txerror

        ' Resetting the count restarts the tx buffer, so the frame begins at offset 0 and the
        ' checksum covers only this message.
        LegacyClients(iIndex).lTXCount = 0
        ReDim aLists(0)

        ' For any other iType, aLists stays a single empty element and iListCount stays 0, so a
        ' frame with no lists is built and request code 0 is removed.
        If iType = 11 Then          'Change to correct structure
            aLists = gvaSPInDispList
            iListCount = gviSPInDispListCount
            iResponse = 60
        ElseIf iType = 21 Then
            aLists = gvaSPOutDispList
            iListCount = gviSPOutDispListCount
            iResponse = 61
        ElseIf iType = 31 Then
            aLists = gvaSPOptoDispList
            iListCount = gviSPOptoDispListCount
            iResponse = 62
        ElseIf iType = 41 Then
            aLists = gvaSPRelayDispList
            iListCount = gviSPRelayDispListCount
            iResponse = 63
        End If

        'start of message
        bTemp = 223                               ' start of header.
        txLegacyLoadByte(iIndex, bTemp)
        ' Assigning the Short to a Byte works here because 11, 21, 31 and 41 all fit in one byte.
        bTemp = iType                   'type of display list
        txLegacyLoadByte(iIndex, bTemp)
        txLegacyLoadShort(iIndex, iListCount)         ' Number of lists
        ' ProcessLegacyPanelDisplayLists reads this short at offset 4 but does not use it.
        txLegacyLoadShort(iIndex, 0)
        ' The same 16 in bTemp is passed as the string length for every label below, so the
        ' announced size and the bytes sent stay equal.
        bTemp = 16                               ' Size of Label
        txLegacyLoadByte(iIndex, bTemp)

        'send each display as a byte and then the Alpha
        For iCount = 0 To iListCount - 1

            sLabel = ""
            ' On the wire the order is count, items and then label, unlike the dat file, where the
            ' label comes first. ProcessLegacyPanelDisplayLists parses this order.
            iItemCount = aLists(iCount).Count
            txLegacyLoadShort(iIndex, iItemCount)
            For iIDListItem = 0 To iItemCount - 1
                iIDListCount = aLists(iCount).List(iIDListItem)
                txLegacyLoadShort(iIndex, iIDListCount)
            Next
            sLabel = aLists(iCount).Label
            ' Cut to 16 characters and then padded to exactly 16. For example, "Out 1" gets 11
            ' spaces.
            If Len(sLabel) > 16 Then
                sLabel = Microsoft.VisualBasic.Left(sLabel, 16)
            End If
            sLabel = sLabel & Space(16 - Len(sLabel))
            txLegacyLoadString(iIndex, sLabel, bTemp)
        Next

        'send checksum
        bTemp = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount, 0)
        ' The checksum is computed over the lTXCount bytes loaded so far, from the start byte
        ' through the last label, with offset 0. The &HFF end byte comes after it and is not
        ' covered.
        txLegacyLoadByte(iIndex, bTemp)

        'send end
        bTemp = &HFF
        txLegacyLoadByte(iIndex, bTemp)

        ' Only client iIndex receives the frame. Afterwards the request code for this list type is
        ' cleared from that client's OpenInfoRequests.
        Call SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex, 0)  'tx to 1 ip
        Call LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(iResponse) 'remove the panel display list rx request
        Exit Sub
txerror:
        sText = "Error Sending Legacy Panel Display Lists"
        ' Reaching this handler skips both the send and the RemoveRequest call, so the request for
        ' this list type stays open for that client.
        ErrorMessage(sText, "RCS Message Error")


    End Sub
    ''' <summary>
    ''' Frame: 204, a zero byte, the user count, a zero short and the name size 16. Each group then
    ''' adds a 16-byte name, a member count and an (item, type) Short pair per member, the order
    ''' that ProcessLegacyPanelGroupData walks.
    ''' </summary>
    Public Sub SendLegacyPanelGroupData(ByVal iIndex As Short)
        Dim iGroupIn As Short
        Dim iCount As Short
        Dim iItemCount As Short
        Dim iIDListCount As Short
        Dim iIDListItem As Short
        Dim bTemp As Byte
        Dim aLists As uPanelList
        Dim iResponse As Short
        Dim sText As String
        Dim iListCount As Short
        Dim sLabel As String

        On Error GoTo txerror

        LegacyClients(iIndex).lTXCount = 0

        'start of message
        bTemp = 204                               ' start of header.
        txLegacyLoadByte(iIndex, bTemp)
        bTemp = 0                               ' Dummy
        txLegacyLoadByte(iIndex, bTemp)
        ' The global count is sent directly, and the loop below uses it as the upper limit for
        ' both gvsSPUserAlphas and gvaSPUserGroupData.
        txLegacyLoadShort(iIndex, gviSPUserCount)         ' Number of lists

        txLegacyLoadShort(iIndex, 0)
        bTemp = 16                               ' Size of Label
        txLegacyLoadByte(iIndex, bTemp)

        'send each display as a byte and then the Alpha
        For iCount = 0 To gviSPUserCount - 1

            sLabel = gvsSPUserAlphas(iCount)

            If Len(sLabel) > 16 Then           ' make sure that is only 16 charaters
                sLabel = Microsoft.VisualBasic.Left(sLabel, 16)
            End If

            sLabel = sLabel & Space(16 - Len(sLabel))
            ' Unlike the display-list frame, the name comes before the member data here.
            txLegacyLoadString(iIndex, sLabel, 16)
            iItemCount = gvaSPUserGroupData(iCount).iCount
            txLegacyLoadShort(iIndex, iItemCount)  ' number of list items

            For iIDListItem = 0 To iItemCount - 1
                iIDListCount = gvaSPUserGroupData(iCount).iItem(iIDListItem)
                txLegacyLoadShort(iIndex, iIDListCount)
                iIDListCount = gvaSPUserGroupData(iCount).iType(iIDListItem)
                txLegacyLoadShort(iIndex, iIDListCount)
            Next

        Next

        'send checksum
        bTemp = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount, 0)
        txLegacyLoadByte(iIndex, bTemp)

        'send end
        bTemp = &HFF
        txLegacyLoadByte(iIndex, bTemp)

        Call SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex, 0)  'tx to 1 ip
        ' 58 is &H3A, the code that ProcessLegacyPanelGroupData queues on admin-panel and MultiEX
        ' clients.
        Call LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(58) 'remove the panel group data request
        Exit Sub
txerror:
        sText = "Error Sending Legacy Panel Group Data"
        ' An error here leaves request 58 open, because RemoveRequest is never reached.
        ErrorMessage(sText, "RCS Message Error")


    End Sub
    ''' <summary>
    ''' Frame: &amp;HFD, &amp;H7F, 82, the template count twice, a zero short, the button-name size
    ''' 8 and the title size 16. Each template then adds a 16-byte title, its Options short and a
    ''' button count. Each button adds Type, Options, Item(0), Item(1) and an 8-byte name.
    ''' </summary>
    Public Sub SendLegacyPanelButtonData(ByVal iIndex As Short)
        Dim iTemplateVer As Short       ' not used in legacy at the moment
        Dim bTemp As Byte
        Dim iCount As Short
        Dim iItemCount As Short
        Dim iIDListCount As Short
        Dim iIDListItem As Short
        Dim aLists As uPanelList
        Dim iResponse As Short
        Dim sText As String
        Dim iListCount As Short
        Dim iButCount As Short
        Dim sLabel As String
        Dim bAlphaSize As Byte

        On Error GoTo txerror

        LegacyClients(iIndex).lTXCount = 0

        'start of message
        bTemp = &HFD                               ' start of header.
        txLegacyLoadByte(iIndex, bTemp)
        bTemp = &H7F                               ' Dummy
        txLegacyLoadByte(iIndex, bTemp)
        bTemp = 82                               ' Dummy
        txLegacyLoadByte(iIndex, bTemp)
        txLegacyLoadShort(iIndex, gviSPTemplateCount)         ' Number of lists
        txLegacyLoadShort(iIndex, gviSPTemplateCount)
        txLegacyLoadShort(iIndex, 0)
        ' bAlphaSize is both the name width announced in the header and the length passed for each
        ' name below, so the two always agree.
        bAlphaSize = 8                               ' Size of Label
        txLegacyLoadByte(iIndex, bAlphaSize)
        bTemp = 16                               ' Size of pushbutton Label
        txLegacyLoadByte(iIndex, bTemp)

        'send each display as a byte and then the Alpha
        For iCount = 0 To gviSPTemplateCount - 1
            sLabel = gvsSPTemplateAlphas(iCount)  ' Get the Templae title string

            iItemCount = gvaSPButtons(iCount).Count  ' Number of buttons on the panel

            'send template title
            If Len(sLabel) > 16 Then           ' make sure that is only 16 charaters
                sLabel = Microsoft.VisualBasic.Left(sLabel, 16)
            End If
            sLabel = sLabel & Space(16 - Len(sLabel))
            txLegacyLoadString(iIndex, sLabel, 16)  ' template title

            ' Here must be the option code
            iIDListCount = gvaSPButtons(iCount).Options     'A general option flag
            ' The template's Options short is sent ahead of its button count, the same order the
            ' dat file uses.
            txLegacyLoadShort(iIndex, iIDListCount)

            txLegacyLoadShort(iIndex, iItemCount)  ' number of buttons or dup template count

            For iIDListItem = 0 To iItemCount - 1

                iIDListCount = gvaSPButtons(iCount).Buttons(iIDListItem).Type
                txLegacyLoadShort(iIndex, iIDListCount)
                iIDListCount = gvaSPButtons(iCount).Buttons(iIDListItem).Options
                txLegacyLoadShort(iIndex, iIDListCount)
                iIDListCount = gvaSPButtons(iCount).Buttons(iIDListItem).Item(0)
                txLegacyLoadShort(iIndex, iIDListCount)
                iIDListCount = gvaSPButtons(iCount).Buttons(iIDListItem).Item(1)
                txLegacyLoadShort(iIndex, iIDListCount)
                sLabel = gvaSPButtons(iCount).Buttons(iIDListItem).Name
                ' Names loaded from the dat file are already 8 characters, so this adds nothing to
                ' them. Shorter names set in memory are padded up to 8 characters.
                sLabel = sLabel & Space(bAlphaSize - Len(sLabel))
                txLegacyLoadString(iIndex, sLabel, bAlphaSize)
            Next

        Next

        'send checksum
        bTemp = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount, 0)
        txLegacyLoadByte(iIndex, bTemp)

        'send end
        bTemp = &HFF
        txLegacyLoadByte(iIndex, bTemp)

        Call SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex, 0)  'tx to 1 ip
        ' Code 59 is cleared only after the whole button frame has gone out.
        Call LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(59) 'remove the panel button data rx request
        Exit Sub
txerror:
        sText = "Error Sending Legacy Panel Button Data"
        ErrorMessage(sText, "RCS Message Error")


    End Sub
    ''' <summary>
    ''' Sends a five-byte reply: &amp;H80, then 21 when tOk is True or 20 when it is False, then 0,
    ''' then the checksum over those three bytes, then &amp;HFF. No open request is cleared here.
    ''' </summary>
    Public Sub SendPasswordResponse(ByRef tOk As Boolean, ByRef iIndex As Short)
        Dim bTemp As Byte
        Dim iResponse As Short

        On Error GoTo PassworderrorTX

        If tOk = True Then
            iResponse = 21
        Else
            iResponse = 20
        End If

        ' Build the login response
        LegacyClients(iIndex).lTXCount = 0
        bTemp = &H80
        txLegacyLoadByte(iIndex, bTemp)
        txLegacyLoadByte(iIndex, iResponse)
        txLegacyLoadByte(iIndex, 0)
        bTemp = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount, 0)
        txLegacyLoadByte(iIndex, bTemp)
        bTemp = &HFF
        txLegacyLoadByte(iIndex, bTemp)
        Call SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex, 0)
        Exit Sub

PassworderrorTX:
        ErrorMessage("Error Sending Password response", "RCS Message Error")

    End Sub
    ''' <summary>
    ''' Frame: &amp;H80, 5, the password length as a byte, the password characters, the checksum and
    ''' &amp;HFF. Afterwards request 1 is cleared on that client.
    ''' </summary>
    Public Sub SendPasswordtoAdminPanel(ByRef iIndex As Short)
        Dim bTemp As Byte
        Dim sPassword As String
        Dim bPswLength As Byte

        On Error GoTo ErrPanelPsw

        LegacyClients(iIndex).lTXCount = 0

        ' The length has to fit in a Byte. A password longer than 255 characters raises an
        ' overflow error here, which goes to ErrPanelPsw before anything is sent.
        bPswLength = Len(gvsMultiEXPassword)

        bTemp = &H80
        txLegacyLoadByte(iIndex, bTemp)
        bTemp = 5
        txLegacyLoadByte(iIndex, bTemp)
        txLegacyLoadByte(iIndex, bPswLength)
        sPassword = gvsMultiEXPassword
        txLegacyLoadString(iIndex, sPassword, bPswLength)
        bTemp = GetLegacyCheckSum(LegacyClients(iIndex).bTxBuffer, LegacyClients(iIndex).lTXCount, 0)
        txLegacyLoadByte(iIndex, bTemp)
        bTemp = &HFF
        txLegacyLoadByte(iIndex, bTemp)
        Call SendtoSingleLegacyIP(LegacyClients(iIndex).bTxBuffer, iIndex, 0)
        ' &H1S is the Short literal 1.
        Call LegacyClients(iIndex).OpenInfoRequests.RemoveRequest(&H1S) 'remove the panel psw request
        Exit Sub
ErrPanelPsw:
        ErrorMessage("Error Sending Password response", "RCS Message Error")
    End Sub
    ''' <summary>
    ''' Parses a display-list frame from the client's decode buffer. Byte 1 holds the type, the
    ''' short at offset 2 the list count, byte 6 the label size, and each list from offset 7 on is a
    ''' count, its item shorts and a label. Checksum and total length are checked before any global
    ''' is replaced. After that the configuration is saved to disk and a refresh request is queued
    ''' on each admin-panel and MultiEX client.
    ''' </summary>
    Public Sub ProcessLegacyPanelDisplayLists(ByVal iIndex As Short)
        Dim bTemp As Byte
        Dim bByte() As Byte
        Dim sChar As String
        Dim iMsgLen As Short
        Dim aLists() As uPanelList
        Dim iGroupCount As Short
        Dim iItemCount As Short
        Dim lPos As Integer
        Dim iItem As Short
        Dim iLastChar As Short
        Dim iItemSize As Short
        Dim iType As Short
        Dim iListItem As Short
        Dim iCount As Integer
        Dim iCheckByte As Integer
        Dim sData As String
        Dim sDisplayData As String
        Dim iResponse As Integer
        Dim sText As String

        On Error GoTo prderror

        sText = "Legacy Panel Display List"

        ' decode buffer
        bByte = LegacyClients(iIndex).bDecodeBuffer
        iMsgLen = LegacyClients(iIndex).lDecodeCount   ' get the length of the message
        ' The checksum is computed with offset argument 2 and compared with the second-to-last
        ' byte, where the senders in this module put the checksum just ahead of the &HFF end byte.
        ' On a mismatch the error is logged and nothing is stored.
        If GetLegacyCheckSum(bByte, LegacyClients(iIndex).lDecodeCount, 2) <> bByte(iMsgLen - 2) Then
            LogError("Legacy Check Sum Error " & sText & "(" & iMsgLen & ")") ' log the error
            Exit Sub   ' exit sub with Nak
        End If

        ReDim aLists(0)

        sText = ""

        ' Only types 11, 21, 31 and 41 select a list set and a request code, 60 to 63, further
        ' down.
        iType = bByte(1)

        If iType = 11 Then          'Change to correct structure
            sText = "Legacy Panel Source Display Lists"
            iCheckByte = 60
        ElseIf iType = 21 Then
            sText = "Legacy Panel Destination Display Lists"
            iCheckByte = 61
        ElseIf iType = 31 Then
            sText = "Legacy Panel Opto Display Lists"
            iCheckByte = 62
        ElseIf iType = 41 Then
            sText = "Legacy Panel Relay Display Lists"
            iCheckByte = 63
        End If

        iGroupCount = rxReadShort(bByte, 2)
        iItemCount = rxReadShort(bByte, 4)
        iItemSize = bByte(6)
        If iGroupCount > 0 Then ReDim aLists(iGroupCount - 1)
        lPos = 7
        ' The expected length is built up during parsing. It starts at 9, which is the 7 header
        ' bytes plus the checksum and end bytes, and adds 2 per list for its count. Each list then
        ' adds 2 bytes per item plus the label size. For example, two lists with 3 and 0 items and
        ' 16-byte labels give 9 + 4 = 13, then 13 + 6 + 16 = 35, then 35 + 0 + 16 = 51 bytes.
        iResponse = 9 + (iGroupCount * 2)

        For iCount = 0 To iGroupCount - 1

            ' Get Data length
            iItem = rxReadShort(bByte, lPos)
            lPos = lPos + 2
            iResponse = iResponse + (iItem * 2) + iItemSize

            ' get item count
            aLists(iCount).Count = iItem
            ' An empty list still gets a one-element List array, and its Count of 0 is what marks
            ' it as empty.
            iLastChar = IIf(iItem > 0, iItem - 1, iItem)
            ReDim aLists(iCount).List(iLastChar)

            For iListItem = 0 To iItem - 1
                ' get item
                iLastChar = rxReadShort(bByte, lPos)
                aLists(iCount).List(iListItem) = iLastChar
                lPos = lPos + 2
            Next

            sDisplayData = ""

            ' The label stops at the first zero byte, so a null-padded label comes out shorter
            ' while space padding is kept. lPos still moves past the full label size afterwards.
            For iListItem = 0 To iItemSize - 1
                sData = Chr(bByte(iListItem + lPos))
                bTemp = Asc(sData)
                If (bTemp = 0) Then      ' null terminator
                    sData = ""
                    Exit For
                End If
                sDisplayData = sDisplayData & sData
            Next

            ' get name
            aLists(iCount).Label = sDisplayData
            lPos = lPos + iItemSize


        Next

        ' message length check
        If LegacyClients(iIndex).lDecodeCount <> iResponse Then
            LogError("Message Length Error " & sText) ' log the error
            Exit Sub   ' exit sub with Nak
        End If

        If iType = 11 Then          'save the data
            ' The array and its count are replaced together, which keeps the count within the new
            ' array's bounds.
            gvaSPInDispList = aLists
            gviSPInDispListCount = iGroupCount
        ElseIf iType = 21 Then
            gvaSPOutDispList = aLists
            gviSPOutDispListCount = iGroupCount
        ElseIf iType = 31 Then
            gvaSPOptoDispList = aLists
            gviSPOptoDispListCount = iGroupCount
        ElseIf iType = 41 Then
            gvaSPRelayDispList = aLists
            gviSPRelayDispListCount = iGroupCount
        End If

        ' display activity

        DisplayActivity(sText, LegacyClients(iIndex).sIPAddress, True)
        ' The whole configuration is rewritten, not only the list set that changed.
        WriteMultiPanelEXDatFile()

        ' update the more recent panel with the current data

        For iCount = 0 To gviMaxLegacyClient - 1
            With LegacyClients(iCount)
                If (.Type = gcADMINPANEL Or .Type = gcMULTIEX) Then
                    .OpenInfoRequests.AddRequest(iCheckByte)  'add the panel display list request
                End If
            End With
        Next


        Exit Sub

prderror:
        sData = "Error Processing " & sText
        ErrorMessage(sData, "Legacy Message Error")

    End Sub
    ''' <summary>
    ''' Works in two passes over the decode buffer. The first pass only walks group sizes to check
    ''' the total length, so a malformed frame is rejected before any global changes. The second
    ''' pass rebuilds the user names, the sort order and the member (item, type) pairs. Each group
    ''' on the wire is the name bytes, then a Short member count, then 4 bytes per member.
    ''' </summary>
    Public Sub ProcessLegacyPanelGroupData(ByVal iIndex As Integer)
        Dim bTemp As Byte
        Dim bByte() As Byte
        Dim sChar As String
        Dim iMsgLen As Short
        Dim aLists() As uPanelList
        Dim iGroupCount As Short
        Dim iItemCount As Short
        Dim lPos As Integer
        Dim iItem As Short
        Dim iLastChar As Short
        Dim iItemSize As Short
        Dim iType As Short
        Dim iCount As Integer
        Dim iCheckByte As Integer
        Dim sData As String
        Dim sDisplayData As String
        Dim iResponse As Integer
        Dim sText As String
        Dim iOffset As Short

        ' decode buffer
        On Error GoTo prderror

        sText = "Legacy Panel Group Data"

        bByte = LegacyClients(iIndex).bDecodeBuffer
        iMsgLen = LegacyClients(iIndex).lDecodeCount   ' get the length of the message
        ' Same checksum test as in ProcessLegacyPanelDisplayLists: offset 2, compared with the
        ' byte ahead of the end byte.
        If GetLegacyCheckSum(bByte, LegacyClients(iIndex).lDecodeCount, 2) <> bByte(iMsgLen - 2) Then
            LogError("Legacy Check Sum Error " & sText & "(" & iMsgLen & ")") ' log the error
            Exit Sub   ' exit sub with Nak
        End If
        ReDim aLists(0)

        iType = bByte(1)

        iGroupCount = rxReadShort(bByte, 2)
        iItemCount = rxReadShort(bByte, 4)
        iItemSize = bByte(6)

        ' walk the message and check its length before any data is stored
        lPos = 7
        ' The expected length is 9, plus 2 and the name size per group, plus 4 per member. For
        ' example, two groups with 16-byte names and 1 and 3 members give 9 + 2 * 18 = 45, then 45
        ' + 4 + 12 = 61 bytes.
        iResponse = 9 + (iGroupCount * (2 + iItemSize))
        For iCount = 0 To iGroupCount - 1
            ' Skips the name, reads the member count, then skips 4 bytes per member to reach the
            ' next group.
            lPos = lPos + iItemSize
            iItem = rxReadShort(bByte, lPos)
            lPos = lPos + 2 + (iItem * 4)
            iResponse = iResponse + (iItem * (4))
        Next
        If LegacyClients(iIndex).lDecodeCount <> iResponse Then
            LogError("Message Length Error " & sText) ' log the error
            Exit Sub   ' exit sub with Nak
        End If

        gviSPUserCount = iGroupCount        '(This is equal to the # of tStructures
        ' With zero groups the arrays keep their previous size and contents, while gviSPUserCount
        ' becomes 0.
        If iGroupCount > 0 Then
            ReDim gvaSPUserGroupData(iGroupCount - 1)
            ReDim gvsSPUserAlphas(iGroupCount - 1)
            ' gviSPUserSort starts as the identity order 0, 1, 2 and so on, one entry per group.
            ReDim gviSPUserSort(iGroupCount - 1)
        End If
        lPos = 7
        iResponse = 9 + (iGroupCount * (2 + iItemSize))

        For iCount = 0 To iGroupCount - 1

            'Get the string for the user name or group name
            sData = ""  'initialize it
            ' The name stops at the first zero byte, and lPos still advances by the full name size
            ' at the end of the group.
            For iItemCount = 0 To iItemSize - 1
                sChar = Chr(bByte(iItemCount + lPos))
                iItem = Asc(sChar)
                If (iItem = 0) Then      ' null terminator
                    sChar = ""
                    Exit For
                End If
                sData = sData & sChar
            Next
            gvsSPUserAlphas(iCount) = sData
            gviSPUserSort(iCount) = iCount
            lPos = lPos + iItemSize

            ' Get Item count
            iItem = rxReadShort(bByte, lPos)
            gvaSPUserGroupData(iCount).iCount = iItem
            lPos = lPos + 2

            ' get Data length
            iResponse = iResponse + (iItem * (4))

            ' Member arrays are resized only when the group has members.
            If iItem > 0 Then   'Make space for the users that are in a group
                ReDim gvaSPUserGroupData(iCount).iItem(iItem - 1)
                ReDim gvaSPUserGroupData(iCount).iType(iItem - 1)
            End If

            For iOffset = 0 To iItem - 1
                ' Each member is read as its ID and then its type, the same pair order that
                ' SendLegacyPanelGroupData and the dat file use.
                iLastChar = rxReadShort(bByte, lPos)      ' ID in group
                gvaSPUserGroupData(iCount).iItem(iOffset) = iLastChar
                lPos = lPos + 2
                iLastChar = rxReadShort(bByte, lPos)      ' type
                gvaSPUserGroupData(iCount).iType(iOffset) = iLastChar
                lPos = lPos + 2
            Next

        Next

        ' message length check
        If LegacyClients(iIndex).lDecodeCount <> iResponse Then
            LogError("Message Length Error " & sText) ' log the error
            Exit Sub   ' exit sub with Nak
        End If

        ' display activity

        DisplayActivity(sText, LegacyClients(iIndex).sIPAddress, True)
        ' Persists the new groups along with the rest of the configuration.
        WriteMultiPanelEXDatFile()


        ' update the more recent panel with the current data

        For iGroupCount = 0 To gviMaxLegacyClient - 1
            With LegacyClients(iGroupCount)
                If (.Type = gcADMINPANEL Or .Type = gcMULTIEX) Then
                    ' &H3A is 58, the code that SendLegacyPanelGroupData removes once it has sent
                    ' the group data.
                    .OpenInfoRequests.AddRequest(&H3A)  'add the panel group request
                End If
            End With
        Next

        Exit Sub

prderror:
        sData = "Error Processing " & sText
        ' Because the length check runs before any store, an error raised while reading member
        ' data can leave the user arrays partly rebuilt, and the file is not rewritten.
        ErrorMessage(sData, "Legacy Message Error")

    End Sub
End Module
