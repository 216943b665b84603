Imports System.IO.Ports
Imports System.Net

''' <summary>
''' Edits the link and framing of one scale: communication mode (COM, TCP, UDP), serial settings,
''' address and port, proxy, RS-485 address, prefixes and suffixes, request timer, timeouts, code
''' page, kernel API, expert mode (parser file, command, answer length, timeout) and the relay
''' server (local address, port, pending queue). ClassScale.AddScale and ClassDeSerConfiguration
''' read the settings through the properties; OScale and ReloadScale show a loaded scale.
''' Control characters of prefixes and suffixes are shown by name, e.g. &lt;CR&gt;&lt;LF&gt;.
''' </summary>
Public Class UCCommunication

#Region " Fields "
    ''' <summary>
    ''' The scale that ReloadScale shows. It is set by the configuration-file constructor or through
    ''' the OScale property.
    ''' </summary>
    Private _OScale As ClassScale = Nothing
    ''' <summary>
    ''' Caption text for the test-connection action. Only PageTCPSettings_TestConnection_Text writes
    ''' it.
    ''' </summary>
    Private _Text_TestConnection As String = "Test Connection"
    ''' <summary>
    ''' These global settings live in fields rather than in controls, so they pass through this
    ''' control unchanged without appearing on its pages.
    ''' </summary>
    Private _IsTouchScreen As Boolean = False
    Private _Checksum As Boolean = False
    Private _OnlyListen As Boolean = False
    Private _UseKeepAliveCommand As Boolean = False
    Private _Alibi As Boolean = False
    Private _Approved As Boolean = False
    Private _ScaleClass As String = String.Empty
    Private _EnableLog As Boolean = False

    ''' <summary>
    ''' Names of the control characters 0-31, as written in the prefix and suffix boxes.
    ''' </summary>
    Private Shared ReadOnly _ControlNames() As String = {"NUL", "SOH", "STX", "ETX", "EOT", "ENQ", "ACK", "BEL", "BS", "HT", "LF", "VT", "FF", "CR", "SO", "SI", _
                                                         "DLE", "DC1", "DC2", "DC3", "DC4", "NAK", "SYN", "ETB", "CAN", "EM", "SUB", "ESC", "FS", "GS", "RS", "US"}
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Builds the pages with the default settings of a new scale (TCP, 9600 8N1, 500 ms requests).
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' GetPortNames can throw. The error is only logged and the list stays empty, but a name
        ' can still be typed in, because Port reads ComboSerial.Text.
        Try
            ComboSerial.Items.AddRange(SerialPort.GetPortNames())
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
        ' The baud list holds boxed Integers. The Baudrate getter parses the box text with Val, so
        ' a typed rate that is not in the list is accepted too.
        ComboBaud.Items.AddRange(New Object() {1200, 2400, 4800, 9600, 19200, 38400, 57600, 115200})
        ' The enum values themselves are the items, so the Parity getter can cast SelectedItem
        ' straight back and the setter can select by value.
        ComboParity.Items.AddRange(New Object() {Parity.None, Parity.Odd, Parity.Even, Parity.Mark, Parity.Space})
        ComboDataBits.Items.AddRange(New Object() {5, 6, 7, 8})
        ' The stop-bit items are StopBits values, cast back in the Stopbit getter in the same way
        ' as parity.
        ComboStopBits.Items.AddRange(New Object() {StopBits.One, StopBits.OnePointFive, StopBits.Two})
        ' The local-address list is filled in this order: Any, Loopback, then each IPv4 address of
        ' this host. If the DNS lookup fails, the first two entries remain and the error is only
        ' logged.
        Try
            ComboListenerIPAddress.Items.Add(System.Net.IPAddress.Any.ToString)
            ComboListenerIPAddress.Items.Add(System.Net.IPAddress.Loopback.ToString)
            For Each _Address As System.Net.IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                If _Address.AddressFamily = Sockets.AddressFamily.InterNetwork AndAlso Not ComboListenerIPAddress.Items.Contains(_Address.ToString) Then
                    ComboListenerIPAddress.Items.Add(_Address.ToString)
                End If
            Next
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try

        ' The defaults go through the same properties as loaded values, so the radios and the
        ' NumericUpDown clamping behave the same way for both.
        CommunicationMode = ClassScale.ComunicationMode.UseTCP
        Baudrate = 9600
        Parity = Parity.None
        Databits = 8
        Stopbit = StopBits.One
        TimerInterval = 500
        ' SetNumeric clamps this to the range of NumericConnectionTimeout, so the box shows 100
        ' only when 100 is within that range.
        ConnectionTimeout = 100
        ' The command timeout is kept as text in a text box, hence the string.
        CommunicationCommandTimeout = "500"
        ' -1 requests the fallback code page: InterfacePort.CodePage uses 1252 for any value below
        ' 0. SetNumeric still clamps -1 to the box's minimum.
        CodePage = -1
        ' The Any address as text, which the relay server treats as listening on every local
        ' address.
        ListenerIPAddress = System.Net.IPAddress.Any.ToString
        ListenerPendingConnectionQueueLenght = 10
    End Sub

    ''' <summary>
    ''' Builds the pages and shows the settings saved in the given configuration file.
    ''' </summary>
    Public Sub New(ByVal ConfigurationFileName As String)
        ' The default constructor runs first so the lists and defaults exist before any loaded
        ' value is selected or clamped.
        Me.New()
        Try
            ' Any failure while reading the file is only logged, and the control keeps the
            ' defaults. When the call returns Nothing, ReloadScale exits without changing
            ' anything.
            Dim _DeSer As New ClassDeSerConfiguration
            _OScale = _DeSer.DeSerializeConfig(ConfigurationFileName, Nothing)
            ReloadScale()
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Shows the settings of OScale. Nothing to do when no scale is set.
    ''' </summary>
    Public Sub ReloadScale()
        If _OScale Is Nothing Then Exit Sub
        ' The settings are copied in order. An exception in one property stops the rest, leaving
        ' the later controls with their previous values, and the error is only logged.
        Try
            CommunicationMode = _OScale.CommunicationMode
            Port = _OScale.COM_Port
            Baudrate = _OScale.COM_Baudrate
            ' The value selects the matching enum item. Parity, data bits and stop bits all come
            ' from the lists filled in the constructor.
            Parity = _OScale.COM_Parity
            Databits = _OScale.COM_Databits
            Stopbit = _OScale.COM_StopBits
            IPAddress = _OScale.Socket_IPAddress
            TCPPort = _OScale.Socket_TCPPort
            UseProxy = _OScale.Socket_UseProxy
            ProxyAddress = _OScale.Socket_ProxyAddress
            ProxyPort = _OScale.Socket_ProxyPort
            Address485 = _OScale.Address485
            ' The four framing setters run each stored string through ShowFraming, so control
            ' characters appear in the boxes by name.
            SendingPrefix = _OScale.CommandPrefix
            SendingSuffix = _OScale.CommandTerminator
            ReceivingPrefix = _OScale.ReceivingPrefix
            ReceivingSuffix = _OScale.ReceivingSuffix
            TimerInterval = _OScale.TimerScaleInterval
            ConnectionTimeout = _OScale.ConnectionTimeout
            ' Clamped to the range of NumericCodePage like the other numeric settings.
            CodePage = _OScale.CodePage
            UseKernelAPI = _OScale.UseKernelAPI
            ExpertMode = _OScale.ExpertMode
            ParserXMLFile = _OScale.ParserXMLFile
            CommunicationCommand = _OScale.CommunicationCommand
            CommunicationCommandLenght = _OScale.CommunicationCommandLenght
            CommunicationCommandTimeout = _OScale.CommunicationCommandTimeout
            ListenerUseListener = _OScale.ListenerUseListener
            ListenerIPAddress = _OScale.ListenerIPAddress
            ListenerTCPPort = _OScale.ListenerTCPPort
            ListenerPendingConnectionQueueLenght = _OScale.ListenerPendingConnectionQueueLenght
            ' From here on the values are plain fields that go back out through the Global
            ' configuration properties unchanged.
            IsTouchScreen = _OScale.IsTouchScreen
            Checksum = _OScale.Checksum
            OnlyListen = _OScale.OnlyListen
            UseKeepAliveCommand = _OScale.UseKeepAliveCommand
            Alibi = _OScale.Alibi
            Approved = _OScale.Approved
            ScaleClass = _OScale.ScaleClass
            EnableLog = _OScale.EnableLog
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the control characters of a prefix or suffix by name: vbCr &amp; vbLf gives "&lt;CR&gt;&lt;LF&gt;".
    ''' </summary>
    Private Shared Function ShowFraming(ByVal Value As String) As String
        Dim _Text As New System.Text.StringBuilder
        ' A missing value gives an empty string, so the framing boxes never receive Nothing.
        If Value Is Nothing Then Return String.Empty
        For Each _Char As Char In Value
            ' Only codes 0 to 31 become names; every other character is kept as it is. For
            ' example, ChrW(2) & "A" gives "<STX>A".
            If AscW(_Char) < 32 Then
                _Text.Append("<" & _ControlNames(AscW(_Char)) & ">")
            Else
                _Text.Append(_Char)
            End If
        Next
        Return _Text.ToString
    End Function

    ''' <summary>
    ''' Turns the names written by ShowFraming back into control characters: "&lt;STX&gt;" gives ChrW(2).
    ''' </summary>
    Private Shared Function ParseFraming(ByVal Value As String) As String
        If Value Is Nothing Then Return String.Empty
        ' Each name is replaced in table order, with name i becoming ChrW(i). For example,
        ' "<STX>W<ETX>" gives ChrW(2) & "W" & ChrW(3). Unknown names stay as text, and typed text
        ' such as "<CR>" always becomes the control character, with no way to keep it literal.
        For i As Integer = 0 To _ControlNames.Length - 1
            Value = Value.Replace("<" & _ControlNames(i) & ">", ChrW(i))
        Next
        Return Value
    End Function

    Private Shared Sub SetNumeric(ByVal Numeric As NumericUpDown, ByVal Value As Decimal)
        ' NumericUpDown.Value throws outside Minimum..Maximum, so the value is clamped first. For
        ' example, with Minimum 0, a value of -1 becomes 0.
        Numeric.Value = Math.Min(Numeric.Maximum, Math.Max(Numeric.Minimum, Value))
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' The scale whose settings ReloadScale shows.
    ''' </summary>
    Public Property OScale As ClassScale
        Get
            Return _OScale
        End Get
        Set(ByVal value As ClassScale)
            _OScale = value
        End Set
    End Property

    Public Property CommunicationMode As ClassScale.ComunicationMode
        Get
            ' Only COM and UDP are tested. Any other state, including no radio checked, reads as
            ' TCP.
            If RadioCOM.Checked Then
                Return ClassScale.ComunicationMode.UseCOM
            ElseIf RadioUDP.Checked Then
                Return ClassScale.ComunicationMode.UseUDP
            Else
                Return ClassScale.ComunicationMode.UseTCP
            End If
        End Get
        Set(ByVal value As ClassScale.ComunicationMode)
            ' All three radios are set, so an unlisted value unchecks every one, and the getter
            ' then reports TCP.
            RadioCOM.Checked = (value = ClassScale.ComunicationMode.UseCOM)
            RadioTCP.Checked = (value = ClassScale.ComunicationMode.UseTCP)
            RadioUDP.Checked = (value = ClassScale.ComunicationMode.UseUDP)
        End Set
    End Property

    Public Property Port As String
        Get
            Return ComboSerial.Text
        End Get
        Set(ByVal value As String)
            ComboSerial.Text = value
        End Set
    End Property

    Public Property Baudrate As Integer
        Get
            ' Val reads the leading number of the text, so "9600 baud" gives 9600, while empty or
            ' non-numeric text gives 0.
            Return CInt(Val(ComboBaud.Text))
        End Get
        Set(ByVal value As Integer)
            ComboBaud.Text = value.ToString
        End Set
    End Property

    Public Property Parity As Parity
        Get
            ' With nothing selected, the getter reports no parity rather than failing the cast.
            If ComboParity.SelectedItem Is Nothing Then Return Parity.None
            Return CType(ComboParity.SelectedItem, Parity)
        End Get
        Set(ByVal value As Parity)
            ComboParity.SelectedItem = value
        End Set
    End Property

    Public Property Databits As Integer
        Get
            ' With nothing selected, the getter reports 8 data bits, the same as the default.
            If ComboDataBits.SelectedItem Is Nothing Then Return 8
            Return CInt(ComboDataBits.SelectedItem)
        End Get
        Set(ByVal value As Integer)
            ComboDataBits.SelectedItem = value
        End Set
    End Property

    Public Property Stopbit As StopBits
        Get
            ' With nothing selected, the getter reports one stop bit.
            If ComboStopBits.SelectedItem Is Nothing Then Return StopBits.One
            Return CType(ComboStopBits.SelectedItem, StopBits)
        End Get
        Set(ByVal value As StopBits)
            ComboStopBits.SelectedItem = value
        End Set
    End Property

    Public Property IPAddress As String
        Get
            Return TextIPAddress.Text
        End Get
        Set(ByVal value As String)
            TextIPAddress.Text = value
        End Set
    End Property

    Public Property TCPPort As String
        Get
            ' The port is kept as text, as in ClassTCPCommunication, which converts it with CInt
            ' only when it builds the link.
            Return TextTCPPort.Text
        End Get
        Set(ByVal value As String)
            TextTCPPort.Text = value
        End Set
    End Property

    Public Property UseProxy As Boolean
        Get
            Return CheckUseProxy.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckUseProxy.Checked = value
        End Set
    End Property

    Public Property ProxyAddress As String
        Get
            Return TextProxyAddress.Text
        End Get
        Set(ByVal value As String)
            TextProxyAddress.Text = value
        End Set
    End Property

    Public Property ProxyPort As String
        Get
            Return TextProxyPort.Text
        End Get
        Set(ByVal value As String)
            TextProxyPort.Text = value
        End Set
    End Property

    ''' <summary>
    ''' RS-485 address; empty when the scale is not on a 485 line.
    ''' </summary>
    Public Property Address485 As String
        Get
            ' Free text with no validation here.
            Return Text485.Text
        End Get
        Set(ByVal value As String)
            Text485.Text = value
        End Set
    End Property

    Public Property SendingPrefix As String
        Get
            ' Each framing getter parses the box text with ParseFraming. Showing a value and
            ' reading it back returns the same string, unless it contains text that looks like a
            ' control name.
            Return ParseFraming(ComboTXPrefix.Text)
        End Get
        Set(ByVal value As String)
            ComboTXPrefix.Text = ShowFraming(value)
        End Set
    End Property

    Public Property SendingSuffix As String
        Get
            Return ParseFraming(ComboTXSuffix.Text)
        End Get
        Set(ByVal value As String)
            ComboTXSuffix.Text = ShowFraming(value)
        End Set
    End Property

    Public Property ReceivingPrefix As String
        Get
            Return ParseFraming(ComboRXPrefix.Text)
        End Get
        Set(ByVal value As String)
            ComboRXPrefix.Text = ShowFraming(value)
        End Set
    End Property

    Public Property ReceivingSuffix As String
        Get
            Return ParseFraming(ComboRXSuffix.Text)
        End Get
        Set(ByVal value As String)
            ComboRXSuffix.Text = ShowFraming(value)
        End Set
    End Property

    ''' <summary>
    ''' Interval of the polling requests in ms.
    ''' </summary>
    Public Property TimerInterval As Integer
        Get
            ' The value comes from a NumericUpDown, so it is always within that box's range.
            Return CInt(NumericTimer.Value)
        End Get
        Set(ByVal value As Integer)
            SetNumeric(NumericTimer, value)
        End Set
    End Property

    Public Property ConnectionTimeout As Integer
        Get
            Return CInt(NumericConnectionTimeout.Value)
        End Get
        Set(ByVal value As Integer)
            SetNumeric(NumericConnectionTimeout, value)
        End Set
    End Property

    Public Property CodePage As Integer
        Get
            ' The value is passed to the scale as it is; InterfacePort turns any negative value
            ' into code page 1252.
            Return CInt(NumericCodePage.Value)
        End Get
        Set(ByVal value As Integer)
            SetNumeric(NumericCodePage, value)
        End Set
    End Property

    Public Property UseKernelAPI As Boolean
        Get
            Return CheckAPI.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckAPI.Checked = value
        End Set
    End Property

    Public Property ExpertMode As Boolean
        Get
            Return CheckExpertMode.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckExpertMode.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Parser definition read in expert mode.
    ''' </summary>
    Public Property ParserXMLFile As String
        Get
            ' The path is returned as typed, with no check that the file exists.
            Return TextParserXMLFile.Text
        End Get
        Set(ByVal value As String)
            TextParserXMLFile.Text = value
        End Set
    End Property

    Public Property CommunicationCommand As String
        Get
            Return TextCommand.Text
        End Get
        Set(ByVal value As String)
            TextCommand.Text = value
        End Set
    End Property

    Public Property CommunicationCommandLenght As String
        Get
            ' The expert-mode length and timeout are raw text with no numeric check here.
            Return TextCommandLenght.Text
        End Get
        Set(ByVal value As String)
            TextCommandLenght.Text = value
        End Set
    End Property

    Public Property CommunicationCommandTimeout As String
        Get
            Return TextCommandTimeout.Text
        End Get
        Set(ByVal value As String)
            TextCommandTimeout.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The relay server starts with the scale.
    ''' </summary>
    Public Property ListenerUseListener As Boolean
        Get
            Return CheckEnableServer.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckEnableServer.Checked = value
        End Set
    End Property

    Public Property ListenerIPAddress As String
        Get
            ' Returns the box text rather than SelectedItem, so a typed address that is not in the
            ' list is kept. ClassTCPListener parses non-empty text and listens on all addresses
            ' when it is empty.
            Return ComboListenerIPAddress.Text
        End Get
        Set(ByVal value As String)
            ComboListenerIPAddress.Text = value
        End Set
    End Property

    Public Property ListenerTCPPort As Integer
        Get
            ' The relay server port, always within the range of NumericListenerPort.
            Return CInt(NumericListenerPort.Value)
        End Get
        Set(ByVal value As Integer)
            SetNumeric(NumericListenerPort, value)
        End Set
    End Property

    Public Property ListenerPendingConnectionQueueLenght As Integer
        Get
            ' ClassTCPListener raises any value below 1 to 1 when it starts listening.
            Return CInt(NumericListenerQueue.Value)
        End Get
        Set(ByVal value As Integer)
            SetNumeric(NumericListenerQueue, value)
        End Set
    End Property
