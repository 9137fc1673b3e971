' Test harness: licenses the SocketTools stand-in, writes the test's own GARRETRAServer.ini beside
' the program, plays the switcher (and its USI port) on 127.0.0.1 and starts the program's real
' main form on a thread that runs its message loop. Forms are read and driven on that thread.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms

''' <summary>One end of a TCP connection: collects what arrives and splits it into frames.</summary>
Public Class Peer
    Implements IDisposable
    Public ReadOnly Client As TcpClient
    Private ReadOnly mBytes As New List(Of Byte)
    Private mTaken As Integer
    Public Closed As Boolean

    Public Sub New(client As TcpClient)
        Me.Client = client
        Dim t As New Thread(AddressOf ReadLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Shared Function Connect(port As Integer) As Peer
        Return New Peer(New TcpClient("127.0.0.1", port))
    End Function

    Private Sub ReadLoop()
        Dim chunk(65535) As Byte
        Try
            Do
                Dim n = Client.GetStream().Read(chunk, 0, chunk.Length)
                If n <= 0 Then Exit Do
                SyncLock mBytes
                    mBytes.AddRange(chunk.Take(n))
                End SyncLock
            Loop
        Catch
        End Try
        Closed = True
    End Sub

    Public Sub Send(ParamArray data As Byte())
        Client.GetStream().Write(data, 0, data.Length)
    End Sub

    Public Function Text() As String
        SyncLock mBytes
            Return System.Text.Encoding.ASCII.GetString(mBytes.ToArray())
        End SyncLock
    End Function

    ''' <summary>Every frame received: a high byte (not FF) up to FF; a lone F5 or F4 is a frame of its own.</summary>
    Public Function Frames() As List(Of Byte())
        Dim result As New List(Of Byte())
        Dim cur As List(Of Byte) = Nothing
        SyncLock mBytes
            For Each b In mBytes
                If b >= &H80 AndAlso b <> &HFF Then
                    If cur IsNot Nothing AndAlso cur.Count = 1 Then result.Add(cur.ToArray())
                    cur = New List(Of Byte) From {b}
                ElseIf cur IsNot Nothing Then
                    cur.Add(b)
                    If b = &HFF Then
                        result.Add(cur.ToArray())
                        cur = Nothing
                    End If
                End If
            Next
        End SyncLock
        If cur IsNot Nothing AndAlso cur.Count = 1 Then result.Add(cur.ToArray())
        Return result
    End Function

    ''' <summary>Waits for the next frame, after those already taken, that matches.</summary>
    Public Function WaitFrame(match As Func(Of Byte(), Boolean), Optional seconds As Integer = 10) As Byte()
        Dim found As Byte() = Nothing
        Harness.WaitUntil(Function()
                              Dim all = Frames()
                              For i = mTaken To all.Count - 1
                                  If match(all(i)) Then
                                      found = all(i)
                                      mTaken = i + 1
                                      Return True
                                  End If
                              Next
                              Return False
                          End Function, seconds)
        Return found
    End Function

    Public Function WaitFrame(command As Byte, Optional seconds As Integer = 10) As Byte()
        Return WaitFrame(Function(f) f(0) = command, seconds)
    End Function

    ''' <summary>True when no frame matching arrives within the time.</summary>
    Public Function NoFrame(match As Func(Of Byte(), Boolean), Optional seconds As Integer = 3) As Boolean
        Dim start = mTaken
        Thread.Sleep(seconds * 1000)
        Return Not Frames().Skip(start).Any(match)
    End Function

    ''' <summary>Skips every frame received so far.</summary>
    Public Sub Skip()
        mTaken = Frames().Count
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Client.Close()
    End Sub
End Class

''' <summary>Messages in the switcher's (and the client port's) framing.</summary>
Public Module Wire
    Public Function Sh(v As Integer) As Byte()
        Return {CByte(v And &H7F), CByte((v >> 7) And &H7F)}
    End Function

    Public Function Int(v As Integer) As Byte()
        Return {CByte(v And &H7F), CByte((v >> 7) And &H7F), CByte((v >> 14) And &H7F), CByte((v >> 21) And &H7F)}
    End Function

    ''' <summary>Full channel number: Type &lt;&lt; 24 | System &lt;&lt; 16 | Channel, five 7-bit groups.</summary>
    Public Function Full(type As Integer, system As Integer, channel As Integer) As Byte()
        Dim v As Long = (CLng(type) << 24) Or (system << 16) Or channel
        Return {CByte(v And &H7F), CByte((v >> 7) And &H7F), CByte((v >> 14) And &H7F), CByte((v >> 21) And &H7F), CByte((v >> 28) And &HF)}
    End Function

    Public Function Str(s As String, width As Integer) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(s.PadRight(width).Substring(0, width))
    End Function

    ''' <summary>sync, body, len (total - 1), checksum (sum AND 3FFF), FF.</summary>
    Public Function Frame(sync As Byte, ParamArray parts As Byte()()) As Byte()
        Dim b As New List(Of Byte) From {sync}
        For Each p In parts
            b.AddRange(p)
        Next
        b.AddRange(Int(b.Count + 6))
        b.AddRange(Sh(b.Sum(Function(x) CInt(x)) And &H3FFF))
        b.Add(&HFF)
        Return b.ToArray()
    End Function

    ''' <summary>Legacy framing: command, body, checksum of bytes 1..n-3 AND 7F, FF.</summary>
    Public Function LegacyFrame(command As Byte, ParamArray body As Byte()) As Byte()
        Dim b As New List(Of Byte) From {command}
        b.AddRange(body)
        b.Add(CByte(body.Sum(Function(x) CInt(x)) And &H7F))
        b.Add(&HFF)
        Return b.ToArray()
    End Function

    ''' <summary>The 14-bit short at offset i.</summary>
    Public Function ReadSh(f As Byte(), i As Integer) As Integer
        Return f(i) + f(i + 1) * 128
    End Function
