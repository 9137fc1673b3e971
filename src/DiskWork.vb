''' <summary>
''' Keeps the server's on-screen activity list, its settings file and several rotating text logs
''' under gvsLocalPath. Every log writer builds a fixed-width line from the current date and time
''' plus padded fields, and appends it to its file. Before appending, each writer checks the file's
''' size. An oversized file is copied to a time-stamped name and deleted, and the matching header
''' routine then starts a fresh file. ReadIniFile and WriteIniFile map the same "Key:Value" lines to
''' and from module-wide globals such as gvlMaxLog, gvtLogFile and gviMaxListSize, which the logging
''' routines read, so settings must be loaded before logging. Failures are passed to ErrorMessage,
''' which writes them into the error log through LogError.
''' </summary>
Module DiskWork

	'*******************************************************************************
	Public Function DisplayActivity(ByRef LogString As String, Optional ByRef strIp As String = "", Optional ByRef tLog As Boolean = True) As Object
	
		On Error GoTo DisplayActivityError

		Dim TempString, IPString As String
		Dim i As Short
		Dim LI As System.Windows.Forms.ListViewItem
		Dim lFileLen As Integer
		Dim iLength As Short
		Dim tWritten As Boolean

		TempString = LogString

		' An empty message returns False and neither adds a list row nor writes to the event log.
		If Len(TempString) < 1 Then
			DisplayActivity = False
			Exit Function
		End If

		' The current date and time become text and are padded to 25 characters, so the client
		' field starts at a fixed column in the file line. This assumes the date text is never
		' longer than 25 characters.
		IPString = Now

		iLength = Len(IPString)
		IPString = IPString & Space(25 - iLength)

		' Removing the oldest row before adding keeps the list at gviMaxListSize rows or fewer:
		' with a maximum of 25 and 25 rows present, one is removed and the new row brings the
		' count back to 25.
		If FrmMain.lstCmdHistory.Items.Count > (gviMaxListSize - 1) Then

			FrmMain.lstCmdHistory.Items.RemoveAt(0)

		End If

		If FrmMain.InvokeRequired = True Then

			LI = FrmMain.lstCmdHistory.Items.Add("")

		Else

			LI = FrmMain.lstCmdHistory.Items.Add("")

		End If

		' strIp is ByRef, so replacing an empty value here also changes the caller's variable.
		If strIp = "" Then

			strIp = "This is a"

		End If

		' The first column holds the client address and the second holds the message text.
		LI.Text = strIp

		If LI.SubItems.Count > 1 Then

			LI.SubItems(1).Text = TempString

		Else

			LI.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, TempString))

		End If

		IPString = IPString & strIp

		If LI.SubItems.Count > 1 Then

			LI.SubItems(1).Text = TempString

		Else

			LI.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, TempString))

		End If

		' The row just added is always the last one, so this scrolls the list to the newest entry.
		i = FrmMain.lstCmdHistory.Items.Count - 1

		FrmMain.lstCmdHistory.Items(i).EnsureVisible()

		' With file logging off, the message is only displayed, and the function still reports
		' success.
		If gvtLogFile = False Then
			DisplayActivity = True
			Exit Function
		End If

		'I DON'T WANT POLLING COMMANDS SAVED
		If tLog = False Then
			DisplayActivity = True
			Exit Function
		End If

		' The address field is padded so the message starts at column 46. For example, 25
		' characters of date plus an 8-character address give 33 characters, and 12 spaces are
		' added.
		iLength = Len(IPString)
		IPString = IPString & Space(45 - iLength)

		IPString = IPString & LogString

		' gvlMaxLog is a size in kilobytes, and 0 or less turns rotation off. With 500, the log is
		' rotated once it reaches 512000 bytes.
		If gvlMaxLog > 0 Then

			If Dir(gvsLocalPath & "Eventlog.txt") <> "" Then

				lFileLen = FileLen(gvsLocalPath & "Eventlog.txt")

			End If

			If lFileLen >= (gvlMaxLog * 1024) Then

				' The archive name carries the month, day, year, hour and minute of the rotation.
				' The live file is then deleted, so the next step recreates it with a new header.
				TempString = gvsLocalPath & "EventLog " & Format(Now, "MMddyy HHmm") & ".txt"

				FileCopy(gvsLocalPath & "Eventlog.txt", TempString)

				Kill(gvsLocalPath & "Eventlog.txt")

			End If

		End If

		' A header is written only when the file is missing, because CreateLogFile opens in Output
		' mode and would erase existing entries.
		If Dir(gvsLocalPath & "Eventlog.txt") = "" Then

			CreateLogFile()

		End If

		i = 0

		tWritten = False

		' Up to six writes are tried. The counter reaches 6 after the sixth failure, and the
		' function then jumps to the error label. Each failed attempt is also reported to the
		' error log by WriteString.
		Do While Not tWritten

			tWritten = WriteString(IPString, gvsLocalPath & "Eventlog.txt")

			i = i + 1

			If i > 5 Then GoTo DisplayActivityError

		Loop

		DisplayActivity = True

		Exit Function

