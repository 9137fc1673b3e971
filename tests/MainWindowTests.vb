Imports System.Net.Sockets
Imports System.Reflection
Imports System.Windows.Forms
Imports FenleTra

<Collection("Program")>
Public Class MainWindowTests
    Private ReadOnly P As ProgramFixture

    Public Sub New(fixture As ProgramFixture)
        P = fixture
    End Sub

    <Fact>
    Public Sub History_keeps_the_newest_lines_per_Max_List_Size_and_Clear_empties_it()
        ' The list is cleared first so it holds only the five lines written here. The size limit
        ' is set back to 200 within the same UI call, before the list is read.
        Dim lines = P.Ui(Function()
                             P.Form.lstCmdHistory.Items.Clear()
                             gviMaxListSize = 3
                             For i = 1 To 5
                                 DisplayActivity("line " & i, "10.0.0." & i)
                             Next
                             gviMaxListSize = 200
                             Return P.History()
                         End Function)
        Assert.Equal({"10.0.0.3 | line 3", "10.0.0.4 | line 4", "10.0.0.5 | line 5"}, lines)
        P.Ui(Sub() P.Form.cmdClearList.PerformClick())
        Assert.Empty(P.History())
    End Sub

    <Fact>
    Public Sub File_Disable_closes_clients_the_three_listeners_and_the_switcher_and_Enable_starts_them_again()
        Dim ports = {P.ClientPort, P.LegacyPort, P.USIPort}
        ' Both connections are opened before disabling so the test can see the program close them.
        Using client = Joined(P.ClientPort), legacy = Joined(P.LegacyPort)
            ' mnuEnable toggles. This click disables everything, and the click in Finally enables
            ' it again even if an assertion fails.
            P.Ui(Sub() P.Form.mnuEnable.PerformClick())
            Try
                Assert.Equal("GARRETRA RioBravo Server Module - Disconnected", P.Ui(Function() P.Form.Text))
                Assert.True(WaitUntil(Function() client.Closed AndAlso legacy.Closed))
                For Each port In ports
                    Assert.Throws(Of SocketException)(Sub() Peer.Connect(port))
                Next
                ' WaitUntil must return False here, meaning the switcher link stays down while the
                ' program is disabled.
                Assert.False(WaitUntil(Function() P.Ui(Function() SocketForm.SwitcherSocket.IsConnected), 2), "switcher reconnected")
            Finally
                P.Ui(Sub() P.Form.mnuEnable.PerformClick())
            End Try
        End Using
        Assert.True(WaitUntil(Function() P.Ui(Function() SocketForm.SwitcherSocket.IsConnected)))
        ' After enabling, the title drops the " - Disconnected" suffix but keeps its trailing
        ' space.
        Assert.Equal("GARRETRA RioBravo Server Module ", P.Ui(Function() P.Form.Text))
        For Each port In ports
            ' Each listener must accept a connection again. Joined fails otherwise, and each
            ' connection is closed at once.
            Joined(port).Dispose()
        Next
    End Sub

    <Fact>
    Public Sub File_Exit_closes_the_main_window()
        Dim asked As Boolean
        ' Cancelling the close keeps the shared fixture's window open. The flag records that Exit
        ' reached FormClosing.
        Dim cancel As FormClosingEventHandler = Sub(s, e)
                                                    asked = True
                                                    e.Cancel = True
                                                End Sub
        AddHandler P.Form.FormClosing, cancel
        Try
            P.Ui(Sub() P.Form.mnuExit.PerformClick())
        Finally
            RemoveHandler P.Form.FormClosing, cancel
        End Try
        Assert.True(asked)
    End Sub

    <Fact>
    Public Sub Minimised_with_the_tray_setting_on_the_window_hides_in_the_tray_until_the_icon_is_double_clicked()
        Try
            ' With gvtMinimizetoSysTray off, as the Finally below leaves it, minimising must keep
            ' the window visible and the tray icon hidden.
            P.Ui(Sub() P.Form.WindowState = FormWindowState.Minimized)
            WindowManagerSets(True)
            Assert.True(P.Ui(Function() P.Form.Visible AndAlso Not P.Form.NotifyIcon1.Visible), "setting off")
            P.Ui(Sub()
                     P.Form.WindowState = FormWindowState.Normal
                     SetMinimised(P.Form, False)
                     gvtMinimizetoSysTray = True
                 End Sub)
            Assert.True(WaitUntil(Function() P.Ui(Function() P.Form.WindowState = FormWindowState.Normal)))
            P.Ui(Sub() P.Form.WindowState = FormWindowState.Minimized)
            WindowManagerSets(True)
            WindowManagerSets(False) ' a window manager drops the state of a window that is hidden
            Assert.True(P.Ui(Function() Not P.Form.Visible AndAlso P.Form.NotifyIcon1.Visible), "setting on")
            ' NotifyIcon offers no public way to raise DoubleClick, so its protected OnDoubleClick
            ' is called through reflection.
            P.Ui(Sub() GetType(NotifyIcon).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(P.Form.NotifyIcon1, {EventArgs.Empty}))
            Assert.True(P.Ui(Function() P.Form.Visible AndAlso P.Form.WindowState = FormWindowState.Normal AndAlso Not P.Form.NotifyIcon1.Visible))
        Finally
            ' Restores the setting, the window's visibility and its state so later tests start
            ' with a normal, shown window.
            P.Ui(Sub()
                     gvtMinimizetoSysTray = False
                     P.Form.Show()
                     P.Form.WindowState = FormWindowState.Normal
                     SetMinimised(P.Form, False)
                 End Sub)
        End Try
    End Sub

    ''' <summary>Plays the window manager's answer (SetMinimised) and waits for the window's Resize.</summary>
    Private Sub WindowManagerSets(minimised As Boolean)
        Dim resized As Boolean
        ' The handler is attached before SetMinimised runs, so a Resize raised during that call is
        ' still counted.
        Dim handler As EventHandler = Sub(s, e) resized = True
        AddHandler P.Form.Resize, handler
        P.Ui(Sub() SetMinimised(P.Form, minimised))
        Assert.True(WaitUntil(Function() resized))
        RemoveHandler P.Form.Resize, handler
    End Sub
End Class
