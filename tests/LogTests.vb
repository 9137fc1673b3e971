Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports FenleTra

''' <summary>
''' Tests in the "Program" collection share one ProgramFixture, and xUnit runs them one at a time.
''' Any global setting a test changes, such as gvtLogFile or gvlMaxLog, must therefore be put back
''' before the test ends.
''' </summary>
<Collection("Program")>
Public Class LogTests
    Implements IDisposable
    Private ReadOnly P As ProgramFixture

    Public Sub New(fixture As ProgramFixture)
        P = fixture
    End Sub

    ''' <summary>
    ''' xUnit disposes the test class after each test. Asserting that CloseDialogs succeeded makes a
    ''' test fail here if it leaves a dialog behind.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Assert.True(CloseDialogs(P))
    End Sub

    ''' <summary>Writes a line to each of the five logs through the program's own writers.</summary>
    Private Sub WriteEveryLog(text As String)
        ' All five writers run in one UI call with fixed extra arguments. The address, the "Test"
        ' source and the numbers 1, 2 and 3 are the same on every call, so tests tell lines apart
        ' only by their text.
        P.Ui(Sub()
                 DisplayActivity(text, "10.0.0.1")
                 ErrorMessage(text, "Test")
                 LogSwitcherError(1, text)
                 LogSystemMessage(2, text)
                 LogInitMessage(3, text)
             End Sub)
    End Sub

    ''' <summary>
    ''' Returns the full path inside P.Folder, not the file's content. The Log helper in
    ''' SwitcherTests returns the content instead.
    ''' </summary>
    Private Function Log(name As String) As String
        Return Path.Combine(P.Folder, name)
    End Function

    <Fact>
    Public Sub View_each_log_opens_its_file_in_the_Notepad_stand_in()
        WriteEveryLog("view")
        ' Each menu item is paired with the file it must open. The file name also serves as the
        ' assertion message, so a failure names the log that did not open.
        Dim views = {(P.Form.mnuViewSwitcherEventLog, "Eventlog.txt"), (P.Form.mnuViewSwitcherErrorLog, "SwitcherErrorlog.txt"),
                     (P.Form.mnuViewSwitcherSystemLog, "Systemlog.txt"), (P.Form.mnuViewErrorLog, "Errorlog.txt"),
                     (P.Form.mnuViewSwitcherInitLog, "SystemInitLog.txt")}
        For Each view In views
            Post(P, Sub() view.Item1.PerformClick())
            Dim editor As Process = Nothing
            Assert.True(WaitUntil(Function()
                                      editor = EditorOn(Log(view.Item2))
                                      Return editor IsNot Nothing
                                  End Function), view.Item2)
            ' Each editor is killed as soon as it is found, so no editor process outlives the
            ' test.
            editor.Kill()
        Next
    End Sub

    ''' <summary>The running xedit whose argument is the file, if any.</summary>
    Private Function EditorOn(file As String) As Process
        ' Each all-digit folder under /proc is a process id, and its cmdline file holds the
        ' arguments separated by NUL characters. For example, "xedit\0/tmp/x/Eventlog.txt\0"
        ' splits into "xedit", "/tmp/x/Eventlog.txt" and "", which matches when the file is
        ' /tmp/x/Eventlog.txt.
        For Each proc In Directory.GetDirectories("/proc").Where(Function(d) Path.GetFileName(d).All(AddressOf Char.IsDigit))
            ' An empty cmdline splits into a single "", so args(1) throws and the process is
            ' skipped. A process that exits between the listing and the read is also skipped by
            ' the empty Catch.
            Try
                Dim args = IO.File.ReadAllText(Path.Combine(proc, "cmdline")).Split(ChrW(0))
                If args(0).EndsWith("xedit") AndAlso args(1) = file Then Return Process.GetProcessById(CInt(Path.GetFileName(proc)))
            Catch
            End Try
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub View_a_missing_log_shows_File_not_found()
        ' Writing first makes sure SwitcherErrorlog.txt exists, so the File.Move below has a file
        ' to move.
        WriteEveryLog("missing")
        Dim aside = Log("SwitcherErrorlog.aside")
        File.Move(Log("SwitcherErrorlog.txt"), aside)
        Try
            Post(P, Sub() P.Form.mnuViewSwitcherErrorLog.PerformClick())
            Assert.Equal("File not found", Answer(P))
        Finally
            ' Moving the file back in Finally keeps the log in place for later tests even when the
            ' assertion fails.
            File.Move(aside, Log("SwitcherErrorlog.txt"))
        End Try
    End Sub

    <Fact>
    Public Sub Event_log_gets_time_address_and_message_while_Maintain_Log_File_is_on()
        ' Declared outside the Using block because the file check after the block still needs the
        ' last message.
        Dim message = ""
        ' The first pass, with logging on, must find the line. The second pass, with logging off,
        ' must not.
        For Each keep In {True, False}
            P.Ui(Sub() gvtLogFile = keep)
            Try
                Using c = Joined(P.ClientPort)
                    ' The message ends with the test client's own port, which differs per
                    ' connection. The line written in the True pass therefore cannot satisfy the
                    ' lookup in the False pass.
                    message = "Incoming Client connection from 127.0.0.1:" & DirectCast(c.Client.Client.LocalEndPoint, IPEndPoint).Port
                    Assert.True(P.WaitHistory(message))
                End Using
            Finally
                ' Logging is turned back on even if the wait fails, so other tests in the
                ' collection still get event log lines.
                P.Ui(Sub() gvtLogFile = True)
            End Try
            Dim line = File.ReadAllLines(Log("Eventlog.txt")).FirstOrDefault(Function(l) l.EndsWith(message))
            If Not keep Then
                Assert.Null(line)
            Else
                ' The line is fixed-width. Characters 0–24 hold a timestamp that must fall within
                ' the last minute, 25–44 hold the address padded to 20, and the message starts at
                ' 45.
                Assert.InRange(Date.Parse(line.Substring(0, 25)), Now.AddMinutes(-1), Now)
                Assert.Equal("127.0.0.1", line.Substring(25, 20).TrimEnd())
                Assert.Equal(message, line.Substring(45))
            End If
        Next
    End Sub

    <Fact>
    Public Sub Error_switcher_error_system_and_init_logs_keep_every_message()
        ' Two rounds of writes check that each log appends rather than overwriting.
        WriteEveryLog("first message")
        WriteEveryLog("second message")
        For Each name In {"Errorlog.txt", "SwitcherErrorlog.txt", "Systemlog.txt", "SystemInitLog.txt"}
            Dim text = File.ReadAllText(Log(name))
            Assert.True(text.Contains("first message") AndAlso text.Contains("second message"), name)
        Next
        Assert.Matches("first message: Error # +\d+ - .* - Test", File.ReadAllText(Log("Errorlog.txt")))
    End Sub

    <Fact>
    Public Sub Error_log_that_cannot_be_opened_loses_only_the_messages_of_that_time()
        WriteEveryLog("before the lock")
        ' FileShare.None holds the file exclusively, so ErrorMessage cannot open it during this
        ' block. The message written then must be dropped, while the one written after the lock
        ' must still arrive.
        Using lock As New FileStream(Log("Errorlog.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            P.Ui(Sub() ErrorMessage("while locked", "Test"))
        End Using
        P.Ui(Sub() ErrorMessage("after the lock", "Test"))
        Dim text = File.ReadAllText(Log("Errorlog.txt"))
        Assert.Contains("after the lock", text)
        Assert.DoesNotContain("while locked", text)
    End Sub

    <Fact>
    Public Sub A_log_past_its_size_limit_is_renamed_with_its_date_and_a_new_one_started()
        WriteEveryLog("before the limit")
        ' The 1024 padding characters push Eventlog.txt well past the limit of 1 set on the next
        ' line.
        File.AppendAllText(Log("Eventlog.txt"), New String("x"c, 1024) & vbCrLf)
        Dim renamed As String = Nothing
        P.Ui(Sub() gvlMaxLog = 1)
        Try
            P.Ui(Sub() DisplayActivity("after the limit", "10.0.0.2"))
            ' Single() fails on zero or several matches, so the renamed file is deleted in Finally
            ' to keep later runs from finding two.
            renamed = Directory.GetFiles(P.Folder, "EventLog *.txt").Single()
            ' The name must hold today's date as MMddyy followed by any four digits.
            Assert.Matches("^EventLog " & Now.ToString("MMddyy") & " \d{4}\.txt$", Path.GetFileName(renamed))
            Assert.Contains(New String("x"c, 1024), File.ReadAllText(renamed))
            Dim fresh = File.ReadAllText(Log("Eventlog.txt"))
            Assert.Contains("GARRETRA Server Module Event Logfile", fresh)
            Assert.Contains("after the limit", fresh)
            Assert.DoesNotContain("before the limit", fresh)
        Finally
            ' The limit is set back to 2000 so later log writes in the collection do not rotate
            ' the file.
            P.Ui(Sub() gvlMaxLog = 2000)
            If renamed IsNot Nothing Then File.Delete(renamed)
        End Try
    End Sub
End Class