' No return value is assigned on this path, so callers get Nothing rather than True or False.
DisplayActivityError: 

		TempString = "Error Displaying Message "

	End Function

	'*********************************************************************************************
	Public Function WriteIniFile() As Object

		On Error GoTo WriteIniFileError

		Dim C As Short
		Dim BL As Short
		Dim i As Short
		Dim T As String
		Dim TL() As String
		Dim TempString, TempString1, TempString2 As String

		' The function stays False unless every line has been written.
		WriteIniFile = False

		' The old file is deleted before writing, so a failure partway through leaves a partial
		' settings file or none at all.
		If Dir(gvsLocalPath & "GARRETRAServer.ini") <> "" Then Kill(gvsLocalPath & "GARRETRAServer.ini")

		ReDim TL(17)

		TempString1 = ""

		' Each character of the RCS password is shifted up by its 1-based position: "ab" becomes
		' "bd". ReadIniFile shifts back down to restore it.
		For i = 1 To Len(gvsPassword)

			T = Mid(gvsPassword, i, 1)

			BL = AscW(T) + i

			TempString1 = TempString1 & ChrW(BL)

		Next i

		TempString2 = ""

		' The panel password is shifted the opposite way, down by position, and ReadIniFile
		' reverses this by adding the position back.
		For i = 1 To Len(gvsPanelPassword)

			T = Mid(gvsPanelPassword, i, 1)

			BL = AscW(T) - i

			TempString2 = TempString2 & ChrW(BL)

		Next i

		' The switcher type line always gets this fixed literal, whatever value was read earlier.
		T = "RioBravo"

		' The TL indexes match the ones ReadIniFile fills, so each flag round-trips as "Yes" or
		' "No".
		TL(0) = IIf(gvtStayOnTop, "Yes", "No")
		TL(1) = IIf(gvtStartMinimized, "Yes", "No")
		TL(2) = IIf(gvtMinimizetoSysTray, "Yes", "No")
		TL(3) = IIf(gvtLogFile, "Yes", "No")
		TL(4) = IIf(gvtLogError, "Yes", "No")
		TL(5) = IIf(gvtLogSwitcherError, "Yes", "No")
		TL(6) = IIf(gvtLogSystem, "Yes", "No")
		TL(7) = IIf(gvtDisplayUSI, "Yes", "No")
		TL(8) = IIf(gvtLogUSI, "Yes", "No")
		TL(9) = IIf(gvtDisplayGain, "Yes", "No")
		TL(10) = IIf(gvtLogGain, "Yes", "No")
		TL(11) = IIf(gvtLogStatus, "Yes", "No")
		TL(12) = IIf(gvtLogXpointChanges, "Yes", "No")
		TL(13) = IIf(gvtLogXpointDetails, "Yes", "No")
		TL(14) = IIf(gvtLogMsgFragments, "Yes", "No")
		TL(15) = IIf(gvtPanelMode, "Yes", "No")
		TL(16) = IIf(gvtDemoMode, "Yes", "No")
		TL(17) = IIf(gvtQuickBootMode, "Yes", "No")

		TempString = gvsLocalPath & "GARRETRAServer.ini"

		C = FreeFile()

		FileOpen(C, TempString, OpenMode.Output)

		' This heading has no colon, so ReadIniFile ignores it when the file is read back.
		TempString = "CONFIGURATION"

		PrintLine(C, TempString)

		TempString = "Title:" & gvsTitle

		PrintLine(C, TempString)

		TempString = "Switcher Type:" & T

		PrintLine(C, TempString)

		TempString = "Switcher IP Address:" & gvsSwitcherIPAddr

		PrintLine(C, TempString)

		TempString = "Switcher IP Port:" & gvlSwitcherIPPort

		PrintLine(C, TempString)

		TempString = "TCP/IP Port:" & gvlClientIPPort

		PrintLine(C, TempString)

		TempString = "Legacy Port:" & gvlLegacyIPPort

		PrintLine(C, TempString)

		TempString = "Packet Size:" & gviMaxPacketSize

		PrintLine(C, TempString)

		TempString = "USI IP Port:" & gvlUSIIPPort

		PrintLine(C, TempString)

		TempString = "Stay On Top:" & TL(0)

		PrintLine(C, TempString)

		TempString = "Start in Task Bar:" & TL(1)

		PrintLine(C, TempString)

		TempString = "Minimize to System Tray:" & TL(2)

		PrintLine(C, TempString)

		TempString = "Max List Size:" & gviMaxListSize

		PrintLine(C, TempString)

		TempString = "Maintain Log File:" & TL(3)

		PrintLine(C, TempString)

		TempString = "Maximum Log File Size:" & gvlMaxLog

		PrintLine(C, TempString)

		TempString = "Maintain Error Log:" & TL(4)

		PrintLine(C, TempString)

		TempString = "Maintain Switcher Error Log:" & TL(5)

		PrintLine(C, TempString)

		TempString = "Maintain System Log:" & TL(6)

		PrintLine(C, TempString)

		TempString = "Display USI:" & TL(7)

		PrintLine(C, TempString)

		TempString = "Log USI:" & TL(8)

		PrintLine(C, TempString)

		TempString = "Display Gains:" & TL(9)

		PrintLine(C, TempString)

		TempString = "Log Gains:" & TL(10)

		PrintLine(C, TempString)

		TempString = "Detailed Status Logs:" & TL(11)

		PrintLine(C, TempString)

		TempString = "Log Crosspoint Changes:" & TL(12)

		PrintLine(C, TempString)

		TempString = "Log Crosspoint Details:" & TL(13)

		PrintLine(C, TempString)

		TempString = "Save Message Fragments:" & TL(14)

		PrintLine(C, TempString)

		TempString = "Support SoftPanels:" & TL(15)

		PrintLine(C, TempString)

		TempString = "RCS Password:" & TempString1

		PrintLine(C, TempString)

		TempString = "Panel Password:" & TempString2

		PrintLine(C, TempString)

		TempString = "Demo Mode:" & TL(16)

		PrintLine(C, TempString)

		TempString = "Quick Boot Mode:" & TL(17)

		PrintLine(C, TempString)

		WriteIniFile = True

		FileClose(C)

		Exit Function

