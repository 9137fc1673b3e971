Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets

<Collection("Program")>
Public Class StartTests
    Private ReadOnly P As ProgramFixture

    Public Sub New(fixture As ProgramFixture)
        P = fixture
    End Sub

    <Fact>
    Public Sub Licensed_program_connects_to_the_switcher_and_listens_on_its_three_ports()
        ' Connections counts the program's connections to each listener the test runs. Both must
        ' be nonzero before the startup history is checked.
        Assert.True(WaitUntil(Function() P.Switcher.Connections > 0 AndAlso P.USISwitcher.Connections > 0))
        Assert.Contains(P.StartupHistory.Cast(Of String), Function(l) l.EndsWith("| Switcher Connection"))
        ' Clearing the history makes the waits below match only the three connections made next.
        P.ClearHistory()
        For Each port In {P.ClientPort, P.LegacyPort, P.USIPort}
            ' Each connection is closed straight away. Only the program's "Incoming ..." history
            ' line is checked.
            Using c = Peer.Connect(port)
            End Using
        Next
        Assert.True(P.WaitHistory("Incoming Client connection from 127.0.0.1"))
        Assert.True(P.WaitHistory("Incoming Legacy connection from 127.0.0.1"))
        Assert.True(P.WaitHistory("Incoming USI connection from 127.0.0.1"))
    End Sub

    <Fact>
    Public Sub Unlicensed_program_refuses_to_start_its_sockets()
        ' The folder name carries this process's id so concurrent test runs do not share it.
        Dim folder = Path.Combine(Path.GetTempPath(), "fenletra-unlicensed-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(folder)
        ' Only the program and these libraries are copied, and WriteIni writes a fresh settings
        ' file. Nothing else from P.Folder is present in the new folder.
        For Each f In {"FenleTra.exe", "Stubs.dll", "System.Resources.Extensions.dll", "System.Memory.dll", "System.Buffers.dll",
                       "System.Runtime.CompilerServices.Unsafe.dll", "System.Numerics.Vectors.dll"}
            File.Copy(Path.Combine(P.Folder, f), Path.Combine(folder, f), True)
        Next
        ' ports(0) is where the test listens as the switcher. The other three are the ports the
        ' program is expected to keep closed.
        Dim ports = {FreePort(), FreePort(), FreePort(), FreePort()}
        WriteIni(folder, ports(0), ports(1), ports(2), ports(3))
        Dim switcher As New TcpListener(Net.IPAddress.Loopback, ports(0))
        switcher.Start()
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(folder, "FenleTra.exe") & """") With {.UseShellExecute = False}
        ' MONO_IOMAP=all makes Mono match file paths case-insensitively.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using program = Process.Start(info)
            Try
                ' After a fixed 8-second wait, the program must still be running, must not have
                ' connected to the switcher listener, and must refuse all three other ports.
                Threading.Thread.Sleep(8000)
                Assert.False(program.HasExited)
                Assert.False(switcher.Pending())
                For Each port In ports.Skip(1)
                    Assert.Throws(Of SocketException)(Sub() Peer.Connect(port))
                Next
            Finally
                ' The program is killed in Finally so it never outlives the test.
                program.Kill()
                switcher.Stop()
            End Try
        End Using
    End Sub
End Class
