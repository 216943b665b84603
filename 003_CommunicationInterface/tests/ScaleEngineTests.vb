Imports System.IO
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports CommunicationInterface
Imports ScaleSimulator

''' <summary>
''' What the engine job tests share: a scale configuration file written as the configuration dialog
''' saves it, the scale loaded from it as UCScales loads it, the collection's events recorded, and
''' a message pump (ClassScale runs on System.Windows.Forms.Timer).
''' </summary>
Friend Module ScaleTestSupport

    ''' <summary>
    ''' This is the default folder for SaveScale. Tests pass their own Folder only when the engine
    ''' has to find the file itself.
    ''' </summary>
    Friend ReadOnly ConfigFolder As String = Path.Combine(Path.GetTempPath(), "CommunicationInterfaceScaleTests")

    ''' <summary>
    ''' Writes a TCP scale at 127.0.0.1 (CR framing, 50 ms poll, 500 ms command timeout, code page
    ''' 1252) after Setup changes it, and returns the file.
    ''' </summary>
    Friend Function SaveScale(ByVal Name As String, Optional ByVal Setup As Action(Of UCCommunication) = Nothing, Optional ByVal Folder As String = Nothing) As String
        ' The values are set on the dialog control, and ClassDeSerConfiguration reads them from
        ' it. That is why Setup has to run before the serializer is built.
        Dim Uc As New UCCommunication
        Dim Ser As ClassDeSerConfiguration = Nothing
        Dim FileName As String = Path.Combine(If(Folder, ConfigFolder), Name & ".xml")

        Uc.CommunicationMode = ClassScale.ComunicationMode.UseTCP
        Uc.IPAddress = "127.0.0.1"
        ' With an empty RS-485 address and empty prefixes, the scale is a plain point-to-point
        ' link framed only by CR in both directions.
        Uc.Address485 = ""
        Uc.SendingPrefix = ""
        Uc.ReceivingPrefix = ""
        Uc.SendingSuffix = vbCr
        Uc.ReceivingSuffix = vbCr
        Uc.TimerInterval = 50
        Uc.ConnectionTimeout = 1000
        Uc.CommunicationCommand = "READ"
        ' The command timeout is given as the string "500", unlike the numeric TimerInterval and
        ' ConnectionTimeout.
        Uc.CommunicationCommandTimeout = "500"
        Uc.CodePage = 1252
        ' Setup runs after the defaults, so a test changes only what it names. Every other setting
        ' keeps the values above.
        If Setup IsNot Nothing Then Setup(Uc)

        Ser = New ClassDeSerConfiguration(Uc)
        ' The description is Name, the same as the file name. Tests and the recorder find scales
        ' by this description.
        Ser.Description = Name
        Ser.SerializeConfig(FileName)
        Return FileName
    End Function

    ''' <summary>
    ''' Loads the scale into the collection and gives it its list row, as UCScales.LoadScale does.
    ''' </summary>
    Friend Function LoadScale(ByVal FileName As String, ByVal Scales As ClassScales) As ClassScale
        ' Only the scale itself comes from the collection. The list row and the Collector link are
        ' added by hand below.
        Dim Sc As ClassScale = Scales.LoadScale(FileName, False)
        ' The row holds the description and six empty sub-items, seven columns in all.
        Dim Item As New ListViewItem(Sc.Description)
        For i As Integer = 1 To 6
            Item.SubItems.Add("")
        Next
        ' Tcp_ScaleWithoutListRow_GetsItsParser sets only this link and no ListItem, to show the
        ' parser does not depend on the row.
        Sc.Collector = Scales
        Sc.ListItem = Item
        Return Sc
    End Function

    ''' <summary>
    ''' Pumps messages until Done or the deadline; returns Done().
    ''' </summary>
    Friend Function WaitFor(ByVal Done As Func(Of Boolean), Optional ByVal Seconds As Double = 5) As Boolean
        ' The deadline is wall-clock time. With the default 5 s and a 10 ms sleep, the loop runs
        ' about 500 rounds, and DoEvents lets form timers and their handlers run on this thread.
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        While Not Done() AndAlso Now < Deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        ' Done is checked once more after the loop, so a condition met right at the deadline still
        ' counts. Calls like WaitFor(Function() False, 0.3) use this only as a sleep that keeps
        ' messages pumping.
        Return Done()
    End Function

    Friend Function StartSimulator(Optional ByVal Setup As Action(Of Simulator) = Nothing) As Simulator
        ' CR in both directions matches the sending and receiving suffix SaveScale writes.
        Dim Sim As New Simulator With {.CommandSuffix = vbCr, .AnswerSuffix = vbCr}
        If Setup IsNot Nothing Then Setup(Sim)
        ' Start comes after Setup, because ports, addresses and options must be in place before
        ' the simulator opens them.
        Sim.Start()
        Return Sim
    End Function

    ''' <summary>
    ''' A socat null-modem pair Name &lt;-&gt; Name & "b" in the working folder.
    ''' </summary>
    Friend Function StartSerialPair(ByVal Name As String) As Process
        ' Old links are deleted first, so the wait below only sees links this socat has created.
        File.Delete(Name)
        File.Delete(Name & "b")
        ' socat opens two pseudo-terminals joined to each other, linked as Name and Name & "b".
        ' With raw,echo=0, bytes pass through unchanged and nothing is echoed back.
        Dim Socat As Process = Process.Start(New ProcessStartInfo("socat", "pty,link=" & Name & ",raw,echo=0 pty,link=" & Name & "b,raw,echo=0") With {.UseShellExecute = False})
        ' The result is not checked. The wait only gives socat up to 5 s to create both links.
        WaitFor(Function() File.Exists(Name) AndAlso File.Exists(Name & "b"))
        Return Socat
    End Function

    ''' <summary>
    ''' Sends Command (CR-terminated) to a TCP server and returns what arrives within Seconds.
    ''' </summary>
    Friend Function AskTcp(ByVal Client As TcpClient, ByVal Command As String, Optional ByVal Seconds As Double = 3) As String
        Dim Stream As NetworkStream = Client.GetStream
        ' The command is sent as ASCII with a CR appended, the framing the relay listener reads.
        Dim Data() As Byte = Encoding.ASCII.GetBytes(Command & vbCr)
        Dim Answer As New StringBuilder
        Stream.Write(Data, 0, Data.Length)
        ' Reading stops at ">" (end of an XML reply) or at CR. If neither arrives within Seconds,
        ' whatever was gathered is returned, and that is "" when nothing came, which the relay
        ' test uses to retry.
        WaitFor(Function()
                    While Stream.DataAvailable
                        Dim Buffer(4095) As Byte
                        ' Only the byte count Read returns is decoded, so leftover zeros in the
                        ' 4096-byte buffer never reach the answer.
                        Answer.Append(Encoding.ASCII.GetString(Buffer, 0, Stream.Read(Buffer, 0, Buffer.Length)))
                    End While
                    Return Answer.ToString.EndsWith(">") OrElse Answer.ToString.EndsWith(vbCr)
                End Function, Seconds)
        Return Answer.ToString
    End Function
End Module

''' <summary>
''' Records what a ClassScales raises.
''' </summary>
Friend Class ScalesRecorder
    ''' <summary>
    ''' WithEvents binds the Handles clauses below to this collection. Tests must load their scales
    ''' into Rec.Scales for the counts to see them.
    ''' </summary>
    Public WithEvents Scales As New ClassScales
    ''' <summary>
    ''' Each entry holds the scale, the command name and the parsed value array.
    ''' </summary>
    Public ReadOnly Data As New List(Of Tuple(Of ClassScale, String, String()))
    Public Timeouts As Integer = 0
    Public Disconnections As Integer = 0
    Public Parsers As Integer = 0
    Public ConnectionErrors As Integer = 0

    Public Function DataOf(ByVal Scale As ClassScale, ByVal Command As String) As List(Of String())
        ' The query and OnData lock the same list, so a query never enumerates while an entry is
        ' being added. ToList hands back a copy the caller can count without the lock.
        SyncLock Data
            ' Scales are matched by reference, so two scales with equal settings are still told
            ' apart.
            Return Data.Where(Function(d) d.Item1 Is Scale AndAlso d.Item2 = Command).Select(Function(d) d.Item3).ToList
        End SyncLock
    End Function

    ''' <summary>
    ''' Only XMLValueArray is kept. Value and Parser are not recorded.
    ''' </summary>
    Private Sub OnData(ByVal Item As ClassScale, ByVal CommandName As String, ByVal Value As String, ByVal XMLValueArray() As String, ByVal Parser As ClassParser) Handles Scales.GotScaleData
        SyncLock Data
            Data.Add(Tuple.Create(Item, CommandName, XMLValueArray))
        End SyncLock
    End Sub
    Private Sub OnTimeout(ByVal Scale As ClassScale, ByVal command As String) Handles Scales.GotTimeout
        Timeouts += 1
    End Sub
    Private Sub OnDisconnection(ByVal Scale As ClassScale) Handles Scales.GotDisconnection
        Disconnections += 1
    End Sub
    Private Sub OnConnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String) Handles Scales.GotConnectionError
        ConnectionErrors += 1
    End Sub
    Private Sub OnParser(ByVal Scale As ClassScale) Handles Scales.GotParser
        Parsers += 1
    End Sub
