Imports System.IO
Imports FenleTra.Variables

''' <summary>The legacy port: the test is the legacy client.</summary>
<Collection("Program")>
Public Class LegacyTests
    ''' <summary>
    ''' The fixture is shared by every test in the "Program" collection, so one running program and
    ''' one simulated switcher serve all of them. Anything a test changes, such as passwords or the
    ''' panel file, has to be put back before the test ends.
    ''' </summary>
    Private ReadOnly P As ProgramFixture

    Public Sub New(fixture As ProgramFixture)
        P = fixture
    End Sub

    ''' <summary>A legacy client logged in as type, sent as a short (an unusual type finds its slot).</summary>
    Private Function LoggedIn(type As Integer) As Peer
        ' LegacyClient returns only after the E5 greeting, so the login below reaches a connection
        ' the program has already taken.
        Dim c = P.LegacyClient()
        ' For type 170, Sh gives {42, 1} and the checksum is (42 + 1) And 7F = 43, so the frame
        ' sent is {81, 42, 1, 43, FF}.
        c.Send(LegacyFrame(&H81, Sh(type)))
        ' LegacyClients is read through Ui, on the program's own thread, and the assertion fails
        ' if no connected slot of this type appears within ten seconds.
        Assert.True(WaitUntil(Function() P.Ui(Function() LegacyClients.Any(Function(x) x.tConnected AndAlso x.Type = type))))
        Return c
    End Function

    <Fact>
    Public Sub Legacy_client_is_greeted_logs_in_and_polls_are_answered_once_system_data_is_ready()
        ' The test connects directly instead of through LegacyClient, so the 81 greeting can still
        ' be checked before the E5 frame.
        Using c = Peer.Connect(P.LegacyPort)
            ' The body is 100, 0, so the checksum is 100 And 7F = 100.
            Assert.Equal(LegacyFrame(&H81, 100, 0), c.WaitFrame(&H81))
            Assert.Equal(LegacyFrame(&HE5, 1, 1, 0, &H47, &HA, 0, 0), c.WaitFrame(&HE5))
            ' History is cleared so that WaitHistory only matches lines logged by this login.
            P.ClearHistory()
            c.Send(LegacyFrame(&H81, 120))
            Assert.True(P.WaitHistory("RCS Connection"))
            ' A poll is the single byte F5. Frames treats a lone F4 or F1 reply as a frame of its
            ' own, so WaitFrame can match it.
            c.Send(&HF5)
            Assert.NotNull(c.WaitFrame(&HF4))
            ' The connection count is kept so the switcher's reconnect can be seen after the
            ' current socket is dropped.
            Dim before = P.Switcher.Connections
            P.Switcher.Current.Dispose()
            Assert.True(P.WaitHistory("Switcher Connection lost"))
            ' While the switcher is gone, the poll is answered with F1 instead of F4.
            c.Send(&HF5)
            Assert.NotNull(c.WaitFrame(&HF1))
            Assert.True(WaitUntil(Function() P.Switcher.Connections > before))
            ' The program's start-up requests on the new connection are answered, so that system
            ' data is ready again and polls return to F4.
            P.RunStartup()
            c.Send(&HF5)
            Assert.NotNull(c.WaitFrame(&HF4))
        End Using
    End Sub

    ''' <summary>
    ''' The client-port test waits out the 40 missed polls; here the slot starts from the count
    ''' they leave, so the next poll cycle drops it.
    ''' </summary>
    <Fact>
    Public Sub Silent_legacy_client_is_dropped_and_its_socket_closed()
        P.ClearHistory()
        Using c = LoggedIn(170)
            P.Ui(Sub()
                     ' The slot's MissedPolls is set to the allowed limit, so the next poll cycle
                     ' drops it without waiting out real missed polls.
                     Dim i = Array.FindIndex(LegacyClients, Function(x) x.tConnected AndAlso x.Type = 170)
                     LegacyClients(i).MissedPolls = gviAllowedClientMisses
                 End Sub)
            ' Closed is set by the Peer's read loop when the program closes its end of the socket.
            Assert.True(WaitUntil(Function() c.Closed, 5))
            Assert.True(P.WaitHistory("Socket Closed (inactivity)"))
        End Using
    End Sub

    <Fact>
    Public Sub Legacy_info_requests_are_answered_on_later_poll_ticks()
        Using c = LoggedIn(120)
            P.ClearHistory()
            ' Requests 7 (crosspoint map) and 8 (source alphas): bits 0 and 1 of byte 2.
            c.Send(LegacyFrame(&HF2, 0, 3, 0, 0, 0, 0, 0, 0, 0, 0))
            ' Source alphas come back as an FC frame. The 16 in the header matches the 16 source
            ' alphas given at start-up.
            Dim alphas = c.WaitFrame(&HFC)
            ' The bytes are converted to Integer so they can be compared with the Integer array
            ' literal.
            Assert.Equal({&HFC, 10, 8, 16, 0, 0, 0}, alphas.Take(7).Select(Function(b) CInt(b)))
            ' SRC16 is the last label, which shows that the whole start-up table was passed on.
            Assert.Contains("SRC16", System.Text.Encoding.ASCII.GetString(alphas))
            ' The crosspoint map reply is F6, and its 16 matches the switcher's 16 outputs.
            Assert.Equal({&HF6, &H4A, 16, 0, 0, 0}, c.WaitFrame(&HF6).Take(6).Select(Function(b) CInt(b)))
            Assert.True(P.WaitHistory("Source Alpha Request"))
            Assert.True(P.WaitHistory("Crosspoint Map Request"))
        End Using
    End Sub

    <Fact>
    Public Sub Legacy_take_gain_and_crosspoint_modifier_reach_the_switcher()
        Using c = LoggedIn(120)
            ' Frames the switcher has already received are marked as taken, so WaitFrame finds
            ' only the frame caused by this take.
            P.Switcher.Current.Skip()
            ' Input 3 to output 4 (indexes 2 and 3).
            c.Send(LegacyFrame(&HFE, 4, 0, 2, 0, 3, 0))
            ' The program sends the take to the switcher in the new framing, with full channel
            ' numbers. For example, Full(4, 0, 3) is 4 << 24 Or 3, which gives the groups {3, 0,
            ' 0, 32, 0}.
            Assert.Equal(Frame(&HFE, Sh(0), Sh(&H3FFF), Sh(0), Sh(1), Sh(4), Full(0, 0, 2), Full(4, 0, 3)), P.Switcher.Current.WaitFrame(&HFE))
            ' The history shows numbers counted from one, so indexes 2 and 3 appear as 0003 and
            ' 0004.
            Assert.True(P.WaitHistory("Take - In:001.000.0003-->Out:001.004.0004"))
            ' Stage 1 (input trim) of input 3 to 500.
            c.Send(LegacyFrame(&HE3, 0, 1, 1, 0, 2, 0, &H74, 3))
            ' The legacy bytes &H74, 3 form the short 116 + 3 * 128 = 500, which is passed on as
            ' Sh(500).
            Assert.Equal(Frame(&HE3, Sh(0), Sh(&H3FFF), Sh(0), Sh(1), Sh(64), Sh(1), Sh(500), Full(0, 0, 2)), P.Switcher.Current.WaitFrame(&HE3))
            ' Type 6 for device 5, mode 1.
            c.Send(LegacyFrame(&HD3, 0, 1, 0, 6, 5, 0, 1))
            ' The legacy D3 request reaches the switcher as D2, with device 5 given as channel
            ' type 30.
            Assert.Equal(Frame(&HD2, Sh(0), Sh(&H3FFF), Sh(0), Sh(1), Sh(6), Full(30, 0, 5), {1}), P.Switcher.Current.WaitFrame(&HD2))
        End Using
    End Sub

    <Fact>
    Public Sub Legacy_take_with_a_bad_checksum_is_logged_and_not_sent()
        Using c = LoggedIn(120)
            P.Switcher.Current.Skip()
            Dim take = LegacyFrame(&HFE, 4, 0, 2, 0, 3, 0)
            ' Byte 7 is the checksum, since the frame is FE, six body bytes, then the checksum.
            ' The correct value is (4 + 2 + 3) And 7F = 9, and flipping bit 0 makes it 8.
            take(7) = CByte(take(7) Xor 1)
            c.Send(take)
            ' The fixture deletes every *.txt file beside the program at start, so the error log
            ' can hold only this run's lines.
            Dim errors = Path.Combine(P.Folder, "Errorlog.txt")
            Assert.True(WaitUntil(Function() File.Exists(errors) AndAlso File.ReadAllText(errors).Contains("Legacy Check Sum Error Crosspoint Change(9)")))
            ' NoFrame sleeps for one second, then checks that no FE arrived after the frames
            ' skipped above.
            Assert.True(P.Switcher.Current.NoFrame(Function(f) f(0) = &HFE, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Legacy_password_is_checked_asked_again_and_three_failures_or_a_cancel_disconnect()
        ' A password frame is the request byte, the length, then the ASCII text. An empty string
        ' gives the body {0, 0}.
        Dim password = Function(s As String) LegacyFrame(&H80, New Byte() {0, CByte(s.Length)}.Concat(Str(s, s.Length)).ToArray())
        ' The password is set on the program's thread and cleared in Finally, so later tests log
        ' in without one.
        P.Ui(Sub() FenleTra.Variables.gvsPassword = "abc")
        Try
            Using c = LoggedIn(120)
                P.ClearHistory()
                c.Send(password("abc"))
                Assert.True(P.WaitHistory("Correct Password"))
                For i = 1 To 3
                    ' The loop value is copied so the lambda compares against this pass's count.
                    ' The count of "Incorrect Password" lines keeps growing from the cleared
                    ' history.
                    Dim failures = i
                    c.Send(password("xyz"))
                    Assert.True(WaitUntil(Function() P.History().Where(Function(l) l.Contains("Incorrect Password")).Count() = failures))
                    ' Only the first two failures get the F2 re-prompt. The third one disconnects
                    ' the client instead.
                    If i < 3 Then Assert.Equal(LegacyFrame(&HF2, 1, 0, 0, 0, 0, 0, 0, 0, 0, 0), c.WaitFrame(&HF2))
                Next
                Assert.True(WaitUntil(Function() c.Closed))
                Assert.True(P.WaitHistory("Client Disconnected - Password Failure"))
            End Using
            Using c = LoggedIn(120)
                ' An empty password is treated as a cancel, and the connection is closed.
                c.Send(password(""))
                Assert.True(P.WaitHistory("Connection Cancelled"))
                Assert.True(WaitUntil(Function() c.Closed))
            End Using
        Finally
            P.Ui(Sub() FenleTra.Variables.gvsPassword = "")
        End Try
    End Sub

    ''' <summary>
    ''' A panel password set: an admin panel changes the MultiPanel EX password only once it has
    ''' given the panel password (three wrong ones drop it), and the EX panel then needs the new one.
    ''' </summary>
    <Fact>
    Public Sub MultiPanel_EX_password_changes_only_after_the_panel_password_and_then_is_the_only_one()
        Dim password = Function(request As Byte, s As String) LegacyFrame(&H80, New Byte() {request, CByte(s.Length)}.Concat(Str(s, s.Length)).ToArray())
        P.Ui(Sub() gvsPanelPassword = "pw")
        Try
            ' Changing the MultiPanel EX password touches MultiPanelEX.dat, so the file is
            ' restored afterwards.
            KeepingDatFile(
                Sub()
                    ' The old value is kept to show that the three rejected attempts below changed
                    ' nothing.
                    Dim before = P.Ui(Function() gvsMultiEXPassword)
                    P.ClearHistory()
                    Using admin = LoggedIn(145)
                        For i = 1 To 3
                            Dim failures = i
                            admin.Send(password(5, "new1"))
                            Assert.True(WaitUntil(Function() P.History().Where(Function(l) l.Contains("Incorrect Password")).Count() = failures))
                        Next
                        Assert.True(WaitUntil(Function() admin.Closed))
                    End Using
                    Assert.Equal(before, P.Ui(Function() gvsMultiEXPassword))
                    Using admin = LoggedIn(145)
                        ' Request 0 gives the panel password. Only after it is accepted does
                        ' request 5 change the EX password.
                        admin.Send(password(0, "pw"))
                        Assert.True(P.WaitHistory("Correct Password"))
                        admin.Send(password(5, "new1"))
                        Assert.True(WaitUntil(Function() P.Ui(Function() gvsMultiEXPassword) = "new1"))
                    End Using
                    Using ex = LoggedIn(140)
                        ex.Send(password(0, "GARRETRADefault"))
                        ' The EX panel is checked only by the reply code: 20 for the old default
                        ' and 21 for the new password.
                        Assert.Equal(LegacyFrame(&H80, 20, 0), ex.WaitFrame(&H80))
                        ex.Send(password(0, "new1"))
                        Assert.Equal(LegacyFrame(&H80, 21, 0), ex.WaitFrame(&H80))
                    End Using
                End Sub)
        Finally
            P.Ui(Sub() gvsPanelPassword = "")
        End Try
    End Sub

    <Fact>
    Public Sub Switcher_levels_reach_legacy_clients_with_the_count_they_carry()
        Using c = P.LegacyClient()
            ' The switcher sends a count of 2 and the levels 10 and 20. The legacy C3 frame
            ' carries the count, then each level as two bytes.
            P.Switcher.Current.Send(Frame(&HF3, Sh(0), Sh(0), Sh(0), Sh(3), Sh(2), Sh(10), Sh(20)))
            Dim levels = c.WaitFrame(&HC3)
            ' Bytes 4 and 5 are copied from the frame that was received. So only the count, the
            ' levels and a checksum consistent with them are checked.
            Assert.Equal(LegacyFrame(&HC3, 0, 2, 0, levels(4), levels(5), 10, 0, 20, 0), levels)
        End Using
    End Sub

    ''' <summary>Runs body, then puts MultiPanelEX.dat back as it was and reads it again, as the start did.</summary>
    Private Sub KeepingDatFile(body As Action)
        Dim path = IO.Path.Combine(P.Folder, "MultiPanelEX.dat")
        ' Nothing is stored when the file is absent, and in that case Finally deletes whatever the
        ' test created.
        Dim saved = If(File.Exists(path), File.ReadAllBytes(path), Nothing)
        ' The sort value is saved before the body runs. It is set again only after the re-read, so
        ' the read cannot overwrite the restored value.
        Dim sort = P.Ui(Function() gviSPUserSort)
        Try
            body()
        Finally
            If saved Is Nothing Then File.Delete(path) Else File.WriteAllBytes(path, saved)
            P.Ui(Sub()
                     FenleTra.MultiPanelEx.ReadMultiPanelEXDatFile()
                     gviSPUserSort = sort
                 End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub Panel_display_list_and_group_uploads_are_saved_and_read_back()
        KeepingDatFile(
            Sub()
                Using c = LoggedIn(140)
                    P.ClearHistory()
                    ' One source display list "Mics" holding inputs 3 and 5.
                    c.Send(LegacyFrame(&HDF, New Byte() {11}.Concat(Sh(1)).Concat(Sh(2)).Concat(New Byte() {16}).Concat(Sh(2)).Concat(Sh(3)).Concat(Sh(5)).Concat(Str("Mics", 16)).ToArray()))
                    Assert.True(P.WaitHistory("Legacy Panel Source Display Lists"))
                    ' One user group "Ops" holding item 7 of type 2.
                    c.Send(LegacyFrame(&HCC, New Byte() {0}.Concat(Sh(1)).Concat(Sh(1)).Concat(New Byte() {16}).Concat(Str("Ops", 16)).Concat(Sh(1)).Concat(Sh(7)).Concat(Sh(2)).ToArray()))
                    Assert.True(P.WaitHistory("Legacy Panel Group Data"))
                End Using
                ' The file is read back from disk, which shows the uploads were saved and not only
                ' held in memory.
                Dim read = P.Ui(Function()
                                    FenleTra.MultiPanelEx.ReadMultiPanelEXDatFile()
                                    Return gvaSPInDispList(0).Label.Trim() & String.Join(",", gvaSPInDispList(0).List) & "|" &
                                        gvsSPUserAlphas(0).Trim() & gvaSPUserGroupData(0).iItem(0) & "," & gvaSPUserGroupData(0).iType(0)
                                End Function)
                ' The expected string is the list label and its inputs "Mics3,5", then the group
                ' label with item and type "Ops7,2".
                Assert.Equal("Mics3,5|Ops7,2", read)
            End Sub)
    End Sub

    <Fact>
    Public Sub Panel_file_holding_a_template_with_buttons_loads_and_serves_them()
        KeepingDatFile(
            Sub()
                ' One template with one button is built, written and read back, so the button the
                ' program serves comes from the file.
                P.Ui(Sub()
                         ReDim gvaSPButtons(0)
                         ReDim gvaSPButtons(0).Buttons(0)
                         gvaSPButtons(0).Count = 1
                         gvaSPButtons(0).Buttons(0).Initialize()
                         gvaSPButtons(0).Buttons(0).Item(1) = 9
                         gvaSPButtons(0).Buttons(0).Name = "Btn1"
                         FenleTra.MultiPanelEx.WriteMultiPanelEXDatFile()
                         FenleTra.MultiPanelEx.ReadMultiPanelEXDatFile()
                     End Sub)
                Using c = LoggedIn(140)
                    ' Request 59 (button data): bit 3 of byte 9, in the long form that carries bytes 7 to 10.
                    c.Send(LegacyFrame(&HF2, 0, 0, 0, 0, 0, 0, 0, 0, 8, 0, 0, 0, 0, 0))
                    ' Button data is returned as an FD frame, and it must carry the button's name.
                    Dim buttons = c.WaitFrame(&HFD)
                    Assert.Contains("Btn1", System.Text.Encoding.ASCII.GetString(buttons))
                End Using
            End Sub)
    End Sub
End Class
