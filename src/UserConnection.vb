Imports ObriLix.Network
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Keeps one TCP connection to a server. The constructor connects and starts a polling reader
''' thread. Messages in both directions end with Terminator. Each complete incoming message is
''' raised through LineReceived, and connection problems through UserConnError.
''' </summary>
Public Class UserConnection

    ''' <summary>
    ''' VB arrays are declared by upper bound, so buffers sized with this constant hold 50001 bytes,
    ''' while Read asks for at most 50000.
    ''' </summary>
    Private Const READ_BUFFER_SIZE As Integer = 50000
    Private Reading As Boolean
    Private ReadThread As Thread
    Private MainClient As New TcpClient
    Private readBuffer(READ_BUFFER_SIZE) As Byte
    Private strName As String
    Private _Connected As Boolean
    ''' <summary>
    ''' Collects received bytes across reads until the terminator arrives. MyByteCounter counts the
    ''' bytes held, and ProcessSocketCommand resets both.
    ''' </summary>
    Private streamRead As New MemoryStream
    Private streamWrite As New MemoryStream
    Private MyByteCounter As Integer

    Private _notifyData As MemoryStream

    Private _processCommand As EventHandler

    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    Public Property Connected() As Boolean
        Get
            Return _Connected
        End Get

        Set(ByVal value As Boolean)
            _Connected = value
        End Set

    End Property


    ''' <summary>
    ''' Connects synchronously and starts the reader before Connected is set to True. A
    ''' SocketException shows a message chosen from its error code and leaves Connected False. Other
    ''' exceptions propagate, including a parse failure of the address, which happens outside the
    ''' Try.
    ''' </summary>
    Public Sub New()
        Dim tcpIP As IPAddress
        'Create MyNetWorkCLient
        tcpIP = Net.IPAddress.Parse(MYIPADDRESS)
        Try
            MainClient.Connect(tcpIP, PORT_NUM)
            ReadThread = New Thread(New ThreadStart(AddressOf ReadThreadProc))
            Reading = True
            ReadThread.Start()
            Connected = True
        Catch ex As SocketException
            Select Case ex.ErrorCode
                Case SocketError.MessageSize
                    MsgBox(My.Resources.ErrServerErr1, MsgBoxStyle.Exclamation)
                Case SocketError.TimedOut
                    MsgBox(My.Resources.InfServer & [Global].Settings.GetString(SettingKeys.IpAddress) & " on port: " & [Global].Settings.GetString(SettingKeys.PortNumber) & " unreachable!", MsgBoxStyle.Exclamation)
                Case SocketError.ConnectionRefused
                    MsgBox(My.Resources.ErrServerErr2, MsgBoxStyle.Exclamation)
                Case SocketError.HostNotFound
                    MsgBox(My.Resources.ErrServerErr3, MsgBoxStyle.Exclamation)
                Case SocketError.HostUnreachable
                    MsgBox(My.Resources.ErrServerErr4, MsgBoxStyle.Exclamation)
                Case Else
                    MsgBox(My.Resources.ErrServerErr5 & ex.ErrorCode)
            End Select
            Connected = False
        End Try
    End Sub

    Public Event LineReceived(ByVal sender As UserConnection, ByVal Data As String)
    ''' <summary>
    ''' Checks DataAvailable about every millisecond and appends each read to streamRead. After
    ''' every read it tests the whole accumulated buffer for the terminator, then waits 2 seconds
    ''' and hands the message on. LeaveBuilding ends the loop through Close.
    ''' </summary>
    Private Sub ReadThreadProc()
        Dim readbytes() As Byte
        Dim numread As Integer
        Try
            Dim MyNetworkStream As NetworkStream = MainClient.GetStream()

            While Reading = True
                If LeaveBuilding Then
                    Close()
                    Exit Sub
                End If
                If MyNetworkStream.DataAvailable Then

                    Try
                        ReDim readbytes(READ_BUFFER_SIZE)

                        ' Read may return only part of a message, which is why bytes are collected
                        ' until the terminator is seen.
                        numread = MyNetworkStream.Read(readbytes, 0, READ_BUFFER_SIZE)
                        If numread > 0 Then
                            MyByteCounter += numread
                            streamRead.Write(readbytes, 0, numread)
                            If CheckForTerminator(streamRead.ToArray()) Then
                                Thread.Sleep(2000)
                                ProcessSocketCommand()
                            End If
                        Else
                            ' Zero bytes from Read means the remote side closed. Close clears
                            ' Reading, so the loop exits.
                            Close()
                            Connected = False
                        End If
                    Catch ex As Exception
                        ' A failed read is reported, but the loop keeps running while Reading is
                        ' True.
                        RaiseEvent UserConnError(Me,
                                                 My.Resources.ErrUnexpDiscon)
                    End Try
                End If
                Thread.Sleep(1)
            End While
            MyNetworkStream = Nothing
        Catch ex As SocketException
            RaiseEvent UserConnError(Me, My.Resources.ErrConnError)
        End Try
    End Sub

    Public Event UserConnError(ByVal sender As UserConnection, ByVal Data As String)

    'SendData/SendConChecker legt de speciale Terminator <data_end> aan

    Public Sub SendData(ByVal Data As String)
        ' Appends Terminator, encodes the whole message as UTF-8 and starts an asynchronous write.
        ' Locking the stream object also serializes this with the EndWrite callback. Any
        ' exception, such as after Close has set MainClient to Nothing, marks the connection down
        ' and raises UserConnError.
        Try
            Dim NetworkStream As NetworkStream = MainClient.GetStream
            Monitor.Enter(NetworkStream)
            Try

                If MainClient.GetStream.CanWrite = True Then
                    Dim SendBytes() As Byte = Encoding.UTF8.GetBytes(Data & Terminator)
                    MainClient.GetStream.BeginWrite(SendBytes, 0, SendBytes.Length, AddressOf MyStreamWriterCallBack, Nothing)
                End If
            Finally
                Monitor.Exit(NetworkStream)
            End Try
        Catch ex As Exception
            Connected = False
            RaiseEvent UserConnError(Me, My.Resources.ErrConnError)
        End Try
    End Sub


    ''' <summary>
    ''' Frames and sends like SendData, but changes no state and raises no event. True means only
    ''' that the write was started, not that it was delivered.
    ''' </summary>
    Public Function SendConChecker(ByVal Data As String) As Boolean
        Try
            Dim NetworkStream As NetworkStream = MainClient.GetStream
            Monitor.Enter(NetworkStream)
            Try
                If MainClient.GetStream.CanWrite = True Then
                    Dim SendBytes() As Byte = Encoding.UTF8.GetBytes(Data & Terminator)
                    MainClient.GetStream.BeginWrite(SendBytes, 0, SendBytes.Length, AddressOf MyStreamWriterCallBack, Nothing)
                End If
            Finally
                Monitor.Exit(NetworkStream)
            End Try
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs when an asynchronous write ends. EndWrite raises any write error, which then marks the
    ''' connection down.
    ''' </summary>
    Private Sub MyStreamWriterCallBack(ByVal ar As IAsyncResult)
        Try
            Dim NetworkStream As NetworkStream = MainClient.GetStream
            Monitor.Enter(NetworkStream)
            Try
                MainClient.GetStream.EndWrite(ar)
            Finally
                Monitor.Exit(NetworkStream)
            End Try
        Catch ex As Exception
            Connected = False
            RaiseEvent UserConnError(Me, My.Resources.ErrConnError)
        End Try
    End Sub

    ''' <summary>
    ''' Assumes the buffer ends with the terminator and that its character count equals its byte
    ''' count. With 20 bytes held and a 10-character terminator, the length and counter drop to 10
    ''' and those 10 bytes are decoded. Both are then reset for the next message.
    ''' </summary>
    Public Sub ProcessSocketCommand()
        'Temporary copy of stream data
        Dim tmpstring As String
        Try
            'Remove terminator
            streamRead.SetLength(streamRead.Length - Terminator.Length)
            MyByteCounter -= Terminator.Length()

            'Place stream pointer at begin of stream
            streamRead.Position = 0
            'Get stream byte array
            Dim tmpStreamArray() As Byte = streamRead.ToArray()
            'Get data string from stream
            tmpstring = System.Text.Encoding.UTF8.GetString(tmpStreamArray, 0, MyByteCounter)
            'Reset stream
            streamRead.SetLength(0)
            MyByteCounter = 0
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Try
            Dim MyInData() As String
            MyInData = tmpstring.Split("|")
            ' Listeners receive the whole decoded string.
            RaiseEvent LineReceived(Me, tmpstring)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Clears Reading and waits 100 ms so the reader loop can notice before the client is closed.
    ''' MainClient is then set to Nothing, so a second call does nothing.
    ''' </summary>
    Public Sub Close()
        If Not MainClient Is Nothing Then
            Me.Reading = False
            Thread.Sleep(100)
            MainClient.Close()
            MainClient = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Each Poll waits 15 microseconds. Write-ready gives True, readable or error gives False. If
    ''' no check succeeds, the function reaches its end and returns the default, False.
    ''' </summary>
    Public Function PollServer() As Boolean
        If MainClient.Client.Poll(15, SelectMode.SelectWrite) = True Then
            Return True
        ElseIf MainClient.Client.Poll(15, SelectMode.SelectRead) = True Then
            Return False
        ElseIf MainClient.Client.Poll(15, SelectMode.SelectError) = True Then
            Return False
        End If
    End Function

End Class