#End Region

#Region " Global configuration "
    ' Settings edited by the configuration window around this control. They travel with the link
    ' settings so that ClassDeSerConfiguration finds every setting of a scale in one object, and
    ' ReloadScale brings them back from a loaded scale.

    ''' <summary>
    ''' The scale is a touch-screen terminal.
    ''' </summary>
    Public Property IsTouchScreen As Boolean
        Get
            ' Like the other global settings, this is stored only in the field and no control on
            ' these pages shows it.
            Return _IsTouchScreen
        End Get
        Set(ByVal value As Boolean)
            _IsTouchScreen = value
        End Set
    End Property

    ''' <summary>
    ''' Answers carry the 6-digit checksum.
    ''' </summary>
    Public Property Checksum As Boolean
        Get
            Return _Checksum
        End Get
        Set(ByVal value As Boolean)
            _Checksum = value
        End Set
    End Property

    ''' <summary>
    ''' The scale only listens (keep-alive instead of polling).
    ''' </summary>
    Public Property OnlyListen As Boolean
        Get
            Return _OnlyListen
        End Get
        Set(ByVal value As Boolean)
            _OnlyListen = value
        End Set
    End Property

    ''' <summary>
    ''' A keep-alive command is sent while listening.
    ''' </summary>
    Public Property UseKeepAliveCommand As Boolean
        Get
            Return _UseKeepAliveCommand
        End Get
        Set(ByVal value As Boolean)
            _UseKeepAliveCommand = value
        End Set
    End Property

    ''' <summary>
    ''' Metrical info: alibi memory.
    ''' </summary>
    Public Property Alibi As Boolean
        Get
            Return _Alibi
        End Get
        Set(ByVal value As Boolean)
            _Alibi = value
        End Set
    End Property

    ''' <summary>
    ''' Metrical info: approved for trade.
    ''' </summary>
    Public Property Approved As Boolean
        Get
            Return _Approved
        End Get
        Set(ByVal value As Boolean)
            _Approved = value
        End Set
    End Property

    ''' <summary>
    ''' Metrical info: accuracy class.
    ''' </summary>
    Public Property ScaleClass As String
        Get
            ' The class text is stored exactly as given.
            Return _ScaleClass
        End Get
        Set(ByVal value As String)
            _ScaleClass = value
        End Set
    End Property

    ''' <summary>
    ''' The scale's communication is logged.
    ''' </summary>
    Public Property EnableLog As Boolean
        Get
            Return _EnableLog
        End Get
        Set(ByVal value As Boolean)
            _EnableLog = value
        End Set
    End Property
