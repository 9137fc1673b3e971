Imports System.IO
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports FenleTra

<Collection("Program")>
Public Class DialogTests
    Implements IDisposable
    Private ReadOnly P As ProgramFixture

    Public Sub New(fixture As ProgramFixture)
        P = fixture
    End Sub

    ''' <summary>
    ''' xUnit disposes each test's instance after the test runs, so every test ends by requiring
    ''' CloseDialogs to succeed, and a dialog left open cannot carry into the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Assert.True(CloseDialogs(P))
    End Sub

    <Fact>
    Public Sub File_List_Clients_lists_each_client_and_disconnects_the_selected_then_all()
        P.ClearHistory()
        Using client = Joined(P.ClientPort), legacy = Joined(P.LegacyPort)
            ' Each connection has to say what it is before the list can show it; the history must
            ' then hold both the RCS and the Automation entries.
            client.Send(Frame(&H81, {&H7F, &H7F, &H7F, &H7F}, Sh(120)))
            legacy.Send(LegacyFrame(&H81, &H7D))
            Assert.True(P.WaitHistory("RCS Connection") AndAlso P.WaitHistory("Automation Connection"))
            Dim list = Open(Of FrmListClients)(P, P.Form.mnuListClients)
            Dim rows = P.Ui(Function() Enumerable.Range(0, 99).TakeWhile(Function(i) list.grpList.Controls.ContainsKey("chkClient" & i)).
                                ToDictionary(Function(i) list.grpList.Controls("lblIP" & i).Text & " " & list.grpList.Controls("lblType" & i).Text, Function(i) list.grpList.Controls("chkClient" & i)))
            Assert.Equal(2, rows.Count)
            Assert.Contains("127.0.0.1 Automation Connection", rows.Keys)
            ' Ticking the RCS row must close the client-port peer and leave the legacy peer open,
            ' which ties that row to the client port.
            P.Ui(Sub() DirectCast(rows("127.0.0.1 RCS Connection"), CheckBox).Checked = True)
            Post(P, Sub() list.BtnSelected.PerformClick())
            Assert.True(WaitUntil(Function() client.Closed))
            Assert.True(CloseDialogs(P))
            Assert.False(legacy.Closed)
            list = Open(Of FrmListClients)(P, P.Form.mnuListClients)
            ' The list is rebuilt when the form reopens, so with one client left it shows only
            ' index 0.
            Assert.False(P.Ui(Function() list.grpList.Controls.ContainsKey("chkClient1")))
            Post(P, Sub() list.btnAll.PerformClick())
            Assert.True(WaitUntil(Function() legacy.Closed))
        End Using
    End Sub

    <Fact>
    Public Sub File_Setup_shows_the_stored_settings_and_Cancel_changes_nothing_but_puts_Stay_On_Top_back()
        ' The ini text is read before anything else so that the last assertion can prove Cancel
        ' wrote nothing to the file.
        Dim ini = File.ReadAllText(IniPath)
        P.Ui(Sub() gvtStayOnTop = True)
        Try
            Dim setup = Open(Of FrmSetup)(P, P.Form.mnuSetup)
            ' While the Setup dialog is open the main form is not TopMost even though the setting
            ' is on; after Cancel, TopMost must be on again.
            Assert.True(P.Ui(Function() setup.chkOnTop.Checked AndAlso Not P.Form.TopMost))
            Assert.Equal({"127.0.0.1", CStr(P.SwitcherPort), CStr(P.ClientPort), CStr(P.LegacyPort), CStr(P.USIPort), "200", "2MB"},
                         P.Ui(Function() {setup.txtSwitcherIP.Text, setup.txtSwitcherIPPort.Text, setup.txtClientIP.Text, setup.txtLegacyPort.Text,
                                          setup.txtUSI.Text, setup.txtMaxDisplay.Text, setup.cmbLogFile.Text}))
            Assert.True(P.Ui(Function() setup.chkLogFile.Checked AndAlso setup.chkDisplayGain.Checked AndAlso Not setup.chkDisplayUSI.Checked))
            P.Ui(Sub()
                     ' These edits are cancelled; after Finally the test checks that
                     ' gvlClientIPPort and gvtDisplayUSI still hold their old values.
                     setup.txtClientIP.Text = "1"
                     setup.chkDisplayUSI.Checked = True
                 End Sub)
            Post(P, Sub() setup.cmdCancel.PerformClick())
            Assert.True(CloseDialogs(P))
            Assert.True(P.Ui(Function() P.Form.TopMost))
        Finally
            ' Both the setting and the form are reset so that later tests never run with a topmost
            ' main form.
            P.Ui(Sub()
                     gvtStayOnTop = False
                     P.Form.TopMost = False
                 End Sub)
        End Try
        Assert.Equal(P.ClientPort, P.Ui(Function() gvlClientIPPort))
        Assert.False(P.Ui(Function() gvtDisplayUSI))
        Assert.Equal(ini, File.ReadAllText(IniPath))
    End Sub

    <Fact>
    Public Sub File_Setup_OK_with_an_invalid_or_empty_field_shows_its_message_and_saves_nothing_until_OK_again()
        Dim ini = File.ReadAllText(IniPath)
        Dim port = FreePort()
        Dim setup = Open(Of FrmSetup)(P, P.Form.mnuSetup)
        Try
            P.Ui(Sub()
                     setup.txtUSI.Text = CStr(port)
                     ' Each field is wrong in its own way: 70000 is above 65535, the largest TCP
                     ' port, the legacy port is empty, and the address has only three parts. The
                     ' USI port is a valid free port, so its message asks for confirmation rather
                     ' than reporting an error, and the answers come in the order USI, client,
                     ' legacy, switcher.
                     setup.txtClientIP.Text = "70000"
                     setup.txtLegacyPort.Text = ""
                     setup.txtSwitcherIP.Text = "10.1.2"
                 End Sub)
            Post(P, Sub() setup.cmdOk.PerformClick())
            Assert.StartsWith("You have selected a new USI IP Port", Answer(P))
            Assert.StartsWith("Invalid Client IP Port #", Answer(P))
            Assert.StartsWith("Invalid Legacy IP Port #", Answer(P))
            Assert.StartsWith("Invalid Switcher IP Address", Answer(P))
            ' After the errors, each rejected box shows its stored value again, while the new USI
            ' port is neither applied nor written to the ini.
            Assert.Equal({CStr(P.ClientPort), CStr(P.LegacyPort), "127.0.0.1"}, P.Ui(Function() {setup.txtClientIP.Text, setup.txtLegacyPort.Text, setup.txtSwitcherIP.Text}))
            Assert.True(P.Ui(Function() setup.Visible AndAlso gvlUSIIPPort = P.USIPort))
            Assert.Equal(ini, File.ReadAllText(IniPath))
            ' The USI port confirmed before is asked again, and its listener moves
            Post(P, Sub() setup.cmdOk.PerformClick())
            Assert.StartsWith("You have selected a new USI IP Port", Answer(P))
            Assert.True(CloseDialogs(P))
            ' Connecting on the new port proves the USI listener moved once the second OK was
            ' confirmed.
            Joined(port).Dispose()
        Finally
            ' This restore runs even when an assertion fails: the ini is rewritten with the
            ' fixture's ports and read back before the moved USI listener is stopped and
            ' EnableClientSockets(3) runs with the restored settings.
            WriteIni(P.Folder, P.SwitcherPort, P.ClientPort, P.LegacyPort, P.USIPort)
            P.Ui(Sub()
                     ReadIniFile()
                     SocketForm.USISocket.Stop()
                     EnableClientSockets(3)
                 End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub File_Setup_OK_confirms_a_new_port_restarts_its_listener_and_writes_the_ini_the_next_start_reads_back()
        Dim port = FreePort()
        Dim setup = Open(Of FrmSetup)(P, P.Form.mnuSetup)
        Try
            P.Ui(Sub()
                     setup.txtClientIP.Text = CStr(port)
                     ' Index 4 of the log size list is written as "Maximum Log File Size:5000"
                     ' according to the checks below, while the stored setting shown earlier is
                     ' 2MB.
                     setup.cmbLogFile.SelectedIndex = 4
                     setup.chkDisplayUSI.Checked = True
                 End Sub)
            Post(P, Sub() setup.cmdOk.PerformClick())
            Assert.StartsWith("You have selected a new client IP Port", Answer(P))
            Assert.True(CloseDialogs(P))
            Joined(port).Dispose()
            ' After the restart the old client port must refuse connections, so Peer.Connect
            ' throws a SocketException.
            Assert.Throws(Of SocketException)(Sub() Peer.Connect(P.ClientPort))
            Dim lines = File.ReadAllLines(IniPath)
            Assert.Contains("TCP/IP Port:" & port, lines)
            Assert.Contains("Maximum Log File Size:5000", lines)
            Assert.Contains("Display USI:Yes", lines)
            Dim read = P.Ui(Function()
                                ' Each variable is zeroed first so that every value in read must
                                ' have come from the file; the 200 expected for gviMaxListSize
                                ' matches the value shown in txtMaxDisplay.
                                gvlClientIPPort = 0 : gvlMaxLog = 0 : gvtDisplayUSI = False : gviMaxListSize = 0
                                ReadIniFile()
                                Return {gvlClientIPPort, gvlMaxLog, CInt(gvtDisplayUSI), gviMaxListSize}
                            End Function)
            Assert.Equal({port, 5000, CInt(True), 200}, read)
        Finally
            WriteIni(P.Folder, P.SwitcherPort, P.ClientPort, P.LegacyPort, P.USIPort)
            P.Ui(Sub()
                     ReadIniFile()
                     SocketForm.listenSocket.Stop()
                     EnableClientSockets(1)
                 End Sub)
        End Try
    End Sub

    <Fact>
    Public Sub File_Status_ticks_the_open_requests_and_Edit_then_Send_sends_the_ticked_ones()
        Dim status = Open(Of FrmStatus)(P, P.Form.mnuStatus)
        Dim boxes = P.Ui(Function() status.Controls.OfType(Of CheckBox)().ToList())
        ' The first 46 entries of gvaInfoRequestValues map in order to the form's check boxes, and
        ' each box is ticked exactly when FindRequest reports an open request for that entry's
        ' value.
        Assert.Equal(P.Ui(Function() gvaInfoRequestValues.Take(46).Select(Function(v) v.sLabel)), boxes.Select(Function(b) b.Text))
        Assert.Equal(P.Ui(Function() gvaInfoRequestValues.Take(46).Select(Function(v) gvaOpenInfoRequests.FindRequest(v.iValue))),
                     P.Ui(Function() boxes.Select(Function(b) b.Checked)))
        Dim code = P.Ui(Function() gvaInfoRequestValues(45).iValue)
        Dim edit = P.Ui(Function() status.Controls.OfType(Of Button)().First(Function(b) b.Text = "&Edit"))
        Assert.False(P.Ui(Function() boxes(45).Checked OrElse boxes(45).Enabled))
        P.Ui(Sub() edit.PerformClick())
        P.Ui(Sub() boxes(45).Checked = True)
        P.Switcher.Current.Skip()
        ' The second click on the same button sends: the switcher must receive a request for the
        ' ticked value, and the box ends up ticked but disabled, with the button's text back to
        ' &Edit.
        P.Ui(Sub() edit.PerformClick())
        Assert.NotNull(P.Switcher.WaitRequest(code))
        Assert.True(P.Ui(Function() boxes(45).Checked AndAlso Not boxes(45).Enabled AndAlso edit.Text = "&Edit"))
        ' The open request is removed so that the tick does not carry into later tests in the
        ' shared collection.
        P.Ui(Sub() gvaOpenInfoRequests.RemoveRequest(code))
    End Sub

    <Fact>
    Public Sub Help_About_shows_the_version_switcher_connection_client_port_and_USI_port()
        Dim about = Open(Of FrmAbout)(P, P.Form.mnuAbout)
        Assert.Equal({"Version 01.03.0001 - 04/21/2022", "127.0.0.1", CStr(P.ClientPort), CStr(P.USIPort)},
                     P.Ui(Function() {about.lblVersion.Text, about.lblSwitcherConnection.Text, about.lblClientPort.Text, about.lblUSIPort.Text}))
        Post(P, Sub() about.btnClose.PerformClick())
        ' The form must end up disposed, not just hidden, after Close.
        Assert.True(WaitUntil(Function() P.Ui(Function() about.IsDisposed)))
    End Sub

    ''' <summary>
    ''' The ini lives in the fixture's folder under a fixed name, and the Setup tests compare its
    ''' full text before and after.
    ''' </summary>
    Private ReadOnly Property IniPath As String
        Get
            Return Path.Combine(P.Folder, "GARRETRAServer.ini")
        End Get
    End Property
End Class
