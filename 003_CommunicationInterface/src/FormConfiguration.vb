Imports System.IO

''' <summary>
''' Configuration window of one scale: its description (which names its file under
''' Configuration\ComConfig\Scales), the communication settings (UCCommunication), the metrical
''' info, listen mode, keep-alive, checksum and log, and its platforms. OK is accepted only with a
''' description, with a description no other scale file uses, and, when platforms are mandatory,
''' with at least one platform enabled. The caller reads the result after GetGlobalConfiguration.
''' </summary>
Public Class FormConfiguration
    Inherits System.Windows.Forms.Form

#Region " Fields "
    ''' <summary>
    ''' The communication control is built once in InitializeComponent. It also carries the
    ''' metrical, listen, keep-alive, checksum and log values, which OnLoad copies into this
    ''' window's boxes and GetGlobalConfiguration copies back after OK.
    ''' </summary>
    Private _UCCommunication As UCCommunication = Nothing
    ''' <summary>
    ''' Platforms shown on the platform tab, where row I + 1 of the table belongs to item I. After
    ''' OK this reference is replaced by a new list, so the list the caller passed in is not edited
    ''' in place.
    ''' </summary>
    Private _Capacities As List(Of ClassCapacity) = Nothing
    ''' <summary>
    ''' While the window is open this holds the path given to New, which DescriptionExists needs to
    ''' recognise the scale's own description. GetGlobalConfiguration overwrites it with the trimmed
    ''' description after OK.
    ''' </summary>
    Private _ConfigurationFileName As String = String.Empty
    ''' <summary>
    ''' Read only by DescriptionExists, to let a scale that already exists keep its own description.
    ''' </summary>
    Private _OnConfigure As Boolean = False
    Private _IsTouchScreen As Boolean = False
    Private _ShowKeyboardOnScreen As Boolean = False
    ''' <summary>
    ''' Read in ButtonOK_Click. If it is True and no capacities were ever set, OK can never succeed,
    ''' because PlatformConfigured then returns False.
    ''' </summary>
    Private _PiattaformeObbligatorie As Boolean = False

    Private LabelDescription As Label
    Private TextBoxDescription As TextBox
    Private TabControlConfiguration As TabControl
    Private TabPageScaleConfiguration As TabPage
    Private TabPageMetricalInfo As TabPage
    Private TabPagePlatforms As TabPage
    Private GroupBoxScaleConfiguration As GroupBox
    Private GroupBoxMetrical As GroupBox
    Private CheckBoxAlibi As CheckBox
    Private CheckBoxApproved As CheckBox
    Private LabelClass As Label
    Private TextBoxClass As TextBox
    Private GroupBoxExtra As GroupBox
    Private GroupBoxListenMode As GroupBox
    Private CheckBoxListenMode As CheckBox
    Private CheckBoxUseKeepAlive As CheckBox
    Private CheckBoxCheckSum As CheckBox
    Private GroupBoxLog As GroupBox
    Private CheckBoxEnableLog As CheckBox
    Private TablePlatforms As TableLayoutPanel
    ''' <summary>
    ''' Its Click handler is the only code in this window that sets DialogResult to OK.
    ''' </summary>
    Private ButtonOK As Button
#End Region

#Region " Texts "
    ''' <summary>
    ''' English defaults, each replaced through the write-only property of the same name. A new
    ''' value reaches the window only when SetText or LoadPlatforms runs after the property is set.
    ''' </summary>
    Private _Text_Address485 As String = "Address 485"
    Private _Text_UseKernelAPI As String = "Use kernel API"
    Private _Text_AdvancedSettings As String = "Advanced settings"
    Private _Text_ReceivingSuffix As String = "Receiving suffix"
    Private _Text_TransmissionSuffix As String = "Transmission suffix"
    Private _Text_AdvantageTabPage As String = "Advanced"
    Private _Text_TimerRequest As String = "Timer request"
    Private _Text_UnitaDiMisura As String = "Unit of Measure"
    Private _Text_CommunicationModeSelection As String = "Select communication mode"
    Private _Text_COMCommunicationMode As String = "COM (Serial Port)"
    Private _Text_TCPCommunicationMode As String = "TCP - IP (Network)"
    Private _Text_BasicTabPage As String = "Basic"
    Private _Text_SerialPortConfiguration As String = "Serial port configuration"
    Private _Text_Baudrate As String = "Baudrate"
    Private _Text_Databit As String = "Databit"
    Private _Text_Parity As String = "Parity"
    Private _Text_SerialPort As String = "Serial Port"
    Private _Text_Stopbit As String = "Stopbit"
    Private _Text_COMTabPage As String = "COM"
    Private _Text_ServerSettings As String = "Server Settings"
    Private _Text_SelectLocalAddress As String = "Select Local Address"
    Private _Text_SelectLocalPort As String = "Select Local Port"
    Private _Text_MaxPendingConnectionQueueLenght As String = "Max Pending Connection Queue Lenght"
    Private _Text_ServerTabPage As String = "Server"
    Private _Text_NetworkConfiguration As String = "Network configuration"
    Private _Text_IPAddress As String = "IP Address"
    Private _Text_Port As String = "Port"
    Private _Text_TestConnection As String = "Test Connection"
    Private _Text_TCPTabPage As String = "TCP-IP"
    Private _Text_UseProxyServer As String = "Use proxy server"
    Private _Text_ListenMode As String = "Listen Mode"
    Private _Text_CheckListenMode As String = "Use only listen Mode"
    Private _Text_UseKeepAliveCommand As String = "Use keep alive command"
    Private _Text_Metrical As String = "Metrical Info"
    Private _Text_Extra As String = "Generic Info"
    Private _Text_Alibi As String = "With Alibi Memory"
    Private _Text_Approved As String = "Approved"
    Private _TextFormConfiguration As String = "Configuration"
    Private _TextScaleConfiguration As String = "Scale Configuration"
    Private _TextScaleDescription As String = "Scale Description"
    Private _TextTabScaleConfiguration As String = "Communication"
    Private _TextTabMetricalInfo As String = "Metrical Info"
    ''' <summary>
    ''' Shown when the description is empty after trimming.
    ''' </summary>
    Private _DescriptionErrorMessage As String = "Insert a valid description"
    Private _PlatformErrorMessage As String = "Configure one platform at least"
    Private _Platform_Text As String = "Platform"
    Private _Platform_Capacity_Text As String = "Capacity:"
    Private _Platform_Division_Text As String = "Division:"
    Private _Platform_Decimals_Text As String = "Decimals:"
    ''' <summary>
    ''' Shown when DescriptionExists finds a scale file with the entered description.
    ''' </summary>
    Private _TextDescriptionExists As String = "Another scale has been configured with this description. Cannot continue."
    Private _Text_Automatic_Search As String = "Automatic Search"
    Private _Text_UdpNetwork_Scale As String = "UDP (Network)"
    Private _Text_CheckSum As String = "Calcola CheckSum"
    Private _Text_Reciving_Prefix As String = "Receiving Prefix"
    Private _Text_TransmissionPrefix As String = "Transmission prefix"
    Private _Text_CommandTimeout As String = "Command Timeout"
    Private _Text_ExperMode_Title As String = "Expert Mode"
    Private _Text_Expert_Mode As String = "Enable Expert Mode"
    Private _Text_LogSettings As String = "Log Settings"
    Private _Text_Enable_Log As String = "Enable Log"
    Private _Text_OKButton As String = "OK"
    ''' <summary>
    ''' Used as the whole caption of a platform whose Name is exactly "Remote", instead of the
    ''' Platform prefix followed by the name.
    ''' </summary>
    Private _Text_Remote As String = "Remote"
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Opens the window for a new scale.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Applies the default texts, so every control has a caption even if the caller never calls
        ' SetText. Capacities is still Nothing here, so LoadPlatforms builds only the header row.
        SetText()
    End Sub

    ''' <summary>
    ''' Opens the window for the scale saved in ConfigurationFileName. Its description is the file
    ''' name without extension; ConfigurationFileName keeps the full path until OK.
    ''' </summary>
    Public Sub New(ByVal ConfigurationFileName As String)
        ' Runs the parameterless constructor first, so TextBoxDescription exists before it is
        ' filled.
        Me.New()
        _ConfigurationFileName = ConfigurationFileName
        Try
            TextBoxDescription.Text = CStr(ClassScale.GetDescription(ConfigurationFileName))
        Catch ex As Exception
            ' If GetDescription throws, the error is logged and the box stays empty, so pressing
            ' OK will ask for a description.
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    Private Sub InitializeComponent()
        Dim _Top As New TableLayoutPanel
        Dim _Bottom As New FlowLayoutPanel

        Me.SuspendLayout()

        'Description
        LabelDescription = New Label With {.Name = "LabelDescription", .AutoSize = True, .Anchor = AnchorStyles.Left}
        TextBoxDescription = New TextBox With {.Name = "TextBoxDescription", .Dock = DockStyle.Fill}
        _Top.Name = "TableDescription"
        _Top.Dock = DockStyle.Top
        _Top.Height = 32
        _Top.ColumnCount = 2
        _Top.RowCount = 1
        _Top.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        _Top.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        _Top.Controls.Add(LabelDescription, 0, 0)
        _Top.Controls.Add(TextBoxDescription, 1, 0)

        'Communication
        _UCCommunication = New UCCommunication
        _UCCommunication.Name = "UCCommunication"
        _UCCommunication.Dock = DockStyle.Fill
        GroupBoxScaleConfiguration = New GroupBox With {.Name = "GroupBoxScaleConfiguration", .Dock = DockStyle.Fill}
        GroupBoxScaleConfiguration.Controls.Add(_UCCommunication)
        TabPageScaleConfiguration = New TabPage With {.Name = "TabPageScaleConfiguration"}
        TabPageScaleConfiguration.Controls.Add(GroupBoxScaleConfiguration)

        'Metrical info, listen mode, checksum and log
        CheckBoxAlibi = NewCheckBox("CheckBoxAlibi", 10, 20)
        CheckBoxApproved = NewCheckBox("CheckBoxApproved", 10, 45)
        LabelClass = New Label With {.Name = "LabelClass", .Text = "Class", .Location = New Point(10, 74), .AutoSize = True}
        TextBoxClass = New TextBox With {.Name = "TextBoxClass", .Location = New Point(120, 70), .Width = 80}
        GroupBoxMetrical = New GroupBox With {.Name = "GroupBoxMetrical", .Location = New Point(8, 8), .Size = New Size(290, 105)}
        GroupBoxMetrical.Controls.AddRange(New Control() {CheckBoxAlibi, CheckBoxApproved, LabelClass, TextBoxClass})

        CheckBoxListenMode = NewCheckBox("CheckBoxListenMode", 10, 20)
        CheckBoxUseKeepAlive = NewCheckBox("CheckBoxUseKeepAlive", 10, 45)
        GroupBoxListenMode = New GroupBox With {.Name = "GroupBoxListenMode", .Location = New Point(10, 20), .Size = New Size(270, 75)}
        GroupBoxListenMode.Controls.AddRange(New Control() {CheckBoxListenMode, CheckBoxUseKeepAlive})
        CheckBoxCheckSum = NewCheckBox("CheckBoxCheckSum", 20, 100)
        CheckBoxEnableLog = NewCheckBox("CheckBoxEnableLog", 10, 20)
        GroupBoxLog = New GroupBox With {.Name = "GroupBoxLog", .Location = New Point(10, 125), .Size = New Size(270, 50)}
        GroupBoxLog.Controls.Add(CheckBoxEnableLog)
        GroupBoxExtra = New GroupBox With {.Name = "GroupBoxExtra", .Location = New Point(305, 8), .Size = New Size(290, 185)}
        GroupBoxExtra.Controls.AddRange(New Control() {GroupBoxListenMode, CheckBoxCheckSum, GroupBoxLog})

        TabPageMetricalInfo = New TabPage With {.Name = "TabPageMetricalInfo"}
        TabPageMetricalInfo.Controls.AddRange(New Control() {GroupBoxMetrical, GroupBoxExtra})

        'Platforms: one row per capacity, built when Capacities is set
        TablePlatforms = New TableLayoutPanel With {.Name = "TablePlatforms", .Dock = DockStyle.Fill, .ColumnCount = 6, .AutoScroll = True}
        TabPagePlatforms = New TabPage With {.Name = "TabPagePlatforms"}
        TabPagePlatforms.Controls.Add(TablePlatforms)

        TabControlConfiguration = New TabControl With {.Name = "TabControlConfiguration", .Dock = DockStyle.Fill}
        TabControlConfiguration.TabPages.AddRange(New TabPage() {TabPageScaleConfiguration, TabPageMetricalInfo, TabPagePlatforms})

        'OK
        ButtonOK = New Button With {.Name = "ButtonOK", .Width = 90}
        AddHandler ButtonOK.Click, AddressOf ButtonOK_Click
        _Bottom.Name = "PanelButtons"
        _Bottom.Dock = DockStyle.Bottom
        _Bottom.Height = 36
        _Bottom.FlowDirection = FlowDirection.RightToLeft
        _Bottom.Controls.Add(ButtonOK)

        Me.Controls.Add(TabControlConfiguration)
        Me.Controls.Add(_Top)
        Me.Controls.Add(_Bottom)
        Me.Name = "FormConfiguration"
        Me.ClientSize = New Size(640, 520)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Helper for the check boxes placed at fixed positions. Their captions are filled in later by
    ''' SetText.
    ''' </summary>
    Private Function NewCheckBox(ByVal Name As String, ByVal X As Integer, ByVal Y As Integer) As CheckBox
        Return New CheckBox With {.Name = Name, .Location = New Point(X, Y), .AutoSize = True}
    End Function
#End Region

#Region " Properties "
    ''' <summary>
    ''' The communication settings of the scale.
    ''' </summary>
    Public ReadOnly Property UCCommunication As UCCommunication
        Get
            ' Exposed so the owner can load and read the communication settings. This window
            ' itself reads and writes only the metrical, listen, keep-alive, checksum and log
            ' members.
            Return _UCCommunication
        End Get
    End Property

    ''' <summary>
    ''' The platforms shown one per row. After OK, GetGlobalConfiguration puts the edited rows back.
    ''' </summary>
    Public Property Capacities As List(Of ClassCapacity)
        Get
            Return _Capacities
        End Get
        Set(ByVal value As List(Of ClassCapacity))
            _Capacities = value
            ' Rebuilds every row at once from the new list. Setting it while the window is open
            ' discards edits made in the old rows.
            LoadPlatforms()
        End Set
    End Property

    ''' <summary>
    ''' The file given to New until OK; after GetGlobalConfiguration following OK, the description,
    ''' which is the name (without ".xml") the scale is saved under.
    ''' </summary>
    Public ReadOnly Property ConfigurationFileName As String
        Get
            Return _ConfigurationFileName
        End Get
    End Property

    ''' <summary>
    ''' True when an existing scale is configured, False when a new one is added.
    ''' </summary>
    Public WriteOnly Property OnConfigure As Boolean
        Set(ByVal value As Boolean)
            _OnConfigure = value
        End Set
    End Property

    Public WriteOnly Property IsTouchScreen As Boolean
        Set(ByVal value As Boolean)
            _IsTouchScreen = value
        End Set
    End Property

    Public WriteOnly Property ShowKeyboardOnScreen As Boolean
        Set(ByVal value As Boolean)
            _ShowKeyboardOnScreen = value
        End Set
    End Property

    ''' <summary>
    ''' When True, OK needs at least one enabled platform.
    ''' </summary>
    Public WriteOnly Property PiattaformeObbligatorie As Boolean
        Set(ByVal value As Boolean)
            _PiattaformeObbligatorie = value
        End Set
    End Property

    ''' <summary>
    ''' Like every Text_ setter, this only stores the string; it is shown when SetText runs.
    ''' </summary>
    Public WriteOnly Property Text_Address485 As String
        Set(ByVal value As String)
            _Text_Address485 = value
        End Set
    End Property
    Public WriteOnly Property Text_UseKernelAPI As String
        Set(ByVal value As String)
            _Text_UseKernelAPI = value
        End Set
    End Property
    Public WriteOnly Property Text_AdvancedSettings As String
        Set(ByVal value As String)
            _Text_AdvancedSettings = value
        End Set
    End Property
    Public WriteOnly Property Text_ReceivingSuffix As String
        Set(ByVal value As String)
            _Text_ReceivingSuffix = value
        End Set
    End Property
    Public WriteOnly Property Text_TransmissionSuffix As String
        Set(ByVal value As String)
            _Text_TransmissionSuffix = value
        End Set
    End Property
    Public WriteOnly Property Text_AdvantageTabPage As String
        Set(ByVal value As String)
            _Text_AdvantageTabPage = value
        End Set
    End Property
    Public WriteOnly Property Text_TimerRequest As String
        Set(ByVal value As String)
            _Text_TimerRequest = value
        End Set
    End Property
    Public WriteOnly Property Text_UnitaDiMisura As String
        Set(ByVal value As String)
            _Text_UnitaDiMisura = value
        End Set
    End Property
    Public WriteOnly Property Text_CommunicationModeSelection As String
        Set(ByVal value As String)
            _Text_CommunicationModeSelection = value
        End Set
    End Property
    Public WriteOnly Property Text_COMCommunicationMode As String
        Set(ByVal value As String)
            _Text_COMCommunicationMode = value
        End Set
    End Property
    Public WriteOnly Property Text_TCPCommunicationMode As String
        Set(ByVal value As String)
            _Text_TCPCommunicationMode = value
        End Set
    End Property
    Public WriteOnly Property Text_BasicTabPage As String
        Set(ByVal value As String)
            _Text_BasicTabPage = value
        End Set
    End Property
    Public WriteOnly Property Text_SerialPortConfiguration As String
        Set(ByVal value As String)
            _Text_SerialPortConfiguration = value
        End Set
    End Property
    Public WriteOnly Property Text_Baudrate As String
        Set(ByVal value As String)
            _Text_Baudrate = value
        End Set
    End Property
    Public WriteOnly Property Text_Databit As String
        Set(ByVal value As String)
            _Text_Databit = value
        End Set
    End Property
    Public WriteOnly Property Text_Parity As String
        Set(ByVal value As String)
            _Text_Parity = value
        End Set
    End Property
    Public WriteOnly Property Text_SerialPort As String
        Set(ByVal value As String)
            _Text_SerialPort = value
        End Set
    End Property
    Public WriteOnly Property Text_Stopbit As String
        Set(ByVal value As String)
            _Text_Stopbit = value
        End Set
    End Property
    Public WriteOnly Property Text_COMTabPage As String
        Set(ByVal value As String)
            _Text_COMTabPage = value
        End Set
    End Property
    Public WriteOnly Property Text_ServerSettings As String
        Set(ByVal value As String)
            _Text_ServerSettings = value
        End Set
    End Property
    Public WriteOnly Property Text_SelectLocalAddress As String
        Set(ByVal value As String)
            _Text_SelectLocalAddress = value
        End Set
    End Property
    Public WriteOnly Property Text_SelectLocalPort As String
        Set(ByVal value As String)
            _Text_SelectLocalPort = value
        End Set
    End Property
    Public WriteOnly Property Text_MaxPendingConnectionQueueLenght As String
        Set(ByVal value As String)
            _Text_MaxPendingConnectionQueueLenght = value
        End Set
    End Property
    Public WriteOnly Property Text_ServerTabPage As String
        Set(ByVal value As String)
            _Text_ServerTabPage = value
        End Set
    End Property
    Public WriteOnly Property Text_NetworkConfiguration As String
        Set(ByVal value As String)
            _Text_NetworkConfiguration = value
        End Set
    End Property
    Public WriteOnly Property Text_IPAddress As String
        Set(ByVal value As String)
            _Text_IPAddress = value
        End Set
    End Property
    Public WriteOnly Property Text_Port As String
        Set(ByVal value As String)
            _Text_Port = value
        End Set
    End Property
    Public WriteOnly Property Text_TestConnection As String
        Set(ByVal value As String)
            _Text_TestConnection = value
        End Set
    End Property
    Public WriteOnly Property Text_TCPTabPage As String
        Set(ByVal value As String)
            _Text_TCPTabPage = value
        End Set
    End Property
    Public WriteOnly Property Text_UseProxyServer As String
        Set(ByVal value As String)
            _Text_UseProxyServer = value
        End Set
    End Property
    Public WriteOnly Property Text_ListenMode As String
        Set(ByVal value As String)
            _Text_ListenMode = value
        End Set
    End Property
    Public WriteOnly Property Text_CheckListenMode As String
        Set(ByVal value As String)
            _Text_CheckListenMode = value
        End Set
    End Property
    Public WriteOnly Property Text_UseKeepAliveCommand As String
        Set(ByVal value As String)
            _Text_UseKeepAliveCommand = value
        End Set
    End Property
    Public WriteOnly Property Text_Metrical As String
        Set(ByVal value As String)
            _Text_Metrical = value
        End Set
    End Property
    Public WriteOnly Property Text_Extra As String
        Set(ByVal value As String)
            _Text_Extra = value
        End Set
    End Property
    Public WriteOnly Property Text_Alibi As String
        Set(ByVal value As String)
            _Text_Alibi = value
        End Set
    End Property
    Public WriteOnly Property Text_Approved As String
        Set(ByVal value As String)
            _Text_Approved = value
        End Set
    End Property
    Public WriteOnly Property TextFormConfiguration As String
        Set(ByVal value As String)
            _TextFormConfiguration = value
        End Set
    End Property
    Public WriteOnly Property TextScaleConfiguration As String
        Set(ByVal value As String)
            _TextScaleConfiguration = value
        End Set
    End Property
    Public WriteOnly Property TextScaleDescription As String
        Set(ByVal value As String)
            _TextScaleDescription = value
        End Set
    End Property
    Public WriteOnly Property TextTabScaleConfiguration As String
        Set(ByVal value As String)
            _TextTabScaleConfiguration = value
        End Set
    End Property
    Public WriteOnly Property TextTabMetricalInfo As String
        Set(ByVal value As String)
            _TextTabMetricalInfo = value
        End Set
    End Property
    Public WriteOnly Property DescriptionErrorMessage As String
        Set(ByVal value As String)
            _DescriptionErrorMessage = value
        End Set
    End Property
    Public WriteOnly Property PlatformErrorMessage As String
        Set(ByVal value As String)
            _PlatformErrorMessage = value
        End Set
    End Property
    Public WriteOnly Property Platform_Text As String
        Set(ByVal value As String)
            _Platform_Text = value
        End Set
    End Property
    Public WriteOnly Property Platform_Capacity_Text As String
        Set(ByVal value As String)
            _Platform_Capacity_Text = value
        End Set
    End Property
    Public WriteOnly Property Platform_Division_Text As String
        Set(ByVal value As String)
            _Platform_Division_Text = value
        End Set
    End Property
    Public WriteOnly Property Platform_Decimals_Text As String
        Set(ByVal value As String)
            _Platform_Decimals_Text = value
        End Set
    End Property
    Public WriteOnly Property TextDescriptionExists As String
        Set(ByVal value As String)
            _TextDescriptionExists = value
        End Set
    End Property
    Public WriteOnly Property Text_Automatic_Search As String
        Set(ByVal value As String)
            _Text_Automatic_Search = value
        End Set
    End Property
    Public WriteOnly Property Text_UdpNetwork_Scale As String
        Set(ByVal value As String)
            _Text_UdpNetwork_Scale = value
        End Set
    End Property
    Public WriteOnly Property Text_CheckSum As String
        Set(ByVal value As String)
            _Text_CheckSum = value
        End Set
    End Property
    Public WriteOnly Property Text_Reciving_Prefix As String
        Set(ByVal value As String)
            _Text_Reciving_Prefix = value
        End Set
    End Property
    Public WriteOnly Property Text_TransmissionPrefix As String
        Set(ByVal value As String)
            _Text_TransmissionPrefix = value
        End Set
    End Property
    Public WriteOnly Property Text_CommandTimeout As String
        Set(ByVal value As String)
            _Text_CommandTimeout = value
        End Set
    End Property
    Public WriteOnly Property Text_ExperMode_Title As String
        Set(ByVal value As String)
            _Text_ExperMode_Title = value
        End Set
    End Property
    Public WriteOnly Property Text_Expert_Mode As String
        Set(ByVal value As String)
            _Text_Expert_Mode = value
        End Set
    End Property
    Public WriteOnly Property Text_LogSettings As String
        Set(ByVal value As String)
            _Text_LogSettings = value
        End Set
    End Property
    Public WriteOnly Property Text_Enable_Log As String
        Set(ByVal value As String)
            _Text_Enable_Log = value
        End Set
    End Property
    Public WriteOnly Property Text_OKButton As String
        Set(ByVal value As String)
            _Text_OKButton = value
        End Set
    End Property
    Public WriteOnly Property Text_Remote As String
        Set(ByVal value As String)
            _Text_Remote = value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Applies the texts set through the Text_ properties to the window.
    ''' </summary>
    Public Sub SetText()
        ' Captions are copied from the fields only at this moment. Call it again after changing
        ' any Text_ property.
        Me.Text = _TextFormConfiguration
        LabelDescription.Text = _TextScaleDescription
        TabPageScaleConfiguration.Text = _TextTabScaleConfiguration
        GroupBoxScaleConfiguration.Text = _TextScaleConfiguration
        TabPageMetricalInfo.Text = _TextTabMetricalInfo
        GroupBoxMetrical.Text = _Text_Metrical
        CheckBoxAlibi.Text = _Text_Alibi
        CheckBoxApproved.Text = _Text_Approved
        GroupBoxExtra.Text = _Text_Extra
        GroupBoxListenMode.Text = _Text_ListenMode
        CheckBoxListenMode.Text = _Text_CheckListenMode
        CheckBoxUseKeepAlive.Text = _Text_UseKeepAliveCommand
        CheckBoxCheckSum.Text = _Text_CheckSum
        GroupBoxLog.Text = _Text_LogSettings
        CheckBoxEnableLog.Text = _Text_Enable_Log
        TabPagePlatforms.Text = _Platform_Text
        ButtonOK.Text = _Text_OKButton
        ' Rebuilding the platform table is how the header and row captions pick up new texts. It
        ' also resets every row to the values in Capacities.
        LoadPlatforms()
    End Sub

    ''' <summary>
    ''' After OK, takes the description as ConfigurationFileName, the platform rows into Capacities
    ''' and the metrical info, listen mode, keep-alive, checksum and log into UCCommunication, which
    ''' is what SaveConfiguration writes. After Cancel nothing changes.
    ''' </summary>
    Public Sub GetGlobalConfiguration()
        ' DialogResult is OK only after ButtonOK_Click accepted the input, so the description and
        ' platform checks have already passed when the code below runs.
        If Me.DialogResult <> DialogResult.OK Then Exit Sub
        Try
            ' Trimmed the same way as in ButtonOK_Click, so "  Line1 " becomes "Line1", the exact
            ' name DescriptionExists tested.
            _ConfigurationFileName = TextBoxDescription.Text.Trim

            ' Without a platform list nothing is rebuilt, and Capacities stays Nothing.
            If _Capacities IsNot Nothing Then
                Dim _List As New List(Of ClassCapacity)
                ' Each row is found by prefix plus index: index 2 reads "NumericCapacity2",
                ' "ComboCapacityUnit2" and so on. This relies on LoadPlatforms having built the
                ' rows from this same list, so the counts match.
                For _I As Integer = 0 To _Capacities.Count - 1
                    ' The name comes from the old item because the grid has no field for it.
                    ' Enabled state, capacity, division, decimals and both units come from the
                    ' row's controls.
                    _List.Add(New ClassCapacity(PlatformControl(Of CheckBox)("CheckBoxPlatform", _I).Checked,
                                                _Capacities(_I).Name,
                                                PlatformControl(Of NumericUpDown)("NumericCapacity", _I).Value,
                                                CType(PlatformControl(Of ComboBox)("ComboCapacityUnit", _I).SelectedItem, ClassCapacity.eUnitaDiMisura),
                                                PlatformControl(Of NumericUpDown)("NumericDivision", _I).Value,
                                                CType(PlatformControl(Of ComboBox)("ComboDivisionUnit", _I).SelectedItem, ClassCapacity.eUnitaDiMisura),
                                                PlatformControl(Of NumericUpDown)("NumericDecimals", _I).Value))
                Next
                ' If reading any row throws, this assignment and the lines below are skipped. The
                ' caller then keeps the old list and the communication values are not updated.
                _Capacities = _List
            End If

            ' Copies the second tab back into the communication control, the reverse of what
            ' OnLoad does.
            _UCCommunication.Alibi = CheckBoxAlibi.Checked
            _UCCommunication.Approved = CheckBoxApproved.Checked
            _UCCommunication.ScaleClass = TextBoxClass.Text
            _UCCommunication.OnlyListen = CheckBoxListenMode.Checked
            _UCCommunication.UseKeepAliveCommand = CheckBoxUseKeepAlive.Checked
            _UCCommunication.Checksum = CheckBoxCheckSum.Checked
            _UCCommunication.EnableLog = CheckBoxEnableLog.Checked
        Catch ex As Exception
            ' Errors are logged, not raised to the caller.
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one row per capacity: enabled, capacity and unit, division and unit, decimals.
    ''' </summary>
    Private Sub LoadPlatforms()
        ' Guards against being called from SetText or the Capacities setter before the table has
        ' been built.
        If TablePlatforms Is Nothing Then Exit Sub
        Try
            ' Layout is suspended while six controls per row are added, and Finally resumes it
            ' even if a row fails.
            TablePlatforms.SuspendLayout()
            ' Old rows are dropped, so edits not yet read by GetGlobalConfiguration are lost.
            TablePlatforms.Controls.Clear()
            TablePlatforms.RowStyles.Clear()
            ' Row 0 holds the headers. The unit header appears twice: over the capacity unit
            ' column and over the division unit column.
            TablePlatforms.Controls.Add(New Label With {.Text = _Platform_Text, .AutoSize = True}, 0, 0)
            TablePlatforms.Controls.Add(New Label With {.Text = _Platform_Capacity_Text, .AutoSize = True}, 1, 0)
            TablePlatforms.Controls.Add(New Label With {.Text = _Text_UnitaDiMisura, .AutoSize = True}, 2, 0)
            TablePlatforms.Controls.Add(New Label With {.Text = _Platform_Division_Text, .AutoSize = True}, 3, 0)
            TablePlatforms.Controls.Add(New Label With {.Text = _Text_UnitaDiMisura, .AutoSize = True}, 4, 0)
            TablePlatforms.Controls.Add(New Label With {.Text = _Platform_Decimals_Text, .AutoSize = True}, 5, 0)
            If _Capacities IsNot Nothing Then
                For _I As Integer = 0 To _Capacities.Count - 1
                    Dim _Cap As ClassCapacity = _Capacities(_I)
                    Dim _Caption As String = _Platform_Text & " " & _Cap.Name
                    ' With the default texts, Name "1" gives the caption "Platform 1", while Name
                    ' "Remote" gives only the Remote text.
                    If _Cap.Name = "Remote" Then _Caption = _Text_Remote
                    TablePlatforms.Controls.Add(New CheckBox With {.Name = "CheckBoxPlatform" & _I, .Text = _Caption, .Checked = _Cap.Enabled, .AutoSize = True}, 0, _I + 1)
                    TablePlatforms.Controls.Add(NewNumeric("NumericCapacity" & _I, _Cap.Capacity, 3), 1, _I + 1)
                    TablePlatforms.Controls.Add(NewUnit("ComboCapacityUnit" & _I, _Cap.CapacityUnit), 2, _I + 1)
                    TablePlatforms.Controls.Add(NewNumeric("NumericDivision" & _I, _Cap.Division, 3), 3, _I + 1)
                    TablePlatforms.Controls.Add(NewUnit("ComboDivisionUnit" & _I, _Cap.DivisionUnit), 4, _I + 1)
                    ' Decimals use zero decimal places; capacity and division use three.
                    TablePlatforms.Controls.Add(NewNumeric("NumericDecimals" & _I, _Cap.Decimals, 0), 5, _I + 1)
                Next
            End If
        Catch ex As Exception
            ' A failing row is logged, and the rows after it are not built.
            LogFile.LOG_FILE.FileLog(ex)
        Finally
            TablePlatforms.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Maximum is set in the initializer, before Value, because the default range is 0 to 100; a
    ''' capacity of 1500 would throw if Value were set first. A value below 0 or above 1000000 still
    ''' throws here, and LoadPlatforms logs it.
    ''' </summary>
    Private Function NewNumeric(ByVal Name As String, ByVal Value As Decimal, ByVal DecimalPlaces As Integer) As NumericUpDown
        Dim _Num As New NumericUpDown With {.Name = Name, .DecimalPlaces = DecimalPlaces, .Maximum = 1000000, .Width = 90}
        _Num.Value = Value
        Return _Num
    End Function

    ''' <summary>
    ''' Only Kg and g are offered. Any other unit matches no item and leaves the list without a
    ''' selection, which GetGlobalConfiguration converts from Nothing to the enum's default value.
    ''' </summary>
    Private Function NewUnit(ByVal Name As String, ByVal Value As ClassCapacity.eUnitaDiMisura) As ComboBox
        Dim _Combo As New ComboBox With {.Name = Name, .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 60}
        _Combo.Items.Add(ClassCapacity.eUnitaDiMisura.Kg)
        _Combo.Items.Add(ClassCapacity.eUnitaDiMisura.g)
        ' The selection is found by comparing the boxed enum value with each boxed item.
        _Combo.SelectedItem = Value
        Return _Combo
    End Function

    ''' <summary>
    ''' Looks up a table control by name: Prefix "CheckBoxPlatform" with Index 0 gives
    ''' "CheckBoxPlatform0". A missing name returns Nothing, and the caller's property access then
    ''' throws.
    ''' </summary>
    Private Function PlatformControl(Of T As Control)(ByVal Prefix As String, ByVal Index As Integer) As T
        Return CType(TablePlatforms.Controls(Prefix & Index), T)
    End Function

    ''' <summary>
    ''' The metrical info, listen mode, keep-alive, checksum and log start from UCCommunication,
    ''' which ReloadScale fills from the configured scale.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' The boxes are filled before MyBase.OnLoad raises Load, so Load handlers already see
        ' these values.
        Try
            CheckBoxAlibi.Checked = _UCCommunication.Alibi
            CheckBoxApproved.Checked = _UCCommunication.Approved
            TextBoxClass.Text = _UCCommunication.ScaleClass
            CheckBoxListenMode.Checked = _UCCommunication.OnlyListen
            CheckBoxUseKeepAlive.Checked = _UCCommunication.UseKeepAliveCommand
            CheckBoxCheckSum.Checked = _UCCommunication.Checksum
            CheckBoxEnableLog.Checked = _UCCommunication.EnableLog
        Catch ex As Exception
            ' On failure the remaining boxes keep their defaults, and the window still loads.
            LogFile.LOG_FILE.FileLog(ex)
        End Try
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Closes with OK only when the description is given and used by no other scale file, and,
    ''' with mandatory platforms, when one platform at least is enabled.
    ''' </summary>
    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Trimmed so that a description made only of spaces counts as empty.
        Dim _Description As String = TextBoxDescription.Text.Trim
        If _Description = "" Then
            MessageBox.Show(_DescriptionErrorMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Checks the files on disk each time OK is pressed, so a file created meanwhile by another
        ' window is noticed.
        If DescriptionExists(_Description) Then
            MessageBox.Show(_TextDescriptionExists, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' The platform check applies only when the caller made platforms mandatory.
        If _PiattaformeObbligatorie And Not PlatformConfigured() Then
            MessageBox.Show(_PlatformErrorMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Setting DialogResult closes a window opened with ShowDialog and makes ShowDialog return
        ' OK. The caller then calls GetGlobalConfiguration.
        Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' True when another scale already has a file under this description. When configuring, the
    ''' scale's own file does not count.
    ''' </summary>
    Private Function DescriptionExists(ByVal Description As String) As Boolean
        ' Here _ConfigurationFileName is still the path given to New. Example: configuring the
        ' scale saved as "Line1.xml" and keeping "line1" compares equal ignoring case, so the
        ' scale's own file does not block OK. For a new scale this shortcut is skipped, and any
        ' existing file with that name blocks OK.
        If _OnConfigure AndAlso String.Compare(CStr(ClassScale.GetDescription(_ConfigurationFileName)), Description, True) = 0 Then Return False
        ' The path is built from the application folder, so the description "Line2" checks for
        ' Configuration\ComConfig\Scales\Line2.xml under that folder.
        Return File.Exists(My.Application.Info.DirectoryPath & "\Configuration\ComConfig\Scales\" & Description & ".xml")
    End Function

    ''' <summary>
    ''' Reads the row check boxes, not the Enabled flags in Capacities, so ticks made before
    ''' pressing OK count.
    ''' </summary>
    Private Function PlatformConfigured() As Boolean
        ' No list means no platform, which blocks OK when platforms are mandatory.
        If _Capacities Is Nothing Then Return False
        For _I As Integer = 0 To _Capacities.Count - 1
            If PlatformControl(Of CheckBox)("CheckBoxPlatform", _I).Checked Then Return True
        Next
        Return False
    End Function
#End Region

End Class
