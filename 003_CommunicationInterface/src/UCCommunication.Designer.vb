<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UCCommunication
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Builds the pages: basic (mode), COM, TCP, advanced (framing, timing, expert mode) and
    ''' server (relay listener). Each page is a two-column table of captions and editors.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LabelDescription = New Label()
        Me.TabControlSettings = New TabControl()
        Me.SuspendLayout()

        Me.LabelDescription.Name = "LabelDescription"
        Me.LabelDescription.Dock = DockStyle.Top
        Me.LabelDescription.Height = 20
        Me.LabelDescription.Text = "Communication configuration"

        Me.TabControlSettings.Name = "TabControlSettings"
        Me.TabControlSettings.Dock = DockStyle.Fill

        'Basic settings
        Me.TabPageBasic = NewPage("TabPageBasic", "Basic settings")
        Me.LabelBasicDescription = NewCaption("LabelBasicDescription", "Communication mode")
        Me.RadioCOM = NewRadio("RadioCOM", "Serial port (COM)")
        Me.RadioTCP = NewRadio("RadioTCP", "Network (TCP/IP)")
        Me.RadioUDP = NewRadio("RadioUDP", "Network (UDP)")
        AddRow(Me.TabPageBasic, Me.LabelBasicDescription, Nothing)
        AddRow(Me.TabPageBasic, Nothing, Me.RadioCOM)
        AddRow(Me.TabPageBasic, Nothing, Me.RadioTCP)
        AddRow(Me.TabPageBasic, Nothing, Me.RadioUDP)

        'COM settings
        Me.TabPageCOM = NewPage("TabPageCOM", "COM")
        Me.LabelCOMDescription = NewCaption("LabelCOMDescription", "Serial port configuration")
        Me.LabelSerial = NewCaption("LabelSerial", "Serial port")
        Me.ComboSerial = NewCombo("ComboSerial", ComboBoxStyle.DropDown)
        Me.LabelBaud = NewCaption("LabelBaud", "Baudrate")
        Me.ComboBaud = NewCombo("ComboBaud", ComboBoxStyle.DropDown)
        Me.LabelParity = NewCaption("LabelParity", "Parity")
        Me.ComboParity = NewCombo("ComboParity", ComboBoxStyle.DropDownList)
        Me.LabelDataBits = NewCaption("LabelDataBits", "Data bits")
        Me.ComboDataBits = NewCombo("ComboDataBits", ComboBoxStyle.DropDownList)
        Me.LabelStopBits = NewCaption("LabelStopBits", "Stop bits")
        Me.ComboStopBits = NewCombo("ComboStopBits", ComboBoxStyle.DropDownList)
        AddRow(Me.TabPageCOM, Me.LabelCOMDescription, Nothing)
        AddRow(Me.TabPageCOM, Me.LabelSerial, Me.ComboSerial)
        AddRow(Me.TabPageCOM, Me.LabelBaud, Me.ComboBaud)
        AddRow(Me.TabPageCOM, Me.LabelParity, Me.ComboParity)
        AddRow(Me.TabPageCOM, Me.LabelDataBits, Me.ComboDataBits)
        AddRow(Me.TabPageCOM, Me.LabelStopBits, Me.ComboStopBits)

        'TCP settings
        Me.TabPageTCP = NewPage("TabPageTCP", "TCP/IP")
        Me.LabelTCPDescription = NewCaption("LabelTCPDescription", "Network configuration")
        Me.LabelIPAddress = NewCaption("LabelIPAddress", "IP address")
        Me.TextIPAddress = NewText("TextIPAddress")
        Me.LabelTCPPort = NewCaption("LabelTCPPort", "Port")
        Me.TextTCPPort = NewText("TextTCPPort")
        Me.CheckUseProxy = NewCheck("CheckUseProxy", "Use proxy server")
        Me.LabelProxyAddress = NewCaption("LabelProxyAddress", "IP address")
        Me.TextProxyAddress = NewText("TextProxyAddress")
        Me.LabelProxyPort = NewCaption("LabelProxyPort", "Port")
        Me.TextProxyPort = NewText("TextProxyPort")
        AddRow(Me.TabPageTCP, Me.LabelTCPDescription, Nothing)
        AddRow(Me.TabPageTCP, Me.LabelIPAddress, Me.TextIPAddress)
        AddRow(Me.TabPageTCP, Me.LabelTCPPort, Me.TextTCPPort)
        AddRow(Me.TabPageTCP, Nothing, Me.CheckUseProxy)
        AddRow(Me.TabPageTCP, Me.LabelProxyAddress, Me.TextProxyAddress)
        AddRow(Me.TabPageTCP, Me.LabelProxyPort, Me.TextProxyPort)

        'Advanced settings
        Me.TabPageAdvanced = NewPage("TabPageAdvanced", "Advanced settings")
        Me.LabelAdvancedDescription = NewCaption("LabelAdvancedDescription", "Advanced settings")
        Me.Label485 = NewCaption("Label485", "RS-485 address")
        Me.Text485 = NewText("Text485")
        Me.LabelTXPrefix = NewCaption("LabelTXPrefix", "Transmission prefix")
        Me.ComboTXPrefix = NewFraming("ComboTXPrefix")
        Me.LabelTXSuffix = NewCaption("LabelTXSuffix", "Transmission suffix")
        Me.ComboTXSuffix = NewFraming("ComboTXSuffix")
        Me.LabelRXPrefix = NewCaption("LabelRXPrefix", "Receiving prefix")
        Me.ComboRXPrefix = NewFraming("ComboRXPrefix")
        Me.LabelRXSuffix = NewCaption("LabelRXSuffix", "Receiving suffix")
        Me.ComboRXSuffix = NewFraming("ComboRXSuffix")
        Me.LabelTimer = NewCaption("LabelTimer", "Request interval (ms)")
        Me.NumericTimer = NewNumeric("NumericTimer", 1, 3600000)
        Me.LabelConnectionTimeout = NewCaption("LabelConnectionTimeout", "Connection timeout (ms)")
        Me.NumericConnectionTimeout = NewNumeric("NumericConnectionTimeout", 0, 3600000)
        Me.LabelCodePage = NewCaption("LabelCodePage", "Code page")
        Me.NumericCodePage = NewNumeric("NumericCodePage", -1, 65535)
        Me.CheckAPI = NewCheck("CheckAPI", "Use kernel API")
        Me.CheckExpertMode = NewCheck("CheckExpertMode", "Expert mode")
        Me.LabelParserXMLFile = NewCaption("LabelParserXMLFile", "Parser file")
        Me.TextParserXMLFile = NewText("TextParserXMLFile")
        Me.LabelCommand = NewCaption("LabelCommand", "Command")
        Me.TextCommand = NewText("TextCommand")
        Me.LabelCommandLenght = NewCaption("LabelCommandLenght", "Answer length")
        Me.TextCommandLenght = NewText("TextCommandLenght")
        Me.LabelCommandTimeout = NewCaption("LabelCommandTimeout", "Command timeout (ms)")
        Me.TextCommandTimeout = NewText("TextCommandTimeout")
        AddRow(Me.TabPageAdvanced, Me.LabelAdvancedDescription, Nothing)
        AddRow(Me.TabPageAdvanced, Me.Label485, Me.Text485)
        AddRow(Me.TabPageAdvanced, Me.LabelTXPrefix, Me.ComboTXPrefix)
        AddRow(Me.TabPageAdvanced, Me.LabelTXSuffix, Me.ComboTXSuffix)
        AddRow(Me.TabPageAdvanced, Me.LabelRXPrefix, Me.ComboRXPrefix)
        AddRow(Me.TabPageAdvanced, Me.LabelRXSuffix, Me.ComboRXSuffix)
        AddRow(Me.TabPageAdvanced, Me.LabelTimer, Me.NumericTimer)
        AddRow(Me.TabPageAdvanced, Me.LabelConnectionTimeout, Me.NumericConnectionTimeout)
        AddRow(Me.TabPageAdvanced, Me.LabelCodePage, Me.NumericCodePage)
        AddRow(Me.TabPageAdvanced, Nothing, Me.CheckAPI)
        AddRow(Me.TabPageAdvanced, Nothing, Me.CheckExpertMode)
        AddRow(Me.TabPageAdvanced, Me.LabelParserXMLFile, Me.TextParserXMLFile)
        AddRow(Me.TabPageAdvanced, Me.LabelCommand, Me.TextCommand)
        AddRow(Me.TabPageAdvanced, Me.LabelCommandLenght, Me.TextCommandLenght)
        AddRow(Me.TabPageAdvanced, Me.LabelCommandTimeout, Me.TextCommandTimeout)

        'Server settings (relay listener)
        Me.TabPageServer = NewPage("TabPageServer", "Server")
        Me.LabelServerDescription = NewCaption("LabelServerDescription", "Server settings")
        Me.CheckEnableServer = NewCheck("CheckEnableServer", "Enable server")
        Me.LabelListenerIPAddress = NewCaption("LabelListenerIPAddress", "Local address")
        Me.ComboListenerIPAddress = NewCombo("ComboListenerIPAddress", ComboBoxStyle.DropDown)
        Me.LabelListenerPort = NewCaption("LabelListenerPort", "Local port")
        Me.NumericListenerPort = NewNumeric("NumericListenerPort", 0, 65535)
        Me.LabelListenerQueue = NewCaption("LabelListenerQueue", "Max pending connections")
        Me.NumericListenerQueue = NewNumeric("NumericListenerQueue", 1, 1000)
        AddRow(Me.TabPageServer, Me.LabelServerDescription, Nothing)
        AddRow(Me.TabPageServer, Nothing, Me.CheckEnableServer)
        AddRow(Me.TabPageServer, Me.LabelListenerIPAddress, Me.ComboListenerIPAddress)
        AddRow(Me.TabPageServer, Me.LabelListenerPort, Me.NumericListenerPort)
        AddRow(Me.TabPageServer, Me.LabelListenerQueue, Me.NumericListenerQueue)

        Me.TabControlSettings.TabPages.AddRange(New TabPage() {Me.TabPageBasic, Me.TabPageCOM, Me.TabPageTCP, Me.TabPageAdvanced, Me.TabPageServer})
        Me.Controls.Add(Me.TabControlSettings)
        Me.Controls.Add(Me.LabelDescription)
        Me.Name = "UCCommunication"
        Me.Size = New System.Drawing.Size(420, 440)
        Me.ResumeLayout(False)
    End Sub

#Region " Builders "
    Private Function NewPage(ByVal Name As String, ByVal Text As String) As TabPage
        Dim _Page As New TabPage(Text)
        Dim _Table As New TableLayoutPanel
        _Page.Name = Name
        _Table.Name = "Table" & Name
        _Table.Dock = DockStyle.Top
        _Table.AutoSize = True
        _Table.AutoSizeMode = AutoSizeMode.GrowAndShrink
        _Page.AutoScroll = True
        _Table.ColumnCount = 2
        _Table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 160.0!))
        _Table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        _Page.Controls.Add(_Table)
        Return _Page
    End Function

    ''' <summary>
    ''' Adds one row to the page's table: a caption alone spans both columns.
    ''' </summary>
    Private Sub AddRow(ByVal Page As TabPage, ByVal Caption As Control, ByVal Editor As Control)
        Dim _Table As TableLayoutPanel = CType(Page.Controls(0), TableLayoutPanel)
        Dim _Row As Integer = _Table.RowCount
        _Table.RowCount = _Row + 1
        _Table.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        If Caption IsNot Nothing Then
            _Table.Controls.Add(Caption, 0, _Row)
            If Editor Is Nothing Then _Table.SetColumnSpan(Caption, 2)
        End If
        If Editor IsNot Nothing Then _Table.Controls.Add(Editor, 1, _Row)
    End Sub

    Private Function NewCaption(ByVal Name As String, ByVal Text As String) As Label
        Dim _Label As New Label
        _Label.Name = Name
        _Label.Text = Text
        _Label.AutoSize = True
        _Label.Anchor = AnchorStyles.Left
        Return _Label
    End Function

    Private Function NewText(ByVal Name As String) As TextBox
        Dim _Text As New TextBox
        _Text.Name = Name
        _Text.Dock = DockStyle.Fill
        Return _Text
    End Function

    Private Function NewCombo(ByVal Name As String, ByVal Style As ComboBoxStyle) As ComboBox
        Dim _Combo As New ComboBox
        _Combo.Name = Name
        _Combo.DropDownStyle = Style
        _Combo.Dock = DockStyle.Fill
        Return _Combo
    End Function

    ''' <summary>
    ''' Editable list of framing characters, written with the names of the control characters
    ''' (e.g. &lt;CR&gt;&lt;LF&gt;).
    ''' </summary>
    Private Function NewFraming(ByVal Name As String) As ComboBox
        Dim _Combo As ComboBox = NewCombo(Name, ComboBoxStyle.DropDown)
        _Combo.Items.AddRange(New Object() {"", "<CR>", "<LF>", "<CR><LF>", "<STX>", "<ETX>"})
        Return _Combo
    End Function

    Private Function NewRadio(ByVal Name As String, ByVal Text As String) As RadioButton
        Dim _Radio As New RadioButton
        _Radio.Name = Name
        _Radio.Text = Text
        _Radio.AutoSize = True
        Return _Radio
    End Function

    Private Function NewCheck(ByVal Name As String, ByVal Text As String) As CheckBox
        Dim _Check As New CheckBox
        _Check.Name = Name
        _Check.Text = Text
        _Check.AutoSize = True
        Return _Check
    End Function

    Private Function NewNumeric(ByVal Name As String, ByVal Minimum As Integer, ByVal Maximum As Integer) As NumericUpDown
        Dim _Numeric As New NumericUpDown
        _Numeric.Name = Name
        _Numeric.Minimum = Minimum
        _Numeric.Maximum = Maximum
        _Numeric.Dock = DockStyle.Fill
        Return _Numeric
    End Function
