Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports CommunicationInterface

''' <summary>
''' The ports ClassScale drives: a TCP/UDP round trip, the RS-485 turn rule, the relay listener and
''' its client states.
''' </summary>
Public Class PortsTests

    ''' <summary>
    ''' Bytes received by a peer socket within Seconds, as text.
    ''' </summary>
    Private Shared Function ReceiveText(ByVal Peer As Socket, ByVal Expected As Integer, Optional ByVal Seconds As Double = 3) As String
        ' Polls instead of blocking, so a missing reply fails the assert after Seconds and does
        ' not hang the test. It stops at Expected characters and may return fewer.
        Dim Text As New StringBuilder
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        While Text.Length < Expected AndAlso Now < Deadline
            If Peer.Available > 0 Then
                Dim Buffer(Peer.Available - 1) As Byte
                ' Receive can return fewer bytes than Available reported, so only the returned
                ' count is decoded; with ASCII, one byte is one character.
                Text.Append(Encoding.ASCII.GetString(Buffer, 0, Peer.Receive(Buffer)))
            Else
                Threading.Thread.Sleep(10)
            End If
        End While
        Return Text.ToString
    End Function

    ''' <summary>
    ''' Keeps appending Port.Read output until the text ends with Expected or 3 seconds pass, so an
    ''' answer split over several reads is joined.
    ''' </summary>
    Private Shared Function ReadUntil(ByVal Port As InterfacePort, ByVal Expected As String) As String
        Dim Text As String = ""
        Dim Deadline As Date = Now.AddSeconds(3)
        While Not Text.EndsWith(Expected) AndAlso Now < Deadline
            Text &= Port.Read
            Threading.Thread.Sleep(10)
        End While
        Return Text
    End Function

    <Fact>
    Public Sub TcpPort_SendsFramesAsBuilt_ReadTakesWhatArrivedWithoutWaiting()
        ' Each test uses its own loopback port, 47201 to 47204, so tests do not collide.
        Dim Server As New TcpListener(IPAddress.Loopback, 47201)
        Server.Start()
        Dim Port As New ClassTCPCommunication("127.0.0.1", "47201", False, "", "")
        Dim Events As New List(Of String)
        AddHandler Port.GotConnection, Sub(c) Events.Add("connected")
        AddHandler Port.GotDisconnection, Sub(c) Events.Add("disconnected")
        Try
            ' The listener's backlog takes the connection, so Connect can finish before
            ' AcceptSocket runs.
            Assert.True(Port.Connect(""))
            Using Peer As Socket = Server.AcceptSocket()
                Port.WriteBytes(Encoding.ASCII.GetBytes("READ" & vbCr))
                ' Six bytes is READ plus the carriage return, and the wait is limited to one
                ' second.
                Assert.Equal("READ" & vbCr, ReceiveText(Peer, 6, 1))

                ' With nothing received, Read must return an empty string within 100 ms instead of
                ' waiting for data.
                Dim Watch As Stopwatch = Stopwatch.StartNew()
                Assert.Equal("", Port.Read)
                Assert.True(Watch.ElapsedMilliseconds < 100)

                ' The answer arrives in two pieces 100 ms apart; ReadUntil must join them into one
                ' frame.
                Peer.Send(Encoding.ASCII.GetBytes("+0012."))
                Threading.Thread.Sleep(100)
                Peer.Send(Encoding.ASCII.GetBytes("500 kg" & vbCr))
                Assert.Equal("+0012.500 kg" & vbCr, ReadUntil(Port, vbCr))
            End Using
            Assert.True(Port.Disconnect(""))
            Assert.Equal(ClassScale.CommunicationStatus.Disconnected, Port.CommunicationStatus)
            ' Each event is expected once, in connect-then-disconnect order.
            Assert.Equal({"connected", "disconnected"}, Events)
        Finally
            Server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub UdpPort_RoundTrip()
        ' The UdpClient bound to 47202 plays the scale.
        Using Peer As New UdpClient(New IPEndPoint(IPAddress.Loopback, 47202))
            Dim Port As New ClassUDPCommunication("127.0.0.1", 47202)
            Assert.True(Port.Connect(""))
            Port.WriteBytes(Encoding.ASCII.GetBytes("READ" & vbCr))
            Dim From As New IPEndPoint(IPAddress.Any, 0)
            ' Receive blocks for at most 2 seconds and then throws, which fails the test.
            Peer.Client.ReceiveTimeout = 2000
            Assert.Equal("READ" & vbCr, Encoding.ASCII.GetString(Peer.Receive(From)))
            ' Three bytes, OK plus the carriage return, go back to the endpoint the request came
            ' from.
            Peer.Send(Encoding.ASCII.GetBytes("OK" & vbCr), 3, From)
            Assert.Equal("OK" & vbCr, ReadUntil(Port, vbCr))
            Port.Disconnect("")
        End Using
    End Sub

    ''' <summary>
    ''' Two scales on one TCP line: one socket; a frame sent while the other scale waits is held and
    ''' its scale paused; each release hands the line on, and only the owner reads.
    ''' </summary>
    <Fact>
    Public Sub Rs485_OneLine_OwnerPausesOthers_TurnsPass()
        Dim Server As New TcpListener(IPAddress.Loopback, 47203)
        Server.Start()
        Dim First As New Class485Communication("01", "127.0.0.1", "47203", False, "", "")
        Dim Second As New Class485Communication("02", "127.0.0.1", "47203", False, "", "")
        Dim Freezes As New List(Of String)
        AddHandler First.ChangeFreeze, Sub(f) Freezes.Add("01" & f.ToString)
        AddHandler Second.ChangeFreeze, Sub(f) Freezes.Add("02" & f.ToString)
        Try
            Assert.True(First.Connect(""))
            Assert.True(Second.Connect(""))
            Using Peer As Socket = Server.AcceptSocket()
                ' Nothing is pending after the first accept, so both addresses are expected to
                ' share one TCP connection.
                Assert.False(Server.Pending())

                ' First takes the line, so Second's frame is held and only Second is paused
                ' (02True).
                First.WriteBytes(Encoding.ASCII.GetBytes("01A"))
                Second.WriteBytes(Encoding.ASCII.GetBytes("02B"))
                Assert.Equal("01A", ReceiveText(Peer, 3))
                Assert.Equal({"02True"}, Freezes)

                Peer.Send(Encoding.ASCII.GetBytes("01a"))
                Threading.Thread.Sleep(100)
                ' The answer belongs to the owner: Second reads nothing while First gets 01a.
                Assert.Equal("", Second.Read)
                Assert.Equal("01a", ReadUntil(First, "01a"))

                ' After First releases the line, its next frame waits while the held 02B goes out.
                ' ManageTimeout on Second then hands the line back and 01C is sent. The expected
                ' pause order is 01 paused, 02 resumed, 02 paused, 01 resumed.
                First.CompletedAnswer()
                First.WriteBytes(Encoding.ASCII.GetBytes("01C"))
                Assert.Equal("02B", ReceiveText(Peer, 3))
                Second.ManageTimeout()
                Assert.Equal("01C", ReceiveText(Peer, 3))
                Assert.Equal({"02True", "01True", "02False", "02True", "01False"}, Freezes)
            End Using
        Finally
            ' Runs even when an assert fails, so no socket stays open for the next run.
            Common.DisconnectScale(First)
            Common.DisconnectScale(Second)
            Server.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' The listener splits client data at the receiving suffix, answers with the terminator, and
    ''' the client queue follows each client's UPDATE state.
    ''' </summary>
    <Fact>
    Public Sub Listener_RelaysCommandsAndAnswers_ClientQueueKeepsStates()
        Dim Listener As New ClassTCPListener
        Dim Commands As New List(Of String)
        Dim Sender As Socket = Nothing
        Dim OnLine As Boolean = False
        AddHandler Listener.OnLine, Sub() OnLine = True
        AddHandler Listener.OffLine, Sub() OnLine = False
        ' Keeps the socket of the client that sent the last command, for SendAnswer below.
        AddHandler Listener.GotCommand, Sub(Client, Command)
                                            SyncLock Commands
                                                Sender = Client
                                                Commands.Add(Command)
                                            End SyncLock
                                        End Sub
        ' Commands are expected to be split at vbCr and answers to end with vbLf.
        Assert.True(Listener.StartListen("127.0.0.1", 47204, 2, vbLf, vbCr))
        Assert.True(OnLine)
        Try
            Using Remote As New TcpClient("127.0.0.1", 47204), Other As New TcpClient("127.0.0.1", 47204)
                ' UPDATE is split across two sends; the partial UPD must be kept until the
                ' carriage return arrives.
                Remote.Client.Send(Encoding.ASCII.GetBytes("VER" & vbCr & "UPD"))
                Remote.Client.Send(Encoding.ASCII.GetBytes("ATE" & vbCr))
                Dim Deadline As Date = Now.AddSeconds(3)
                While Commands.Count < 2 AndAlso Now < Deadline
                    ' DoEvents lets queued window messages be handled while the loop waits.
                    Application.DoEvents()
                    Threading.Thread.Sleep(10)
                End While
                Assert.Equal({"VER", "UPDATE"}, Commands)

                Listener.SendAnswer(Sender, "<Answer>1</Answer>")
                ' 19 is the 18 characters of the answer plus the line feed.
                Assert.Equal("<Answer>1</Answer>" & vbLf, ReceiveText(Remote.Client, 19))

                Dim Queue As New ClassClientQueue
                ' A client that was never added reports Normal.
                Assert.Equal(ClassClientInQueue.ClientState.Normal, Queue.GetFlag(Sender))
                Queue.AddClient(Sender, "UPDATE", ClassClientQueue.State.ReceivedAnswer)
                Queue.AddClient(Other.Client, "UPDATE", ClassClientQueue.State.Normal)
                ' Adding Sender again is expected to replace its state, not add an entry, so the
                ' queue holds 2 clients.
                Queue.AddClient(Sender, "UPDATE", ClassClientQueue.State.IsWaiting)
                Assert.Equal(ClassClientInQueue.ClientState.IsWaiting, Queue.GetFlag(Sender))
                Assert.Equal(ClassClientInQueue.ClientState.Normal, Queue.GetFlag(Other.Client))
                Assert.Equal(2, Queue.ClientQueue.Count)
            End Using
        Finally
            Listener.StopListen()
        End Try
        ' StopListen is expected to raise OffLine.
        Assert.False(OnLine)
    End Sub

End Class
