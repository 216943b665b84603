Imports System.IO
Imports System.Xml
Imports System.Globalization
Imports LogFile

''' <summary>
''' Writes a scale's configuration file and reads it back into a ClassScale. One plain XML file per
''' scale, one element per setting with its value in the Value attribute (attributes keep control
''' characters such as a CR suffix or an STX prefix, as character references), and the platforms
''' under Capacities:
''' <code>
''' &lt;ScaleConfiguration&gt;
'''   &lt;Description Value="Scale1" /&gt;
'''   &lt;CommunicationMode Value="UseTCP" /&gt;
'''   ...
'''   &lt;Capacities&gt;
'''     &lt;Capacity Enabled="True" Name="1" Capacity="30" CapacityUnit="Kg" Division="5" DivisionUnit="g" Decimals="3" /&gt;
'''   &lt;/Capacities&gt;
''' &lt;/ScaleConfiguration&gt;
''' </code>
''' Every setting is read from the UCCommunication given: link, framing, timing, expert mode, code
''' page, relay server, and the configuration dialog's own settings it carries (metrical info,
''' listen mode, keep-alive, checksum, log).
''' </summary>
Public Class ClassDeSerConfiguration

#Region " Costants "
    ''' <summary>
    ''' The root name is written, but DeSerializeConfig reads from whatever the document element is,
    ''' without checking its name.
    ''' </summary>
    Private Const ROOT_ELEMENT As String = "ScaleConfiguration"
    Private Const CAPACITIES_ELEMENT As String = "Capacities"
    Private Const CAPACITY_ELEMENT As String = "Capacity"
    ''' <summary>
    ''' Each setting's text lives in this attribute of its own element. ReadValue treats an element
    ''' without it as a missing setting.
    ''' </summary>
    Private Const VALUE_ATTRIBUTE As String = "Value"
#End Region

#Region " Variables "
    ''' <summary>
    ''' This is the source of every setting when writing. With the parameterless constructor it
    ''' stays Nothing, and SerializeConfig writes only the description and the Capacities element.
    ''' </summary>
    Private _Configuration As UCCommunication = Nothing
    Private _Description As String = String.Empty
    ''' <summary>
    ''' Only SerializeConfig uses this field. DeSerializeConfig declares a local of the same name
    ''' that hides it.
    ''' </summary>
    Private _Capacities As List(Of ClassCapacity) = Nothing
#End Region

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Configuration As UCCommunication)
        MyBase.New()
        _Configuration = Configuration
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' The setter is write-only because reading takes the description from the file or keeps the
    ''' scale's own.
    ''' </summary>
    Public WriteOnly Property Description As String
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    Public WriteOnly Property Capacities As List(Of ClassCapacity)
        Set(ByVal value As List(Of ClassCapacity))
            _Capacities = value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Writes the description, the platforms and every setting of the configuration to FileName,
    ''' creating its folder when missing. Errors reach the caller.
    ''' </summary>
    Public Sub SerializeConfig(ByVal FileName As String)
        Dim _Settings As New XmlWriterSettings
        Dim _Folder As String = Path.GetDirectoryName(FileName)

        ' Path.GetDirectoryName gives "" for a bare name such as "Scale1.xml" and Nothing for a
        ' root. In VB both compare equal to "", so no folder is created and the file goes to the
        ' current directory.
        If _Folder <> "" AndAlso Not Directory.Exists(_Folder) Then Directory.CreateDirectory(_Folder)
        _Settings.Indent = True
        ' Control characters such as an STX prefix are kept as character references.
        _Settings.CheckCharacters = False

        ' Using flushes and closes the writer even when a configuration getter throws while
        ' writing.
        Using _Writer As XmlWriter = XmlWriter.Create(FileName, _Settings)
            _Writer.WriteStartDocument()
            _Writer.WriteStartElement(ROOT_ELEMENT)
            ' The description is written first, before the settings, even when no configuration
            ' was given.
            WriteValue(_Writer, "Description", _Description)

            If _Configuration IsNot Nothing Then
                With _Configuration
                    ' Element names here must stay paired with those in DeSerializeConfig, or the
                    ' value falls back to the scale's current value on reading. SendingPrefix and
                    ' SendingSuffix are read into CommandPrefix and CommandTerminator.
                    ' CommunicationMode, Parity and Stopbit are parsed back by ReadEnum, so their
                    ' text must be a member name or number of the scale's type.
                    WriteValue(_Writer, "CommunicationMode", .CommunicationMode)
                    WriteValue(_Writer, "Port", .Port)
                    WriteValue(_Writer, "Baudrate", .Baudrate)
                    WriteValue(_Writer, "Parity", .Parity)
                    WriteValue(_Writer, "Databits", .Databits)
                    WriteValue(_Writer, "Stopbit", .Stopbit)
                    WriteValue(_Writer, "UseKernelAPI", .UseKernelAPI)
                    WriteValue(_Writer, "IPAddress", .IPAddress)
                    WriteValue(_Writer, "TCPPort", .TCPPort)
                    WriteValue(_Writer, "UseProxy", .UseProxy)
                    WriteValue(_Writer, "ProxyAddress", .ProxyAddress)
                    WriteValue(_Writer, "ProxyPort", .ProxyPort)
                    WriteValue(_Writer, "Address485", .Address485)
                    WriteValue(_Writer, "SendingPrefix", .SendingPrefix)
                    WriteValue(_Writer, "SendingSuffix", .SendingSuffix)
                    WriteValue(_Writer, "ReceivingPrefix", .ReceivingPrefix)
                    WriteValue(_Writer, "ReceivingSuffix", .ReceivingSuffix)
                    WriteValue(_Writer, "TimerInterval", .TimerInterval)
                    WriteValue(_Writer, "ConnectionTimeout", .ConnectionTimeout)
                    WriteValue(_Writer, "ExpertMode", .ExpertMode)
                    WriteValue(_Writer, "ParserXMLFile", .ParserXMLFile)
                    WriteValue(_Writer, "CommunicationCommand", .CommunicationCommand)
                    WriteValue(_Writer, "CommunicationCommandLenght", .CommunicationCommandLenght)
                    WriteValue(_Writer, "CommunicationCommandTimeout", .CommunicationCommandTimeout)
                    WriteValue(_Writer, "CodePage", .CodePage)
                    WriteValue(_Writer, "ListenerIPAddress", .ListenerIPAddress)
                    WriteValue(_Writer, "ListenerTCPPort", .ListenerTCPPort)
                    WriteValue(_Writer, "ListenerPendingConnectionQueueLenght", .ListenerPendingConnectionQueueLenght)
                    WriteValue(_Writer, "ListenerUseListener", .ListenerUseListener)
                    WriteValue(_Writer, "IsTouchScreen", .IsTouchScreen)
                    WriteValue(_Writer, "Alibi", .Alibi)
                    WriteValue(_Writer, "Approved", .Approved)
                    WriteValue(_Writer, "ScaleClass", .ScaleClass)
                    WriteValue(_Writer, "OnlyListen", .OnlyListen)
                    WriteValue(_Writer, "UseKeepAliveCommand", .UseKeepAliveCommand)
                    WriteValue(_Writer, "Checksum", .Checksum)
                    ' The element is named UseLog although its value comes from EnableLog; the
                    ' reader fills the scale's UseLog.
                    WriteValue(_Writer, "UseLog", .EnableLog)
                End With
            End If

            ' The Capacities element is always written, even with no platforms. A file from here
            ' therefore always replaces the scale's platforms on reading, with an empty list when
            ' there were none.
            _Writer.WriteStartElement(CAPACITIES_ELEMENT)
            If _Capacities IsNot Nothing Then
                For Each _Cap As ClassCapacity In _Capacities
                    _Writer.WriteStartElement(CAPACITY_ELEMENT)
                    ' Attributes go through ToText in the invariant culture, so a division of 0.5
                    ' is written "0.5" on any machine. Decimal.Parse reads it back in the same
                    ' culture, and CBool reads "True"/"False".
                    _Writer.WriteAttributeString("Enabled", ToText(_Cap.Enabled))
                    _Writer.WriteAttributeString("Name", ToText(_Cap.Name))
                    _Writer.WriteAttributeString("Capacity", ToText(_Cap.Capacity))
                    _Writer.WriteAttributeString("CapacityUnit", ToText(_Cap.CapacityUnit))
                    _Writer.WriteAttributeString("Division", ToText(_Cap.Division))
                    _Writer.WriteAttributeString("DivisionUnit", ToText(_Cap.DivisionUnit))
                    _Writer.WriteAttributeString("Decimals", ToText(_Cap.Decimals))
                    _Writer.WriteEndElement()
                Next
            End If
            _Writer.WriteEndElement()

            _Writer.WriteEndElement()
            _Writer.WriteEndDocument()
        End Using
    End Sub

    ''' <summary>
    ''' Reads FileName into Scale, or into a new ClassScale when Scale is Nothing, and returns it.
    ''' A setting missing from the file leaves the scale's value; a new scale takes its description
    ''' from the file. Returns Nothing when the file cannot be read.
    ''' </summary>
    Public Function DeSerializeConfig(ByVal FileName As String, ByVal Scale As ClassScale) As ClassScale
        Dim _Doc As New XmlDocument
        Dim _Root As XmlElement = Nothing
        Dim _Capacities As List(Of ClassCapacity) = Nothing

        Try
            ' CheckCharacters is False to match the writer, so character references to control
            ' characters such as STX load instead of failing the read.
            Using _Reader As XmlReader = XmlReader.Create(FileName, New XmlReaderSettings With {.CheckCharacters = False})
                _Doc.Load(_Reader)
            End Using
            _Root = _Doc.DocumentElement
            ' A scale passed in keeps its description. Only a new scale reads Description, falling
            ' back to the name ClassScale.GetDescription derives from FileName.
            If Scale Is Nothing Then
                Scale = New ClassScale
                Scale.Description = ReadValue(_Root, "Description", ClassScale.GetDescription(FileName))
            End If

            ' Every setting passes the scale's current value as its default, so a missing element
            ' reproduces that value. For example, a file without Baudrate and a scale at 9600
            ' gives ReadValue "9600", and CInt gives 9600 again. Any conversion that throws, such
            ' as "abc" for TimerInterval, ends in the Catch. Settings assigned before that point
            ' stay changed on a scale that was passed in.
            With Scale
                .CommunicationMode = ReadEnum(_Root, "CommunicationMode", .CommunicationMode)
                .COM_Port = ReadValue(_Root, "Port", .COM_Port)
                .COM_Baudrate = CInt(ReadValue(_Root, "Baudrate", .COM_Baudrate))
                .COM_Parity = ReadEnum(_Root, "Parity", .COM_Parity)
                .COM_Databits = CInt(ReadValue(_Root, "Databits", .COM_Databits))
                .COM_StopBits = ReadEnum(_Root, "Stopbit", .COM_StopBits)
                .UseKernelAPI = CBool(ReadValue(_Root, "UseKernelAPI", .UseKernelAPI))
                .Socket_IPAddress = ReadValue(_Root, "IPAddress", .Socket_IPAddress)
                .Socket_TCPPort = ReadValue(_Root, "TCPPort", .Socket_TCPPort)
                .Socket_UseProxy = CBool(ReadValue(_Root, "UseProxy", .Socket_UseProxy))
                .Socket_ProxyAddress = ReadValue(_Root, "ProxyAddress", .Socket_ProxyAddress)
                .Socket_ProxyPort = ReadValue(_Root, "ProxyPort", .Socket_ProxyPort)
                .Address485 = ReadValue(_Root, "Address485", .Address485)
                .CommandPrefix = ReadValue(_Root, "SendingPrefix", .CommandPrefix)
                .CommandTerminator = ReadValue(_Root, "SendingSuffix", .CommandTerminator)
                .ReceivingPrefix = ReadValue(_Root, "ReceivingPrefix", .ReceivingPrefix)
                .ReceivingSuffix = ReadValue(_Root, "ReceivingSuffix", .ReceivingSuffix)
                ' The default is first made invariant text by ToText, so Integer.Parse sees the
                ' same format whether the value came from the file or from the scale.
                .TimerInterval = Integer.Parse(ReadValue(_Root, "TimerInterval", ToText(.TimerInterval)), CultureInfo.InvariantCulture)
                .ConnectionTimeout = Integer.Parse(ReadValue(_Root, "ConnectionTimeout", ToText(.ConnectionTimeout)), CultureInfo.InvariantCulture)
                .ExpertMode = CBool(ReadValue(_Root, "ExpertMode", .ExpertMode))
                .ParserXMLFile = ReadValue(_Root, "ParserXMLFile", .ParserXMLFile)
                .CommunicationCommand = ReadValue(_Root, "CommunicationCommand", .CommunicationCommand)
                .CommunicationCommandLenght = ReadValue(_Root, "CommunicationCommandLenght", .CommunicationCommandLenght)
                .CommunicationCommandTimeout = ReadValue(_Root, "CommunicationCommandTimeout", .CommunicationCommandTimeout)
                .CodePage = Integer.Parse(ReadValue(_Root, "CodePage", ToText(.CodePage)), CultureInfo.InvariantCulture)
                .ListenerIPAddress = ReadValue(_Root, "ListenerIPAddress", .ListenerIPAddress)
                .ListenerTCPPort = Integer.Parse(ReadValue(_Root, "ListenerTCPPort", ToText(.ListenerTCPPort)), CultureInfo.InvariantCulture)
                .ListenerPendingConnectionQueueLenght = Integer.Parse(ReadValue(_Root, "ListenerPendingConnectionQueueLenght", ToText(.ListenerPendingConnectionQueueLenght)), CultureInfo.InvariantCulture)
                .ListenerUseListener = CBool(ReadValue(_Root, "ListenerUseListener", .ListenerUseListener))
                .IsTouchScreen = CBool(ReadValue(_Root, "IsTouchScreen", .IsTouchScreen))
                .Alibi = CBool(ReadValue(_Root, "Alibi", .Alibi))
                .Approved = CBool(ReadValue(_Root, "Approved", .Approved))
                .ScaleClass = ReadValue(_Root, "ScaleClass", .ScaleClass)
                .OnlyListen = CBool(ReadValue(_Root, "OnlyListen", .OnlyListen))
                .UseKeepAliveCommand = CBool(ReadValue(_Root, "UseKeepAliveCommand", .UseKeepAliveCommand))
                .Checksum = CBool(ReadValue(_Root, "Checksum", .Checksum))
                .UseLog = CBool(ReadValue(_Root, "UseLog", .UseLog))
            End With

            ' Platforms are replaced only when a Capacities element exists; without one the scale
            ' keeps its current platforms. A missing attribute yields "", which makes CBool,
            ' Decimal.Parse or [Enum].Parse throw and fails the whole read.
            If _Root.Item(CAPACITIES_ELEMENT) IsNot Nothing Then
                _Capacities = New List(Of ClassCapacity)
                For Each _Node As XmlElement In _Root.Item(CAPACITIES_ELEMENT).GetElementsByTagName(CAPACITY_ELEMENT)
                    _Capacities.Add(New ClassCapacity(CBool(_Node.GetAttribute("Enabled")), _
                                                      _Node.GetAttribute("Name"), _
                                                      Decimal.Parse(_Node.GetAttribute("Capacity"), CultureInfo.InvariantCulture), _
                                                      CType([Enum].Parse(GetType(ClassCapacity.eUnitaDiMisura), _Node.GetAttribute("CapacityUnit")), ClassCapacity.eUnitaDiMisura), _
                                                      Decimal.Parse(_Node.GetAttribute("Division"), CultureInfo.InvariantCulture), _
                                                      CType([Enum].Parse(GetType(ClassCapacity.eUnitaDiMisura), _Node.GetAttribute("DivisionUnit")), ClassCapacity.eUnitaDiMisura), _
                                                      Decimal.Parse(_Node.GetAttribute("Decimals"), CultureInfo.InvariantCulture)))
                Next
                ' The list is assigned only after every platform has parsed, so a bad platform
                ' never leaves a half-filled list on the scale.
                Scale.Capacities = _Capacities
            End If

        Catch ex As Exception
            ' A missing file, malformed XML and an unparsable value all end here: the error is
            ' logged and Nothing is returned. ClassScales.LoadScale takes Nothing as "not loaded".
            LogFile.LOG_FILE.FileLog(ex)
            Return Nothing
        End Try

        ' This is the same instance that was passed in, or the new one created above.
        Return Scale
    End Function

    ''' <summary>
    ''' Writes one setting as an element whose Value attribute holds its text.
    ''' </summary>
    Private Sub WriteValue(ByVal Writer As XmlWriter, ByVal Name As String, ByVal Value As Object)
        ' Every setting gets an element with a Value attribute, even when its value is Nothing. A
        ' file written here therefore lacks no setting, and the read defaults matter only for
        ' files made elsewhere.
        Writer.WriteStartElement(Name)
        Writer.WriteAttributeString(VALUE_ATTRIBUTE, ToText(Value))
        Writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' The text of a setting: numbers in the invariant culture, enums by name, Nothing as "".
    ''' </summary>
    Private Shared Function ToText(ByVal Value As Object) As String
        ' Nothing becomes "", so a string setting that was Nothing reads back as "", not Nothing.
        If Value Is Nothing Then Return String.Empty
        ' Under the invariant culture a Decimal 0.5 gives "0.5", a Boolean gives "True" or
        ' "False", and an enum gives its member name.
        Return Convert.ToString(Value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The text of a setting, or DefaultValue when the file does not hold it.
    ''' </summary>
    Private Shared Function ReadValue(ByVal Root As XmlElement, ByVal Name As String, ByVal DefaultValue As Object) As String
        ' Root.Item finds only a direct child of the root with that name. An element with Value=""
        ' returns "" rather than the default, so a numeric setting written that way makes
        ' Integer.Parse throw.
        Dim _Node As XmlElement = Root.Item(Name)
        If _Node Is Nothing OrElse Not _Node.HasAttribute(VALUE_ATTRIBUTE) Then Return ToText(DefaultValue)
        Return _Node.GetAttribute(VALUE_ATTRIBUTE)
    End Function

    ''' <summary>
    ''' An enum setting read by name, or DefaultValue when the file does not hold it.
    ''' </summary>
    Private Shared Function ReadEnum(ByVal Root As XmlElement, ByVal Name As String, ByVal DefaultValue As [Enum]) As Object
        ' The enum type comes from the runtime type of DefaultValue, so the scale's current value
        ' decides what is parsed. [Enum].Parse is case-sensitive here and accepts a member name or
        ' a number. An unknown name throws.
        Return [Enum].Parse(DefaultValue.GetType, ReadValue(Root, Name, DefaultValue))
    End Function
#End Region

End Class
