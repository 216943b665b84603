Imports System.IO
Imports System.IO.Ports
Imports CommunicationInterface

''' <summary>
''' The link dialog: settings saved from it come back, from the file, through the properties
''' ClassScale reads (framing characters included).
''' </summary>
Public Class UCCommunicationTests

    <Fact>
    Public Sub SavedSettings_LoadFromFile_AndComeBackThroughProperties()
        ' A GUID in the temporary file name keeps repeated or parallel runs from sharing one file,
        ' and the Finally below deletes it even when an assertion fails.
        Dim FileName As String = Path.Combine(Path.GetTempPath(), "UCCommunicationTests_" & Guid.NewGuid.ToString("N") & ".xml")
        Dim Saved As New UCCommunication
        Saved.CommunicationMode = ClassScale.ComunicationMode.UseCOM
        Saved.Port = "COM41"
        Saved.Baudrate = 19200
        Saved.Parity = Parity.Even
        Saved.Databits = 7
        Saved.Stopbit = StopBits.Two
        Saved.Address485 = "01"
        ' The prefix and the suffixes are control characters (STX, CR/LF, CR), so the round trip
        ' also checks that they come back unchanged from the file.
        Saved.SendingPrefix = ChrW(2)
        Saved.SendingSuffix = vbCrLf
        Saved.ReceivingSuffix = vbCr
        Saved.TimerInterval = 250
        Saved.ExpertMode = True
        Saved.CommunicationCommand = "READ"
        Saved.ListenerUseListener = True
        Saved.ListenerTCPPort = 47601
        Try
            ' The serializer is built from the dialog object itself, and its Description and an
            ' empty capacity list are set before SerializeConfig writes the file.
            Dim Ser As New ClassDeSerConfiguration(Saved)
            Ser.Description = "UCCommunicationTests"
            Ser.Capacities = New List(Of ClassCapacity)
            Ser.SerializeConfig(FileName)

            ' The constructor that takes a file name fills the properties from the saved file, and
            ' each assert compares one of them with the value set on Saved.
            Dim Loaded As New UCCommunication(FileName)

            Assert.Equal(ClassScale.ComunicationMode.UseCOM, Loaded.CommunicationMode)
            Assert.Equal("COM41", Loaded.Port)
            Assert.Equal(19200, Loaded.Baudrate)
            Assert.Equal(Parity.Even, Loaded.Parity)
            Assert.Equal(7, Loaded.Databits)
            Assert.Equal(StopBits.Two, Loaded.Stopbit)
            Assert.Equal("01", Loaded.Address485)
            Assert.Equal(ChrW(2), Loaded.SendingPrefix)
            Assert.Equal(vbCrLf, Loaded.SendingSuffix)
            Assert.Equal(vbCr, Loaded.ReceivingSuffix)
            Assert.Equal(250, Loaded.TimerInterval)
            Assert.True(Loaded.ExpertMode)
            Assert.Equal("READ", Loaded.CommunicationCommand)
            Assert.True(Loaded.ListenerUseListener)
            Assert.Equal(47601, Loaded.ListenerTCPPort)
        Finally
            File.Delete(FileName)
        End Try
    End Sub

End Class
