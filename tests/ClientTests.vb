''' <summary>The client and USI ports: the test is the client.</summary>
<Collection("Program")>
Public Class ClientTests
    Private ReadOnly P As ProgramFixture

    ''' <summary>
    ''' xUnit passes in the one fixture shared by every class in the Program collection, and it runs
    ''' that collection's tests one at a time, so state a test changes through the fixture carries
    ''' into the tests after it.
    ''' </summary>
    Public Sub New(fixture As ProgramFixture)
        P = fixture
    End Sub

    <Fact>
    Public Sub Client_is_asked_its_type_logs_in_and_is_kept_while_it_answers_polls_but_dropped_when_silent()
        P.ClearHistory()
        Using kept = Peer.Connect(P.ClientPort), silent = Peer.Connect(P.ClientPort)
            ' Both peers get the program's 0x81 frame, but only kept answers it, with 125 in place
            ' of 100 in the last field; the final check finds that value as the Type of a
            ' connected client.
            Assert.Equal(Frame(&H81, Sh(&H3FFF), Sh(&H3FFF), Sh(100)), kept.WaitFrame(&H81))
            kept.Send(Frame(&H81, Sh(&H3FFF), Sh(&H3FFF), Sh(125)))
            Assert.True(P.WaitHistory("Automation Connection"))
            ' The program polls every second; only kept answers.
            Assert.True(WaitUntil(Function()
                                      ' WaitFrame is given 0 here, so each pass takes at most one
                                      ' waiting 0xF5 frame and answers it with a single 0xF4 byte,
                                      ' while silent never answers; the loop ends once silent has
                                      ' been closed, within the limit of 90.
                                      If kept.WaitFrame(&HF5, 0) IsNot Nothing Then kept.Send(&HF4)
                                      Return silent.Closed
                                  End Function, 90))
            Assert.True(P.WaitHistory("Socket Closed (inactivity)"))
            Assert.False(kept.Closed)
            Assert.True(P.Ui(Function() FenleTra.Variables.Clients.Any(Function(x) x.tConnected AndAlso x.Type = 125)))
        End Using
    End Sub

    <Fact>
    Public Sub Client_info_request_is_answered_from_stored_data_and_unknown_types_are_logged()
        Using c = P.LoggedInClient(140)
            P.ClearHistory()
            ' One 0xE7 frame must produce both a 0xFC reply containing the text DST16 and two
            ' separate history lines, so the values it carries cover more than one kind of
            ' request.
            c.Send(Frame(&HE7, Sh(&H3FFF), Sh(&H3FFF), Sh(1), Sh(2), Sh(25), Sh(0), Sh(0), Sh(999), Sh(0), Sh(0)))
            Assert.Contains("DST16", System.Text.Encoding.ASCII.GetString(c.WaitFrame(&HFC)))
            Assert.True(P.WaitHistory("All Destination Alpha Request"))
            Assert.True(P.WaitHistory("Unkown Request"))
        End Using
    End Sub

    <Fact>
    Public Sub Client_crosspoint_gain_and_gpio_commands_are_forwarded_unchanged()
        Using c = P.LoggedInClient(120)
            Dim take = Frame(&HFE, Sh(0), Sh(&H3FFF), Sh(0), Sh(1), Sh(4), Full(0, 0, 2), Full(4, 0, 3))
            Dim gain = Frame(&HE3, Sh(0), Sh(&H3FFF), Sh(0), Sh(1), Sh(64), Sh(1), Sh(500), Full(0, 0, 2))
            Dim gpio = Frame(&HFD, Sh(0), Sh(&H3FFF), Sh(0), Sh(1), Full(8, 0, 1), {1})
            For Each message In {take, gain, gpio}
                c.Send(message)
                ' Each frame must reach the switcher connection byte for byte, because
                ' SequenceEqual compares it against the exact array that was sent.
                Assert.NotNull(P.Switcher.Current.WaitFrame(Function(f) f.SequenceEqual(message)))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Panel_type_login_alone_is_not_verified_while_a_panel_password_is_set()
        P.Ui(Sub() FenleTra.Variables.gvsPanelPassword = "pw")
        Try
            Using c = P.LoggedInClient(145)
                Assert.False(P.Ui(Function() FenleTra.Variables.Clients.First(Function(x) x.tConnected AndAlso x.Type = 145).tVerified))
            End Using
        Finally
            ' The password is cleared in Finally so that later tests in the shared collection
            ' never run with a panel password set.
            P.Ui(Sub() FenleTra.Variables.gvsPanelPassword = "")
        End Try
    End Sub

    <Fact>
    Public Sub Usi_client_is_told_its_login_succeeded_and_a_client_id_past_the_table_gets_its_entry()
        Using c = Peer.Connect(P.USIPort)
            Assert.True(WaitUntil(Function() c.Text() = "Login Successful" & vbCrLf))
        End Using
        ' The stand-in's next client id is moved three past the table, as a library may hand out.
        Dim nextId = GetType(SocketTools.InternetServer).GetField("mNextClientId", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The field is found by its name through reflection, so renaming mNextClientId breaks this
        ' test; for example, with gviIPCount at 4 the field is set to 7, and Interlocked.Increment
        ' gives the next accepted client id 8.
        For Each port In {P.USIPort, P.ClientPort}
            nextId.SetValue(Nothing, P.Ui(Function() CInt(gviIPCount)) + 3)
            Using c = Joined(port)
                ' The entry checked is the last one in use, at index gviIPCount - 1, so the new id
                ' needs no free slot of its own in the table.
                Assert.True(P.Ui(Function() gvaIPClients(gviIPCount - 1).tConnected), "port " & port)
            End Using
        Next
    End Sub
End Class