' On failure the function returns the False set at the start, after closing the file number.
WriteIniFileError: 

		TempString = "Error Writing tcpserve.ini file"

		FileClose(C)

	End Function

	'*********************************************************************************************
	Public Function ReadIniFile() As Object

		Dim BL As Short
		Dim i As Short
		Dim iTmp As Short
		Dim iNum As Integer
		Dim TL() As String
		Dim sSwitcherType As String
		Dim Password, PanelPassword As String
		Dim T As String
		Dim TempString, TempString1 As String

		' The function returns False unless it reaches the end with every global set.
		ReadIniFile = False

		On Error GoTo ReadIniFileError

		ReDim TL(17)

		Password = ""

		PanelPassword = ""

		sSwitcherType = "32KD"

		T = gvsLocalPath & "GARRETRAServer.ini"

		If Dir(T) <> "" Then

			i = FreeFile()

			FileOpen(i, T, OpenMode.Input)

			Do Until EOF(i)

				T = LineInput(i)

				' The line is split at its first colon only, so a value can itself contain colons:
				' "Title:A:B" gives the key "Title" and the value "A:B".
				BL = InStr(T, ":")

				If BL > 0 Then

					TempString = Left(T, BL - 1)

					TempString1 = Mid(T, BL + 1)

				Else

					' A line without a colon gets an empty key, which matches no Case, so the line
					' is skipped.
					TempString = ""

					TempString1 = ""

				End If

				' Keys are matched exactly and with case, in any order. A later duplicate
				' overwrites an earlier one, and unknown keys are ignored.
				Select Case TempString

					Case "Title"

						gvsTitle = TempString1

					Case "Switcher Type"

						sSwitcherType = TempString1

					Case "Switcher IP Address"

						' An empty value falls back to the loopback address. This is not the same
						' as the default used when the file is missing.
						gvsSwitcherIPAddr = IIf(TempString1 <> "", TempString1, "127.0.0.1")

					Case "Switcher IP Port"

						' Val reads only a leading number, so text that is not a number gives 0
						' and the port falls back to its constant.
						iNum = Val(TempString1)

						gvlSwitcherIPPort = IIf(iNum > 0, iNum, gcIPPORT_SWITCHER)

					Case "TCP/IP Port"

						iNum = Val(TempString1)

						gvlClientIPPort = IIf(iNum > 0, iNum, gcIPPORT_GARRETRA)

					Case "Legacy Port"

						iNum = Val(TempString1)

						gvlLegacyIPPort = IIf(iNum > 0, iNum, gcIPPORT_LEGACY)

					Case "Packet Size"

						' Values of 1024 or less become gcIPPACKETSIZE. Larger values are then
						' capped at gcIPPACKETSIZE, so only values between 1025 and that constant
						' survive as written.
						iNum = Val(TempString1)

						iNum = IIf(iNum <= 1024, gcIPPACKETSIZE, iNum)

						gviMaxPacketSize = IIf(iNum >= gcIPPACKETSIZE, gcIPPACKETSIZE, iNum)

					Case "USI IP Port"

						iNum = Val(TempString1)

						' A port of 0 is accepted here. It makes gvtUSIEnabled False further down,
						' while a negative value takes the console default.
						gvlUSIIPPort = IIf(iNum >= 0, iNum, gcIPPORT_CONSOLE)

					Case "Stay On Top"

						TL(0) = TempString1

					Case "Start in Task Bar"

						TL(1) = TempString1

					Case "Minimize to System Tray"

						TL(2) = TempString1

					Case "Max List Size"

						' A missing, zero or negative value gives a list size of 25.
						iTmp = Val(TempString1)

						gviMaxListSize = IIf(iTmp > 0, iTmp, 25)

					Case "Maintain Log File"

						TL(3) = TempString1

					Case "Maximum Log File Size"

						gvlMaxLog = Val(TempString1)

					Case "Maintain Error Log"

						TL(4) = TempString1

					' Both key spellings feed the same switcher-error flag, so either form in the
					' file is honoured.
					Case "Log Switcher Errors"

						TL(5) = TempString1

					Case "Maintain Switcher Error Log"

						TL(5) = TempString1

					Case "Maintain System Log"

						TL(6) = TempString1

					Case "Display USI"

						TL(7) = TempString1

					Case "Log USI"

						TL(8) = TempString1

					Case "Display Gains"

						TL(9) = TempString1

					Case "Log Gains"

						TL(10) = TempString1

					Case "Detailed Status Logs"

						TL(11) = TempString1

					Case "Log Crosspoint Changes"

						TL(12) = TempString1

					Case "Log Crosspoint Details"

						TL(13) = TempString1

					Case "Save Message Fragments"

						TL(14) = TempString1

					Case "Support SoftPanels"

						TL(15) = TempString1

					Case "RCS Password"

						Password = TempString1

					Case "Panel Password"

						PanelPassword = TempString1

					Case "Demo Mode"

						TL(16) = TempString1

					Case "Quick Boot Mode"

						TL(17) = TempString1

				End Select

			Loop

			FileClose(i)

		Else

			' With no settings file, every setting takes a built-in default. Nothing is written
			' back here, so the file stays absent until WriteIniFile runs.
			gvsTitle = ""

			sSwitcherType = "32KD"

			gvsSwitcherIPAddr = "10.0.0.112"

			gvlSwitcherIPPort = gcIPPORT_SWITCHER

			gvlClientIPPort = gcIPPORT_GARRETRA

			gvlLegacyIPPort = gcIPPORT_LEGACY

			gviMaxPacketSize = gcIPPACKETSIZE

			TL(0) = "Yes"

			TL(1) = "No"

			gviMaxListSize = 25

			TL(2) = "Yes"

			TL(3) = "Yes"

			gvlMaxLog = gcMaxFileSize

			TL(4) = "Yes"

			TL(5) = "Yes"

			TL(6) = "Yes"

			TL(7) = "No"

			TL(8) = "No"

			TL(9) = "Yes"

			TL(10) = "No"

			TL(11) = "Yes"

			TL(12) = "No"

			TL(13) = "No"

			TL(14) = "No"

			TL(15) = "Yes"

			Password = ""

			PanelPassword = ""

			TL(16) = "No"

			TL(17) = "No"

		End If

		' USI is treated as enabled only for a port above 0.
		gvtUSIEnabled = IIf(gvlUSIIPPort > 0, True, False)

		' Flags tested against "Yes" default to off when their key is missing, and those tested
		' against "No" default to on. Without the UCase these tests match case exactly, so "yes"
		' in lower case counts as not "Yes".
		gvtStayOnTop = IIf(TL(0) = "Yes", True, False)

		gvtStartMinimized = IIf(TL(1) = "Yes", True, False)

		gvtMinimizetoSysTray = IIf(TL(2) = "Yes", True, False)

		gvtLogFile = IIf(TL(3) = "No", False, True)

		gvtLogError = IIf(TL(4) = "No", False, True)

		gvtLogSwitcherError = IIf(TL(5) = "No", False, True)

		gvtLogSystem = IIf(TL(6) = "No", False, True)

		gvtDisplayUSI = IIf(TL(7) = "Yes", True, False)

		gvtLogUSI = IIf(TL(8) = "Yes", True, False)

		gvtDisplayGain = IIf(TL(9) = "No", False, True)

		gvtLogGain = IIf(TL(10) = "Yes", True, False)

		' These flags use UCase, so they accept "yes", "YES" or "Yes".
		gvtLogStatus = IIf(UCase(TL(11)) = "YES", True, False)

		gvtLogXpointChanges = IIf(UCase(TL(12)) = "YES", True, False)

		gvtLogXpointDetails = IIf(UCase(TL(13)) = "YES", True, False)

		gvtLogMsgFragments = IIf(UCase(TL(14)) = "YES", True, False)

		gvtPanelMode = IIf(TL(15) = "Yes", True, False)

		gvtDemoMode = IIf(UCase(TL(16)) = "YES", True, False)

		gvtQuickBootMode = IIf(UCase(TL(17)) = "YES", True, False)

		T = ""

		' Undoes WriteIniFile's shift by subtracting each character's 1-based position: "bd"
		' becomes "ab" again.
		For i = 1 To Len(Password)

			iTmp = AscW(Mid(Password, i, 1)) - i

			T = T & ChrW(iTmp)

		Next i

		gvsPassword = T

		T = ""

		For i = 1 To Len(PanelPassword)

			iTmp = AscW(Mid(PanelPassword, i, 1)) + i

			T = T & ChrW(iTmp)

		Next i

		gvsPanelPassword = T

		' These values always come from constants and are never read from the file.
		gviPasswordError = gcPASSWORDERROR

		gviPasswordTimeOut = gcPASSWORDTIMEOUT

		gviPollTimer = gcPOLLTIMER

		' The local system's address is kept equal to the switcher address just loaded.
		gvaLocalSystem.sIPAddress = gvsSwitcherIPAddr

		ReadIniFile = True

		Exit Function