#End Region

#Region " Texts "
    ''' <summary>
    ''' Each caption setter writes straight into its control's text. They can be called in any order
    ''' and are not saved anywhere else.
    ''' </summary>
    Public WriteOnly Property Text_Description As String
        Set(ByVal value As String)
            LabelDescription.Text = value
        End Set
    End Property
    Public WriteOnly Property PageBasicSettings_Text As String
        Set(ByVal value As String)
            TabPageBasic.Text = value
        End Set
    End Property
    Public WriteOnly Property PageBasicSettings_Description As String
        Set(ByVal value As String)
            LabelBasicDescription.Text = value
        End Set
    End Property
    Public WriteOnly Property PageBasicSettings_RadioCOM_Text As String
        Set(ByVal value As String)
            RadioCOM.Text = value
        End Set
    End Property
    Public WriteOnly Property PageBasicSettings_RadioTCP_Text As String
        Set(ByVal value As String)
            RadioTCP.Text = value
        End Set
    End Property
    Public WriteOnly Property PageAdvancedSettings_CheckAPI_Text As String
        Set(ByVal value As String)
            CheckAPI.Text = value
        End Set
    End Property
    Public WriteOnly Property PageCOMSettings_Description As String
        Set(ByVal value As String)
            LabelCOMDescription.Text = value
        End Set
    End Property
    Public WriteOnly Property PageCOMSettings_DropDownSerial_Text As String
        Set(ByVal value As String)
            LabelSerial.Text = value
        End Set
    End Property
    Public WriteOnly Property PageCOMSettings_DropDownBaud_Text As String
        Set(ByVal value As String)
            LabelBaud.Text = value
        End Set
    End Property
    Public WriteOnly Property PageCOMSettings_DropDownParity_Text As String
        Set(ByVal value As String)
            LabelParity.Text = value
        End Set
    End Property
    Public WriteOnly Property PageCOMSettings_DropDownDataBits_Text As String
        Set(ByVal value As String)
            LabelDataBits.Text = value
        End Set
    End Property
    Public WriteOnly Property PageCOMSettings_DropDownStopBits_Text As String
        Set(ByVal value As String)
            LabelStopBits.Text = value
        End Set
    End Property
    Public WriteOnly Property PageTCPSettings_Description As String
        Set(ByVal value As String)
            LabelTCPDescription.Text = value
        End Set
    End Property
    Public WriteOnly Property PageTCPSettings_IPAddress_Text As String
        Set(ByVal value As String)
            LabelIPAddress.Text = value
        End Set
    End Property
    Public WriteOnly Property PageTCPSettings_UseProxy_Text As String
        Set(ByVal value As String)
            CheckUseProxy.Text = value
        End Set
    End Property
    Public WriteOnly Property PageTCPSettings_ProxyIPAddress_Text As String
        Set(ByVal value As String)
            LabelProxyAddress.Text = value
        End Set
    End Property
    Public WriteOnly Property PageTCPSettings_ProxyIPPort_Text As String
        Set(ByVal value As String)
            LabelProxyPort.Text = value
        End Set
    End Property
    Public WriteOnly Property PageTCPSettings_TestConnection_Text As String
        Set(ByVal value As String)
            ' Unlike the other captions, this text goes into a field instead of a control.
            _Text_TestConnection = value
        End Set
    End Property
    Public WriteOnly Property PageAdvancedSettings_Text As String
        Set(ByVal value As String)
            TabPageAdvanced.Text = value
        End Set
    End Property
    Public WriteOnly Property PageAdvancedSettings_Description As String
        Set(ByVal value As String)
            LabelAdvancedDescription.Text = value
        End Set
    End Property
    Public WriteOnly Property PageAdvancedSettings_485_Text As String
        Set(ByVal value As String)
            ' The caption of the RS-485 address box on the advanced page.
            Label485.Text = value
        End Set
    End Property
    Public WriteOnly Property PageAdvancedSettings_TXSuffix_Text As String
        Set(ByVal value As String)
            LabelTXSuffix.Text = value
        End Set
    End Property
    Public WriteOnly Property PageAdvancedSettings_RXSuffix_Text As String
        Set(ByVal value As String)
            LabelRXSuffix.Text = value
        End Set
    End Property
    Public WriteOnly Property PageAdvancedSettings_Timer_Text As String
        Set(ByVal value As String)
            LabelTimer.Text = value
        End Set
    End Property
    Public WriteOnly Property PageServerSettings_Text As String
        Set(ByVal value As String)
            ' The caption of the relay server tab; the settings on that tab are read through the
            ' Listener properties.
            TabPageServer.Text = value
        End Set
    End Property
    Public WriteOnly Property PageServerSettings_Text_EnableServer As String
        Set(ByVal value As String)
            CheckEnableServer.Text = value
        End Set
    End Property
    Public WriteOnly Property PageServerSettings_Description As String
        Set(ByVal value As String)
            LabelServerDescription.Text = value
        End Set
    End Property
    Public WriteOnly Property PageServerSettings_IPAddressListText As String
        Set(ByVal value As String)
            LabelListenerIPAddress.Text = value
        End Set
    End Property
    Public WriteOnly Property PageServerSettings_LocalPort As String
        Set(ByVal value As String)
            LabelListenerPort.Text = value
        End Set
    End Property
    Public WriteOnly Property PageServerSettings_MaxPendingConnectionText As String
        Set(ByVal value As String)
            ' The caption of the pending-connection queue box, whose value is
            ' ListenerPendingConnectionQueueLenght.
            LabelListenerQueue.Text = value
        End Set
    End Property
#End Region

End Class