End Module

''' <summary>The switcher's side of the conversation: the replies the test plays.</summary>
Public Module SwitcherReplies
    ''' <summary>The requests SystemStartup sends, in order.</summary>
    Public ReadOnly StartupOrder As Integer() = {140, 15, 25, 35, 45, 55, 81, 70, 105, 115, 130, 135, 11, 21, 190, 230, 1,
        245, 246, 247, 240, 241, 242, 150, 210, 120, 125, 350, 155, 141, 142, 8, 235, 300, 310, 311}

    ''' <summary>An alpha table (FC): count channels of one type on system 0, labelled prefix01, prefix02, ...</summary>
    Public Function Alphas(code As Integer, type As Integer, prefix As String, count As Integer) As Byte()
        Dim body As New List(Of Byte)(Sh(0).Concat(Sh(0)).Concat(Sh(code)).Concat(Sh(count)))
        body.Add(8)
        For i = 0 To count - 1
            body.AddRange(Full(type, 0, i))
            body.AddRange(Str(prefix & (i + 1).ToString("00"), 8))
        Next
        Return Frame(&HFC, body.ToArray())
    End Function

    ''' <summary>A table of sync/sub whose counts are all zero.</summary>
    Private Function Empty(sync As Integer, [sub] As Integer) As Byte()
        Return Frame(CByte(sync), Sh(0), Sh(0), Sh([sub]), New Byte(99) {})
    End Function

    ''' <summary>
    ''' System 0 is a RioBravo "RIO1" with 16 inputs and 16 outputs; 16 source and 16 destination
    ''' alphas (SRC01.., DST01..); the inhibit map covers the 16 outputs; every other table is empty.
    ''' </summary>
    Public Function StartupReply(code As Integer) As Byte()
        Select Case code
            Case 140 : Return Frame(&HDF, Sh(0), Sh(0), Sh(0), Sh(0), Sh(4), Str("RIO1", 4), Sh(3), Str("1.0", 3), Sh(0),
                                    Sh(16), Sh(16), Sh(8), Sh(8), Sh(0), Sh(0), Sh(0), Sh(0))
            Case 15 : Return Alphas(15, 0, "SRC", 16)
            Case 25 : Return Alphas(25, 4, "DST", 16)
            Case 35, 45, 55, 81, 70, 11, 21 : Return Alphas(code, 0, "", 0)
            Case 8
                Dim body As New List(Of Byte)(Sh(0).Concat(Sh(0)).Concat(Sh(0)).Concat(Sh(16)).Concat(Sh(0)).Concat(Sh(0)))
                For i = 0 To 15
                    body.AddRange(Full(4, 0, i))
                    body.Add(0)
                Next
                Return Frame(&HF1, body.ToArray())
            Case 300 : Return Frame(&HE3, Sh(0), Sh(0), Sh(2), Sh(0), Sh(0), Sh(1))
            Case 310 : Return Frame(&HE3, Sh(0), Sh(0), Sh(2), Sh(0), Sh(0), Sh(2))
            Case 311 : Return Frame(&HE3, Sh(0), Sh(0), Sh(2), Sh(0), Sh(0), Sh(15))
        End Select
        Dim syncSub = New Dictionary(Of Integer, Integer()) From {
            {105, {&HF8, 5}}, {115, {&HF8, 15}}, {130, {&HD3, 0}}, {135, {&HD3, 1}}, {190, {&HE2, 0}}, {230, {&HDA, 0}},
            {1, {&HFE, 0}}, {245, {&HFD, 10}}, {246, {&HFD, 11}}, {247, {&HFD, 12}}, {240, {&HFD, 15}}, {241, {&HFD, 16}},
            {242, {&HFD, 17}}, {150, {&HE1, 0}}, {210, {&HFB, 0}}, {120, {&HF0, 0}}, {125, {&HF0, 10}}, {350, {&HE4, 0}},
            {155, {&HD0, 0}}, {141, {&HDE, 0}}, {142, {&HDE, 1}}, {235, {&HE9, 0}}}(code)
        Return Empty(syncSub(0), syncSub(1))
    End Function