' The error path returns False. The delete below targets a different file name than the one read
' above.
ReadIniFileError: 

		TempString = "Error Reading tcpserve.ini file"

		FileClose(i)

		If Dir(gvsLocalPath & "tcpserve.ini") <> "" Then Kill(gvsLocalPath & "tcpserve.ini")

	End Function

	'*****************************************************************************************************************
	'CREATE LOGFILES
	Public Sub CreateLogFile()

		Dim T As String
		Dim i As Short

		On Error GoTo LogError

		' Output mode creates the file or empties it. Callers only invoke this when the file is
		' absent, so no entries are lost.
		T = gvsLocalPath & "Eventlog.txt"

		i = FreeFile()

		FileOpen(i, T, OpenMode.Output)

		T = "             "

		T = T & "N O R T H W I N D    B R O A D C A S T     L A B S"

		PrintLine(i, T)

		T = vbCrLf

		T = T & "                   100 Example Road"

		PrintLine(i, T)

		T = "                   Springfield, ST 00000"

		PrintLine(i, T)

		T = "                   (555) 010-0100 - http://www.vendor.example" & vbCrLf & vbCrLf

		PrintLine(i, T)

		T = "GARRETRA Server Module Event Logfile"

		PrintLine(i, T)

		T = "Version: Version 01.03.0001 - 04/21/2022" & vbCrLf

		PrintLine(i, T)

		' These column headings line up with the 25-column date field and the 45-column address
		' field that DisplayActivity writes.
		T = " DATE     TIME           Client ADDRESS      MESSAGE DESCRIPTION"

		PrintLine(i, T)

		T = "--------------------------------------------------------------------------------"

		PrintLine(i, T)

		FileClose(i)

		Exit Sub

' A failure here is not reported. The caller's later Append still creates the file if it is
' missing, just without a header.
LogError: 

		T = "Error creating logfile"

		FileClose(i)

	End Sub

	'*******************************************************************************
	Public Sub CreateErrorLog()

		Dim T As String

		Dim i As Short

		On Error GoTo LogError

		' Same header layout as the event log, but for the error log, with no client-address
		' column.
		T = gvsLocalPath & "Errorlog.txt"

		i = FreeFile()

		FileOpen(i, T, OpenMode.Output)

		T = "             "

		T = T & "N O R T H W I N D    B R O A D C A S T     L A B S"

		PrintLine(i, T)

		T = vbCrLf

		T = T & "                   100 Example Road"

		PrintLine(i, T)

		T = "                   Springfield, ST 00000"

		PrintLine(i, T)

		T = "                   (555) 010-0100 - http://www.vendor.example" & vbCrLf & vbCrLf

		PrintLine(i, T)

		T = "GARRETRA Server Module Error Logfile"

		PrintLine(i, T)

		T = "Version: Version 01.03.0001 - 04/21/2022" & vbCrLf

		PrintLine(i, T)

		T = "DATE      TIME           MESSAGE DESCRIPTION"

		PrintLine(i, T)

		T = "--------------------------------------------------------------------------------"

		PrintLine(i, T)

		FileClose(i)

		Exit Sub

