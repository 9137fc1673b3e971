' STAND-IN for the SocketTools networking library (SocketWrench client socket and InternetServer
' listener), which can't be had here. It holds only the members FenleTra calls, doing the work
' over System.Net.Sockets. Every event is posted to the thread that called Initialize, Connect or
' Start (the forms' thread). The licence check stays in force: Initialize refuses every key unless
' test code has set LicensedForTests first.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Namespace SocketTools

    Public MustInherit Class SocketToolsBase
        ''' <summary>Off by default; only a test's own code sets it.</summary>
        Public Shared LicensedForTests As Boolean = False
        Private Shared ReadOnly EventLock As New Object
        Private mContext As SynchronizationContext
        Protected Initialized As Boolean

        Public Property LastError As Integer
        Public Property LastErrorString As String = ""

        ''' <summary>
        ''' The key argument is never looked at in this stub: once LicensedForTests is set, any
        ''' string is accepted, unlike the library, which checks the runtime key it is given.
        ''' </summary>
        Public Function Initialize(ByVal key As String) As Boolean
            If Not LicensedForTests Then Return Fail(10093, "The runtime license key is not valid")
            Initialized = True
            CaptureContext()
            LastError = 0
            LastErrorString = ""
            Return True
        End Function

        Protected Sub CaptureContext()
            If SynchronizationContext.Current IsNot Nothing Then mContext = SynchronizationContext.Current
        End Sub

        Protected Function Fail(ByVal code As Integer, ByVal message As String) As Boolean
            LastError = code
            LastErrorString = message
            Return False
        End Function

        Protected Function CheckInitialized() As Boolean
            If Initialized Then Return True
            Return Fail(10093, "The socket library is not initialized")
        End Function

        ''' <summary>Runs the action on the captured thread, one event at a time.</summary>
        Protected Sub Raise(ByVal action As Action)
            If mContext IsNot Nothing Then
                mContext.Post(Sub(state) action(), Nothing)
            Else
                SyncLock EventLock
                    action()
                End SyncLock
            End If
        End Sub
    End Class

    ''' <summary>A client socket with a non-blocking connect.</summary>
    Public Class SocketWrench
        Inherits SocketToolsBase

        Private mSocket As Socket
        Private mConnecting As Boolean
        Private ReadOnly mBuffer As New List(Of Byte)

        ''' <summary>
        ''' Blocking and Secure are stored but never read in this stub: Connect is always
        ''' asynchronous and never negotiates TLS, whatever they hold, unlike the library, where
        ''' these choose blocking calls and a secure connection.
        ''' </summary>
        Public Property Blocking As Boolean = True
        Public Property Secure As Boolean

        Public Event OnConnect As EventHandler
        Public Event OnDisconnect As EventHandler
        Public Event OnRead As EventHandler

        Public Sub Reset()
            Disconnect()
            LastError = 0
            LastErrorString = ""
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Dim s = mSocket
                Return s IsNot Nothing AndAlso Not mConnecting AndAlso s.Connected
            End Get
        End Property

        ''' <summary>Starts the attempt and returns True; OnConnect is raised when it succeeds.</summary>
        Public Function Connect(ByVal host As String, ByVal port As Integer, ByVal timeout As Integer) As Boolean
            If Not CheckInitialized() Then Return False
            CaptureContext()
            If mConnecting OrElse IsConnected Then Return True
            Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            mSocket = s
            mConnecting = True
            SyncLock mBuffer
                mBuffer.Clear()
            End SyncLock
            Dim worker As New Thread(Sub() ConnectAndReceive(s, host, port, timeout))
            worker.IsBackground = True
            worker.Start()
            Return True
        End Function

        Private Sub ConnectAndReceive(ByVal s As Socket, ByVal host As String, ByVal port As Integer, ByVal timeout As Integer)
            Try
                Dim attempt = s.BeginConnect(host, port, Nothing, Nothing)
                If Not attempt.AsyncWaitHandle.WaitOne(timeout * 1000) Then
                    s.Close()
                    Throw New SocketException(10060)
                End If
                s.EndConnect(attempt)
            Catch ex As Exception
                If TypeOf ex Is SocketException Then
                    Fail(DirectCast(ex, SocketException).ErrorCode, ex.Message)
                Else
                    Fail(10061, ex.Message)
                End If
                If mSocket Is s Then
                    mSocket = Nothing
                    mConnecting = False
                End If
                Return
            End Try
            If mSocket IsNot s Then Return
            mConnecting = False
            Raise(Sub() RaiseEvent OnConnect(Me, EventArgs.Empty))
            Dim chunk(65535) As Byte
            Do
                Dim n As Integer
                Try
                    n = s.Receive(chunk)
                Catch
                    n = 0
                End Try
                If mSocket IsNot s Then Exit Do ' closed here: no event
                If n <= 0 Then
                    mSocket = Nothing
                    s.Close()
                    Raise(Sub() RaiseEvent OnDisconnect(Me, EventArgs.Empty))
                    Exit Do
                End If
                SyncLock mBuffer
                    mBuffer.AddRange(New ArraySegment(Of Byte)(chunk, 0, n))
                End SyncLock
                Raise(Sub() RaiseEvent OnRead(Me, EventArgs.Empty))
            Loop
        End Sub

        ''' <summary>Returns the waiting bytes (up to size); -1 with 10035 when none wait, 10057 when not connected.</summary>
        Public Function Read(ByVal buffer As Byte(), ByVal size As Integer) As Integer
            If Not CheckInitialized() Then Return -1
            SyncLock mBuffer
                If mBuffer.Count > 0 Then
                    Dim n = Math.Min(Math.Min(size, buffer.Length), mBuffer.Count)
                    mBuffer.CopyTo(0, buffer, 0, n)
                    mBuffer.RemoveRange(0, n)
                    Return n
                End If
            End SyncLock
            If Not IsConnected Then
                Fail(10057, "The socket is not connected")
            Else
                Fail(10035, "The operation would block")
            End If
            Return -1
        End Function

        Public Function Write(ByVal bytes As Byte()) As Integer
            If Not CheckInitialized() Then Return -1
            If Not IsConnected Then
                Fail(10057, "The socket is not connected")
                Return -1
            End If
            Try
                Return mSocket.Send(bytes)
            Catch ex As Exception
                Fail(10054, ex.Message)
                Return -1
            End Try
        End Function

        ''' <summary>Closes the connection; raises no event and may be called twice.</summary>
        Public Sub Disconnect()
            Dim s = mSocket
            mSocket = Nothing
            mConnecting = False
            If s Is Nothing Then Return
            Try
                s.Shutdown(SocketShutdown.Both)
            Catch
            End Try
            s.Close()
        End Sub
    End Class

    ''' <summary>A listener serving many clients. Client ids and handles are unique across the process.</summary>
    Public Class InternetServer
        Inherits SocketToolsBase

        Private Shared mNextClientId As Integer = 0
        Private Shared mNextHandle As Integer = 0

        Private Class Client
            Public Id, Handle, Port As Integer
            Public Name, Address As String
            Public Sock As Socket
            Public Closed As Boolean
            Public ReadOnly Waiting As New List(Of Byte)
        End Class

        Public Class AcceptEventArgs
            Inherits EventArgs
            Public Property ClientAddress As String
            Public Property ClientPort As Integer
        End Class
        Public Class ConnectEventArgs
            Inherits EventArgs
        End Class
        Public Class DisconnectEventArgs
            Inherits EventArgs
        End Class
        Public Class ReadEventArgs
            Inherits EventArgs
        End Class
        Public Class ErrorEventArgs
            Inherits EventArgs
            Public Property [Error] As Integer
            Public Property Description As String
            Public Property Handle As Integer
        End Class

        Public Event OnAccept As EventHandler(Of AcceptEventArgs)
        Public Event OnConnect As EventHandler(Of ConnectEventArgs)
        Public Event OnDisconnect As EventHandler(Of DisconnectEventArgs)
        Public Event OnRead As EventHandler(Of ReadEventArgs)
        Public Event OnError As EventHandler(Of ErrorEventArgs)

        Private mListener As Socket
        ''' <summary>Clients whose OnConnect has been raised, oldest first.</summary>
        Private ReadOnly mClients As New List(Of Client)
        Private mCurrent As Client

        Public Function Start(ByVal address As String, ByVal port As Integer, ByVal backlog As Integer) As Boolean
            If Not CheckInitialized() Then Return False
            CaptureContext()
            Dim l As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Try
                l.Bind(New IPEndPoint(IPAddress.Parse(address), port))
                l.Listen(backlog)
            Catch ex As SocketException
                l.Close()
                Return Fail(ex.ErrorCode, "Unable to listen on port " & port & ": " & ex.Message)
            End Try
            mListener = l
            Dim worker As New Thread(Sub() AcceptLoop(l))
            worker.IsBackground = True
            worker.Start()
            Return True
        End Function

        ''' <summary>Stops listening and closes every client, raising no events.</summary>
        Public Sub [Stop]()
            Dim l = mListener
            mListener = Nothing
            If l IsNot Nothing Then l.Close()
            For Each c In mClients.ToArray()
                Disconnect(c.Handle)
            Next
        End Sub

        Private Sub AcceptLoop(ByVal l As Socket)
            Do
                Dim s As Socket
                Try
                    s = l.Accept()
                Catch
                    Exit Do
                End Try
                Dim ep = DirectCast(s.RemoteEndPoint, IPEndPoint)
                Dim c As New Client With {.Sock = s, .Address = ep.Address.ToString(), .Port = ep.Port,
                    .Handle = Interlocked.Increment(mNextHandle)}
                Raise(Sub()
                          If c.Closed OrElse mListener IsNot l Then
                              c.Closed = True
                              c.Sock.Close()
                              Return
                          End If
                          ' Ids follow the order the program sees connections in, with no gaps.
                          c.Id = Interlocked.Increment(mNextClientId)
                          c.Name = "Client " & c.Id
                          mClients.Add(c)
                          InEvent(c, Sub() RaiseEvent OnAccept(Me, New AcceptEventArgs With {.ClientAddress = c.Address, .ClientPort = c.Port}))
                          InEvent(c, Sub() RaiseEvent OnConnect(Me, New ConnectEventArgs))
                      End Sub)
                Dim reader As New Thread(Sub() ReceiveLoop(c))
                reader.IsBackground = True
                reader.Start()
            Loop
        End Sub

        Private Sub ReceiveLoop(ByVal c As Client)
            Dim chunk(65535) As Byte
            Do
                Dim n As Integer
                Try
                    n = c.Sock.Receive(chunk)
                Catch
                    n = 0
                End Try
                If c.Closed Then Exit Do
                If n <= 0 Then
                    Raise(Sub()
                              If c.Closed Then Return
                              c.Closed = True
                              c.Sock.Close()
                              InEvent(c, Sub() RaiseEvent OnDisconnect(Me, New DisconnectEventArgs))
                              mClients.Remove(c)
                          End Sub)
                    Exit Do
                End If
                SyncLock c.Waiting
                    c.Waiting.AddRange(New ArraySegment(Of Byte)(chunk, 0, n))
                End SyncLock
                Raise(Sub() RaiseRead(c))
            Loop
        End Sub

        Private Sub RaiseRead(ByVal c As Client)
            If c.Closed Then Return
            SyncLock c.Waiting
                If c.Waiting.Count = 0 Then Return
            End SyncLock
            InEvent(c, Sub() RaiseEvent OnRead(Me, New ReadEventArgs))
            SyncLock c.Waiting
                If c.Waiting.Count = 0 Then Return
            End SyncLock
            Raise(Sub() RaiseRead(c))
        End Sub

        ''' <summary>Makes c the current client while the event runs.</summary>
        Private Sub InEvent(ByVal c As Client, ByVal action As Action)
            Dim previous = mCurrent
            mCurrent = c
            Try
                action()
            Finally
                mCurrent = previous
            End Try
        End Sub

        Private Function Find(ByVal handle As Integer) As Client
            Return mClients.Find(Function(c) c.Handle = handle)
        End Function

        Public ReadOnly Property ClientId As Integer
            Get
                Return If(mCurrent Is Nothing, 0, mCurrent.Id)
            End Get
        End Property

        Public Property ClientName As String
            Get
                Return If(mCurrent Is Nothing, "", mCurrent.Name)
            End Get
            Set(value As String)
                If mCurrent IsNot Nothing Then mCurrent.Name = value
            End Set
        End Property

        Public ReadOnly Property ClientAddress As String
            Get
                Return If(mCurrent Is Nothing, "", mCurrent.Address)
            End Get
        End Property

        Public ReadOnly Property ClientCount As Integer
            Get
                Return mClients.Count
            End Get
        End Property

        Public ReadOnly Property ClientHandle As List(Of Integer)
            Get
                Return mClients.ConvertAll(Function(c) c.Handle)
            End Get
        End Property

        ''' <summary>Copies the current client's waiting bytes into buffer.</summary>
        Public Function Read(ByVal buffer As Byte()) As Integer
            If Not CheckInitialized() Then Return -1
            If mCurrent Is Nothing Then Return 0
            SyncLock mCurrent.Waiting
                Dim n = Math.Min(buffer.Length, mCurrent.Waiting.Count)
                mCurrent.Waiting.CopyTo(0, buffer, 0, n)
                mCurrent.Waiting.RemoveRange(0, n)
                Return n
            End SyncLock
        End Function

        Public Function Write(ByVal handle As Integer, ByVal bytes As Byte(), ByVal count As Integer) As Integer
            If Not CheckInitialized() Then Return -1
            Dim c = Find(handle)
            If c Is Nothing Then
                Fail(10057, "The socket is not connected")
                Return -1
            End If
            Try
                Return c.Sock.Send(bytes, 0, Math.Min(count, bytes.Length), SocketFlags.None)
            Catch ex As Exception
                Fail(10054, ex.Message)
                Raise(Sub() InEvent(c, Sub() RaiseEvent OnError(Me, New ErrorEventArgs With {.Error = 10054, .Description = ex.Message, .Handle = handle})))
                Return -1
            End Try
        End Function

        Public Function Write(ByVal handle As Integer, ByVal bytes As Byte()) As Integer
            Return Write(handle, bytes, bytes.Length)
        End Function

        Public Function Write(ByVal handle As Integer, ByVal data As String) As Integer
            Return Write(handle, System.Text.Encoding.ASCII.GetBytes(data))
        End Function

        ''' <summary>Closes one client; raises no event.</summary>
        Public Function Disconnect(ByVal handle As Integer) As Boolean
            Dim c = Find(handle)
            If c Is Nothing Then Return Fail(10057, "The socket is not connected")
            c.Closed = True
            mClients.Remove(c)
            Try
                c.Sock.Shutdown(SocketShutdown.Both)
            Catch
            End Try
            c.Sock.Close()
            Return True
        End Function
    End Class

End Namespace
