Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' The relay server of a scale: remote clients connect over TCP and send commands, each ended by
''' the receiving suffix; SendAnswer writes an answer back ended by the command terminator. Text is
''' UTF-8, as the XML answers declare. Clients are served on background threads; GotCommand is
''' raised, in the order received, on the thread that called StartListen when it has a
''' synchronization context (the scale's timer thread), else on the client's thread.
''' </summary>
Friend Class ClassTCPListener

#Region " Events "
    Public Event GotCommand(ByVal Client As Socket, ByVal Command As String)
    Public Event OnLine()
    Public Event OffLine()
#End Region

#Region " Variables "
    Private _Listener As TcpListener = Nothing
    Private _Clients As New List(Of Socket)
    Private _CommandTerminator As String = String.Empty
    Private _ReceivingSuffix As String = String.Empty
    Private _Context As SynchronizationContext = Nothing
    Private _Enc As Encoding = Encoding.UTF8
#End Region

#Region " Methods "
    ''' <summary>
    ''' Listens on IPAddress:TCPPort (all addresses when IPAddress is empty). False when the
    ''' address or port cannot be taken.
    ''' </summary>
    Public Function StartListen(ByVal IPAddress As String, ByVal TCPPort As Integer, ByVal MaxPendingConnectionQueueLenght As Integer, ByVal CommandTerminator As String, ByVal ReceivingSuffix As String) As Boolean
        Try
            CloseAll()
            _CommandTerminator = CommandTerminator
            _ReceivingSuffix = ReceivingSuffix
            _Context = SynchronizationContext.Current

            Dim Address As Net.IPAddress = Net.IPAddress.Any
            If Not String.IsNullOrEmpty(IPAddress) Then
                Address = Net.IPAddress.Parse(IPAddress)
            End If
            Dim Listener As New TcpListener(Address, TCPPort)
            Listener.Start(Math.Max(1, MaxPendingConnectionQueueLenght))
            _Listener = Listener

            Dim AcceptThread As New Thread(Sub() AcceptClients(Listener))
            AcceptThread.IsBackground = True
            AcceptThread.Start()

            RaiseEvent OnLine()
            Return True
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            CloseAll()
            RaiseEvent OffLine()
            Return False
        End Try
    End Function

    Public Sub StopListen()
        CloseAll()
        RaiseEvent OffLine()
    End Sub

    ''' <summary>
    ''' Writes the answer to the client, adding the command terminator when it does not end with it.
    ''' </summary>
    Public Sub SendAnswer(ByVal Client As Socket, ByVal Answer As String)
        Try
            If Client Is Nothing OrElse Not Client.Connected Then Exit Sub
            Dim Text As String = Answer
            If Not String.IsNullOrEmpty(_CommandTerminator) AndAlso Not Text.EndsWith(_CommandTerminator) Then
                Text &= _CommandTerminator
            End If
            SyncLock Client
                Client.Send(_Enc.GetBytes(Text))
            End SyncLock
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    Private Sub CloseAll()
        If _Listener IsNot Nothing Then
            Try
                _Listener.Stop()
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            End Try
            _Listener = Nothing
        End If
        SyncLock _Clients
            For Each Client As Socket In _Clients
                Client.Close()
            Next
            _Clients.Clear()
        End SyncLock
    End Sub

    Private Sub AcceptClients(ByVal Listener As TcpListener)
        Try
            Do
                Dim Client As Socket = Listener.AcceptSocket()
                SyncLock _Clients
                    _Clients.Add(Client)
                End SyncLock
                Dim ClientThread As New Thread(Sub() ReceiveCommands(Client))
                ClientThread.IsBackground = True
                ClientThread.Start()
            Loop
        Catch ex As SocketException
            ' Stop ends the wait for a client.
        Catch ex As ObjectDisposedException
            ' Stop ends the wait for a client.
        End Try
    End Sub

    ''' <summary>
    ''' Splits what the client sends at the receiving suffix; with no suffix every read is one
    ''' command. Ends when the client closes.
    ''' </summary>
    Private Sub ReceiveCommands(ByVal Client As Socket)
        Dim Buffer(4095) As Byte
        Dim Chars(_Enc.GetMaxCharCount(Buffer.Length)) As Char
        Dim Decoder As Decoder = _Enc.GetDecoder()
        Dim Received As New StringBuilder
        Try
            Do
                Dim Count As Integer = Client.Receive(Buffer)
                If Count = 0 Then Exit Do
                Received.Append(Chars, 0, Decoder.GetChars(Buffer, 0, Count, Chars, 0))
                Dim Text As String = Received.ToString
                If String.IsNullOrEmpty(_ReceivingSuffix) Then
                    Received.Clear()
                    Notify(Client, Text)
                Else
                    Dim Position As Integer = Text.IndexOf(_ReceivingSuffix)
                    While Position <> -1
                        Notify(Client, Text.Substring(0, Position))
                        Text = Text.Substring(Position + _ReceivingSuffix.Length)
                        Position = Text.IndexOf(_ReceivingSuffix)
                    End While
                    Received.Clear()
                    Received.Append(Text)
                End If
            Loop
        Catch ex As SocketException
            ' The client went away.
        Catch ex As ObjectDisposedException
            ' StopListen closed the client.
        End Try
        SyncLock _Clients
            _Clients.Remove(Client)
        End SyncLock
        Client.Close()
    End Sub

    Private Sub Notify(ByVal Client As Socket, ByVal Command As String)
        If _Context IsNot Nothing Then
            _Context.Send(Sub(State) RaiseGotCommand(Client, Command), Nothing)
        Else
            RaiseGotCommand(Client, Command)
        End If
    End Sub

    Private Sub RaiseGotCommand(ByVal Client As Socket, ByVal Command As String)
        Try
            RaiseEvent GotCommand(Client, Command)
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub
#End Region

End Class