LogError: 

		T = "Error creating logfile"
		FileClose(i)

	End Sub

	'*******************************************************************************************
	Public Sub LogError(ByVal sLogString As String)

		Dim lFileLen As Integer
		Dim i As Short
		Dim TempString, TempString1 As String
		Dim sTemp As String

		On Error GoTo LogError

		' Empty messages are ignored and write nothing.
		If Len(sLogString) < 1 Then
			Exit Sub
		End If

		TempString = gvsLocalPath & "Errorlog.txt"

		If Dir(TempString) <> "" Then

			lFileLen = FileLen(TempString)

		End If

		' The error log rotates at a fixed 2048000 bytes, not at gvlMaxLog like the other logs.
		If lFileLen >= 2048000 Then

			sTemp = gvsLocalPath & "Errorlog " & Format(Now, "MMddyy HHmm") & ".txt"

			FileCopy(TempString, sTemp)

			Kill(TempString)

		End If

		If Dir(TempString) = "" Then

			CreateErrorLog()

		End If

		' The date and time are padded to 25 characters so messages start at a fixed column under
		' the header.
		TempString1 = Now

		i = Len(TempString1)

		TempString1 = TempString1 & Space(25 - i)

		TempString1 = TempString1 & sLogString

		i = FreeFile()

		FileOpen(i, TempString, OpenMode.Append)

		PrintLine(i, TempString1)

		FileClose(i)

		Exit Sub

LogError: 

		' ErrorMessage puts this text first in the line it passes back to LogError. That shared
		' prefix is what the check below compares against sLogString.
		TempString = "Error logging error"

		TempString1 = "Log File Error"

		FileClose(i)

		' The failure is logged once; if logging that fails too, it is not logged again
		If Left(sLogString, Len(TempString)) <> TempString Then ErrorMessage(TempString, TempString1)

	End Sub

	'*******************************************************************************
	Public Sub ErrorMessage(ByRef sLocation As String, ByRef sMessage As String)

		Dim sTemp As String

		' This reads Err for the error currently being handled, so it must be called from an error
		' handler before Err is cleared. Str adds a leading space to positive numbers, so error 5
		' shows as "Error #  5".
		sTemp = sLocation & ": Error # " & Str(Err.Number) & " - " & Err.Description

		sTemp = sTemp & " - " & sMessage

		LogError(sTemp)

	End Sub

	'*******************************************************************************
	Public Function WriteString(ByVal sTempString As String, ByVal sFile As String) As Boolean

		Dim iFile As String

		On Error GoTo Error1

		iFile = FreeFile()

		iFile = FreeFile()

		' Append mode creates the file if it does not exist, so a single line can be written even
		' without a header.
		FileOpen(iFile, sFile, OpenMode.Append)

		PrintLine(iFile, sTempString)

		FileClose(iFile)

		Return True

' On failure the file number is closed and False is returned. The failure is then logged under
' "Retry", which DisplayActivity's retry loop relies on to record each attempt.
Error1: 

		FileClose(iFile)

		WriteString = False

		ErrorMessage("Retry", "Message Log Error")

	End Function

	'*******************************************************************************
	Public Sub CreateSwitcherErrorLog()

		Dim TempString As String

		Dim i As Short

		On Error GoTo LogError

		TempString = gvsLocalPath & "SwitcherErrorlog.txt"

		i = FreeFile()

		' Output mode starts a new file or empties an existing one. LogSwitcherError only calls
		' this when the file is missing.
		FileOpen(i, TempString, OpenMode.Output)

		TempString = "             "

		TempString = TempString & "N O R T H W I N D    B R O A D C A S T     L A B S"

		PrintLine(i, TempString)

		TempString = vbCrLf

		TempString = TempString & "                   100 Example Road"

		PrintLine(i, TempString)

		TempString = "                   Springfield, ST 00000"

		PrintLine(i, TempString)

		TempString = "                   (555) 010-0100 - http://www.vendor.example" & vbCrLf & vbCrLf

		PrintLine(i, TempString)

		TempString = "GARRETRA Switcher Error Logfile"

		PrintLine(i, TempString)

		TempString = "Version: Version 01.03.0001 - 04/21/2022" & vbCrLf

		PrintLine(i, TempString)

		' The headings match LogSwitcherError's layout: date and time in 24 columns, the message
		' padded to column 56, then a five-digit code.
		TempString = " DATE     TIME           LOCATION                       MESSAGE DESCRIPTION"

		PrintLine(i, TempString)

		TempString = "--------------------------------------------------------------------------------"

		PrintLine(i, TempString)

		FileClose(i)

		Exit Sub

' Unlike the event-log header routine, a failure here is reported to the error log through
' ErrorMessage.
LogError: 

		TempString = "Error creating Switcher Error Log"

		ErrorMessage(TempString, "Log File Error")

		FileClose(i)

	End Sub

	'*******************************************************************************
	Public Sub CreateSystemLog()

		Dim TempString As String

		Dim i As Short

		On Error GoTo LogError

		' Same header as the switcher error log, written to the system log file that
		' LogSystemMessage appends to.
		TempString = gvsLocalPath + "Systemlog.txt"

		i = FreeFile()

		FileOpen(i, TempString, OpenMode.Output)

		TempString = "             "

		TempString = TempString & "N O R T H W I N D    B R O A D C A S T     L A B S"

		PrintLine(i, TempString)

		TempString = vbCrLf

		TempString = TempString & "                   100 Example Road"

		PrintLine(i, TempString)

		TempString = "                   Springfield, ST 00000"

		PrintLine(i, TempString)

		TempString = "                   (555) 010-0100 - http://www.vendor.example" & vbCrLf & vbCrLf

		PrintLine(i, TempString)

		TempString = "GARRETRA System Logfile"

		PrintLine(i, TempString)

		TempString = "Version: Version 01.03.0001 - 04/21/2022" & vbCrLf

		PrintLine(i, TempString)

		TempString = " DATE     TIME           LOCATION                       MESSAGE DESCRIPTION"

		PrintLine(i, TempString)

		TempString = "--------------------------------------------------------------------------------"

		PrintLine(i, TempString)

		FileClose(i)

		Exit Sub

