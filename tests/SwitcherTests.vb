Imports System.IO

''' <summary>The switcher side: the test plays the switcher on 127.0.0.1.</summary>
<Collection("Program")>
Public Class SwitcherTests
    Private ReadOnly P As ProgramFixture

    Public Sub New(fixture As ProgramFixture)
        P = fixture
    End Sub

    Private Function Log(name As String) As String
        Dim path = IO.Path.Combine(P.Folder, name)
        ' A missing file reads as "", so Contains checks can be polled before the program creates
        ' the log.
        Return If(File.Exists(path), File.ReadAllText(path), "")
    End Function

    <Fact>
    Public Sub Startup_requests_each_table_in_turn_and_mirrors_them()
        ' The requests the program made at startup must match StartupOrder exactly, in order and
        ' in count.
        Assert.Equal(StartupOrder, P.StartupRequests.Cast(Of Integer)())
        Assert.Contains(P.StartupHistory.Cast(Of String), Function(l) l.EndsWith("Received System Description"))
        Assert.Contains(P.StartupHistory.Cast(Of String), Function(l) l.EndsWith("Received 16 All Source Alphas"))
        Assert.Contains(P.StartupHistory.Cast(Of String), Function(l) l.EndsWith("Received 16 Inhibit Maps, Starting with 1"))
        Using c = P.LoggedInClient(120)
            c.Send(&HF5)
            Assert.NotNull(c.WaitFrame(&HF4))
        End Using
    End Sub

    <Fact>
    Public Sub Alpha_table_is_stored_and_forwarded_to_clients()
        Using c = P.LoggedInClient(140)
            Dim table = Alphas(10, 0, "IN", 16)
            P.Switcher.Current.Send(table)
            ' The client must receive the switcher's frame byte for byte. The later request then
            ' checks that the table was also stored.
            Assert.Equal(table, c.WaitFrame(&HFC))
            Assert.True(P.WaitHistory("Received 16 Source Alphas"))
            c.Send(Frame(&HE7, Sh(&H3FFF), Sh(&H3FFF), Sh(1), Sh(1), Sh(10), Sh(0), Sh(0)))
            Dim answer = c.WaitFrame(&HFC)
            ' The answer comes from the program's stored table, so "IN16" shows that the sixteenth
            ' entry was kept.
            Assert.Contains("IN16", System.Text.Encoding.ASCII.GetString(answer))
        End Using
    End Sub

    <Fact>
    Public Sub Crosspoint_map_is_shown_and_tallied_to_legacy_clients()
        Using legacy = P.LegacyClient()
            ' Output 3 (type 4) takes input 5 on level 0.
            Dim source = Full(0, 0, 4).Concat(Full(0, 0, 0)).Concat(Sh(0)).Concat(Sh(1024)).Concat(New Byte(13) {}).
                Concat(Full(0, 0, 0)).Concat(Full(0, 0, 0)).Concat(New Byte(11) {}).ToArray()
            P.Switcher.Current.Send(Frame(&HFE, Sh(0), Sh(0), Sh(0), Sh(1), Full(4, 0, 2), {0, 1}, Sh(1), source))
            Assert.True(P.WaitHistory("Output 001.004.0003 - Source Count: 1"))
            Dim tally = legacy.WaitFrame(&HF6)
            ' The frame is Byte data while the expected values are Integer, so the first 12 bytes
            ' are converted before comparing.
            Assert.Equal({&HF6, &H4A, 1, 0, 2, 0, 1, 0, 0, 0, 4, 0}, tally.Take(12).Select(Function(b) CInt(b)))
        End Using
    End Sub

    <Fact>
    Public Sub Gpio_tally_is_shown_forwarded_and_tallied_to_legacy_clients()
        Using c = P.LoggedInClient(120), legacy = P.LegacyClient()
            Dim tally = Frame(&HFD, Sh(0), Sh(0), Sh(1), Sh(1), Full(8, 0, 2), Sh(1))
            P.Switcher.Current.Send(tally)
            Assert.True(P.WaitHistory("Opto 001.0003 - On"))
            ' A logged-in client gets the switcher's frame unchanged, while the legacy client gets
            ' its own &HF7 frame.
            Assert.Equal(tally, c.WaitFrame(&HFD))
            Assert.Equal(LegacyFrame(&HF7, 30, 1, 0, 2, 0, 1), legacy.WaitFrame(&HF7))
        End Using
    End Sub

    <Fact>
    Public Sub Switcher_messages_go_to_the_log_their_code_names()
        ' Each message is its code, its text length and its text, in that order.
        Dim message = Function(code As Integer, text As String) Sh(code).Concat(Sh(text.Length)).Concat(Str(text, text.Length)).ToArray()
        P.Switcher.Current.Send(Frame(&HB0, Sh(0), Sh(0), Sh(0), Sh(3), message(13001, "init one"), message(14002, "info two"), message(15003, "error three")))
        ' All three messages come in one frame, and only the last one's log is awaited. The other
        ' two logs are checked without waiting, and "init one" must appear in neither of them.
        Assert.True(WaitUntil(Function() Log("SwitcherErrorlog.txt").Contains("error three")))
        Assert.Contains("init one", Log("SystemInitLog.txt"))
        Assert.Contains("info two", Log("Systemlog.txt"))
        Assert.DoesNotContain("init one", Log("Systemlog.txt") & Log("SwitcherErrorlog.txt"))
        ' The last message keeps its time of day in seconds.
        Assert.InRange((CInt(Now.TimeOfDay.TotalSeconds) - P.Ui(Function() FenleTra.Variables.gvaLastError.Time) + 86400) Mod 86400, 0, 60)
    End Sub

    <Fact>
    Public Sub Gpio_configuration_keeps_its_note_and_an_input_gain_tally_reaches_legacy_clients_on_its_input()
        ' Opto 1's configuration: control value 3 and a note.
        P.Switcher.Current.Send(Frame(&HFD, Sh(0), Sh(0), Sh(15), Sh(0), Sh(1), Sh(8), Full(8, 0, 0), Full(4, 0, 0), Full(0, 0, 0), Sh(3), Str("DOOR", 8)))
        Assert.True(P.WaitHistory("Received 1 Opto Configuration"))
        Using c = P.LoggedInClient(120)
            c.Send(Frame(&HE7, Sh(&H3FFF), Sh(&H3FFF), Sh(1), Sh(1), Sh(240), Sh(0), Sh(0)))
            Assert.Contains("DOOR    ", System.Text.Encoding.ASCII.GetString(c.WaitFrame(&HFD)))
        End Using
        Using legacy = P.LegacyClient()
            ' Input 3's trim gain (input bit set, stage 1) is 0.
            P.Switcher.Current.Send(Frame(&HE3, Sh(0), Sh(0), Sh(1), Sh(1), Sh(1), Sh(1), Sh(0), Full(0, 0, 2)))
            Assert.Equal(LegacyFrame(&HE3, 1, 1, 1, 0, 2, 0, 0, 0), legacy.WaitFrame(&HE3))
        End Using
    End Sub

    <Fact>
    Public Sub Trigger_alphas_are_stored_whole_or_one_at_a_time_and_leave_the_relay_count()
        ' The relay count is read before the trigger alphas arrive, because storing them must
        ' leave it unchanged.
        Dim relays = P.Ui(Function() FenleTra.Variables.gviRelayCount)
        P.Switcher.Current.Send(Alphas(55, 18, "TRG", 16))
        Assert.True(P.WaitHistory("Received 16 All Event Trigger Alphas"))
        Assert.Equal(relays, P.Ui(Function() FenleTra.Variables.gviRelayCount))
        P.Switcher.Current.Send(Frame(&HFC, Sh(0), Sh(0), Sh(50), Sh(1), {8}, Full(18, 0, 2), Str("NEWTRG", 8)))
        Assert.True(P.WaitHistory("Received 1 Event Trigger Alpha"))
        Using c = P.LoggedInClient(120)
            c.Send(Frame(&HE7, Sh(&H3FFF), Sh(&H3FFF), Sh(1), Sh(1), Sh(50), Sh(0), Sh(0)))
            Dim answer = System.Text.Encoding.ASCII.GetString(c.WaitFrame(&HFC))
            ' The answer must hold both the single update "NEWTRG" and "TRG02" from the earlier
            ' whole table, so the one-entry update kept the other entries.
            Assert.Contains("TRG02", answer)
            Assert.Contains("NEWTRG", answer)
        End Using
    End Sub

    <Fact>
    Public Sub Source_alpha_table_and_destination_channel_info_go_to_the_switcher_as_stored()
        P.Switcher.Current.Send(StartupReply(15))
        Assert.True(P.WaitHistory("Received 16 All Source Alphas"))
        P.Switcher.Current.Skip()
        P.Ui(Sub() FenleTra.ToRIO.SendRIOAlphas(10))
        Dim table = P.Switcher.Current.WaitFrame(&HFC)
        ' The table header carries 10 at offset 5, 444 at offset 7 and 8 at offset 9. Each entry
        ' follows as an 8-character name and two more bytes.
        Assert.Equal({10, 444, 8}, {ReadSh(table, 5), ReadSh(table, 7), table(9)})
        Assert.Equal(Str("SRC01", 8).Concat({0, 0}).Concat(Str("SRC02", 8)).Concat({1, 0}), table.Skip(10).Take(20))
        ' Output 1's location, a full channel number, follows its notes and link byte.
        Dim location = P.Ui(Function() FenleTra.Variables.gvaOutChanInfo(0).lLocation)
        ' The original location is saved first and restored in Finally so later tests see the
        ' stored channel info.
        P.Ui(Sub() FenleTra.Variables.gvaOutChanInfo(0).lLocation = &H1000005UI)
        Try
            P.Ui(Sub() FenleTra.ToRIO.SendRIOSingleChannelInfo(1, 0))
            ' The location is checked as the five bytes starting at offset 142 of the &HD3 frame.
            Assert.Equal(Full(1, 0, 5), P.Switcher.Current.WaitFrame(&HD3).Skip(142).Take(5))
        Finally
            P.Ui(Sub() FenleTra.Variables.gvaOutChanInfo(0).lLocation = location)
        End Try
    End Sub

    <Fact>
    Public Sub Program_polls_the_switcher_and_reconnects_when_it_drops()
        P.ClearHistory()
        ' An &HF5 frame from the program shows that it polls the switcher.
        Assert.NotNull(P.Switcher.Current.WaitFrame(&HF5))
        Dim before = P.Switcher.Connections
        P.Switcher.Current.Dispose()
        Assert.True(P.WaitHistory("Switcher Connection lost"))
        Assert.True(WaitUntil(Function() P.Switcher.Connections > before))
        ' Startup replies are run again on the new connection so the program has its tables for
        ' later tests.
        P.RunStartup()
    End Sub

    <Fact>
    Public Sub Usi_link_is_polled_carries_legacy_console_ties_and_reconnects()
        P.ClearHistory()
        Dim before = P.USISwitcher.Connections
        P.USISwitcher.Current.Dispose()
        Assert.True(P.WaitHistory("USI Switcher Connection lost"))
        Assert.True(WaitUntil(Function() P.USISwitcher.Connections > before))
        ' After reconnecting, text containing a carriage return must arrive on the new USI
        ' connection.
        Assert.True(WaitUntil(Function() P.USISwitcher.Current.Text().Contains(vbCr)))
        ' Dropping the USI link must not be logged as a loss of the main switcher connection.
        Assert.False(P.History().Any(Function(l) l.EndsWith("| Switcher Connection lost")))
        Using legacy = P.LegacyClient()
            ' Tie input 3 to console 1.
            legacy.Send(LegacyFrame(&HD6, 0, 0, 1, 2, 0, 0, 0, 1))
            ' The tie sent by the legacy client must reach the USI link as this text.
            Assert.True(WaitUntil(Function() P.USISwitcher.Current.Text().Contains(ChrW(&H1A) & "25:01:001.025.0001:001.000.0003")))
        End Using
    End Sub

    <Fact>
    Public Sub Special_commands_go_to_the_switcher_and_reboot_asks_first()
        ' Waits for an &HE7 frame whose 16-bit value at offset 9 equals the given code.
        Dim command = Function(code As Integer) P.Switcher.Current.WaitFrame(Function(f) f(0) = &HE7 AndAlso ReadSh(f, 9) = code)
        Dim special As FenleTra.FrmSpecial = Nothing
        P.Ui(Sub()
                 special = New FenleTra.FrmSpecial()
                 special.Show()
             End Sub)
        Try
            P.Switcher.Current.Skip()
            P.Ui(Sub() special.cmdTaskUsage.PerformClick())
            Assert.NotNull(command(164))
            P.Ui(Sub() special.cmdTaskMonitor.PerformClick())
            Assert.NotNull(command(167))
            P.Ui(Sub() special.cmdCancelReboot.PerformClick())
            Assert.NotNull(command(1314))
            ' Reboot: Cancel sends nothing, OK sends 1313 with its key.
            Post(P, Sub() special.cmdReboot.PerformClick())
            Assert.StartsWith("WARNING - You are About To Reboot The Rio Bravo", Answer(P, "Cancel"))
            ' After Cancel, no &HE7 frame with code 1313 may reach the switcher.
            Assert.True(P.Switcher.Current.NoFrame(Function(f) f(0) = &HE7 AndAlso ReadSh(f, 9) = 1313))
            Post(P, Sub() special.cmdReboot.PerformClick())
            Answer(P, "OK")
            Dim reboot = command(1313)
            Assert.Equal(0, ReadSh(reboot, 13))
            Assert.Equal(2821, ReadSh(reboot, 15))
        Finally
            ' The special-commands form is closed even if an assertion fails.
            P.Ui(Sub() special.Close())
        End Try
    End Sub

    <Fact>
    Public Sub Reply_with_a_bad_checksum_is_logged_and_leaves_its_request_open()
        P.Ui(Sub() FenleTra.ToRIO.SendRIONumericInfoRequest(245, 0, 0))
        Assert.NotNull(P.Switcher.WaitRequest(245))
        Dim reply = StartupReply(245)
        ' Flipping the lowest bit of the second-last byte makes the reply fail its checksum, as
        ' the error log line awaited below confirms.
        reply(reply.Length - 2) = CByte(reply(reply.Length - 2) Xor 1)
        P.Switcher.Current.Send(reply)
        Assert.True(WaitUntil(Function() Log("Errorlog.txt").Contains("RIO Check Sum Error Opto State")))
        ' The bad reply must leave request 245 open. The valid reply sent next must close it.
        Assert.True(P.Ui(Function() FenleTra.Variables.gvaOpenInfoRequests.FindRequest(245)))
        P.Switcher.Current.Send(StartupReply(245))
        Assert.True(WaitUntil(Function() Not P.Ui(Function() FenleTra.Variables.gvaOpenInfoRequests.FindRequest(245))))
    End Sub
End Class