End Class

''' <summary>
''' Go over each link: VER builds the parser, polling READ gives parsed weights through GotAnswer and
''' the collection's GotScaleData; Disconnect stops; a lost scale times out, disconnects and is
''' reconnected.
''' </summary>
<Collection("ScaleEngine")>
Public Class ScaleEngineTests

    ''' <summary>
    ''' Asserts the READ data of a scale parsed by the SIM100 definition: [2] status, [4] weight, [5] unit.
    ''' </summary>
    Private Shared Sub AssertParsedWeights(ByVal Rec As ScalesRecorder, ByVal Sc As ClassScale)
        ' At least three READ entries are required, so repeated polling is proven, not a single
        ' answer. The checks then use the last one.
        Assert.True(WaitFor(Function() Rec.DataOf(Sc, "READ").Count >= 3), "no READ data from " & Sc.Description)
        Dim Values() As String = Rec.DataOf(Sc, "READ").Last
        Assert.Equal("SIM100", Sc.Parser.ScaleType)
        Assert.Contains(Values(2), {"ST", "US"})
        ' The pattern is a sign, four digits, a point and three decimals, for example "+0001.000".
        Assert.Matches("^[+-]\d{4}\.\d{3}$", Values(4))
        Assert.Equal("kg", Values(5))
        ' [1] is the weight joined with its unit, for example "+0001.000 kg".
        Assert.Equal(Values(4) & " kg", Values(1))
    End Sub

    <Fact>
    Public Sub Tcp_GoPollsParsedWeights_DisconnectStops()
        ' Each test uses its own port, so no scale can reach another test's simulator.
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47401)
        Dim Rec As New ScalesRecorder
        Dim Sc As ClassScale = LoadScale(SaveScale("HSTcp", Sub(u) u.TCPPort = "47401"), Rec.Scales)
        Dim Answers As Integer = 0
        ' GotAnswer is the scale's own event, counted apart from the collection's GotScaleData.
        AddHandler Sc.GotAnswer, Sub(s, c, a, p) Answers += 1
        Try
            Sc.Go()
            AssertParsedWeights(Rec, Sc)
            Assert.True(Answers >= 3)

            ' The 0.3 s pump lets frames already under way arrive. After that, a further 0.7 s
            ' must add no data at all.
            Assert.True(Sc.Disconnect(""))
            WaitFor(Function() False, 0.3)
            Dim Count As Integer = Rec.Data.Count
            WaitFor(Function() False, 0.7)
            Assert.Equal(Count, Rec.Data.Count)
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub Tcp_ScaleWithoutListRow_GetsItsParser()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47406)
        Dim Rec As New ScalesRecorder
        ' This bypasses LoadScale on purpose, so the scale has a Collector but no ListItem.
        Dim Sc As ClassScale = Rec.Scales.LoadScale(SaveScale("HSNoRow", Sub(u) u.TCPPort = "47406"), False)
        Sc.Collector = Rec.Scales
        Try
            Sc.Go()
            AssertParsedWeights(Rec, Sc)
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub Tcp_LostScale_TimesOutThenDisconnectsAndReconnects()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47402)
        Dim Rec As New ScalesRecorder
        Dim Sc As ClassScale = LoadScale(SaveScale("HSLost", Sub(u) u.TCPPort = "47402"), Rec.Scales)
        Try
            Sc.Go()
            Assert.True(WaitFor(Function() Rec.DataOf(Sc, "READ").Count > 0))
            ' Once the simulator stops, the 500 ms command timeout fires first. The scale is then
            ' reported disconnected, and its reconnect attempts fail with connection errors while
            ' nothing listens.
            Sim.Stop()
            Assert.True(WaitFor(Function() Rec.Timeouts > 0, 3), "no timeout")
            Assert.True(WaitFor(Function() Rec.Disconnections > 0, 15), "no disconnection")
            Assert.True(WaitFor(Function() Rec.ConnectionErrors > 0, 3), "no reconnect attempt")
            ' Data is cleared, so the final wait only counts READ frames that arrive after the
            ' simulator is back on the same port.
            Rec.Data.Clear()
            Sim = StartSimulator(Sub(s) s.TcpPort = 47402)
            Assert.True(WaitFor(Function() Rec.DataOf(Sc, "READ").Count > 0, 15), "not reconnected")
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub Udp_GoPollsParsedWeights()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.UdpPort = 47403)
        Dim Rec As New ScalesRecorder
        Dim Sc As ClassScale = LoadScale(SaveScale("HSUdp", Sub(u)
                                                                 u.CommunicationMode = ClassScale.ComunicationMode.UseUDP
                                                                 u.TCPPort = "47403"
                                                             End Sub), Rec.Scales)
        Try
            Sc.Go()
            AssertParsedWeights(Rec, Sc)
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Serial_GoPollsParsedWeights(ByVal KernelAPI As Boolean)
        ' socat joins COM41 to COM41b. The scale opens COM41 and the simulator opens COM41b.
        Dim Socat As Process = StartSerialPair("COM41")
        Dim Sim As Simulator = Nothing
        Dim Rec As New ScalesRecorder
        Dim Sc As ClassScale = LoadScale(SaveScale("HSSerial", Sub(u)
                                                                    u.CommunicationMode = ClassScale.ComunicationMode.UseCOM
                                                                    u.Port = "COM41"
                                                                    u.Baudrate = 9600
                                                                    u.UseKernelAPI = KernelAPI
                                                                End Sub), Rec.Scales)
        Try
            ' The simulator is started inside Try, so socat is still killed if starting fails.
            Sim = StartSimulator(Sub(s) s.SerialPath = "COM41b")
            Sc.Go()
            AssertParsedWeights(Rec, Sc)
        Finally
            Sc.Disconnect("")
            If Sim IsNot Nothing Then Sim.Stop()
            ' WaitForExit makes sure socat has ended before the next case starts its own pair
            ' under the same names.
            Socat.Kill()
            Socat.WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub Rs485_TwoScalesAndASilentOneOnOneLine_EachGetsItsOwnAnswers_DisconnectStopsOnlyItsScale()
        ' One simulator answers addresses 01 and 02 on one TCP line. Three scales connect to it,
        ' and one of them (03) gets no answer.
        Dim Sim As Simulator = StartSimulator(Sub(s)
                                                  s.TcpPort = 47404
                                                  s.Addresses = {"01", "02"}
                                              End Sub)
        Dim Rec As New ScalesRecorder
        Dim First As ClassScale = LoadScale(SaveScale("HS485a", Sub(u)
                                                                    u.TCPPort = "47404"
                                                                    u.Address485 = "01"
                                                                End Sub), Rec.Scales)
        Dim Second As ClassScale = LoadScale(SaveScale("HS485b", Sub(u)
                                                                     u.TCPPort = "47404"
                                                                     u.Address485 = "02"
                                                                 End Sub), Rec.Scales)
        ' No scale answers 03: it keeps the line until each of its frames times out.
        Dim Silent As ClassScale = LoadScale(SaveScale("HS485c", Sub(u)
                                                                     u.TCPPort = "47404"
                                                                     u.Address485 = "03"
                                                                 End Sub), Rec.Scales)
        ' These per-scale counters leave out Silent's timeouts, which the recorder's total
        ' includes.
        Dim FirstTimeouts As Integer = 0
        Dim SecondTimeouts As Integer = 0
        Dim FirstDisconnections As Integer = 0
        AddHandler First.GotTimeout, Sub(s, c) FirstTimeouts += 1
        AddHandler Second.GotTimeout, Sub(s, c) SecondTimeouts += 1
        AddHandler First.GotDisconnection, Sub(s) FirstDisconnections += 1
        Try
            First.Go()
            Second.Go()
            Silent.Go()
            AssertParsedWeights(Rec, First)
            AssertParsedWeights(Rec, Second)

            ' Time spent frozen while 03 waits does not count toward the others' command timeout.
            FirstTimeouts = 0
            SecondTimeouts = 0
            Dim FirstCount As Integer = Rec.DataOf(First, "READ").Count
            Dim SecondCount As Integer = Rec.DataOf(Second, "READ").Count
            WaitFor(Function() False, 2)
            Assert.Equal(0, FirstTimeouts)
            Assert.Equal(0, SecondTimeouts)
            Assert.True(Rec.DataOf(First, "READ").Count >= FirstCount + 2)
            Assert.True(Rec.DataOf(Second, "READ").Count >= SecondCount + 2)

            ' Disconnecting 01 reports it once and stops 01 alone.
            Assert.True(First.Disconnect(""))
            WaitFor(Function() False, 0.3)
            FirstCount = Rec.DataOf(First, "READ").Count
            SecondCount = Rec.DataOf(Second, "READ").Count
            WaitFor(Function() False, 1.5)
            Assert.Equal(1, FirstDisconnections)
            Assert.Equal(0, FirstTimeouts)
            Assert.Equal(FirstCount, Rec.DataOf(First, "READ").Count)
            Assert.True(Rec.DataOf(Second, "READ").Count > SecondCount)
        Finally
            First.Disconnect("")
            Second.Disconnect("")
            Silent.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub Tcp_ChecksumFraming()
        ' Both the simulator and the scale add and check checksums.
        Dim Sim As Simulator = StartSimulator(Sub(s)
                                                  s.TcpPort = 47405
                                                  s.Checksum = True
                                              End Sub)
        Dim Rec As New ScalesRecorder
        Dim Sc As ClassScale = LoadScale(SaveScale("HSChecksum", Sub(u)
                                                                      u.TCPPort = "47405"
                                                                      u.Checksum = True
                                                                  End Sub), Rec.Scales)
        Try
            Sc.Go()
            ' A frame without its valid checksum gets ERR, and an answer whose checksum stayed on
            ' would fail the length check: parsed weights show both sides frame it.
            AssertParsedWeights(Rec, Sc)
        Finally
            Sc.Disconnect("")
            Sim.Stop()
        End Try
    End Sub

End Class
