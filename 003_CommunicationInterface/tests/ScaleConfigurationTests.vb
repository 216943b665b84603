Imports System.IO
Imports System.IO.Ports
Imports CommunicationInterface

''' <summary>
''' Scale configuration files: what the dialog saves comes back into the scale, and LoadAllScales
''' loads the Scales folder up to its maximum, raising GotNewScale and skipping unreadable files.
''' </summary>
<Collection("ScaleEngine")>
Public Class ScaleConfigurationTests

    <Fact>
    Public Sub SavedConfiguration_LoadsBackIntoTheScale_LoadAllScalesSkipsUnreadableFilesAndStopsAtItsMaximum()
        Dim Folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Configuration", "ComConfig", "Scales")
        ' SaveScale starts from its TCP defaults and this Setup switches the scale to COM. The
        ' asserts below check every value set here, plus ReceivingSuffix vbCr and CodePage 1252,
        ' which come unchanged from SaveScale's defaults.
        Dim FileName As String = SaveScale("HSSaved", Sub(u)
                                                           u.CommunicationMode = ClassScale.ComunicationMode.UseCOM
                                                           u.Port = "COM42"
                                                           u.Baudrate = 19200
                                                           u.Parity = Parity.Even
                                                           u.Stopbit = StopBits.Two
                                                           u.Address485 = "03"
                                                           u.SendingPrefix = ChrW(2)
                                                           u.SendingSuffix = vbCrLf
                                                           u.TimerInterval = 250
                                                           u.ListenerTCPPort = 47420
                                                           u.Alibi = True
                                                           u.ScaleClass = "III"
                                                           u.OnlyListen = True
                                                           u.Checksum = True
                                                           u.EnableLog = True
                                                       End Sub, Folder)
        ' The second good file is written straight through ClassDeSerConfiguration with a fresh
        ' UCCommunication, so that a capacity list goes through save and load.
        Dim Ser As New ClassDeSerConfiguration(New UCCommunication)
        Dim Caps As New List(Of ClassCapacity)
        Dim Scales As New ClassScales
        Dim NewScales As New List(Of String)
        ' The handler records each description GotNewScale reports. Comparing that list with the
        ' collection shows one event per loaded scale, and it shows the truncated file never
        ' became one.
        AddHandler Scales.GotNewScale, Sub(ByRef Scale As ClassScale, ConfigurationFileName As String) NewScales.Add(Scale.Description)
        Try
            ' The scale gets a single enabled capacity of 30 kg, divided in g. The asserts only
            ' read Enabled, Capacity and DivisionUnit back.
            Caps.Add(New ClassCapacity(True, "1", 30, ClassCapacity.eUnitaDiMisura.Kg, 5, ClassCapacity.eUnitaDiMisura.g, 3))
            Ser.Description = "HSSaved2"
            Ser.Capacities = Caps
            Ser.SerializeConfig(Path.Combine(Folder, "HSSaved2.xml"))
            ' A file cut off mid-file, between the two good ones: it is no scale.
            File.WriteAllText(Path.Combine(Folder, "HSSaved1.xml"), File.ReadAllText(FileName).Substring(0, 200))

            ' A maximum of 255 is far above the three files written here, so the limit plays no
            ' part in this first load.
            Scales.LoadAllScales(True, 255)
            Dim Sc As ClassScale = Scales.Single(Function(s) s.Description = "HSSaved")
            Assert.Equal(Scales.Count, NewScales.Count)
            Assert.DoesNotContain("HSSaved1", NewScales)
            Assert.Equal(ClassScale.ComunicationMode.UseCOM, Sc.CommunicationMode)
            ' The scale's properties have other names than the dialog's fields: Port comes back as
            ' COM_Port, SendingPrefix/SendingSuffix as CommandPrefix/CommandTerminator, and
            ' EnableLog as UseLog.
            Assert.Equal("COM42", Sc.COM_Port)
            Assert.Equal(19200, Sc.COM_Baudrate)
            Assert.Equal(Parity.Even, Sc.COM_Parity)
            Assert.Equal(StopBits.Two, Sc.COM_StopBits)
            Assert.Equal("03", Sc.Address485)
            Assert.Equal(ChrW(2), Sc.CommandPrefix)
            Assert.Equal(vbCrLf, Sc.CommandTerminator)
            Assert.Equal(vbCr, Sc.ReceivingSuffix)
            Assert.Equal(250, Sc.TimerInterval)
            Assert.Equal(47420, Sc.ListenerTCPPort)
            Assert.Equal(1252, Sc.CodePage)
            ' All four flags are checked in one And, so a failure here does not say which flag was
            ' lost.
            Assert.True(Sc.Alibi And Sc.OnlyListen And Sc.Checksum And Sc.UseLog)
            Assert.Equal("III", Sc.ScaleClass)
            ' LoadAllScales itself links each loaded scale back to the collection that loaded it.
            Assert.Same(Scales, Sc.Collector)
            ' Single on Capacities fails unless exactly one capacity came back.
            Dim Cap As ClassCapacity = Scales.Single(Function(s) s.Description = "HSSaved2").Capacities.Single
            Assert.True(Cap.Enabled)
            Assert.Equal(30D, Cap.Capacity)
            Assert.Equal(ClassCapacity.eUnitaDiMisura.g, Cap.DivisionUnit)

            ' A fresh collection capped at 2. The unreadable HSSaved1 sits between the two good
            ' files by name, and both good files still load, so a skipped file does not use up one
            ' of the two places.
            Scales = New ClassScales
            Scales.LoadAllScales(False, 2)
            Assert.Equal({"HSSaved", "HSSaved2"}, Scales.Select(Function(s) s.Description))
        Finally
            ' Files are deleted in Finally even when an assert fails, so the shared Scales folder
            ' does not carry test scales into later loads.
            File.Delete(FileName)
            File.Delete(Path.Combine(Folder, "HSSaved1.xml"))
            File.Delete(Path.Combine(Folder, "HSSaved2.xml"))
        End Try
    End Sub

End Class