#End Region

    Friend WithEvents LabelDescription As Label
    Friend WithEvents TabControlSettings As TabControl
    Friend WithEvents TabPageBasic As TabPage
    Friend WithEvents LabelBasicDescription As Label
    Friend WithEvents RadioCOM As RadioButton
    Friend WithEvents RadioTCP As RadioButton
    Friend WithEvents RadioUDP As RadioButton
    Friend WithEvents TabPageCOM As TabPage
    Friend WithEvents LabelCOMDescription As Label
    Friend WithEvents LabelSerial As Label
    Friend WithEvents ComboSerial As ComboBox
    Friend WithEvents LabelBaud As Label
    Friend WithEvents ComboBaud As ComboBox
    Friend WithEvents LabelParity As Label
    Friend WithEvents ComboParity As ComboBox
    Friend WithEvents LabelDataBits As Label
    Friend WithEvents ComboDataBits As ComboBox
    Friend WithEvents LabelStopBits As Label
    Friend WithEvents ComboStopBits As ComboBox
    Friend WithEvents TabPageTCP As TabPage
    Friend WithEvents LabelTCPDescription As Label
    Friend WithEvents LabelIPAddress As Label
    Friend WithEvents TextIPAddress As TextBox
    Friend WithEvents LabelTCPPort As Label
    Friend WithEvents TextTCPPort As TextBox
    Friend WithEvents CheckUseProxy As CheckBox
    Friend WithEvents LabelProxyAddress As Label
    Friend WithEvents TextProxyAddress As TextBox
    Friend WithEvents LabelProxyPort As Label
    Friend WithEvents TextProxyPort As TextBox
    Friend WithEvents TabPageAdvanced As TabPage
    Friend WithEvents LabelAdvancedDescription As Label
    Friend WithEvents Label485 As Label
    Friend WithEvents Text485 As TextBox
    Friend WithEvents LabelTXPrefix As Label
    Friend WithEvents ComboTXPrefix As ComboBox
    Friend WithEvents LabelTXSuffix As Label
    Friend WithEvents ComboTXSuffix As ComboBox
    Friend WithEvents LabelRXPrefix As Label
    Friend WithEvents ComboRXPrefix As ComboBox
    Friend WithEvents LabelRXSuffix As Label
    Friend WithEvents ComboRXSuffix As ComboBox
    Friend WithEvents LabelTimer As Label
    Friend WithEvents NumericTimer As NumericUpDown
    Friend WithEvents LabelConnectionTimeout As Label
    Friend WithEvents NumericConnectionTimeout As NumericUpDown
    Friend WithEvents LabelCodePage As Label
    Friend WithEvents NumericCodePage As NumericUpDown
    Friend WithEvents CheckAPI As CheckBox
    Friend WithEvents CheckExpertMode As CheckBox
    Friend WithEvents LabelParserXMLFile As Label
    Friend WithEvents TextParserXMLFile As TextBox
    Friend WithEvents LabelCommand As Label
    Friend WithEvents TextCommand As TextBox
    Friend WithEvents LabelCommandLenght As Label
    Friend WithEvents TextCommandLenght As TextBox
    Friend WithEvents LabelCommandTimeout As Label
    Friend WithEvents TextCommandTimeout As TextBox
    Friend WithEvents TabPageServer As TabPage
    Friend WithEvents LabelServerDescription As Label
    Friend WithEvents CheckEnableServer As CheckBox
    Friend WithEvents LabelListenerIPAddress As Label
    Friend WithEvents ComboListenerIPAddress As ComboBox
    Friend WithEvents LabelListenerPort As Label
    Friend WithEvents NumericListenerPort As NumericUpDown
    Friend WithEvents LabelListenerQueue As Label
    Friend WithEvents NumericListenerQueue As NumericUpDown
End Class