LogError: 

		TempString = "Error creating System Log"

		ErrorMessage(TempString, "Log File Error")

		FileClose(i)

	End Sub

	'*******************************************************************************
	Public Sub CreateSystemInitLog()

		Dim TempString As String

		Dim i As Short

		On Error GoTo LogError

		' Header for the initialisation log that LogInitMessage appends to.
		TempString = gvsLocalPath + "SystemInitLog.txt"

		i = FreeFile()

		FileOpen(i, TempString, OpenMode.Output)

		TempString = "             "

		TempString = TempString & "N O R T H W I N D    B R O A D C A S T     L A B S"

		PrintLine(i, TempString)

		TempString = vbCrLf

		TempString = TempString & "                   100 Example Road"

		PrintLine(i, TempString)

		TempString = "                   Springfield, ST 00000"

		PrintLine(i, TempString)

		TempString = "                   (555) 010-0100 - http://www.vendor.example" & vbCrLf & vbCrLf

		PrintLine(i, TempString)

		TempString = "GARRETRA System Init Logfile"

		PrintLine(i, TempString)

		TempString = "Version: Version 01.03.0001 - 04/21/2022" & vbCrLf

		PrintLine(i, TempString)

		TempString = " DATE     TIME           LOCATION                       MESSAGE DESCRIPTION"

		PrintLine(i, TempString)

		TempString = "--------------------------------------------------------------------------------"

		PrintLine(i, TempString)

		FileClose(i)

		Exit Sub

LogError: 

		TempString = "Error creating System Log"

		ErrorMessage(TempString, "Log File Error")

		FileClose(i)

	End Sub

	'*******************************************************************************************
	Public Sub LogSwitcherError(ByRef iError As Short, ByRef sLogString As String)

		Dim lFileLen As Integer
		Dim TempString As String
		Dim i As Short

		On Error GoTo LogError

		' The line is built in three parts: the date padded to 24 columns, the message padded to
		' 56 columns (or followed by one space when longer), then the code.
		Dim sErrorString As String = Now

		sErrorString += Space(24 - Len(sErrorString))

		sErrorString += sLogString

		If Len(sErrorString) < 56 Then
			sErrorString += Space(56 - Len(sErrorString))
		Else
			sErrorString += " "
		End If

		' The code is zero-padded to five digits: 42 becomes "00042 ".
		TempString = Format(iError, "00000") + " "

		On Error GoTo errTrap
		On Error GoTo LogError

		sErrorString += TempString

		If gvlMaxLog > 0 Then

			If Dir(gvsLocalPath & "SwitcherErrorlog.txt") <> "" Then
				lFileLen = FileLen(gvsLocalPath & "SwitcherErrorlog.txt")
			End If

			' Rotation follows the same kilobyte rule as the event log, using gvlMaxLog, with a
			' time-stamped archive name.
			If lFileLen >= (gvlMaxLog * 1024) Then

				TempString = gvsLocalPath & "SwitcherErrorlog " & Format(Now, "MMddyy HHmm") & ".txt"
				FileCopy(gvsLocalPath & "SwitcherErrorlog.txt", TempString)
				Kill(gvsLocalPath & "SwitcherErrorlog.txt")

			End If

		End If

		If Dir(gvsLocalPath & "SwitcherErrorlog.txt") = "" Then
			CreateSwitcherErrorLog()
		End If

		i = FreeFile()

		' LockWrite stops other writers from writing to the file while this line is appended.
		FileOpen(i, gvsLocalPath & "SwitcherErrorlog.txt", OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)

		PrintLine(i, sErrorString)

		FileClose(i)

		Exit Sub

errTrap:
		iError = 15999
		Resume

' Write failures are reported to the error log with the current Err details, and the file number
' is closed.
LogError:
		TempString = "Error writing to Switcher Error Log"
		ErrorMessage(TempString, "File Error")
		FileClose(i)
	End Sub

	'*******************************************************************************************
	Public Sub LogSystemMessage(ByRef iError As Short, ByRef sLogString As String)

		Dim lFileLen As Integer
		Dim TempString As String
		Dim i As Short

		On Error GoTo LogError

		' Same line layout as LogSwitcherError: a 24-column date, the message padded to column 56,
		' then a five-digit code.
		Dim sErrorString As String = Now

		sErrorString += Space(24 - Len(sErrorString))

		sErrorString += sLogString

		If Len(sErrorString) < 56 Then
			sErrorString += Space(56 - Len(sErrorString))
		Else
			sErrorString += " "
		End If

		TempString = Format(iError, "00000") + " "

		On Error GoTo errTrap
		On Error GoTo LogError

		sErrorString += TempString

		' Rotation uses the gvlMaxLog kilobyte threshold. A missing file is recreated with
		' CreateSystemLog's header.
		If gvlMaxLog > 0 Then

			If Dir(gvsLocalPath & "Systemlog.txt") <> "" Then
				lFileLen = FileLen(gvsLocalPath & "Systemlog.txt")
			End If

			If lFileLen >= (gvlMaxLog * 1024) Then

				TempString = gvsLocalPath & "Systemlog " & Format(Now, "MMddyy HHmm") & ".txt"
				FileCopy(gvsLocalPath & "Systemlog.txt", TempString)
				Kill(gvsLocalPath & "Systemlog.txt")

			End If

		End If

		If Dir(gvsLocalPath & "Systemlog.txt") = "" Then
			CreateSystemLog()
		End If

		i = FreeFile()

		' LockWrite keeps other writers out of the file while this line is appended.
		FileOpen(i, gvsLocalPath & "Systemlog.txt", OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)

		PrintLine(i, sErrorString)

		FileClose(i)

		Exit Sub

