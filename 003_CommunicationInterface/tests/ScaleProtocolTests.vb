Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports CommunicationInterface
Imports ScaleSimulator

''' <summary>
''' What ClassScale does on top of polling: code page from LANG/RELF, expert mode, listen-only mode,
''' the relay listener and the per-scale log.
''' </summary>
<Collection("ScaleEngine")>
Public Class ScaleProtocolTests

    <Fact>
    Public Sub LangThenRelf_SwitchTheCodePage_AlsoOnRs485()
        Dim Sim As Simulator = StartSimulator(Sub(s)
                                                  s.TcpPort = 47411
                                                  s.Language = "PL"
                                              End Sub)
        Dim Sim485 As Simulator = StartSimulator(Sub(s)
                                                     s.TcpPort = 47417
                                                     s.Addresses = {"07"}
                                                     s.Language = "RU"
                                                 End Sub)
        Dim Rec As New ScalesRecorder
        Dim Sc As ClassScale = LoadScale(SaveScale("HSLang", Sub(u)
                                                                  u.TCPPort = "47411"
                                                                  u.CodePage = -1
                                                              End Sub), Rec.Scales)
        Dim Sc485 As ClassScale = LoadScale(SaveScale("HSLang485", Sub(u)
                                                                        u.TCPPort = "47417"
                                                                        u.Address485 = "07"
                                                                        u.CodePage = -1
                                                                    End Sub), Rec.Scales)
        Try
            ' A code page of -1 in the file stays in place until the scale has asked its language.
            Assert.Equal(-1, Sc.CodePage)
            Sc.Go()
            Sc485.Go()
            Assert.True(WaitFor(Function() Sc.CodePage = 1250), "code page " & Sc.CodePage)
            ' The RELF answer of an RS-485 scale starts with its address.
            Assert.True(WaitFor(Function() Sc485.CodePage = 1251), "RS-485 code page " & Sc485.CodePage)
        Finally
            Sc.Disconnect("")
            Sc485.Disconnect("")
            Sim.Stop()
            Sim485.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ExpertMode_LoadsItsParserFromItsFile()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47412)
        Dim Rec As New ScalesRecorder
        Dim ParserFile As String = Path.Combine(ConfigFolder, "HSExpertParser.xml")
        Dim Shipped As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Configuration", "ComConfig", "Parsers", "SIM100.xml")
        ' The parser file is a copy of the shipped SIM100 definition with ScaleType renamed to
        ' EXPERT. Seeing EXPERT proves the parser came from ParserXMLFile, and the unchanged
        ' fields still give kg.
        File.WriteAllText(ParserFile, File.ReadAllText(Shipped).Replace("ScaleType=""SIM100""", "ScaleType=""EXPERT"""))
        Dim Sc As ClassScale = LoadScale(SaveScale("HSExpert", Sub(u)
                                                                    u.TCPPort = "47412"
                                                                    u.ExpertMode = True
                                                                    u.ParserXMLFile = ParserFile
                                                                End Sub), Rec.Scales)
        Try
            Sc.Go()
            Assert.True(WaitFor(Function() Rec.DataOf(Sc, "READ").Count > 0))
            Assert.Equal("EXPERT", Sc.Parser.ScaleType)
            Assert.Equal("kg", Rec.DataOf(Sc, "READ").Last()(5))
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ListenOnly_PassesRawFramesOn()
        ' The scale sends by itself: the test plays it, a TCP server that pushes one frame.
        Dim Server As New TcpListener(IPAddress.Loopback, 47413)
        Dim Rec As New ScalesRecorder
        Dim Raw As New List(Of String)
        Dim Sc As ClassScale = LoadScale(SaveScale("HSListen", Sub(u)
                                                                    u.TCPPort = "47413"
                                                                    u.OnlyListen = True
                                                                End Sub), Rec.Scales)
        ' Only finished frames (isFinish) are recorded, so partial raw data is left out.
        AddHandler Sc.GotRawData, Sub(ByRef RawData As String, isFinish As Boolean)
                                      If isFinish Then Raw.Add(RawData)
                                  End Sub
        Server.Start()
        Try
            Sc.Go()
            ' Pending turns true when the listen-only scale connects as a client. The test then
            ' accepts it and plays the scale.
            Assert.True(WaitFor(Function() Server.Pending))
            Using Pushing As TcpClient = Server.AcceptTcpClient
                ' The pushed frame ends in CR, the receiving suffix SaveScale writes. The asserts
                ' expect the frame without it.
                Dim Frame() As Byte = Encoding.ASCII.GetBytes("ST,GS,+0001.000,kg" & vbCr)
                Pushing.GetStream.Write(Frame, 0, Frame.Length)
                Assert.True(WaitFor(Function() Raw.Count > 0))
                Assert.Equal("ST,GS,+0001.000,kg", Raw(0))
                ' In listen-only mode the collection also gets the whole frame, as the first
                ' element of the value array.
                Assert.Equal("ST,GS,+0001.000,kg", Rec.Data.Last.Item3(0))
            End Using
        Finally
            Sc.Disconnect("")
            Server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub RelayListener_AnswersRemoteCommandsAsXml_UpdateGetsTheLastAnswer()
        ' A polling scale with "Enable server": Go starts the listener, and a remote command goes
        ' to the scale between two polls once the scale's own queue (VER) is empty.
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47414)
        Dim Rec As New ScalesRecorder
        Dim Sc As ClassScale = LoadScale(SaveScale("HSRelay", Sub(u)
                                                                   u.TCPPort = "47414"
                                                                   u.ListenerUseListener = True
                                                                   u.ListenerIPAddress = "127.0.0.1"
                                                                   u.ListenerTCPPort = 47415
                                                                   u.ListenerPendingConnectionQueueLenght = 2
                                                               End Sub), Rec.Scales)
        Try
            Sc.Go()
            Assert.True(WaitFor(Function() Rec.DataOf(Sc, "READ").Count > 0))
            ' The listener has to be OnLine once polling has produced data.
            Assert.Equal(ClassScale.CommunicationStatus.OnLine, Sc.ListenerState)
            Using Remote As New TcpClient("127.0.0.1", 47415)
                ' While the scale is in timeout a remote command gets no reply, so it is asked again.
                Dim Answer As String = AskTcp(Remote, "WREC")
                If Answer = "" Then Answer = AskTcp(Remote, "WREC")
                ' The reply is XML with single-quoted attributes. The WREC answer text starts with
                ' "WREC,000001,".
                Assert.Contains("<Command CommandName='WREC'>", Answer)
                Assert.Contains("<Answer>WREC,000001,", Answer)
                Assert.Contains("<Unit>kg</Unit>", Answer)

                ' Polling has to resume after the remote command before UPDATE is asked.
                Dim Polled As Integer = Rec.DataOf(Sc, "READ").Count
                Assert.True(WaitFor(Function() Rec.DataOf(Sc, "READ").Count > Polled), "polling stopped")
                ' UPDATE returns the last answer, including its Display element.
                Answer = AskTcp(Remote, "UPDATE")
                Assert.Contains("<Command CommandName=", Answer)
                Assert.Contains("<Display>", Answer)
            End Using
        Finally
            ' The listener is stopped in Finally along with the scale, so port 47415 is closed
            ' whether or not the asserts passed.
            Sc.StopListen()
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub LogOn_WritesTxAndRxLines()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47416)
        Dim Rec As New ScalesRecorder
        ' The log is expected in the Scales folder under the startup path, named after the scale's
        ' description with .txt. Deleting any old log first means the asserts only see this run.
        Dim LogFolder As String = Path.Combine(Application.StartupPath, "Configuration", "ComConfig", "Scales")
        Dim LogName As String = Path.Combine(LogFolder, "HSLog.txt")
        Directory.CreateDirectory(LogFolder)
        File.Delete(LogName)
        Dim Sc As ClassScale = LoadScale(SaveScale("HSLog", Sub(u)
                                                                 u.TCPPort = "47416"
                                                                 u.EnableLog = True
                                                             End Sub), Rec.Scales)
        Try
            Sc.Go()
            Assert.True(WaitFor(Function() Rec.DataOf(Sc, "READ").Count > 0))
            ' Disconnecting before reading stops polling, so no new lines are being added while
            ' the file is read.
            Sc.Disconnect("")
            Dim Log As String = File.ReadAllText(LogName)
            ' In the log, the CR terminator of a sent command is written as <CR>.
            Assert.Contains("Tx: READ<CR>", Log)
            Assert.Contains("Rx: ", Log)
            Assert.Contains("Rx Complete Command(READ): ", Log)
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

End Class
