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
    Public Sub LangThenRelf_SwitchTheCodePage()
        Dim Sim As Simulator = StartSimulator(Sub(s)
                                                  s.TcpPort = 47411
                                                  s.Language = "PL"
                                              End Sub)
        Dim Rec As New ScalesRecorder
        Dim Sc As ClassScale = LoadScale(SaveScale("HSLang", Sub(u)
                                                                  u.TCPPort = "47411"
                                                                  u.CodePage = -1
                                                              End Sub), Rec.Scales)
        Try
            Assert.Equal(-1, Sc.CodePage)
            Sc.Go()
            Assert.True(WaitFor(Function() Sc.CodePage = 1250), "code page " & Sc.CodePage)
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ExpertMode_LoadsItsParserFromItsFile()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47412)
        Dim Rec As New ScalesRecorder
        Dim ParserFile As String = Path.Combine(ConfigFolder, "HSExpertParser.xml")
        Dim Shipped As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Configuration", "ComConfig", "Parsers", "SIM100.xml")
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
        AddHandler Sc.GotRawData, Sub(ByRef RawData As String, isFinish As Boolean)
                                      If isFinish Then Raw.Add(RawData)
                                  End Sub
        Server.Start()
        Try
            Sc.Go()
            Assert.True(WaitFor(Function() Server.Pending))
            Using Pushing As TcpClient = Server.AcceptTcpClient
                Dim Frame() As Byte = Encoding.ASCII.GetBytes("ST,GS,+0001.000,kg" & vbCr)
                Pushing.GetStream.Write(Frame, 0, Frame.Length)
                Assert.True(WaitFor(Function() Raw.Count > 0))
                Assert.Equal("ST,GS,+0001.000,kg", Raw(0))
                Assert.Equal("ST,GS,+0001.000,kg", Rec.Data.Last.Item3(0))
            End Using
        Finally
            Sc.Disconnect("")
            Server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub RelayListener_AnswersRemoteCommandsAsXml_UpdateGetsTheLastAnswer()
        ' The listener started from the menu (StartListener) on an expert-mode scale: remote
        ' commands then reach the scale.
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47414)
        Dim Rec As New ScalesRecorder
        Dim ParserFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Configuration", "ComConfig", "Parsers", "SIM100.xml")
        Dim Sc As ClassScale = LoadScale(SaveScale("HSRelay", Sub(u)
                                                                   u.TCPPort = "47414"
                                                                   u.ExpertMode = True
                                                                   u.ParserXMLFile = ParserFile
                                                                   u.ListenerUseListener = True
                                                                   u.ListenerIPAddress = "127.0.0.1"
                                                                   u.ListenerTCPPort = 47415
                                                                   u.ListenerPendingConnectionQueueLenght = 2
                                                               End Sub), Rec.Scales)
        Try
            Sc.Go()
            Assert.True(WaitFor(Function() Rec.DataOf(Sc, "READ").Count > 0))
            Assert.True(Sc.StartListener(Sc.ListenerIPAddress, Sc.ListenerTCPPort, Sc.ListenerPendingConnectionQueueLenght, Sc.ReceivingSuffix, Sc.CommandTerminator))
            Using Remote As New TcpClient("127.0.0.1", 47415)
                ' While the scale is in timeout a remote command gets no reply, so it is asked again.
                Dim Answer As String = AskTcp(Remote, "VER")
                If Answer = "" Then Answer = AskTcp(Remote, "VER")
                Assert.Contains("<Command CommandName='VER'>", Answer)
                Assert.Contains("<Answer>VER,SIM100,1.02</Answer>", Answer)
                Assert.Contains("<Type>SIM100</Type>", Answer)

                Answer = AskTcp(Remote, "UPDATE")
                Assert.Contains("<Command CommandName=", Answer)
                Assert.Contains("<Display>", Answer)
            End Using
        Finally
            Sc.StopListen()
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub LogOn_WritesTxAndRxLines()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47416)
        Dim Rec As New ScalesRecorder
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
            Sc.Disconnect("")
            Dim Log As String = File.ReadAllText(LogName)
            Assert.Contains("Tx: READ<CR>", Log)
            Assert.Contains("Rx: ", Log)
            Assert.Contains("Rx Complete Command(READ): ", Log)
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

End Class