errTrap:
		iError = 14000
		Resume

LogError:
		TempString = "Error writing to System Log"
		ErrorMessage(TempString, "File Error")
		FileClose(i)
	End Sub

	'*******************************************************************************************
	Public Sub LogInitMessage(ByRef iError As Short, ByRef sLogString As String)

		Dim lFileLen As Integer
		Dim TempString As String
		Dim i As Short

		On Error GoTo LogError

		' Same layout as the system log, written to the initialisation log.
		Dim sErrorString As String = Now

		sErrorString += Space(24 - Len(sErrorString))

		sErrorString += sLogString

		If Len(sErrorString) < 56 Then
			sErrorString += Space(56 - Len(sErrorString))
		Else
			sErrorString += " "
		End If

		TempString = Format(iError, "00000") + " "

		On Error GoTo errTrap
		On Error GoTo LogError

		sErrorString += TempString

		' Rotation and recreation follow the same rules as the system log, but for
		' SystemInitLog.txt and with its own header routine.
		If gvlMaxLog > 0 Then

			If Dir(gvsLocalPath & "SystemInitLog.txt") <> "" Then
				lFileLen = FileLen(gvsLocalPath & "SystemInitLog.txt")
			End If

			If lFileLen >= (gvlMaxLog * 1024) Then

				TempString = gvsLocalPath & "SystemInitLog " & Format(Now, "MMddyy HHmm") & ".txt"
				FileCopy(gvsLocalPath & "SystemInitLog.txt", TempString)
				Kill(gvsLocalPath & "SystemInitLog.txt")

			End If

		End If

		If Dir(gvsLocalPath & "SystemInitLog.txt") = "" Then
			CreateSystemInitLog()
		End If

		i = FreeFile()

		FileOpen(i, gvsLocalPath & "SystemInitLog.txt", OpenMode.Append, OpenAccess.Default, OpenShare.LockWrite)

		PrintLine(i, sErrorString)

		FileClose(i)

		Exit Sub

errTrap:
		iError = 14000
		Resume

