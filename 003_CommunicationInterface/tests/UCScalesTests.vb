Imports System.IO
Imports System.Net.Sockets
Imports CommunicationInterface
Imports ScaleSimulator

''' <summary>
''' The jobs of the scales list as a user does them through UCScales: add, configure, delete,
''' connect and disconnect, listener, details, restart; and what the configuration dialog refuses.
''' Modal windows (the configuration dialog, message boxes) are answered by a DialogDriver from
''' inside their own message loop.
''' </summary>
<Collection("ScaleEngine")>
Public Class UCScalesTests

    ''' <summary>
    ''' The files live in Configuration/ComConfig/Scales beside the assembly that holds UCScales,
    ''' one "&lt;description&gt;.xml" per scale; the tests check and delete them there by
    ''' description.
    ''' </summary>
    Private Shared ReadOnly ScalesFolder As String = Path.Combine(Path.GetDirectoryName(GetType(UCScales).Assembly.Location), "Configuration", "ComConfig", "Scales")

#Region " Helpers "
    ''' <summary>
    ''' Answers the modal windows in turn: each step waits for the topmost visible configuration dialog or message box and
    ''' acts on it. MessageBoxes holds the message box texts seen.
    ''' </summary>
    Friend Class DialogDriver
        ''' <summary>
        ''' Steps run in the order they were passed, and each one is handed the window that was
        ''' found for it.
        ''' </summary>
        Private ReadOnly _Steps As New Queue(Of Action(Of Form))
        ''' <summary>
        ''' The text is recorded in the tick before the step runs, so it is kept even when the step
        ''' closes the box.
        ''' </summary>
        Public ReadOnly MessageBoxes As New List(Of String)

        ''' <summary>
        ''' The first timer starts here, so the driver must be created before the call that opens
        ''' the first modal window; the timer then ticks inside that window's message loop.
        ''' </summary>
        Public Sub New(ParamArray Steps() As Action(Of Form))
            For Each _Step As Action(Of Form) In Steps
                _Steps.Enqueue(_Step)
            Next
            Arm()
        End Sub

        Public ReadOnly Property Done As Boolean
            Get
                ' A step left over after the modal call returns means a window the test expected
                ' never appeared.
                Return _Steps.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' A new timer for each step: a step waits inside the modal loop it opens, and Mono does not
        ''' tick a timer again while its own Tick is running.
        ''' </summary>
        Private Sub Arm()
            Dim _Timer As New Timer With {.Interval = 100}
            AddHandler _Timer.Tick, Sub()
                                        ' LastOrDefault over OpenForms picks the most recently
                                        ' opened visible match, which is the topmost modal window.
                                        ' Hidden forms are skipped, so a dialog that is closing
                                        ' does not receive the next step. The message box is
                                        ' matched by its type name.
                                        Dim Top As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Visible AndAlso (TypeOf f Is FormConfiguration OrElse f.GetType.Name = "MessageBoxForm"))
                                        ' No matching window yet, so the timer ticks again 100 ms
                                        ' later.
                                        If Top Is Nothing Then Exit Sub
                                        ' The timer stops before the step runs so it cannot act on
                                        ' the same window twice. The next timer is armed before
                                        ' the step because a step such as pressing OK can open a
                                        ' message box and not return until that box closes.
                                        _Timer.Stop()
                                        Dim _Step As Action(Of Form) = _Steps.Dequeue()
                                        If _Steps.Count > 0 Then Arm()
                                        ' The private "msgbox_text" field holds the message; when
                                        ' the form has no such field, the caption is used instead.
                                        If Top.GetType.Name = "MessageBoxForm" Then MessageBoxes.Add(MessageText(Top))
                                        _Step(Top)
                                    End Sub
            _Timer.Start()
        End Sub

        Private Shared Function MessageText(ByVal Box As Form) As String
            Dim Field As Reflection.FieldInfo = Box.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Return If(Field Is Nothing, Box.Text, CStr(Field.GetValue(Box)))
        End Function
    End Class

    ''' <summary>
    ''' A step that fills the configuration dialog with a TCP scale at the simulator and presses OK.
    ''' </summary>
    Private Shared Function FillAndOK(ByVal Description As String, ByVal Port As Integer) As Action(Of Form)
        ' The cast means this step must meet a FormConfiguration; if a message box comes up in its
        ' place, an InvalidCastException is thrown.
        Return Sub(F As Form)
                   Dim Frm As FormConfiguration = CType(F, FormConfiguration)
                   ' Controls.Find with True also searches nested containers, and the (0) index
                   ' throws when no control has that name.
                   CType(Frm.Controls.Find("TextBoxDescription", True)(0), TextBox).Text = Description
                   With Frm.UCCommunication
                       .CommunicationMode = ClassScale.ComunicationMode.UseTCP
                       .IPAddress = "127.0.0.1"
                       ' TCPPort and CommunicationCommandTimeout are string properties, so the
                       ' numbers are passed as text.
                       .TCPPort = Port.ToString
                       .SendingSuffix = vbCr
                       .ReceivingSuffix = vbCr
                       .TimerInterval = 100
                       .CommunicationCommandTimeout = "500"
                   End With
                   PressOK(Frm)
               End Sub
    End Function

    Private Shared Sub PressOK(ByVal F As Form)
        ' PerformClick runs the same handler as a user's click, so the dialog's own checks on OK
        ' run too.
        CType(F.Controls.Find("ButtonOK", True)(0), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' A step that answers a message box with the given button.
    ''' </summary>
    Private Shared Function Answer(ByVal Result As DialogResult) As Action(Of Form)
        Return Sub(F As Form)
                   Assert.Equal("MessageBoxForm", F.GetType.Name)
                   ' The step clicks the button that carries the wanted result. If no button does,
                   ' setting DialogResult on the modal form closes it with that result.
                   For Each B As Button In F.Controls.OfType(Of Button)()
                       If B.DialogResult = Result Then B.PerformClick() : Exit Sub
                   Next
                   F.DialogResult = Result
               End Sub
    End Function

    Private Shared Function NewList() As UCScales
        ' The list sits on a form that is shown, so its controls have window handles and events
        ' fire as they do on screen.
        Dim Host As New Form With {.ClientSize = New Size(700, 300)}
        Dim List As New UCScales With {.Dock = DockStyle.Fill}
        Host.Controls.Add(List)
        Host.Show()
        Return List
    End Function

    Private Shared Function Rows(ByVal List As UCScales) As ListView
        Return CType(List.Controls.Find("ListViewScales", True)(0), ListView)
    End Function

    Private Shared Function RowOf(ByVal List As UCScales, ByVal Description As String) As ListViewItem
        ' This returns Nothing when no row has the description, and the tests use that to check
        ' that a row is gone.
        Return Rows(List).Items.Cast(Of ListViewItem).FirstOrDefault(Function(i) i.Text = Description)
    End Function

    ''' <summary>
    ''' Adds a scale through the dialog as a user does and returns its row.
    ''' </summary>
    Private Shared Function AddThroughDialog(ByVal List As UCScales, ByVal Description As String, ByVal Port As Integer) As ListViewItem
        ' The driver is created before the click because Perform_AddScaleClick opens the dialog
        ' modally and returns only after it closes.
        Dim Driver As New DialogDriver(FillAndOK(Description, Port))
        List.Perform_AddScaleClick()
        Assert.True(Driver.Done)
        Return RowOf(List, Description)
    End Function

    ''' <summary>
    ''' Saves a TCP scale at the simulator through UCScales.SaveConfiguration, then lists the saved
    ''' scales without connecting them, and returns the scale's row.
    ''' </summary>
    Private Shared Function SaveAndList(ByVal List As UCScales, ByVal Description As String, ByVal Port As Integer, Optional ByVal Setup As Action(Of UCCommunication) = Nothing) As ListViewItem
        Dim Uc As New UCCommunication With {.CommunicationMode = ClassScale.ComunicationMode.UseTCP, .IPAddress = "127.0.0.1", .TCPPort = Port.ToString,
                                            .SendingSuffix = vbCr, .ReceivingSuffix = vbCr, .TimerInterval = 100, .CommunicationCommandTimeout = "500"}
        If Setup IsNot Nothing Then Setup(Uc)
        ' SaveConfiguration writes the scale's file without the dialog, and LoadScales(False) then
        ' lists it without connecting. The Connect test checks this: no weight appears until
        ' Perform_ConnectClick.
        Assert.True(List.SaveConfiguration(Uc, New List(Of ClassCapacity), Description))
        List.LoadScales(False)
        Return RowOf(List, Description)
    End Function

    Private Shared Function WeightShown(ByVal Row As ListViewItem) As Boolean
        ' Column 4 is the data column, and a weight counts as shown once its text contains "kg".
        Return Row.SubItems(4).Text.Contains("kg")
    End Function

    Private Shared Sub Close(ByVal List As UCScales, ByVal Sim As Simulator, ParamArray Descriptions() As String)
        List.Disable()
        List.FindForm.Close()
        Sim.Stop()
        ' Deleting last means a failed test still removes the files it wrote; File.Delete does not
        ' throw for a file that does not exist.
        For Each D As String In Descriptions
            File.Delete(Path.Combine(ScalesFolder, D & ".xml"))
        Next
    End Sub
#End Region

    <Fact>
    Public Sub AddNewScale_SavesItsFile_RowConnectsAndShowsWeight_NegotiatesItsCodePage_RestartListsItAgain()
        ' The simulator runs with Language "PL". The saved file keeps CodePage -1, while the
        ' connected scale is expected to report 1250.
        Dim Sim As Simulator = StartSimulator(Sub(s)
                                                  s.TcpPort = 47501
                                                  s.Language = "PL"
                                              End Sub)
        Dim List As UCScales = NewList()
        Try
            Dim Row As ListViewItem = AddThroughDialog(List, "SBAdd", 47501)

            Assert.True(File.Exists(Path.Combine(ScalesFolder, "SBAdd.xml")))
            ' The file stores -1, so the 1250 checked below is reached only through the connection
            ' and is not saved.
            Assert.Contains("<CodePage Value=""-1"" />", File.ReadAllText(Path.Combine(ScalesFolder, "SBAdd.xml")))
            Assert.NotNull(Row)
            ' Column 1 shows the link as "TCP:address,port".
            Assert.Equal("TCP:127.0.0.1,47501", Row.SubItems(1).Text)
            Assert.True(WaitFor(Function() WeightShown(Row), 10), "Data column: " & Row.SubItems(4).Text)
            Assert.Equal("Connected", Row.SubItems(2).Text)
            Assert.True(WaitFor(Function() CType(Row.Tag, ClassScale).CodePage = 1250), "code page " & CType(Row.Tag, ClassScale).CodePage)

            ' A second list reads the saved files from disk, and so stands for the application
            ' starting again.
            Dim Restarted As UCScales = NewList()
            Restarted.LoadScales(False)
            Assert.NotNull(RowOf(Restarted, "SBAdd"))
            Restarted.FindForm.Close()
        Finally
            Close(List, Sim, "SBAdd")
        End Try
    End Sub

    <Fact>
    Public Sub Configure_OpensWithTheScaleSettings_SavesTheChange_RebuildsTheRow()
        ' The simulator listens on 47503 while the scale is first added on 47502, so a weight can
        ' appear only once the change to 47503 made in the dialog is applied.
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47503)
        Dim List As UCScales = NewList()
        Dim Shown As String = ""
        Try
            Dim Old As ListViewItem = AddThroughDialog(List, "SBConf", 47502)
            Dim Driver As New DialogDriver(Sub(F As Form)
                                               Dim Frm As FormConfiguration = CType(F, FormConfiguration)
                                               ' This captures what the dialog opened with, before
                                               ' the step edits anything.
                                               Shown = Frm.Controls.Find("TextBoxDescription", True)(0).Text & "," & Frm.UCCommunication.TCPPort
                                               Frm.UCCommunication.TCPPort = "47503"
                                               CType(Frm.Controls.Find("CheckBoxAlibi", True)(0), CheckBox).Checked = True
                                               PressOK(Frm)
                                           End Sub)
            List.Perform_ConfigureClick(CType(Old.Tag, ClassScale))

            Assert.Equal("SBConf,47502", Shown)
            Assert.Contains("47503", File.ReadAllText(Path.Combine(ScalesFolder, "SBConf.xml")))
            Dim Row As ListViewItem = RowOf(List, "SBConf")
            ' The rebuilt row is a new item, and the count of 1 shows that the old row was removed
            ' rather than kept beside it.
            Assert.NotSame(Old, Row)
            Assert.Equal(1, Rows(List).Items.Count)
            Assert.Equal("TCP:127.0.0.1,47503", Row.SubItems(1).Text)
            Assert.True(CType(Row.Tag, ClassScale).Alibi)
            Assert.True(WaitFor(Function() WeightShown(Row), 10))
        Finally
            Close(List, Sim, "SBConf")
        End Try
    End Sub

    <Fact>
    Public Sub Delete_AsksFirst_ThenRemovesFileAndRow()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47504)
        Dim List As UCScales = NewList()
        Try
            Dim Scale As ClassScale = CType(AddThroughDialog(List, "SBDel", 47504).Tag, ClassScale)

            ' The same scale is deleted twice: answering No must leave the file, and answering Yes
            ' must remove both the file and the row.
            Dim Driver As New DialogDriver(Answer(DialogResult.No))
            List.Perform_DeleteClick(Scale)
            Assert.True(Driver.Done)
            Assert.True(File.Exists(Path.Combine(ScalesFolder, "SBDel.xml")))

            Driver = New DialogDriver(Answer(DialogResult.Yes))
            List.Perform_DeleteClick(Scale)
            Assert.True(Driver.Done)
            Assert.False(File.Exists(Path.Combine(ScalesFolder, "SBDel.xml")))
            Assert.Null(RowOf(List, "SBDel"))
        Finally
            Close(List, Sim, "SBDel")
        End Try
    End Sub

    <Fact>
    Public Sub Connect_ShowsWeight_Disconnect_StopsIt()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47505)
        Dim List As UCScales = NewList()
        Try
            Dim Row As ListViewItem = SaveAndList(List, "SBConn", 47505)
            Dim Scale As ClassScale = CType(Row.Tag, ClassScale)
            ' Before any connect, no weight may appear within the wait.
            Assert.False(WaitFor(Function() WeightShown(Row), 1))

            List.Perform_ConnectClick(Scale)
            Assert.True(WaitFor(Function() WeightShown(Row), 10))

            List.Perform_DisconnectClick(Scale)
            ' Disconnect writes "Disconnected" at once. A wait that can never succeed (WaitFor
            ' with a condition that is always False) then runs its full limit, and the second
            ' check shows that no late reading overwrote the text.
            Assert.Equal("Disconnected", Row.SubItems(4).Text)
            WaitFor(Function() False, 1)
            Assert.Equal("Disconnected", Row.SubItems(4).Text)
        Finally
            Close(List, Sim, "SBConn")
        End Try
    End Sub

    <Fact>
    Public Sub StartAndStopListener_OpenAndCloseTheRelayPort()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47506)
        Dim List As UCScales = NewList()
        Try
            ' The relay listens on 47507, which is separate from the simulator's port 47506.
            Dim Row As ListViewItem = SaveAndList(List, "SBListen", 47506, Sub(u)
                                                                              u.ListenerUseListener = True
                                                                              u.ListenerIPAddress = "127.0.0.1"
                                                                              u.ListenerTCPPort = 47507
                                                                          End Sub)
            Dim Menu As ContextMenuStrip = Rows(List).ContextMenuStrip
            Row.Selected = True

            Menu.Items("StartListenerToolStripMenuItem").PerformClick()
            Assert.Equal("On Line", Row.SubItems(3).Text)
            ' Connecting a client proves the relay port is open. After Stop, the TcpClient
            ' constructor's connect must fail with a SocketException.
            Using Client As New TcpClient("127.0.0.1", 47507)
                Assert.True(Client.Connected)
            End Using

            Menu.Items("StopListenerToolStripMenuItem").PerformClick()
            Assert.Equal("Off Line", Row.SubItems(3).Text)
            Assert.Throws(Of SocketException)(Sub() Call New TcpClient("127.0.0.1", 47507).Close())
        Finally
            Close(List, Sim, "SBListen")
        End Try
    End Sub

    <Fact>
    Public Sub SelectedScales_FollowTheChecksInSingleMode_AndTheSelectedRowsInMultiMode()
        ' No simulator runs here. Both scales are only saved and listed, so port 47509 is never
        ' dialed.
        Dim List As UCScales = NewList()
        Try
            SaveAndList(List, "SBSel1", 47509)
            Dim Second As ListViewItem = SaveAndList(List, "SBSel2", 47509)
            Dim First As ListViewItem = RowOf(List, "SBSel1")
            List.EnableMultiSelect = False
            List.ShowCheckBoxes = True
            First.Checked = True
            ' In single mode with check boxes, checking the second row unchecks the first, so
            ' SelectedScales holds only the second.
            Second.Checked = True
            Assert.False(First.Checked)
            Assert.Equal({CType(Second.Tag, ClassScale)}, List.SelectedScales)

            ' The check is cleared before switching modes; after that, only the selected rows
            ' decide the result.
            Second.Checked = False
            List.ShowCheckBoxes = False
            List.EnableMultiSelect = True
            First.Selected = True
            Second.Selected = True
            Assert.Equal(2, List.SelectedScales.Count)
            First.Selected = False
            Assert.Equal({CType(Second.Tag, ClassScale)}, List.SelectedScales)
        Finally
            List.FindForm.Close()
            File.Delete(Path.Combine(ScalesFolder, "SBSel1.xml"))
            File.Delete(Path.Combine(ScalesFolder, "SBSel2.xml"))
        End Try
    End Sub

    <Fact>
    Public Sub Details_MonitorShowsModelAndSpeed()
        Dim Sim As Simulator = StartSimulator(Sub(s) s.TcpPort = 47508)
        Dim List As UCScales = NewList()
        Try
            Dim Row As ListViewItem = AddThroughDialog(List, "SBDetails", 47508)
            Assert.True(WaitFor(Function() WeightShown(Row), 10))

            List.Perform_ViewDetailsClick(CType(Row.Tag, ClassScale))
            ' Single fails if no monitor, or more than one monitor, is open.
            Dim Monitor As FormMonitor = Application.OpenForms.OfType(Of FormMonitor).Single()
            ' The speed label ends in " ms" once a timing is shown, and the model text must
            ' contain "SIM100".
            Assert.True(WaitFor(Function() Monitor.Controls.Find("LabelSpeed", True)(0).Text.EndsWith(" ms")))
            Assert.Contains("SIM100", Monitor.Controls.Find("LabelModel", True)(0).Text)
            Monitor.Close()
        Finally
            Close(List, Sim, "SBDetails")
        End Try
    End Sub

    <Fact>
    Public Sub Dialog_RefusesEmptyAndDuplicateDescription_AndMissingPlatform()
        Dim List As UCScales = NewList()
        Dim Driver As DialogDriver = Nothing
        ' A file that already exists named SBTaken makes that description a duplicate. Its content
        ' is checked afterwards to prove that it was not overwritten.
        Directory.CreateDirectory(ScalesFolder)
        File.WriteAllText(Path.Combine(ScalesFolder, "SBTaken.xml"), "<ScaleConfiguration />")
        Try
            ' The order matters. A blank description is refused, then OK dismisses the box. The
            ' same dialog stays open and is refilled with the taken name, which is refused again.
            ' The last step closes the dialog.
            Driver = New DialogDriver(FillAndOK("  ", 47509), Answer(DialogResult.OK),
                                      FillAndOK("SBTaken", 47509), Answer(DialogResult.OK),
                                      Sub(F As Form) F.Close())
            List.Perform_AddScaleClick()
            Assert.True(Driver.Done)
            ' The message texts must match exactly and in the order they appeared.
            Assert.Equal({"Insert a valid description", "Another scale has been configured with this description. Cannot continue."}, Driver.MessageBoxes)
            Assert.Equal("<ScaleConfiguration />", File.ReadAllText(Path.Combine(ScalesFolder, "SBTaken.xml")))

            ' With PiattaformeObbligatorie True and no platform configured in the dialog, OK is
            ' refused and the step sequence ends by closing the dialog.
            List.PiattaformeObbligatorie = True
            Driver = New DialogDriver(FillAndOK("SBNoPlatform", 47509), Answer(DialogResult.OK), Sub(F As Form) F.Close())
            List.Perform_AddScaleClick()
            Assert.Equal({"Configure one platform at least"}, Driver.MessageBoxes)
            Assert.False(File.Exists(Path.Combine(ScalesFolder, "SBNoPlatform.xml")))
            ' A refused add leaves neither a file nor a row.
            Assert.Equal(0, Rows(List).Items.Count)
        Finally
            List.FindForm.Close()
            File.Delete(Path.Combine(ScalesFolder, "SBTaken.xml"))
        End Try
    End Sub

End Class