End Module

''' <summary>Listens as the switcher; the newest connection is Current.</summary>
Public Class SwitcherSim
    Private ReadOnly mListener As TcpListener
    Public Current As Peer
    Public Connections As Integer

    Public Sub New(port As Integer)
        mListener = New TcpListener(IPAddress.Loopback, port)
        mListener.Start()
        Dim t As New Thread(Sub()
                                Try
                                    Do
                                        Dim c = mListener.AcceptTcpClient()
                                        Current = New Peer(c)
                                        Connections += 1
                                    Loop
                                Catch
                                End Try
                            End Sub) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>Waits for the program's info request with this table type (E7, offset 9).</summary>
    Public Function WaitRequest(code As Integer, Optional seconds As Integer = 10) As Byte()
        Return Current.WaitFrame(Function(f) f(0) = &HE7 AndAlso f.Length > 10 AndAlso ReadSh(f, 9) = code, seconds)
    End Function
End Class

Public Module Harness
    Public Function WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim deadline = DateTime.Now.AddSeconds(seconds)
        Do
            If condition() Then Return True
            If DateTime.Now > deadline Then Return False
            Thread.Sleep(50)
        Loop
    End Function

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = DirectCast(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    Public Function WriteIni(folder As String, switcherPort As Integer, clientPort As Integer, legacyPort As Integer, usiPort As Integer) As String
        Dim path = IO.Path.Combine(folder, "GARRETRAServer.ini")
        File.WriteAllText(path, String.Join(vbLf, {"CONFIGURATION", "Title:", "Switcher Type:RioBravo",
            "Switcher IP Address:127.0.0.1", "Switcher IP Port:" & switcherPort, "TCP/IP Port:" & clientPort,
            "Legacy Port:" & legacyPort, "Packet Size:16383", "USI IP Port:" & usiPort, "Stay On Top:No",
            "Start in Task Bar:No", "Minimize to System Tray:No", "Max List Size:200", "Maintain Log File:Yes",
            "Maximum Log File Size:2000", "Maintain Error Log:Yes", "Maintain Switcher Error Log:Yes",
            "Maintain System Log:Yes", "Display USI:No", "Log USI:No", "Display Gains:Yes", "Log Gains:No",
            "Detailed Status Logs:Yes", "Log Crosspoint Changes:No", "Log Crosspoint Details:No",
            "Save Message Fragments:No", "Support SoftPanels:Yes", "RCS Password:", "Panel Password:",
            "Demo Mode:No", "Quick Boot Mode:No", ""}))
        Return path
    End Function
End Module

''' <summary>The running program, shared by every test of the "Program" collection.</summary>
Public Class ProgramFixture
    Implements IDisposable
    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly SwitcherPort As Integer = FreePort()
    Public ReadOnly ClientPort As Integer = FreePort()
    Public ReadOnly LegacyPort As Integer = FreePort()
    Public ReadOnly USIPort As Integer = FreePort()
    Public ReadOnly Switcher As SwitcherSim
    ''' <summary>The switcher's USI port, 1350, fixed in the program.</summary>
    Public ReadOnly USISwitcher As SwitcherSim
    Public Form As FenleTra.FrmMain
    Private ReadOnly mUiThread As Thread

    Public Sub New()
        SocketTools.SocketToolsBase.LicensedForTests = True
        For Each f In Directory.GetFiles(Folder, "*.txt")
            File.Delete(f)
        Next
        WriteIni(Folder, SwitcherPort, ClientPort, LegacyPort, USIPort)
        ' The program reads its ini beside itself: never let it fall back to its built-in switcher.
        If Path.GetFullPath(FenleTra.My.MyProject.Application.Info.DirectoryPath).TrimEnd("/"c) <> Folder.TrimEnd("/"c) Then
            Throw New InvalidOperationException("run the tests with -noshadow: the program must read " & Folder)
        End If
        Switcher = New SwitcherSim(SwitcherPort)
        USISwitcher = New SwitcherSim(FenleTra.Constants.gcIPPORT_USI)
        Dim shown As New ManualResetEventSlim()
        mUiThread = New Thread(Sub()
                                   Form = FenleTra.My.MyProject.Forms.FrmMain
                                   AddHandler Form.Shown, Sub() shown.Set()
                                   Application.Run(Form)
                               End Sub) With {.IsBackground = True}
        mUiThread.SetApartmentState(ApartmentState.STA)
        mUiThread.Start()
        If Not shown.Wait(30000) Then Throw New TimeoutException("main form not shown")
        StartupRequests = RunStartup()
        StartupHistory = History()
    End Sub

    ''' <summary>What the first start-up asked for, and the history it left.</summary>
    Public StartupRequests, StartupHistory As IList

    ''' <summary>Answers each start-up request in turn (a request sent while disconnected is answered anyway).</summary>
    Public Function RunStartup() As List(Of Integer)
        Dim seen As New List(Of Integer)
        If Not WaitUntil(Function() Switcher.Current IsNot Nothing AndAlso Not Switcher.Current.Closed) Then Throw New TimeoutException("no switcher connection")
        For Each code In StartupOrder
            If Switcher.WaitRequest(code, 3) IsNot Nothing Then seen.Add(code)
            Switcher.Current.Send(StartupReply(code))
        Next
        If Not WaitUntil(Function() FenleTra.Variables.gvtGotSysData) Then Throw New TimeoutException("start-up did not finish")
        Return seen
    End Function

    ''' <summary>Runs f on the program's own thread.</summary>
    Public Function Ui(Of T)(f As Func(Of T)) As T
        Return DirectCast(Form.Invoke(f), T)
    End Function

    Public Sub Ui(a As Action)
        Form.Invoke(a)
    End Sub

    ''' <summary>The history list, one "address | message" string a line.</summary>
    Public Function History() As List(Of String)
        Return Ui(Function() Form.lstCmdHistory.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & " | " & i.SubItems(1).Text).ToList())
    End Function

    Public Function WaitHistory(part As String, Optional seconds As Integer = 10) As Boolean
        Return WaitUntil(Function() History().Any(Function(l) l.Contains(part)), seconds)
    End Function

    ''' <summary>A client on the client port, logged in as type (its type label shown).</summary>
    Public Function LoggedInClient(type As Integer) As Peer
        Dim c = Peer.Connect(ClientPort)
        c.WaitFrame(&H81)
        c.Send(Frame(&H81, Sh(&H3FFF), Sh(&H3FFF), Sh(type)))
        WaitUntil(Function() Ui(Function() FenleTra.Variables.Clients.Any(Function(x) x.tConnected AndAlso x.Type = type)))
        Return c
    End Function

    ''' <summary>A client on the legacy port, once the program has greeted it.</summary>
    Public Function LegacyClient() As Peer
        Dim c = Peer.Connect(LegacyPort)
        c.WaitFrame(&HE5)
        Return c
    End Function

    Public Sub ClearHistory()
        Ui(Sub() Form.lstCmdHistory.Items.Clear())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Ui(Sub() Form.Close())
        Catch
        End Try
    End Sub
End Class

<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of ProgramFixture)
End Class