LogError:
		TempString = "Error writing to System Init Log"
		ErrorMessage(TempString, "File Error")
		FileClose(i)
	End Sub

	'*******************************************************************************
	Public Function OpenLogFile(ByVal sFile As String) As Boolean

		Dim sTemp As String

		On Error GoTo LogError

		' A missing file shows a warning and returns the default False without opening anything.
		If Dir(sFile) = "" Then

			sTemp = "File not found"

			MsgBox(sTemp, MsgBoxStyle.Exclamation, "File Error")

			Exit Function

		End If

		' The path is quoted so names with spaces open. Shell returns as soon as Notepad starts
		' and does not wait for it.
		Shell("Notepad.exe """ & sFile & """", AppWinStyle.NormalFocus)

		Return True

' A failure to launch returns False and is written to the error log.
LogError: 

		OpenLogFile = False

		sTemp = "Error displaying log file"

		ErrorMessage(sTemp, "Log File Error")

	End Function

	'*******************************************************************************
	Public Sub DisplayCrosspointChanges(ByVal lOutput As UInteger, ByVal aOldCrosspoint As uOutputs)

		Dim sOldSource, sNewSource As String
		Dim sLogString As String
		Dim nLevel, nSource, nCheck As Short
		Dim nOldLevel, nNewLevel As Short
		Dim lNewSource As UInteger
		Dim chkFlag As Boolean

		Dim aChannel As New Channel

		On Error GoTo ChangeError

		' The output number is decoded through Channel. Its base index selects the entry in
		' gvaCrosspoint, and System, Type and Channel form the printed label.
		aChannel.FullNumber = lOutput
		nLevel = aChannel.ChannelBaseIndex
		' System and channel are shown 1-based and the type is shown as stored: system 0, type 2,
		' channel 9 prints as "Out [001.002.0010] ".
		sLogString = "Out [" & Format((aChannel.System + 1), "000") & "." & Format(aChannel.Type, "000") & "." & Format(aChannel.Channel + 1, "0000") & "] "
		DisplayActivity(sLogString, gvsSwitcherLabel)

		'NEW PRIORITY LEVEL???
		nNewLevel = gvaCrosspoint.Out(nLevel).GetCurrentPLevel()

		' The current priority level of the output is compared with the level in the old snapshot,
		' and a change is reported as Low for 0 or High otherwise.
		If nNewLevel <> aOldCrosspoint.GetCurrentPLevel() Then

			sLogString = "    New Priority Level - "

			If nNewLevel = 0 Then
				sLogString = sLogString & "Low"
			Else
				sLogString = sLogString & "High"
			End If

			DisplayActivity(sLogString, gvsSwitcherLabel)

		End If

		' Both the old and the new source lists are read at the level given by iPlevelChangeFirst
		' on the current output.
		nOldLevel = gvaCrosspoint.Out(nLevel).iPlevelChangeFirst

		sLogString = ""

		'REMOVED SOURCE CHECK
		For nSource = 0 To aOldCrosspoint.bSumCount(nOldLevel) - 1

			' A source in the old list that is not in the current list counts as removed. Every
			' pair is compared, so the cost is old count times new count.
			chkFlag = False
			lNewSource = aOldCrosspoint.Crosspoint(nOldLevel, nSource).lSource

			For nCheck = 0 To gvaCrosspoint.Out(nLevel).bSumCount(nOldLevel) - 1

				If lNewSource = gvaCrosspoint.Out(nLevel).Crosspoint(nOldLevel, nCheck).lSource Then
					chkFlag = True
				End If

			Next nCheck

			If chkFlag = False Then

				aChannel.FullNumber = lNewSource

				sOldSource = "In [" & Format((aChannel.System + 1), "000") & "." & Format(aChannel.Type, "000") & "." & Format(aChannel.Channel + 1, "0000") & "] "

				' All removed sources go on one activity row: the label first, then the entries
				' separated by commas.
				If sLogString = "" Then
					sLogString = "    Sources Removed: "
					sLogString = sLogString & sOldSource
				Else
					sLogString = sLogString & ", " & sOldSource
				End If

			End If

		Next nSource

		' No row is added when nothing was removed.
		If sLogString <> "" Then
			DisplayActivity(sLogString, gvsSwitcherLabel)
		End If

		sLogString = ""

		'NEW SOURCE CHECK
		For nSource = 0 To gvaCrosspoint.Out(nLevel).bSumCount(nOldLevel) - 1

			' The mirror check: a source in the current list that is absent from the old snapshot
			' counts as added.
			chkFlag = False
			lNewSource = gvaCrosspoint.Out(nLevel).Crosspoint(nOldLevel, nSource).lSource

			For nCheck = 0 To aOldCrosspoint.bSumCount(nOldLevel) - 1

				If lNewSource = aOldCrosspoint.Crosspoint(nOldLevel, nCheck).lSource Then
					chkFlag = True
				End If

			Next nCheck

			If chkFlag = False Then

				aChannel.FullNumber = lNewSource

				sNewSource = "In [" & Format((aChannel.System + 1), "000") & "." & Format(aChannel.Type, "000") & "." & Format(aChannel.Channel + 1, "0000") & "] "

				If sLogString = "" Then
					sLogString = "    Sources Added: "
					sLogString = sLogString & sNewSource
				Else
					sLogString = sLogString & ", " & sNewSource
				End If

			End If

		Next nSource

		' No row is added when nothing was added.
		If sLogString <> "" Then
			DisplayActivity(sLogString, gvsSwitcherLabel)
		End If

		Exit Sub

' A failure while formatting or indexing ends the report and is written to the error log.
ChangeError:
		sOldSource = "Error Displaying Crosspoint Change"
		ErrorMessage(sOldSource, "File Error")
	End Sub

	'*******************************************************************************
	Public Sub DisplayCrosspointDetails(ByVal lOutput As UInteger)

		Dim nLevel, nNewLevel As Short
		Dim sLogString As String
		Dim sSource As String
		Dim nOldLevel As Short
		Dim nSource As Integer
		Dim nTotalSources As Short
		Dim lTempSource As UInteger

		Dim aChannel As New Channel

		On Error GoTo ChangeError

		' Here nNewLevel holds the output's base index into gvaCrosspoint and the alpha labels.
		' nLevel and nOldLevel below hold priority levels.
		aChannel.FullNumber = lOutput
		nNewLevel = aChannel.ChannelBaseIndex
		' The header row adds the output's label, taken from the local system's output alphas at
		' the same base index.
		sLogString = "Out [" & Format((aChannel.System + 1), "000") & "." & Format(aChannel.Type, "000") & "." & Format(aChannel.Channel + 1, "0000") & "] - " & gvaSystemAlphas(gvaLocalSystem.iSystemNumber).OutAlphas(nNewLevel).Label
		DisplayActivity(sLogString, gvsSwitcherLabel)

		'CURRENT PRIORITY LEVEL
		nOldLevel = gvaCrosspoint.Out(nNewLevel).GetCurrentPLevel()

		sLogString = "    Current Priority Level - "

		If nOldLevel = 0 Then
			sLogString = sLogString & "Low"
		Else
			sLogString = sLogString & "High"
		End If

		DisplayActivity(sLogString, gvsSwitcherLabel)

		' Levels are listed from the current one down to 0. An output at level 1 shows its
		' high-priority sources first, then its low-priority ones.
		For nLevel = nOldLevel To 0 Step -1

			nTotalSources = gvaCrosspoint.Out(nNewLevel).bSumCount(nLevel)

			sLogString = "    Total Sources "

			' The extra wording is used only for level 0 when the output is currently at level 1.
			If nOldLevel = 1 And nLevel = 0 Then
				sLogString = sLogString & "at low priority "
			End If

			sLogString = sLogString & "- " & CStr(nTotalSources) & ":"

			DisplayActivity(sLogString, gvsSwitcherLabel)

			For nSource = 0 To nTotalSources - 1

				lTempSource = gvaCrosspoint.Out(nNewLevel).Crosspoint(nLevel, nSource).lSource
				aChannel.FullNumber = lTempSource

				sSource = "In [" & Format((aChannel.System + 1), "000") & "." & Format(aChannel.Type, "000") & "." & Format(aChannel.Channel + 1, "0000") & "] "

				' The first source starts a new indented row, and later sources are appended with
				' commas, so each level ends up as one row.
				If nSource > 0 Then
					sLogString = sLogString & ", " & sSource
				Else
					sLogString = "    " & sSource
				End If

			Next nSource

			DisplayActivity(sLogString, gvsSwitcherLabel)

		Next nLevel

		Exit Sub

' Any failure ends the listing and is written to the error log.
ChangeError:
		sLogString = "Error Displaying Crosspoint Details"
		ErrorMessage(sLogString, "File Error")
	End Sub

	'*******************************************************************************
	Public Sub LogMessageFragment(ByVal sLogString As String)

		On Error GoTo ErrorSub

		Exit Sub

ErrorSub: 

		Dim TempString As String

		TempString = "Error Logging Message Fragment"

		ErrorMessage(TempString, "File Error")

	End Sub

End Module
