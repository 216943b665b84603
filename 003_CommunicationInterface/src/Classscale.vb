' Drives one weighing device over a serial port, kernel-API serial port, TCP, UDP or a 485 bus
' address, and turns its answers into values for a ListView row, an optional ClassScales
' collector, events and remote TCP clients. Connect builds the transport, and Go connects, loads a
' ClassParser and then starts either polling through StartDialog or passive reading through
' StartListen. A Windows Forms timer drives _Timer_Tick, which alternates Send and ReadAnswer;
' _SemaforoInUso, _GotAnswer, _GotTimeout and _WaitingBeforeSend keep a single command
' outstanding. ReadAnswer frames data between the receiving prefix and suffix, handles VER, LANG
' and RELF itself, and passes other answers to ManageAnswer. A second timer and a ping thread
' reconnect after failures.
#Region " Imports "

Imports System.Threading
Imports System.Text

Imports System.Net.Sockets
Imports System.Windows.Forms
Imports System.IO
Imports LogFile

Imports System.IO.Ports

Imports Common

Imports System.Xml


#End Region



''' <summary>
''' All timers here are System.Windows.Forms timers, so ticks, transport events and listener events
''' share the owning form's thread; only ThreadPing runs elsewhere, and it writes just _isPing.
''' </summary>
Public Class ClassScale

#Region " Classes "
    ''' <summary>
    ''' Selects which InterfacePort implementation Connect and the AddScale overloads build;
    ''' UseSmartCard has no branch in any Select Case of this class.
    ''' </summary>
    Enum ComunicationMode
        UseCOM
        UseTCP
        UseUDP
        UseSmartCard
    End Enum
    ''' <summary>
    ''' One set of states serves two things: the device link uses Connected, Disconnected and
    ''' Timeout, and the TCP listener uses OnLine and OffLine.
    ''' </summary>
    Enum CommunicationStatus
        Connected
        Disconnected
        Timeout
        OffLine
        OnLine
    End Enum
    ''' <summary>
    ''' Compared with the flag from _ClientQueue.GetFlag to decide whether an UPDATE client is
    ''' answered at once from the cached XML, parked until the next fresh answer, or ignored.
    ''' </summary>
    Enum ClientState
        Normal
        ReceivedAnswer
        IsWaiting
    End Enum
#End Region

#Region " Costants "
    ''' <summary>
    ''' Milliseconds of silence after a send that ReadAnswer treats as a lost connection; this is
    ''' separate from the per-command _TimeOut, which only raises a timeout.
    ''' </summary>
    Const DEFAULT_COMMAND_TIMEOUT_TIME As Integer = 10000
    ''' <summary>
    ''' A listener client sending this text is served the latest stored answer instead of having a
    ''' command forwarded to the device.
    ''' </summary>
    Const COMMAND_UPDATE As String = "UPDATE"

#End Region

#Region " Variables "
    ''' <summary>
    ''' Optional owner told about every connection, disconnection, answer, timeout and parser
    ''' change; each call is guarded by a Nothing check, so the class also works on its own.
    ''' </summary>
    Protected _Collector As ClassScales = Nothing

    Protected _FormWait As FormWait = Nothing

    ''' <summary>
    ''' Filled by ManageAnswer with the raw answer at index 0, the display value at index 1 and
    ''' parser parameter values from index 2 on; cleared at the start of each ManageAnswer.
    ''' </summary>
    Dim _LastParsedAnswer() As String = Nothing

    ''' <summary>
    ''' Row that shows this device: subitem 2 is connection text, 3 listener on/off text, 4 the last
    ''' value or "Timeout", 5 operation time and 6 error or extra data. Several writers use it
    ''' inside Try blocks that only log the exception.
    ''' </summary>
    Protected _ListItem As ListViewItem = Nothing
    Protected _Monitor As FormMonitor = Nothing

    Protected _Model As String = String.Empty
    Protected _ConnectionDescription As String = String.Empty
    Protected _Alibi As Boolean = False
    Protected _Approved As Boolean = False
    Protected _Class As String = String.Empty
    Protected _UseLog As Boolean = False

    Protected _IsTouchScreen As Boolean = False

    ''' <summary>
    ''' Connected after any answer, Timeout after a command timeout and Disconnected on
    ''' disconnection or connection errors; ManageRemoteCommand refuses remote commands in the last
    ''' two states.
    ''' </summary>
    Public _ScaleState As CommunicationStatus = CommunicationStatus.Disconnected

    ''' <summary>
    ''' Set by Disconnect and cleared by Connect; while set, OnGotDisconnection doesn't arm
    ''' _TimerReconnect and _TimerReconnect_Tick does nothing.
    ''' </summary>
    Protected _UserDiconnection As Boolean = False
    ''' <summary>
    ''' Reconnection and keep-alive timer, armed by OnGotDisconnection (2000 ms) and, in listen
    ''' mode, by OnGotConnection.
    ''' </summary>
    Protected WithEvents _TimerReconnect As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Background thread for ThreadPing; a new one is started only after the previous one is
    ''' Stopped, so at most one ping runs at a time.
    ''' </summary>
    Protected _thrPing As Thread = Nothing
    ''' <summary>
    ''' Time of the latest ReadAnswer call, also stored as the VER sending time, so the ten-second
    ''' VER retry in ManageAnswer is measured in ReadAnswer time.
    ''' </summary>
    Private _NowTime As Date = Date.MinValue
    ''' <summary>
    ''' Result of the last ping; starts True and is set True again by Connect in TCP listen mode, so
    ''' a reconnect tick doesn't act on a stale failure before a new ping ends.
    ''' </summary>
    Protected _isPing As Boolean = True
    ''' <summary>
    ''' While set, _Timer_Tick returns at once; a 485 transport toggles it through its ChangeFreeze
    ''' event and FreezeChanged.
    ''' </summary>
    Protected _isFreeze As Boolean = False
    Protected _LastVERsending As Date = Now
    ''' <summary>
    ''' Timeout in milliseconds for the VER command, used both for parser discovery and for the
    ''' listen-mode keep-alive.
    ''' </summary>
    Protected _VerTimeout As Integer = 1500

    Protected _UseKeepAliveCommand As Boolean = False
    ''' <summary>
    ''' True from the moment _TimerReconnect_Tick queues a keep-alive VER until its answer, a
    ''' timeout or a silent _TimeOut period clears it; answers and timeouts seen while it is set in
    ''' listen mode are swallowed.
    ''' </summary>
    Protected _isSendingKeepAliveCommand As Boolean = False

    ''' <summary>
    ''' ManageAnswer sets this to now plus the answered command's wait interval; until that moment
    ''' _Timer_Tick sets _WaitingBeforeSend, which holds Send and suppresses timeout and
    ''' disconnection checks. With a wait of 300 ms, nothing is sent for 300 ms after the answer.
    ''' </summary>
    Protected _WaitBeforeSend As Date = Now
    Protected _WaitAfterSendInterval As Integer = 0
    Protected _WaitingBeforeSend As Boolean = False

    ''' <summary>
    ''' Filled from the LANG answer; the language code found in the RELF answer is looked up here to
    ''' choose the code page.
    ''' </summary>
    Private _Languages As New List(Of stLanguage)
    ''' <summary>
    ''' Used for every conversion between command text and bytes; code page 1252 unless CodePage is
    ''' set to 0 or above.
    ''' </summary>
    Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
#End Region

#Region " Properties "
    Public Property CommunicationCommandLenght As String = String.Empty
    ''' <summary>
    ''' Text holding a timeout in milliseconds; Go, and the LANG and RELF requests, convert it with
    ''' CInt, so it must hold an integer.
    ''' </summary>
    Public Property CommunicationCommandTimeout As String = String.Empty
    ''' <summary>
    ''' Passed to the transport's ConnectionTimeOut just before each Connect.
    ''' </summary>
    Public Property ConnectionTimeout As Integer = 100

    Public ReadOnly Property Client As Socket
        Get
            Return _Client
        End Get
    End Property

    ''' <summary>
    ''' Copies the settings of another instance into this one, used by the Scale property setter;
    ''' connection, parser, queues and UI links stay as they are, and Checksum, CodePage and
    ''' keep-alive settings are not among the copied values.
    ''' </summary>
    Private Sub SetUpMe(ByVal Value As ClassScale)
        Try
            If Value IsNot Nothing Then
                _Description = Value.Description
                Address485 = Value.Address485
                COM_Baudrate = Value.COM_Baudrate
                COM_Databits = Value.COM_Databits
                Socket_IPAddress = Value.Socket_IPAddress
                Socket_TCPPort = Value.Socket_TCPPort
                COM_Parity = Value.COM_Parity
                COM_Port = Value.COM_Port
                Socket_ProxyAddress = Value.Socket_ProxyAddress
                Socket_ProxyPort = Value.Socket_ProxyPort
                COM_StopBits = Value.COM_StopBits
                TimerScaleInterval = Value.TimerScaleInterval
                UseKernelAPI = Value.UseKernelAPI
                Socket_UseProxy = Value.Socket_UseProxy
                ' The other instance's CommandTerminator and CommandPrefix are its sending suffix
                ' and prefix, so this copies sending framing onto sending framing.
                _SendingSuffix = Value.CommandTerminator
                _SendingPrefix = Value.CommandPrefix
                _ReceivingSuffix = Value.ReceivingSuffix
                _ReceivingPrefix = Value.ReceivingPrefix
                CommunicationMode = Value.CommunicationMode
                ListenerIPAddress = Value.ListenerIPAddress
                ListenerTCPPort = Value.ListenerTCPPort
                ListenerPendingConnectionQueueLenght = Value.ListenerPendingConnectionQueueLenght
                ListenerUseListener = Value.ListenerUseListener
                OnlyListen = Value.OnlyListen
                Alibi = Value.Alibi
                Approved = Value.Approved
                ScaleClass = Value.ScaleClass
                ExpertMode = Value.ExpertMode
                ParserXMLFile = Value.ParserXMLFile
                CommunicationCommand = Value.CommunicationCommand
                CommunicationCommandLenght = Value.CommunicationCommandLenght
                CommunicationCommandTimeout = Value.CommunicationCommandTimeout
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub
#Region " Event Management "
    ''' <summary>
    ''' Protected events can be handled only by derived classes; outside code gets GotDisconnection,
    ''' GotAnswer, GotTimeout, BilanciaConnessa, GotRawData and ChangeMyActivityStatus, or the
    ''' Collector calls.
    ''' </summary>
    Protected Event GotConnection(ByVal Scale As Object)
    Public Event GotDisconnection(ByVal Scale As Object)
    Public Event GotAnswer(ByVal Scale As Object, ByVal Command As String, ByVal Answer As String, ByVal Parser As ClassParser)
    Public Event GotTimeout(ByVal Scale As Object, ByVal command As String)
    Protected Event GotConnectionError(ByVal Scale As Object, ByVal ErrorMessage As String)
    Protected Event GotDisconnectionError(ByVal Scale As Object, ByVal ErrorMessage As String)
    Protected Event GotCommandStatistic(ByVal OperationTime As Integer, ByVal SleepTime As Integer)
    Protected Event GotNoAnswer()
    Protected Event ListenerOnLine()
    Protected Event ListenerOffLine()
    Protected Event ListenerReceivedCommand(ByVal _Socket As Socket, ByVal Command As String)
    Protected Event GotParser(ByVal Message As String)
    Protected Event GotParserError()
    Protected Event GotStatistics(ByVal RequestsPerSeconds As Decimal, ByVal AverageTime As Decimal)
    Protected Event GotOperationTime(ByVal OperationTime As Decimal)
    Public Event BilanciaConnessa()
#End Region


    ''' <summary>
    ''' Current transport; Connect replaces it every time, and because it is declared WithEvents the
    ''' InterfacePort_* handlers follow whichever instance is assigned.
    ''' </summary>
    Private WithEvents _Scale As InterfacePort = Nothing
    ''' <summary>
    ''' TCP server for remote clients, created by the first StartListener and kept afterwards.
    ''' </summary>
    Private WithEvents _Listener As ClassTCPListener = Nothing

    ''' <summary>
    ''' Defaults used until configuration or the COM_* properties change them: port COM1 at 9600
    ''' baud, 8 data bits, no parity, one stop bit.
    ''' </summary>
    Private _Port As String = "COM1"
    Private _Baudrate As Integer = 9600
    Private _Parity As Parity = Parity.None
    Private _Databits As Integer = 8
    Private _StopBits As StopBits = IO.Ports.StopBits.One
    Private _UseAPI As Boolean = False
    Private _IPAddress As String = String.Empty
    Private _TCPPort As String = String.Empty
    Private _UseProxy As Boolean = False
    Private _ProxyAddress As String = String.Empty
    Private _ProxyPort As String = String.Empty
    ''' <summary>
    ''' Listener defaults: loopback address, port 65001 and a pending-connection queue of one.
    ''' </summary>
    Private _LocalIPAddress As String = "127.0.0.1"
    Private _LocalTCPPort As Integer = 65001
    Private _MaxPendingConnectionQueueLenght As Integer = 1
    Private _UseListener As Boolean = False
    ''' <summary>
    ''' Created on the first listener command; it records each client's UPDATE state, which Purge
    ''' advances after every answer.
    ''' </summary>
    Private _ClientQueue As ClassClientQueue = Nothing

    ''' <summary>
    ''' XML of the latest parsed answer, rebuilt by Purge; UPDATE clients in Normal state get it
    ''' immediately.
    ''' </summary>
    Private _LastXMLAnswer As String = String.Empty
    Private _ListenerSemaphore As Boolean = False

    ''' <summary>
    ''' Main polling timer; every send and every read of the device happens in its Tick handler.
    ''' </summary>
    Protected WithEvents _Timer As New System.Windows.Forms.Timer
    Protected _DialogMode As ComunicationMode
    Protected _TimerTime As Date
    Protected _TimerInterval As Integer
    ''' <summary>
    ''' Timeout of the command currently outstanding; queued commands bring their own, and
    ''' _NonQueuedCommandTimeOut keeps the polling command's value so Send can restore it.
    ''' </summary>
    Protected _TimeOut As Integer
    Protected _NonQueuedCommandTimeOut As Integer


    ''' <summary>
    ''' True once the outstanding command is finished (answered, timed out, or while waiting before
    ''' send); _Timer_Tick sends the next command only after that.
    ''' </summary>
    Protected _GotAnswer As Boolean = False
    ''' <summary>
    ''' Set when a command times out; while set, Send doesn't restart _SendingTime, so repeated
    ''' timeouts keep counting toward the ten-second disconnection check.
    ''' </summary>
    Protected _GotTimeout As Boolean = False

    ''' <summary>
    ''' Last framed answer with the checksum removed; returned raw to listener clients asking for
    ''' UPDATE or for the current polling command.
    ''' </summary>
    Protected _LastScaleAnswer As String = String.Empty
    ''' <summary>
    ''' Raised by Send and lowered when an answer is framed, a timeout fires, the connection is lost
    ''' or a dialog is started or stopped; while raised, Send does nothing outside listen mode.
    ''' </summary>
    Protected _SemaforoInUso As Boolean = False
    ''' <summary>
    ''' Text of the command whose answer is awaited; ReadAnswer matches parser commands and the LANG
    ''' and RELF cases against it, and ManageAnswer reports answers under it.
    ''' </summary>
    Protected _CommandReceived As String = String.Empty
    ''' <summary>
    ''' Encoded command body only; Send adds address, prefix, checksum and suffix around it.
    ''' </summary>
    Protected _CommandToSend() As Byte = {}
    ''' <summary>
    ''' True while StartDialog or StartListen is running; when False, ReadAnswer stops the dialog
    ''' after one answer, and automatic restart after a lost link happens only when it is True.
    ''' </summary>
    Protected _IsTimeredCommand As Boolean = False
    ''' <summary>
    ''' Collects reads across ticks until the receiving suffix arrives; Send clears it before each
    ''' command.
    ''' </summary>
    Protected _InputBuffer As String = String.Empty
    Protected _WaitAnswer As Boolean = True
    ''' <summary>
    ''' Wait flag of the polling command, restored by Send whenever it falls back to that command.
    ''' </summary>
    Protected _NonQueuedCommandWaitAnswer As Boolean = False
    ''' <summary>
    ''' A non-negative integer here makes the device a 485 device; Send puts this text before every
    ''' command, and answers are expected to start with it.
    ''' </summary>
    Protected _Address485 As String = String.Empty

    Protected _SendingSuffix As String = String.Empty
    Protected _ReceivingSuffix As String = String.Empty

    Protected _SendingPrefix As String = String.Empty
    Protected _ReceivingPrefix As String = String.Empty

    Protected _Description As String = String.Empty

    ''' <summary>
    ''' Set by StartDialog so the first tick sends straight away without reading.
    ''' </summary>
    Protected _FirstRun As Boolean = False
    ''' <summary>
    ''' When set, losing the transport restarts the polling dialog instead of stopping the timer.
    ''' </summary>
    Protected _ForceReconnection As Boolean = False

    Protected _OnlyListen As Boolean = False

    Protected _ListenerState As CommunicationStatus = CommunicationStatus.OffLine

    Protected _Working As Boolean = False
    ''' <summary>
    ''' Adds a six-digit decimal character sum after each command body; ReadAnswer and
    ''' ExtractCommandOnly remove six characters again.
    ''' </summary>
    Protected _Checksum As Boolean = False
    Protected _TempChecksum(-1) As Byte
    ''' <summary>
    ''' Start of the current command cycle, used for the ten-second disconnection check and for the
    ''' reported operation time.
    ''' </summary>
    Private _SendingTime As Date
    Private _485SendingTime As Date
    ''' <summary>
    ''' Restarted at every send and every unfreeze; the per-command timeout is measured from here.
    ''' </summary>
    Private _TimeOutTime As Date
    Private _WaitTime As Date
    Private _ReceivingTime As Date
    Private _OperationTime As Decimal
    Private _SleepTime As Integer

    ''' <summary>
    ''' Times of consecutive answers; when two fall in the same clock second the counter grows,
    ''' otherwise statistics are raised and the counter restarts.
    ''' </summary>
    Private _FirstReceivingTime As Date = Date.Now
    Private _SecondReceivingTime As Date = Date.Now
    Private _RequestCounter As Integer = 0

    ''' <summary>
    ''' Commands for the device queued from code (VER, LANG, RELF or callers of EnqueueCommand);
    ''' Send empties it before anything else.
    ''' </summary>
    Private _Queue As Queue = Nothing
    ''' <summary>
    ''' Commands forwarded from listener clients, served only when _Queue is empty.
    ''' </summary>
    Private _CommandQueue As Queue = Nothing
    ''' <summary>
    ''' The polling command set by StartDialog; Send falls back to it whenever both queues are
    ''' empty.
    ''' </summary>
    Private _OldCommandToSend As String = String.Empty

    ''' <summary>
    ''' Socket of the listener client whose forwarded command is outstanding; with _Queued set,
    ''' ManageAnswer sends the answer to it instead of treating it as a normal reading.
    ''' </summary>
    Private _Client As Socket = Nothing
    Private _Queued As Boolean = False
    ''' <summary>
    ''' Parser command of the latest parsed answer; GenerateXMLStructuredAnswer builds the cached
    ''' XML from it, and answers without a parser command leave it unchanged.
    ''' </summary>
    Private _ParsedCommand As ClassParser.ClassCommand

    Private WithEvents _Parser As ClassParser = Nothing

    ''' <summary>
    ''' Set when VER is queued; while set, ReadAnswer sends answers containing VER to SetupParser
    ''' instead of ManageAnswer.
    ''' </summary>
    Private _WaitParser As Boolean = False
    Private _ExpertMode As Boolean = False
    Private _ParserXMLFile As String = ""
    Private _CommunicationCommand As String = ""

    Private m_capacities As List(Of ClassCapacity) = Nothing

    ''' <summary>
    ''' -1 means no code page was configured; only then does a VER answer trigger the LANG query
    ''' that picks one.
    ''' </summary>
    Private _CodePage As Integer = -1

#End Region

#Region " Resource Strings "
    ''' <summary>
    ''' Default texts written to the ListView row; the write-only Text_* properties replace them.
    ''' </summary>
    Private _Text_ConnectionScaleMessage As String = "Connected"
    Private _Text_DisconnectionScaleMessage As String = "Prova"
    Private _Text_OnLineScaleMessage As String = "On Line"
    Private _Text_OffLineScaleMessage As String = "Off Line"
    Private _Text_AlreadyDisconnectedScaleMessage As String = "Already Disconnected"
    Private _Text_ObjectNothingMessage As String = "Object is nothing"
    Private _Text_NotConnectedToScale As String = "Not Connected to scale"
    ''' <summary>
    ''' Receives the value of NumBil after the constructor increments it.
    ''' </summary>
    Private MyNumScale As Integer = 0

#End Region

#Region " Properties "
    ''' <summary>
    ''' On first read builds four default entries with indices 1 to 4; the Do...Loop While runs its
    ''' body before testing, so the indices are 1, 2, 3 and 4. Setting Nothing makes the next read
    ''' rebuild the defaults.
    ''' </summary>
    Public Property Capacities As List(Of ClassCapacity)
        Get
            If m_capacities Is Nothing Then
                m_capacities = New List(Of ClassCapacity)
                Dim CountIndex As Integer = 1
                Do
                    m_capacities.Add(New ClassCapacity(False, CountIndex, 0, ClassCapacity.eUnitaDiMisura.Kg, 0, ClassCapacity.eUnitaDiMisura.g, 0))

                    CountIndex += 1
                Loop While CountIndex <= 4
            End If

            Return m_capacities
        End Get
        Set(value As List(Of ClassCapacity))
            m_capacities = value
        End Set
    End Property

    Public ReadOnly Property Model As String
        Get
            Return _Model
        End Get
    End Property

    Public ReadOnly Property ScaleState As CommunicationStatus
        Get
            Return _ScaleState
        End Get
    End Property


    ''' <summary>
    ''' EnableLog and UseLog share the same field; either one switches AppendToLog output on.
    ''' </summary>
    Public Property EnableLog As Boolean
        Get
            Return _UseLog
        End Get
        Set(ByVal value As Boolean)
            _UseLog = value
        End Set
    End Property

    Public Property UseLog As Boolean
        Get
            Return _UseLog
        End Get
        Set(ByVal value As Boolean)
            _UseLog = value
        End Set
    End Property

    Public ReadOnly Property Parser As ClassParser
        Get
            Return _Parser
        End Get
    End Property

    Public Property Alibi As Boolean
        Get
            Return _Alibi
        End Get
        Set(ByVal value As Boolean)
            _Alibi = value
        End Set
    End Property
    Public Property OnlyListen As Boolean
        Get
            Return _OnlyListen
        End Get
        Set(ByVal value As Boolean)
            _OnlyListen = value
        End Set
    End Property

    Public Property Approved As Boolean
        Get
            Return _Approved
        End Get
        Set(ByVal value As Boolean)
            _Approved = value
        End Set
    End Property

    Public Property ScaleClass As String
        Get
            Return _Class
        End Get
        Set(ByVal value As String)
            _Class = value
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the value, rebuilds _Enc and passes the code page to the current transport;
    ''' Connect passes it again to every new transport. Any negative value returns to code page
    ''' 1252.
    ''' </summary>
    Public Property CodePage As Integer
        Get
            Return _CodePage
        End Get
        Set(ByVal value As Integer)
            _CodePage = value
            If _CodePage > -1 Then
                _Enc = System.Text.Encoding.GetEncoding(_CodePage)
            Else
                _Enc = System.Text.Encoding.GetEncoding(1252)
            End If

            If _Scale IsNot Nothing Then
                _Scale.CodePage = CodePage
            End If

        End Set
    End Property

    Public WriteOnly Property Text_ConnectionScaleMessage As String

        Set(ByVal value As String)
            _Text_ConnectionScaleMessage = value
        End Set
    End Property

    Public WriteOnly Property Text_DisconnectionScaleMessage As String


        Set(ByVal value As String)
            _Text_DisconnectionScaleMessage = value
        End Set
    End Property

    Public WriteOnly Property Text_OnLineScaleMessage As String


        Set(ByVal value As String)
            _Text_OnLineScaleMessage = value
        End Set
    End Property

    Public WriteOnly Property Text_OffLineScaleMessage As String


        Set(ByVal value As String)
            _Text_OffLineScaleMessage = value
        End Set
    End Property

    Public WriteOnly Property Text_AlreadyDisconnectedScaleMessage As String

        Set(ByVal value As String)
            _Text_AlreadyDisconnectedScaleMessage = value
        End Set
    End Property

    Public WriteOnly Property Text_ObjectNothingMessage As String

        Set(ByVal value As String)
            _Text_ObjectNothingMessage = value
        End Set
    End Property

    Public WriteOnly Property Text_NotConnectedToScale As String

        Set(ByVal value As String)
            _Text_NotConnectedToScale = value
        End Set
    End Property


    Public Property IsTouchScreen As Boolean
        Get
            Return _IsTouchScreen
        End Get
        Set(ByVal value As Boolean)
            _IsTouchScreen = value
        End Set
    End Property

    Public Property ListItem As ListViewItem
        Get
            Return _ListItem
        End Get
        Set(value As ListViewItem)
            _ListItem = value
        End Set
    End Property

    Public Property Collector As ClassScales
        Get
            Return _Collector
        End Get
        Set(value As ClassScales)
            _Collector = value
        End Set
    End Property

    Public Property ConnectionDescription As String
        Get
            Return _ConnectionDescription
        End Get
        Set(value As String)
            _ConnectionDescription = value
        End Set
    End Property

    Public Property ExpertMode As Boolean
        Get
            Return _ExpertMode
        End Get
        Set(value As Boolean)
            _ExpertMode = value
        End Set
    End Property

    Public Property ParserXMLFile As String
        Get
            Return _ParserXMLFile
        End Get
        Set(value As String)
            _ParserXMLFile = value
        End Set
    End Property

    Public Property CommunicationCommand As String
        Get
            Return _CommunicationCommand
        End Get
        Set(value As String)
            _CommunicationCommand = value
        End Set
    End Property


    Public ReadOnly Property ForceReconnection As Boolean
        Get
            Return _ForceReconnection
        End Get
    End Property

    Public Property TimerInterval As Integer

        Get
            Return _TimerInterval
        End Get
        Set(value As Integer)
            _TimerInterval = value
        End Set
    End Property

    ''' <summary>
    ''' Reading returns this same object; assigning copies the other instance's settings through
    ''' SetUpMe and keeps this object, its connection and its events.
    ''' </summary>
    Public Property Scale As ClassScale
        Get
            Return Me
        End Get
        Set(value As ClassScale)
            SetUpMe(value)
        End Set
    End Property

    ''' <summary>
    ''' Reads the transport's own status, which can differ from ScaleState (that one follows answers
    ''' and timeouts); the reconnect timer checks this one.
    ''' </summary>
    Public ReadOnly Property COMState As CommunicationStatus
        Get
            If _Scale IsNot Nothing Then
                Return _Scale.CommunicationStatus
            Else
                Return CommunicationStatus.Disconnected
            End If
        End Get
    End Property

    Public Property CommunicationMode As ComunicationMode
        Get
            Return _DialogMode
        End Get
        Set(ByVal value As ComunicationMode)
            _DialogMode = value
        End Set
    End Property

    Public Property TimerScale As System.Windows.Forms.Timer
        Get
            Return _Timer
        End Get
        Set(ByVal value As System.Windows.Forms.Timer)
            _Timer = value
        End Set
    End Property

    Private ReadOnly Property Settings As InterfacePort
        Get
            Return _Scale
        End Get
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property

    Public Property Address485 As String
        Get
            Return _Address485
        End Get
        Set(value As String)
            _Address485 = value
        End Set
    End Property

    ''' <summary>
    ''' Backs the sending suffix that Send appends after each command.
    ''' </summary>
    Public Property CommandTerminator As String
        Get
            Return _SendingSuffix
        End Get
        Set(value As String)
            _SendingSuffix = value
        End Set
    End Property

    Public Property ReceivingSuffix As String
        Get
            Return _ReceivingSuffix
        End Get
        Set(value As String)
            _ReceivingSuffix = value
        End Set
    End Property


    Public Property CommandPrefix As String
        Get
            Return _SendingPrefix
        End Get
        Set(value As String)
            _SendingPrefix = value
        End Set
    End Property

    Public Property ReceivingPrefix As String
        Get
            Return _ReceivingPrefix
        End Get
        Set(value As String)
            _ReceivingPrefix = value
        End Set
    End Property

    ''' <summary>
    ''' Shares its field with TimerInterval; Go passes it to StartDialog as the polling interval.
    ''' </summary>
    Public Property TimerScaleInterval As Integer

        Get
            Return _TimerInterval
        End Get
        Set(value As Integer)
            _TimerInterval = value
        End Set
    End Property

    Public Property Checksum As Boolean
        Get
            Return _Checksum
        End Get
        Set(value As Boolean)
            _Checksum = value
        End Set
    End Property

    ''' <summary>
    ''' True when Address485 parses as an integer of 0 or more: "05" gives True, "-1", "" or "A1"
    ''' give False. Other members test the text itself against "-1" or "" instead of calling this
    ''' property.
    ''' </summary>
    Public ReadOnly Property is485 As Boolean
        Get
            Dim Address As Integer = -1
            If Integer.TryParse(_Address485, Address) Then
                If Address > -1 Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' When the freeze ends, the sending, timeout and now times restart, so the paused period isn't
    ''' counted toward the timeout or the ten-second disconnection check.
    ''' </summary>
    Public Property isFreeze As Boolean
        Get
            Return _isFreeze
        End Get
        Set(value As Boolean)
            _isFreeze = value
            If Not _isFreeze Then
                _NowTime = Now
                _SendingTime = Now
                _TimeOutTime = Now
            End If
        End Set
    End Property

    Public Property UseKeepAliveCommand As Boolean
        Get
            Return _UseKeepAliveCommand
        End Get
        Set(value As Boolean)
            _UseKeepAliveCommand = value
        End Set
    End Property

    Public Property COM_Port As String
        Get
            Return _Port
        End Get
        Set(value As String)
            _Port = value
        End Set
    End Property

    Public Property COM_Baudrate As Integer
        Get
            Return _Baudrate
        End Get
        Set(value As Integer)
            _Baudrate = value
        End Set
    End Property

    Public Property COM_Parity As Parity
        Get
            Return _Parity
        End Get
        Set(value As Parity)
            _Parity = value
        End Set
    End Property

    Public Property COM_Databits As Integer
        Get
            Return _Databits
        End Get
        Set(value As Integer)
            _Databits = value
        End Set
    End Property

    Public Property COM_StopBits As StopBits
        Get
            Return _StopBits
        End Get
        Set(value As StopBits)
            _StopBits = value
        End Set
    End Property

    <System.ComponentModel.Description("Sets or gets the kernel mode for serial port communication.")> _
    Public Property UseKernelAPI As Boolean
        Get
            Return _UseAPI
        End Get
        Set(value As Boolean)
            _UseAPI = value
        End Set
    End Property

    Public Property Socket_IPAddress As String
        Get
            Return _IPAddress
        End Get
        Set(value As String)
            _IPAddress = value
        End Set
    End Property

    Public Property Socket_TCPPort As String
        Get
            Return _TCPPort
        End Get
        Set(value As String)
            _TCPPort = value
        End Set
    End Property

    Public Property Socket_UseProxy As Boolean
        Get
            Return _UseProxy
        End Get
        Set(value As Boolean)
            _UseProxy = value
        End Set
    End Property

    Public Property Socket_ProxyAddress As String
        Get
            Return _ProxyAddress
        End Get
        Set(value As String)
            _ProxyAddress = value
        End Set
    End Property

    Public Property Socket_ProxyPort As String
        Get
            Return _ProxyPort
        End Get
        Set(value As String)
            _ProxyPort = value
        End Set
    End Property

    Public Property ListenerIPAddress As String
        Get
            Return _LocalIPAddress
        End Get
        Set(value As String)
            _LocalIPAddress = value
        End Set
    End Property

    Public Property ListenerTCPPort As Integer
        Get
            Return _LocalTCPPort
        End Get
        Set(value As Integer)
            _LocalTCPPort = value
        End Set
    End Property

    Public Property ListenerPendingConnectionQueueLenght As Integer
        Get
            Return _MaxPendingConnectionQueueLenght
        End Get
        Set(value As Integer)
            _MaxPendingConnectionQueueLenght = value
        End Set
    End Property

    Public Property ListenerUseListener As Boolean
        Get
            Return _UseListener
        End Get
        Set(value As Boolean)
            _UseListener = value
        End Set
    End Property
    Public Property ListenerState As CommunicationStatus
        Get
            Return _ListenerState
        End Get
        Set(value As CommunicationStatus)
            _ListenerState = value
        End Set
    End Property
    Public ReadOnly Property UserDiconnection As Boolean
        Get
            Return _UserDiconnection
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Each instance increments NumBil and keeps the new value in MyNumScale.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        NumBil += 1
        MyNumScale = NumBil
    End Sub

#Region " Handled Events "
    ''' <summary>
    ''' Transport events are handled by an overridable method first, so derived classes update their
    ''' view before the collector is told.
    ''' </summary>
    Private Sub InterfacePort_GotConnection(ByVal CommunicationClass As Object) Handles _Scale.GotConnection
        OnGotConnection()
        If _Collector IsNot Nothing Then
            _Collector.ScaleConnection(Me)
        End If
    End Sub

    Private Sub InterfacePort_GotConnectionError(ByVal CommunicationClass As Object, ByVal ErrorMessage As String) Handles _Scale.GotConnectionError
        OnGotConnectionError(ErrorMessage)
        If _Collector IsNot Nothing Then
            _Collector.ScaleConnectionError(Me, ErrorMessage)
        End If
    End Sub

    ''' <summary>
    ''' The Finally block sets Disconnected even when the row is missing and its update throws; the
    ''' event is raised only after that state change.
    ''' </summary>
    Protected Overridable Sub OnGotConnectionError(ByVal ErrorMessage As String)

        Try
            Try

                _ListItem.ImageIndex = 2
                _ListItem.SubItems(2).Text = Me._Text_DisconnectionScaleMessage
                _ListItem.SubItems(3).Text = ""
                _ListItem.SubItems(4).Text = ""
                _ListItem.SubItems(5).Text = ""
                _ListItem.SubItems(6).Text = ""
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            End Try
        Finally
            _ScaleState = ClassScale.CommunicationStatus.Disconnected
        End Try

        RaiseEvent GotConnectionError(Me, ErrorMessage)
    End Sub

    Private Sub InterfacePort_GotDisconnectionError(ByVal CommunicationClass As Object, ByVal ErrorMessage As String) Handles _Scale.GotDisconnectionError
        RaiseEvent GotDisconnectionError(Me, ErrorMessage)
        If _Collector IsNot Nothing Then
            _Collector.ScaleDisconnectionError(Me, ErrorMessage)
        End If
    End Sub

    Private Sub InterfacePort_GotDisconnection(ByVal _CommunicationPort As Object) Handles _Scale.GotDisconnection
        OnGotDisconnection()
        If _Collector IsNot Nothing Then
            _Collector.ScaleDisconnection(Me)
        End If
    End Sub

    ''' <summary>
    ''' For a 485 device also calls DisconnectScale on the transport, unfreezes, clears the row,
    ''' stops waiting for an answer and, unless the user disconnected, arms a 2000 ms reconnect
    ''' timer; the Finally block sets Disconnected whatever the row update does.
    ''' </summary>
    Protected Overridable Sub OnGotDisconnection()
        Try
            Try
                If is485 Then
                    DisconnectScale(_Scale)
                End If
                isFreeze = False
                _ListItem.ImageIndex = 0
                _ListItem.SubItems(2).Text = _Text_DisconnectionScaleMessage
                _ListItem.SubItems(3).Text = ""
                _ListItem.SubItems(4).Text = ""
                _ListItem.SubItems(5).Text = ""
                _ListItem.SubItems(6).Text = ""
                _WaitAnswer = False
                If Not _UserDiconnection Then
                    If Not _TimerReconnect.Enabled Then
                        _TimerReconnect.Interval = 2000
                        _TimerReconnect.Enabled = True
                    End If
                End If

            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            End Try
        Finally
            _ScaleState = ClassScale.CommunicationStatus.Disconnected
        End Try

        RaiseEvent GotDisconnection(Me)
    End Sub

    ''' <summary>
    ''' Three cases: in listen mode with keep-alive, a connected device gets a VER with a fresh
    ''' timeout; in TCP listen mode without it, a ping thread is started and a failed previous ping
    ''' forces reconnection; and in any mode a transport reporting Disconnected is reconnected.
    ''' Disconnect sets the user flag, but Connect inside Go clears it again.
    ''' </summary>
    Private Sub _TimerReconnect_Tick(sender As Object, e As EventArgs) Handles _TimerReconnect.Tick
        If Not _UserDiconnection Then
            If _UseKeepAliveCommand And _OnlyListen Then
                If Me.ScaleState = CommunicationStatus.Connected Then
                    EnqueueCommand(New ClassEnqueueableCommand("VER", True, _VerTimeout))
                    _TimeOut = _VerTimeout
                    _TimeOutTime = Now
                    _isSendingKeepAliveCommand = True
                End If
            Else
                If Me.ScaleState = CommunicationStatus.Connected And _OnlyListen = True And _
                            Me.CommunicationMode = ComunicationMode.UseTCP Then
                    If _thrPing Is Nothing Then
                        _thrPing = New Thread(AddressOf ThreadPing)
                        _thrPing.IsBackground = True
                        _thrPing.Start()
                    Else
                        If _thrPing.ThreadState = ThreadState.Stopped Then
                            _thrPing = Nothing
                        End If
                    End If
                    If Not _isPing Then
                        Debug.WriteLine("===================== TRY RECONNECT N ========================")
                        Disconnect("")
                        Go()
                    End If
                End If
            End If

            If Me.COMState = CommunicationStatus.Disconnected Then
                Debug.WriteLine("===================== TRY RECONNECT N ========================")
                Disconnect("")
                Go()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on a background thread; any exception from the ping counts as a failed ping.
    ''' </summary>
    Private Sub ThreadPing()
        Try
            _isPing = My.Computer.Network.Ping(Me.Socket_IPAddress)
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            _isPing = False
        End Try
    End Sub

    Public Event GotRawData(ByRef RawData As String, ByVal isFinish As Boolean)
    ''' <summary>
    ''' Handles answers the transport itself reports as complete. A parser command with the same
    ''' name is used only when its length fits: with Address485 not "-1" the length equals the
    ''' answer's, with "-1" it is two more, and -1 accepts any length. A name match with a wrong
    ''' length still counts as found, so no unparsed fallback is made; with no parser nothing
    ''' happens.
    ''' </summary>
    Private Sub InterfacePort_GotAnswer(ByVal _CommunicationPort As Object, ByVal Command As String, ByVal Answer As String) Handles _Scale.GotAnswer
        Dim Trovato As Boolean = False

        If _WaitParser And Answer.IndexOf("VER") <> -1 Then
            SetupParser(Command, Answer)
        Else
            If _Parser IsNot Nothing Then
                Dim _Command As ClassParser.ClassCommand = Nothing

                Try
                    Try

                        For Each _Command In _Parser.CommandsList
                            If _Command.CommandName = Command Then
                                If _Address485 <> "-1" Then
                                    If _Command.CommandLenght = Answer.Length Or _Command.CommandLenght = -1 Then
                                        ManageAnswer(Me, Command, Answer, _Command)
                                    End If
                                Else
                                    If _Command.CommandLenght = Answer.Length + 2 Or _Command.CommandLenght = -1 Then
                                        ManageAnswer(Me, Command, Answer, _Command)
                                    End If
                                End If
                                Trovato = True
                                Exit For
                            End If
                        Next
                        If Not Trovato Then
                            ManageAnswer(Me, Command, Answer, Nothing)
                        End If

                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                Finally
                    _Command = Nothing
                End Try
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' If no parser exists yet it asks for one again through ReLoadParser, which may queue another
    ''' VER, so _Parser can still be Nothing here. With Address485 "-1" the first two answer
    ''' characters are skipped before parsing; the result is reported as a parser or parser error.
    ''' </summary>
    Private Sub SetupParser(Command As String, Answer As String)
        If Command.IndexOf("VER") <> -1 Or Answer.IndexOf("VER") <> -1 Then
            Dim Parser As ClassParser.ClassCommand = Nothing
            Dim Invalid As Boolean = False

            _WaitParser = False

            Try
                If _Parser Is Nothing Then
                    ReLoadParser()
                End If
                If _Parser IsNot Nothing Then
                    For Each Parser In _Parser.CommandsList
                        If Parser.CommandName = Command Then
                            If Me._Address485 <> "-1" Then
                                If Parser.CommandLenght = Answer.Length Then
                                    Parser.ParseAnswer(Answer, Invalid, _Parser.ScaleType)
                                End If
                            Else
                                If Parser.CommandLenght = Answer.Length + 2 Then
                                    Parser.ParseAnswer(Answer.Substring(2), Invalid, _Parser.ScaleType)
                                End If
                            End If
                            If Invalid Then
                                RaiseEvent GotParserError()
                                If _Collector IsNot Nothing Then
                                    _Collector.ScaleParserError(Me)
                                End If
                            Else
                                RaiseEvent GotParser(_Parser.ScaleType + " v." + _Parser.FirmwareVersion)
                                If _Collector IsNot Nothing Then
                                    _Collector.ScaleParser(Me)
                                End If
                            End If
                            Exit For
                        End If
                    Next

                End If
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            Finally
                Parser = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Accepts the raw VER answer or an XML-wrapped one. With an XML header, an Answer element not
    ''' starting with VER returns False without loading anything; otherwise its inner text is used,
    ''' so "...&lt;Answer&gt;VERabc&lt;/Answer&gt;..." becomes "VERabc". The trimmed text is given
    ''' to ClassParser.Load.
    ''' </summary>
    Private Function SetupParser(ByVal Version As String) As Boolean
        Dim Scale As String = String.Empty
        Dim TempVersion As String = String.Empty
        SetupParser = False

        TempVersion = Version

        Try
            If Not String.IsNullOrEmpty(TempVersion) Then
                If Not TempVersion.Length < "<?xml version='1.0' encoding='utf-8' standalone='yes' ?>".Length Then
                    If TempVersion.StartsWith("<?xml version='1.0' encoding='utf-8' standalone='yes' ?>") Then
                        Try

                            If TempVersion.IndexOf("</Answer>") > TempVersion.IndexOf("<Answer>") Then
                                If TempVersion.IndexOf("<Answer>VER") = -1 Then
                                    SetupParser = False
                                    Exit Function
                                End If
                            End If
                            If TempVersion.IndexOf("</Answer>") > TempVersion.IndexOf("<Answer>") Then
                                TempVersion = TempVersion.Substring(TempVersion.IndexOf("<Answer>") + "<Answer>".Length, TempVersion.IndexOf("</Answer>") - TempVersion.IndexOf("<Answer>") - "<Answer>".Length)
                                Version = TempVersion
                            End If
                        Catch ex As Exception
                            LogFile.LOG_FILE.FileLog(ex)
                            TempVersion = String.Empty
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
        Try
            Version = Version.Trim
            ' The list item is optional: a scale without one still gets its parser.
            If ListItem IsNot Nothing Then ListItem.Text = _Description

            If _Parser IsNot Nothing Then
                _Parser = Nothing
            End If

            ' Whatever parser existed before is dropped first, so a failed load leaves no parser
            ' and the next answers in ManageAnswer schedule another VER.
            _Parser = ClassParser.Load(Version)

            If _Parser Is Nothing Then
                RaiseEvent GotParserError()
                If _Collector IsNot Nothing Then
                    _Collector.ScaleParserError(Me)
                End If
                _Parser = Nothing
                SetupParser = False
            Else
                ' On success the model text "type v.firmware" is reported, stored in _Model and
                ' appended to the row text after the description.
                _Parser.InitializeDisplay()
                If _Parser.ScaleType <> "" Then
                    Scale = _Parser.ScaleType
                End If
                If _Parser.FirmwareVersion <> "" Then
                    Scale += " v." + _Parser.FirmwareVersion
                End If
                RaiseEvent GotParser(Scale)
                If _Collector IsNot Nothing Then
                    _Collector.ScaleParser(Me)
                End If
                _Model = _Parser.ScaleType + " v." + _Parser.FirmwareVersion
                If ListItem IsNot Nothing Then ListItem.Text += " - Model " + _Model
                SetupParser = True
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            _Parser = Nothing
            SetupParser = False
        End Try
    End Function

    ''' <summary>
    ''' Loads the parser from the configured XML file without asking the device, then reports it
    ''' exactly as the VER path does.
    ''' </summary>
    Private Function SetupParserExpertMode() As Boolean
        Dim Scale As String = String.Empty

        SetupParserExpertMode = False
        Try
            If ListItem IsNot Nothing Then ListItem.Text = _Description

            If _Parser IsNot Nothing Then
                _Parser = Nothing
            End If

            _Parser = ClassParser.LoadExpertMode(_ParserXMLFile)

            If _Parser Is Nothing Then
                RaiseEvent GotParserError()
                If _Collector IsNot Nothing Then
                    _Collector.ScaleParserError(Me)
                End If
                _Parser = Nothing
                SetupParserExpertMode = False
            Else
                _Parser.InitializeDisplay()
                If _Parser.ScaleType <> "" Then
                    Scale = _Parser.ScaleType
                End If
                If _Parser.FirmwareVersion <> "" Then
                    Scale += " v." + _Parser.FirmwareVersion
                End If
                RaiseEvent GotParser(Scale)
                If _Collector IsNot Nothing Then
                    _Collector.ScaleParser(Me)
                End If
                _Model = _Parser.ScaleType + " v." + _Parser.FirmwareVersion
                If ListItem IsNot Nothing Then ListItem.Text += " - Model " + _Model
                SetupParserExpertMode = True
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            _Parser = Nothing
            SetupParserExpertMode = False
        End Try
    End Function

    ''' <summary>
    ''' Skipped in listen mode. Expert mode loads at once from the file; otherwise the VER request
    ''' is only queued and the parser is built later when ReadAnswer sees the answer. The stored VER
    ''' time lets ManageAnswer retry after ten seconds.
    ''' </summary>
    Public Sub ReLoadParser()
        If OnlyListen Then Exit Sub
        If _ExpertMode Then
            SetupParserExpertMode()
        Else
            _WaitParser = True
            EnqueueCommand(New ClassEnqueueableCommand("VER", True, _VerTimeout))
            _LastVERsending = _NowTime
        End If
    End Sub

    ''' <summary>
    ''' Common end point for every answer. It schedules the pause before the next send, strips any
    ''' XML wrapper, updates answer statistics, parses into _LastParsedAnswer, then either replies
    ''' to a waiting listener client and stops, or updates row, cached XML, events, monitor and
    ''' collector.
    ''' </summary>
    Private Sub ManageAnswer(ByVal Scale As ClassScale, ByVal Command As String, ByVal Answer As String, ByVal _Command As ClassParser.ClassCommand)
        ' The wait interval belongs to the command just answered and is used once: it is zeroed
        ' here and set again only by the next queued command.
        _WaitBeforeSend = Now.AddMilliseconds(_WaitAfterSendInterval)
        _WaitAfterSendInterval = 0

        Dim Invalid As Boolean = False

        Dim Values() As String = Nothing
        Dim i As Integer = 2 'Index di creazione del vettore

        _LastParsedAnswer = Nothing

        ' Any answer, parsed or not, counts as proof of connection.
        _ScaleState = CommunicationStatus.Connected

        Try
            If Not String.IsNullOrEmpty(Answer) Then
                If Not Answer.Length < "<?xml version='1.0' encoding='utf-8' standalone='yes' ?>".Length Then
                    ' Answers arriving as XML are reduced to the text of their Answer element
                    ' before any other step.
                    If Answer.StartsWith("<?xml version='1.0' encoding='utf-8' standalone='yes' ?>") Then
                        Dim TempAnswer As String = Answer
                        Try
                            If Answer.IndexOf("</Answer>") > Answer.IndexOf("<Answer>") Then
                                TempAnswer = Answer.Substring(Answer.IndexOf("<Answer>") + "<Answer>".Length, Answer.IndexOf("</Answer>") - Answer.IndexOf("<Answer>") - "<Answer>".Length)
                                Answer = TempAnswer
                            End If
                        Catch ex As Exception
                            LogFile.LOG_FILE.FileLog(ex)
                            TempAnswer = String.Empty
                        End Try
                    End If
                End If
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try

        Try
            Try

                _SecondReceivingTime = Date.Now

                ' Compares this answer with the previous one to the second. Answers at 12.1 s,
                ' 12.4 s, 12.8 s and 13.2 s: the second and third add one each, so at 13.2 s
                ' GotStatistics reports 2 requests and 1000 / 2 = 500 ms average, and the counter
                ' restarts.
                If Date.Compare(_SecondReceivingTime.Date, _FirstReceivingTime.Date) = 0 And _
                    _SecondReceivingTime.Hour = _FirstReceivingTime.Hour And _
                    _SecondReceivingTime.Minute = _FirstReceivingTime.Minute And _
                    _SecondReceivingTime.Second = _FirstReceivingTime.Second Then

                    _RequestCounter += 1

                Else

                    If _RequestCounter = 0 Then
                        RaiseEvent GotStatistics(0, 0)
                    Else
                        RaiseEvent GotStatistics(_RequestCounter, 1000 / _RequestCounter)
                    End If
                    _RequestCounter = 0

                End If
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)

                _RequestCounter = 0

            End Try
        Finally
            _FirstReceivingTime = Date.Now
        End Try

        Try
            Try

                ' Answers starting with WREC are treated as WREC whatever command was sent, and
                ' are looked up through Parser.GetCommand instead of by the sent name.
                If Answer.StartsWith("WREC") Then
                    Command = "WREC"
                    If Parser IsNot Nothing Then
                        _Command = Parser.GetCommand(Command, -1)
                    Else
                        OnGotAnswer(Me, Command, Answer, Nothing)
                    End If
                End If
                If _Command IsNot Nothing Then
                    'PARSE ANSWER
                    _ParsedCommand = _Command
                    _Command.ParseAnswer(Answer, Invalid, _Parser.ScaleType)

                    ' ReDim with an upper bound of count + 1 gives count + 2 slots: 0 for the raw
                    ' answer, 1 for the display value and one per parameter. Three parameters give
                    ' indexes 0 to 4.
                    ReDim Values(_Command.ParametersList.Count + 1)

                    Values(0) = _Command.Answer
                    Values(1) = _Command.DisplayValue

                    For Count = 0 To _Command.ParametersList.Count - 1
                        Values(i) = _Command.ParametersList.Item(Count).Value
                        i += 1
                    Next

                Else
                    ' Three slots for an unparsed answer: raw text and display both hold the
                    ' answer, and slot 2 stays Nothing.
                    ReDim Values(3 - 1)
                    Values(0) = Answer
                    Values(1) = Answer
                End If
                _LastParsedAnswer = Values

                ' An answer to a forwarded listener command goes back only to that client, as
                ' structured XML or as an XML wrapper around the raw text, and processing ends
                ' here: row, cached XML, events and collector are not updated.
                If _Queued Then
                    If _Client IsNot Nothing And _Listener IsNot Nothing Then

                        Dim AnswerXML As String = String.Empty

                        If _Command IsNot Nothing Then
                            AnswerXML = GenerateXMLStructuredAnswer()
                        Else
                            AnswerXML = GenerateXMLStructuredAnswer(Answer, Command)
                        End If

                        _Listener.SendAnswer(_Client, AnswerXML)
                    End If
                    _Client = Nothing
                    _Queued = False
                    Exit Sub
                End If

                ' A keep-alive VER answer in listen mode doesn't overwrite the value shown in the
                ' row.
                If _ListItem IsNot Nothing And Not (OnlyListen And _isSendingKeepAliveCommand) Then
                    _ListItem.SubItems(4).Text = Values(1)
                End If

                ' Without a parser, VER is requested again at most every ten seconds, measured
                ' from the last request to the latest ReadAnswer.
                If _Parser Is Nothing And DateDiff(DateInterval.Second, _LastVERsending, _NowTime) >= 10 And Not OnlyListen Then
                    ReLoadParser()
                End If

                ' A keep-alive answer only proves the link is alive; it ends here without events
                ' or collector data.
                If OnlyListen And _isSendingKeepAliveCommand = True And Answer.ToUpper.StartsWith("VER") Then

                    _isSendingKeepAliveCommand = False
                    Exit Sub
                End If


                ' Purge must run first, so waiting listener clients get the XML built from this
                ' answer before anyone else is told about it.
                Purge()
                OnGotAnswer(Me, Command, Answer, Parser)

                If _Monitor IsNot Nothing Then
                    If _Monitor.IsAlive Then
                        _Monitor.Model = _Model
                    End If
                End If

                ' The GotParsedData hook is called only when a collector is set.
                If _Collector IsNot Nothing Then
                    _Collector.ScaleGotData(Me, Command, Answer, Values, _Parser)
                    GotParsedData(Me, Command, Answer, Values, _Parser)
                    _ScaleState = CommunicationStatus.Connected
                End If

            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            End Try
        Finally
            ' Clears the forwarded-command flag even when processing throws, so the next answer
            ' isn't sent to a stale client.
            _Queued = False
        End Try
    End Sub

    ''' <summary>
    ''' Empty hook for derived classes, called after the collector with the same command, raw
    ''' answer, value array and parser.
    ''' </summary>
    Protected Overridable Sub GotParsedData(ByVal Item As ClassScale, ByVal CommandName As String, ByVal Value As String, ByVal XMLValueArray() As String, ByVal Parser As ClassParser)
    End Sub

    ''' <summary>
    ''' For a 485 device the transport is told the answer is complete before logging and the
    ''' GotAnswer event; it relies on _Scale being the Class485Communication that Connect builds for
    ''' 485 addresses.
    ''' </summary>
    Protected Overridable Sub OnGotAnswer(ByVal Scale As ClassScale, ByVal Command As String, ByVal Answer As String, ByVal parser As ClassParser)
        If Me.is485 Then
            CType(_Scale, Class485Communication).CompletedAnswer()
        End If

        If parser Is Nothing And _UseLog Then
            AppendToLog("No Parser!")
        End If
        If _UseLog Then
            AppendToLog("Rx Complete Command(" + Command + "): " + Answer)
        End If
        RaiseEvent GotAnswer(Scale, Command, Answer, parser)
        _ScaleState = CommunicationStatus.Connected
    End Sub

    Private Sub InterfacePort_GotNoAnswer() Handles _Scale.GotNoAnswer
        RaiseEvent GotNoAnswer()
        If _Collector IsNot Nothing Then
            _Collector.ScaleNoAnswer(Me)
        End If
    End Sub

    ''' <summary>
    ''' The transport reports the full framed command; ExtractCommandOnly reduces it to the body
    ''' before listeners see it.
    ''' </summary>
    Private Sub InterfacePort_GotTimeout(ByVal CommunicationClass As Object, ByVal _Command As String) Handles _Scale.GotTimeout
        OnGotTimeout(ExtractCommandOnly(_Command))
    End Sub

    ''' <summary>
    ''' Zeroes any pending wait interval, tells a 485 transport about the timeout and, in listen
    ''' mode, swallows a keep-alive timeout by only clearing its flag. Other timeouts show "Timeout"
    ''' in the row, set the Timeout state, raise the event, log and notify the collector.
    ''' </summary>
    Protected Overridable Sub OnGotTimeout(ByVal _command As String)
        _WaitAfterSendInterval = 0


        If Me.is485 Then
            CType(_Scale, Class485Communication).ManageTimeout()
        End If

        If _OnlyListen And _isSendingKeepAliveCommand Then
            _isSendingKeepAliveCommand = False
            Exit Sub
        End If

        If _ListItem IsNot Nothing Then
            _ListItem.SubItems(4).Text = "Timeout"
        End If
        _ScaleState = CommunicationStatus.Timeout
        RaiseEvent GotTimeout(Me, _command)
        If _UseLog Then
            AppendToLog("Timeout!")
        End If
        If _Collector IsNot Nothing Then
            _Collector.ScaleTimeout(Me, _command)
        End If
    End Sub

    ''' <summary>
    ''' UPDATE requests follow a per-client state: Normal gets the cached XML at once and becomes
    ''' ReceivedAnswer; ReceivedAnswer becomes IsWaiting, and Purge sends it the next fresh answer;
    ''' IsWaiting is ignored. Any other text registers the client as Normal and is handled by
    ''' ManageRemoteCommand.
    ''' </summary>
    Private Sub _ListenerInterface_GotCommand(ByVal Client As Socket, ByVal Command As String) Handles _Listener.GotCommand
        Dim Flag As ClientState = ClientState.Normal
        If _ClientQueue Is Nothing Then
            _ClientQueue = New ClassClientQueue
        End If

        If Command = COMMAND_UPDATE Then

            Flag = _ClientQueue.GetFlag(Client)

            Select Case Flag

                Case ClientState.Normal  'AddClientInNormalState
                    _ClientQueue.AddClient(Client, Command, ClassClientQueue.State.ReceivedAnswer)
                    _Listener.SendAnswer(Client, _LastXMLAnswer)
                Case ClientState.ReceivedAnswer 'AddClientRespondedToPending
                    _ClientQueue.AddClient(Client, Command, ClassClientQueue.State.IsWaiting)
                Case ClientState.IsWaiting 'AddClientIsAlreadyAdded
                    'Non fare nulla.

            End Select
        Else
            Flag = _ClientQueue.GetFlag(Client)
            _ClientQueue.AddClient(Client, Command, ClassClientQueue.State.Normal)
            ManageRemoteCommand(Client, Command)

        End If

    End Sub

    ''' <summary>
    ''' Raises ListenerReceivedCommand first, then sends nothing at all while the device is
    ''' disconnected or timed out. Otherwise, unless the listener is online, the client gets an XML
    ''' error.
    ''' </summary>
    Private Sub ManageRemoteCommand(ByVal Client As Socket, ByVal Command As String)
        Dim AnswerLastState As String = String.Empty
        RaiseEvent ListenerReceivedCommand(Client, Command)


        If _ScaleState = CommunicationStatus.Disconnected Or _ScaleState = CommunicationStatus.Timeout Then

            Exit Sub
        End If

        If _Listener IsNot Nothing And (Not ListenerState = CommunicationStatus.OnLine Or Not ListenerState = CommunicationStatus.OnLine) Then
            _Listener.SendAnswer(Client, GenerateXMLStructuredError(_Text_NotConnectedToScale))
        Else
            ' UPDATE, or the same text as the outstanding command, is served from the last raw
            ' answer with the 485 address removed: address "03" and stored answer "03ABC" send
            ' "ABC", and the stored answer keeps the shortened text.
            If Command = COMMAND_UPDATE Or Command = _CommandReceived Then
                If Not Address485 = "-1" Then
                    If _LastScaleAnswer.StartsWith(Address485) Then
                        _LastScaleAnswer = _LastScaleAnswer.Substring(Address485.Length)
                    End If
                End If
                AnswerLastState = _LastScaleAnswer
                _Listener.SendAnswer(Client, AnswerLastState)
            Else
                ' Any other command is queued for the device with a 500 ms timeout; its answer
                ' returns to this client through the forwarded-command branch of ManageAnswer.
                Dim EnqueueableCommands() As ClassListenerEnqueueableCommand = Nothing
                Try
                    Try
                        ' ReDim with bound 1 creates two slots; only the first is filled, and
                        ' EnqueueCommands skips the Nothing in the second.
                        ReDim EnqueueableCommands(1)
                        EnqueueableCommands(0) = New ClassListenerEnqueueableCommand(Client, Command, True, 500)
                        EnqueueCommands(EnqueueableCommands)

                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                Finally
                    EnqueueableCommands = Nothing
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the header, a Command element with a CommandName attribute, Answer and Display tags
    ''' and one tag per parameter named after it, all by string concatenation. Without a parsed
    ''' command the result is the header plus an empty Command element; on an exception the last raw
    ''' answer is returned instead.
    ''' </summary>
    Private Function GenerateXMLStructuredAnswer() As String
        Dim Answer As String = ""
        Dim CurrentParameter As ClassParser.ClassParameter = Nothing

        Try

            If _ParsedCommand IsNot Nothing Then
                Answer &= StartXML()
                Answer &= WriteStartElement("Command CommandName='" & _ParsedCommand.CommandName & "'")
                Answer &= WriteTag("Answer", _ParsedCommand.Answer)
                Answer &= WriteTag("Display", _ParsedCommand.DisplayValue)

                For Each CurrentParameter In _ParsedCommand.ParametersList
                    Answer &= WriteTag(CurrentParameter.ParameterName, CurrentParameter.Value)
                Next
                Answer &= WriteEndElement("Command")
            Else
                Answer &= StartXML()
                Answer &= WriteEmptyElement("Command")
            End If

        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            Answer = _LastScaleAnswer
        Finally
            CurrentParameter = Nothing
        End Try


        Return Answer
    End Function

    ''' <summary>
    ''' XML form of an unparsed answer: Answer and Display both carry the raw text, and on an
    ''' exception the raw text is returned.
    ''' </summary>
    Private Function GenerateXMLStructuredAnswer(ByVal Answer As String, _
                                                 ByVal CommandName As String) As String
        Dim StructuredAnswer As String = ""

        Try
            StructuredAnswer &= StartXML()
            StructuredAnswer &= WriteStartElement("Command CommandName='" & CommandName & "'")
            StructuredAnswer &= WriteTag("Answer", Answer)
            StructuredAnswer &= WriteTag("Display", Answer)

            StructuredAnswer &= WriteEndElement("Command")

        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            StructuredAnswer = Answer
        End Try

        Return StructuredAnswer
    End Function

    ''' <summary>
    ''' Same layout as an answer but with no CommandName attribute; the message fills both Answer
    ''' and Display.
    ''' </summary>
    Private Function GenerateXMLStructuredError(ByVal Message As String) As String
        Dim StructuredAnswer As String = ""
        Try
            StructuredAnswer &= StartXML()
            StructuredAnswer &= WriteStartElement("Command")
            StructuredAnswer &= WriteTag("Answer", Message)
            StructuredAnswer &= WriteTag("Display", Message)

            StructuredAnswer &= WriteEndElement("Command")
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            StructuredAnswer = Message
        End Try
        Return StructuredAnswer
    End Function

    ''' <summary>
    ''' Header shared by every generated reply; SetupParser and ManageAnswer recognise XML answers
    ''' by this exact text.
    ''' </summary>
    Private Function StartXML() As String
        Dim StructuredAnswer As String
        Try
            StructuredAnswer = "<?xml version='1.0' encoding='utf-8' standalone='yes' ?>"
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            StructuredAnswer = ""
        End Try
        Return StructuredAnswer
    End Function

    ''' <summary>
    ''' Returns the text between angle brackets as given, so callers can put attributes in
    ''' ElementName, as the CommandName attribute is.
    ''' </summary>
    Private Function WriteStartElement(ByVal ElementName As String) As String
        Dim StructuredAnswer As String
        Try
            StructuredAnswer = "<" & ElementName & ">"
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            StructuredAnswer = ""
        End Try
        Return StructuredAnswer
    End Function

    Private Function WriteEndElement(ByVal ElementName As String) As String
        Dim StructuredAnswer As String
        Try
            StructuredAnswer = "</" & ElementName & ">"
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            StructuredAnswer = ""
        End Try
        Return StructuredAnswer
    End Function

    Private Function WriteEmptyElement(ByVal ElementName As String) As String
        Dim StructuredAnswer As String
        Try
            StructuredAnswer = "<" & ElementName & "/>"
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            StructuredAnswer = ""
        End Try
        Return StructuredAnswer
    End Function

    Private Function WriteTag(ByVal TagName As String, ByVal InnerText As String) As String
        Dim StructuredAnswer As String
        Try
            StructuredAnswer = "<" & TagName & ">" & InnerText & "</" & TagName & ">"
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            StructuredAnswer = ""
        End Try
        Return StructuredAnswer
    End Function

    Private Sub _ListenerInterface_OffLine() Handles _Listener.OffLine
        RaiseEvent ListenerOffLine()
        If _Collector IsNot Nothing Then
            _Collector.ScaleListenerOffLine(Me)
        End If
    End Sub

    Private Sub _ListenerInterface_OnLine() Handles _Listener.OnLine
        RaiseEvent ListenerOnLine()
        If _Collector IsNot Nothing Then
            _Collector.ScaleListenerOnLine(Me)
        End If
    End Sub

#End Region

#Region " Communication Port Management "

    ''' <summary>
    ''' Copies a UCCommunication configuration and builds the matching transport; the result is True
    ''' only when a mode branch finishes. For the kernel API the port must start with "COM": "COM12"
    ''' gives port 12, other names return False before any transport is built.
    ''' </summary>
    Private Function AddScale(ByVal UserConfiguration As UCCommunication) As Boolean
        If UserConfiguration Is Nothing Then Return False

        _Port = UserConfiguration.Port
        _Baudrate = UserConfiguration.Baudrate
        _Parity = UserConfiguration.Parity
        _Databits = UserConfiguration.Databits
        _StopBits = UserConfiguration.Stopbit
        _IPAddress = UserConfiguration.IPAddress
        _TCPPort = UserConfiguration.TCPPort
        _UseProxy = UserConfiguration.UseProxy
        _ProxyAddress = UserConfiguration.ProxyAddress
        _ProxyPort = UserConfiguration.ProxyPort
        _Address485 = UserConfiguration.Address485
        _SendingSuffix = UserConfiguration.SendingSuffix
        _ReceivingSuffix = UserConfiguration.ReceivingSuffix
        _SendingPrefix = UserConfiguration.SendingPrefix
        _ReceivingPrefix = UserConfiguration.ReceivingPrefix
        ' The timer interval also becomes the read timeout of a kernel-API port built below.
        _Timer.Interval = UserConfiguration.TimerInterval
        ConnectionTimeout = UserConfiguration.ConnectionTimeout
        Try
            _DialogMode = UserConfiguration.CommunicationMode
            Select Case _DialogMode
                Case ComunicationMode.UseCOM
                    If UserConfiguration.UseKernelAPI Then
                        _UseAPI = True
                        Dim APIPort As Integer
                        If _Port.StartsWith("COM") Then
                            APIPort = Convert.ToInt32(_Port.Substring(_Port.IndexOf("COM") + 3))
                        Else
                            Return False
                        End If
                        If _Scale IsNot Nothing Then
                            _Scale = Nothing
                        End If
                        _Scale = New ClassAPISerialPort(APIPort, _Baudrate, _Databits, _Parity, _StopBits)
                        _Scale.ReadTimeOut = _Timer.Interval
                        AddScale = True
                    Else
                        If _Scale IsNot Nothing Then
                            _Scale = Nothing
                        End If
                        If Me.is485 Then
                            If _Scale Is Nothing Then
                                _Scale = New Class485Communication(_Address485, _Port, _Baudrate, _Parity, _Databits, _StopBits)
                            End If
                            AddHandler CType(Me._Scale, Class485Communication).ChangeFreeze, AddressOf FreezeChanged

                        Else
                            If _Scale Is Nothing Then
                                _Scale = New ClassCOMCommunication(_Port, _Baudrate, _Parity, _Databits, _StopBits)
                            End If

                        End If
                        _UseAPI = False
                        AddScale = True
                    End If

                Case ComunicationMode.UseTCP
                    If _Scale IsNot Nothing Then
                        _Scale = Nothing
                    End If
                    If Me.is485 Then
                        If _Scale Is Nothing Then
                            _Scale = New Class485Communication(_Address485, _IPAddress, _TCPPort, _UseProxy, _ProxyAddress, _ProxyPort)
                        End If
                        AddHandler CType(Me._Scale, Class485Communication).ChangeFreeze, AddressOf FreezeChanged

                    Else
                        If _Scale Is Nothing Then
                            _Scale = New ClassTCPCommunication(_IPAddress, _TCPPort, _UseProxy, _ProxyAddress, _ProxyPort)
                        End If
                    End If
                    AddScale = True

                Case ComunicationMode.UseUDP

                    If _Scale IsNot Nothing Then
                        _Scale = Nothing
                    End If
                    If Me.is485 Then
                        If _Scale Is Nothing Then
                            _Scale = New Class485Communication(_Address485, _IPAddress, CLng(_TCPPort))
                        End If
                        AddHandler CType(Me._Scale, Class485Communication).ChangeFreeze, AddressOf FreezeChanged

                    Else
                        If _Scale Is Nothing Then
                            _Scale = New ClassUDPCommunication(_IPAddress, CLng(_TCPPort))
                        End If
                    End If
                    AddScale = True
            End Select

            'EXPERT MODE
            _ExpertMode = UserConfiguration.ExpertMode
            ' Expert and code page settings are copied only after the mode branch; a False return
            ' from the COM branch skips them.
            _ParserXMLFile = UserConfiguration.ParserXMLFile
            _CommunicationCommand = UserConfiguration.CommunicationCommand
            _CommunicationCommandLenght = UserConfiguration.CommunicationCommandLenght
            _CommunicationCommandTimeout = UserConfiguration.CommunicationCommandTimeout

            'CODEPAGE
            _CodePage = UserConfiguration.CodePage

        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a plain serial transport through SetComPort; any previous transport is dropped
    ''' without being disconnected.
    ''' </summary>
    Private Function AddScale(ByVal PortName As String, _
                              ByVal BaudRate As Integer, _
                              ByVal Parity As Parity, _
                              ByVal DataBits As Integer, _
                              ByVal StopBits As StopBits) As Boolean

        Try

            If _Scale IsNot Nothing Then
                _Scale = Nothing
            End If
            Dim _COM As ClassCOMCommunication = Nothing
            If _Scale Is Nothing Then
                _COM = New ClassCOMCommunication
            End If
            _COM.SetComPort(PortName, BaudRate, Parity, DataBits, StopBits)
            _Scale = _COM
            Return True

        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a kernel-API serial port from ClassAPIRS232 parity and stop-bit values, with the
    ''' polling interval as read timeout.
    ''' </summary>
    Private Function AddScale(ByVal Port As Integer, ByVal Baudrate As Integer, ByVal DataBit As Integer, ByVal Parity As ClassAPIRS232.DataParity, ByVal StopBit As ClassAPIRS232.DataStopBit) As Boolean
        Try
            If _Scale IsNot Nothing Then
                _Scale = Nothing
            End If
            _Scale = New ClassAPISerialPort(Port, Baudrate, DataBit, Parity, StopBit)
            _Scale.ReadTimeOut = _Timer.Interval
            Return True
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a TCP transport through SetTCPPort, optionally through the given proxy.
    ''' </summary>
    Private Function AddScale(ByVal Address As String,
                              ByVal Port As String,
                              ByVal UseProxy As Boolean,
                              ByVal ProxyAddress As String,
                              ByVal ProxyPort As String) As Boolean
        Try
            If _Scale IsNot Nothing Then
                _Scale = Nothing
            End If
            Dim _TCP As ClassTCPCommunication = Nothing
            If _Scale Is Nothing Then
                _TCP = New ClassTCPCommunication
            End If
            _TCP.SetTCPPort(Address, Port, UseProxy, ProxyAddress, ProxyPort)
            _Scale = _TCP
            Return True
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Always builds a fresh transport from the current properties. Because _Scale is WithEvents,
    ''' the assignment rewires the InterfacePort handlers; 485 transports also get FreezeChanged on
    ''' ChangeFreeze. On failure the row shows the error and a 485 device goes through
    ''' OnGotDisconnection, which arms reconnection.
    ''' </summary>
    Private Function Connect(ByRef ErrorMessage As String, Optional ByVal ClearBuffer As Boolean = False) As Boolean


        Try
            If _UseLog Then
                AppendToLog("Connection " + "".PadRight(80, "="))
            End If
            ' The previous transport is released without its Disconnect being called;
            ' _TimerReconnect_Tick calls Disconnect before Go for that reason.
            _Scale = Nothing


            _isSendingKeepAliveCommand = False

            Select Case CommunicationMode
                Case ComunicationMode.UseCOM
                    If _UseAPI Then

                        If _Scale Is Nothing Then
                            ' _Port has the form "COMn", as AddScale requires; "COM3" gives port 3.
                            _Scale = New ClassAPISerialPort(CInt(_Port.Substring(_Port.IndexOf("COM") + 3)), _Baudrate, _Databits, _Parity, _StopBits)
                        End If
                    Else
                        If Me.is485 Then
                            If _Scale Is Nothing Then
                                _Scale = New Class485Communication(_Address485, _Port, _Baudrate, _Parity, _Databits, _StopBits)
                            End If
                            AddHandler CType(Me._Scale, Class485Communication).ChangeFreeze, AddressOf FreezeChanged
                        Else
                            If _Scale Is Nothing Then
                                _Scale = New ClassCOMCommunication(_Port, _Baudrate, _Parity, _Databits, _StopBits)
                            End If
                        End If
                    End If

                Case ComunicationMode.UseTCP
                    If Me.is485 Then
                        If _Scale Is Nothing Then
                            _Scale = New Class485Communication(_Address485, Me.Socket_IPAddress, Me.Socket_TCPPort, Me.Socket_UseProxy, Me.Socket_ProxyAddress, Me.Socket_ProxyPort)

                        End If
                        AddHandler CType(Me._Scale, Class485Communication).ChangeFreeze, AddressOf FreezeChanged
                    Else
                        If _Scale Is Nothing Then
                            _Scale = New ClassTCPCommunication(Me.Socket_IPAddress, Me.Socket_TCPPort, Me.Socket_UseProxy, Me.Socket_ProxyAddress, Me.Socket_ProxyPort)
                        End If

                    End If

                Case ComunicationMode.UseUDP
                    If Me.is485 Then
                        If _Scale Is Nothing Then
                            _Scale = New Class485Communication(_Address485, Me.Socket_IPAddress, CLng(Me.Socket_TCPPort))
                        End If
                        AddHandler CType(Me._Scale, Class485Communication).ChangeFreeze, AddressOf FreezeChanged
                    Else
                        If _Scale Is Nothing Then
                            _Scale = New ClassUDPCommunication(Me.Socket_IPAddress, CLng(Me.Socket_TCPPort))
                        End If
                    End If
            End Select

            _Scale.ConnectionTimeOut = ConnectionTimeout
            If _Scale.Connect(ErrorMessage) Then
                Connect = True
                If _ListItem IsNot Nothing Then
                    _ListItem.SubItems(2).Text = _Text_ConnectionScaleMessage
                End If
            Else
                Connect = False
                If _ListItem IsNot Nothing Then
                    _ListItem.SubItems(2).Text = _Text_DisconnectionScaleMessage
                    If _ListItem.SubItems.Count > 6 Then
                        _ListItem.SubItems(6).Text = ErrorMessage
                    End If
                    If is485 Then
                        OnGotDisconnection()
                    End If

                End If
            End If
            ' The code page is passed on after Connect whatever its result, so a later retry uses
            ' the same encoding.
            _Scale.CodePage = CodePage

            ' Clearing the user flag after every attempt lets automatic reconnection resume even
            ' after an explicit Disconnect.
            _UserDiconnection = False

            If CommunicationMode = ComunicationMode.UseTCP And OnlyListen Then
                _isPing = True
            End If

        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            ErrorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Marks the disconnection as user-requested before anything else, so the reconnect timer stays
    ''' idle even when nothing is connected. No transport, an already disconnected transport, or a
    ''' transport that throws all return True; only a transport refusing returns False.
    ''' </summary>
    Public Function Disconnect(ByRef ErrorMessage As String) As Boolean
        If is485 Then
            DisconnectScale(_Scale)
        End If

        isFreeze = False
        _UserDiconnection = True
        Try
            If _Scale Is Nothing Then Return True
            If _Scale.CommunicationStatus = CommunicationStatus.Disconnected Then
                ErrorMessage = _Text_AlreadyDisconnectedScaleMessage
                Debug.WriteLine(_Text_AlreadyDisconnectedScaleMessage)
                Return True
            End If

            If _Scale Is Nothing Then
                ErrorMessage = _Text_ObjectNothingMessage
                Debug.WriteLine(_Text_ObjectNothingMessage)
                Return True
            End If

            Try
                If _Scale.Disconnect(ErrorMessage) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                Return True
            End Try
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            ErrorMessage = ex.Message
            Return False
        Finally
            If _UseLog Then
                AppendToLog("Disconnection " + "".PadRight(80, "="))
            End If
        End Try
    End Function

#End Region

#Region " Communication Management "

    ''' <summary>
    ''' Sends one command per call. The command comes from _Queue, else from the listener queue,
    ''' else it is the polling command; it is framed, stale input is discarded, the bytes are
    ''' written, and the timers that ReadAnswer uses are restarted.
    ''' </summary>
    Private Sub Send()

        Dim Command As String = String.Empty
        Dim ESEGUITO As Boolean = False

        ' Runs when no command is outstanding, or always in listen mode; outside listen mode a
        ' command that expects an answer also needs the previous one finished.
        If Not _SemaforoInUso Or _OnlyListen Then
            If _WaitAnswer Then
                If Not _GotAnswer And Not _OnlyListen Then
                    Exit Sub
                End If
            End If

            _SemaforoInUso = True

            ' Commands queued for the scale go first. When that queue is empty, the listener
            ' queue is served, and then the polling command.
            If _Queue IsNot Nothing AndAlso _Queue.Count > 0 Then
                Dim EnqueueableCommand As IEnqueueableCommand = Nothing

                Try
                    Try
                        EnqueueableCommand = DequeueCommand()

                        If EnqueueableCommand IsNot Nothing Then

                            ' A queued command brings its own timeout, pause and wait flag for
                            ' this one send; the next fallback to the polling command restores the
                            ' _NonQueued values.
                            _TimeOut = EnqueueableCommand.TimeOutTime
                            _WaitAfterSendInterval = EnqueueableCommand.WaitAfterCommand
                            _WaitAnswer = EnqueueableCommand.WaitAnswer
                            Command = EnqueueableCommand.GetCommandString(_Enc)

                            _CommandReceived = EnqueueableCommand.GetCommandString(_Enc)
                            _CommandToSend = EnqueueableCommand.GetCommand(_Enc)

                        End If

                    Catch ex As Exception
                        ' If reading the queued command throws, the configured communication
                        ' command is sent instead with the polling settings.
                        LogFile.LOG_FILE.FileLog(ex)

                        _TimeOut = _NonQueuedCommandTimeOut
                        _WaitAnswer = _NonQueuedCommandWaitAnswer
                        _CommandReceived = _CommunicationCommand
                        Command = _CommandReceived
                        _CommandToSend = _Enc.GetBytes(_CommunicationCommand)

                    End Try
                Finally
                    EnqueueableCommand = Nothing
                End Try
            Else
                If _CommandQueue IsNot Nothing Then
                    If _CommandQueue.Count > 0 Then
                        Dim EnqueueableCommand As ClassListenerEnqueueableCommand = Nothing

                        Try
                            Try
                                EnqueueableCommand = DequeueListenerCommand()
                                If EnqueueableCommand IsNot Nothing Then
                                    'gestisci
                                    _CommandReceived = _OldCommandToSend
                                    _TimeOut = EnqueueableCommand.TimeOutTime
                                    _WaitAnswer = EnqueueableCommand.WaitAnswer
                                    Command = EnqueueableCommand.Command
                                    _CommandReceived = EnqueueableCommand.Command
                                    _Client = EnqueueableCommand.Client
                                    _Queued = True
                                    _CommandToSend = _Enc.GetBytes(EnqueueableCommand.Command)
                                End If
                            Catch ex As Exception
                                LogFile.LOG_FILE.FileLog(ex)
                                Command = _CommandReceived
                                _CommandToSend = _Enc.GetBytes(_CommandReceived)

                            End Try

                        Finally
                            EnqueueableCommand = Nothing
                        End Try
                    Else
                        _CommandReceived = _OldCommandToSend
                        _TimeOut = _NonQueuedCommandTimeOut
                        _WaitAnswer = _NonQueuedCommandWaitAnswer

                        Command = _CommandReceived
                        _CommandToSend = _Enc.GetBytes(_OldCommandToSend)
                    End If
                Else
                    _CommandReceived = _OldCommandToSend
                    _TimeOut = _NonQueuedCommandTimeOut
                    _WaitAnswer = _NonQueuedCommandWaitAnswer

                    Command = _CommandReceived
                    _CommandToSend = _Enc.GetBytes(_OldCommandToSend)
                End If
            End If

            ' The checksum covers the command body only; with checksums off, GetCheck returns ""
            ' and this array is empty.
            _TempChecksum = _Enc.GetBytes(GetCheck(_Enc.GetString(_CommandToSend)))

            Dim Posizione As Integer = 0
            ' Frame layout is address, prefix, body, checksum, suffix. Sizes come from string
            ' lengths, which equal byte counts only with a one-byte-per-character encoding such as
            ' code page 1252. Address "01", no prefix, body "READ", checksums off and a
            ' two-character suffix give 2 + 0 + 4 + 0 + 2 = 8 bytes.
            Dim CompleteCommand As Byte() = _
                    (New Byte(_Address485.Length +
                              _SendingPrefix.Length +
                              _CommandToSend.Length +
                              _TempChecksum.Length +
                              _SendingSuffix.Length - 1) {})

            System.Buffer.BlockCopy(_Enc.GetBytes(_Address485), 0, CompleteCommand, 0, _Address485.Length)
            Posizione += _Address485.Length
            System.Buffer.BlockCopy(_Enc.GetBytes(_SendingPrefix), 0, CompleteCommand, Posizione, _SendingPrefix.Length)
            Posizione += _SendingPrefix.Length
            System.Buffer.BlockCopy(_CommandToSend, 0, CompleteCommand, Posizione, _CommandToSend.Length)
            Posizione += _CommandToSend.Length
            System.Buffer.BlockCopy(_TempChecksum, 0, CompleteCommand, Posizione, _TempChecksum.Length)
            Posizione += _TempChecksum.Length
            System.Buffer.BlockCopy(_Enc.GetBytes(_SendingSuffix), 0, CompleteCommand, Posizione, _SendingSuffix.Length)


            If _Scale IsNot Nothing Then

                ' Whatever is still pending is read and thrown away before writing, so late data
                ' from an earlier command isn't taken as this answer; it appears only in the log.
                Dim OldBuffer As String = _Scale.Read
                If Not String.IsNullOrEmpty(OldBuffer) Then
                    If _UseLog Then
                        AppendToLog("Rx(discard): " + OldBuffer)
                    End If
                End If

                _Scale.WriteBytes(CompleteCommand)

                ' A 485 transport is told not to wait when the command expects no answer.
                If Me.is485 And Not _WaitAnswer Then

                    CType(_Scale, Class485Communication).ManageStopWaitingAnswer()
                End If
                If _UseLog Then
                    AppendToLog("Tx: " + _Enc.GetString(CompleteCommand))
                End If
                ESEGUITO = True
            End If

            ' With no transport the send can't happen: disconnection is reported, and the polling
            ' dialog is restarted when forced reconnection is on, otherwise polling stops.
            If Not ESEGUITO Then
                RaiseEvent GotDisconnection(Me)
                If _Collector IsNot Nothing Then
                    _Collector.ScaleDisconnection(Me)
                End If
                _SemaforoInUso = False
                If _ForceReconnection Then
                    If _CommandReceived <> _OldCommandToSend Then
                        _CommandReceived = _OldCommandToSend
                    End If
                    StartDialog(_CommandReceived, _WaitAnswer, _TimerInterval, _TimeOut, _ForceReconnection)
                Else
                    TimerScale.Stop()
                    TimerScale.Enabled = False
                End If
            End If
            _InputBuffer = String.Empty
            ' After a timeout the cycle start times are kept, so the ten-second disconnection
            ' check in ReadAnswer keeps counting from the first unanswered send; the timeout start
            ' always restarts, giving each command its full _TimeOut.
            If Not _GotTimeout Then
                _WaitTime = Now
                _SendingTime = Now
                _485SendingTime = Now
            End If
            _TimeOutTime = Now

            ' Commands that expect no answer free the semaphore at once, so the next tick may send
            ' again.
            If Not _WaitAnswer Then
                _SemaforoInUso = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Called on each tick: appends what the transport has, checks for timeout or lost connection
    ''' when nothing arrived, and once the receiving suffix is present frames one answer and routes
    ''' it.
    ''' </summary>
    Private Sub ReadAnswer()

        Dim Comando As String = String.Empty

        Dim Trovato As Boolean = False

        Dim CurrentReceivedPart As String = String.Empty

        ' During the pause after an answer the command counts as finished; otherwise it stays
        ' unfinished until an answer or timeout below.
        If _WaitingBeforeSend Then
            _GotAnswer = True
        Else
            _GotAnswer = False
        End If

        _NowTime = Now

        If _Scale IsNot Nothing Then

            CurrentReceivedPart = _Scale.Read

            _InputBuffer &= CurrentReceivedPart

            ' An error reply to LANG is discarded with the whole buffer, so no language list is
            ' built and the command ends through its timeout.
            If _CommandReceived.IndexOf("LANG") <> -1 Then
                If _InputBuffer.IndexOf("ERR") <> -1 Then

                    Comando = ""
                    CurrentReceivedPart = ""
                    _InputBuffer = ""
                End If
            End If
        Else
            ' With no transport, disconnection is reported and the loop is restarted when forced
            ' reconnection and a timed loop are both on; otherwise polling stops.
            If _UseLog Then AppendToLog("Interface is nothing")
            RaiseEvent GotDisconnection(Me)
            If _Collector IsNot Nothing Then
                _Collector.ScaleDisconnection(Me)
            End If
            _SemaforoInUso = False

            If _OnlyListen Then
                If _ForceReconnection And _IsTimeredCommand Then
                    StartListen(_TimerInterval, _ForceReconnection)
                End If
            Else
                If _ForceReconnection And _IsTimeredCommand Then
                    If _CommandReceived <> _OldCommandToSend Then
                        _CommandReceived = _OldCommandToSend
                    End If
                    StartDialog(_CommandReceived, _WaitAnswer, _TimerInterval, _TimeOut, _ForceReconnection)
                Else
                    TimerScale.Stop()
                    TimerScale.Enabled = False
                End If
            End If
        End If

        If UseLog Then
            If Not String.IsNullOrEmpty(CurrentReceivedPart) Then
                AppendToLog("Rx: " + CurrentReceivedPart)
            End If
        End If

        ' Nothing received yet: outside listen mode, ten seconds since the cycle start (or the 485
        ' send time) means a lost connection, otherwise the command's own timeout is checked. In
        ' listen mode only the keep-alive check below applies.
        If _InputBuffer.Length = 0 Then
            If Not _OnlyListen Then
                If ((_NowTime - _SendingTime).Seconds * 1000) + (_NowTime - _SendingTime).Milliseconds >= DEFAULT_COMMAND_TIMEOUT_TIME Or (is485 And (((_NowTime - _485SendingTime).Seconds * 1000) + (_NowTime - _485SendingTime).Milliseconds) >= DEFAULT_COMMAND_TIMEOUT_TIME) And Not _WaitingBeforeSend Then
                    'DISCONNECTION EVENT
                    If _UseLog Then
                        AppendToLog("Disconnection " + "".PadRight(80, "="))
                    End If
                    OnGotDisconnection()

                    If _Collector IsNot Nothing Then
                        _Collector.ScaleDisconnection(Me)
                    End If
                    _SemaforoInUso = False

                    ' With forced reconnection the polling command is restored as the one awaited
                    ' instead of stopping the timer.
                    If _ForceReconnection And _IsTimeredCommand Then
                        If _CommandReceived <> _OldCommandToSend Then
                            _CommandReceived = _OldCommandToSend
                        End If

                    Else
                        TimerScale.Stop()
                        TimerScale.Enabled = False
                    End If
                Else
                    'We must check if the Timeout is expired
                    'Otherwise nothing happen

                    If ((_NowTime - _TimeOutTime).Seconds * 1000) + (_NowTime - _TimeOutTime).Milliseconds >= _TimeOut And Not _WaitingBeforeSend Then
                        'TIMEOUT EVENT
                        OnGotTimeout(_Enc.GetString(_CommandToSend))
                        _SemaforoInUso = False
                        _GotTimeout = True
                        _GotAnswer = True
                    End If
                End If
            Else
                ' In listen mode a keep-alive VER that gets no data at all within its timeout
                ' makes the transport try to reconnect.
                If _isSendingKeepAliveCommand Then
                    If Not (((_NowTime - _TimeOutTime).Seconds * 1000) +
                        (_NowTime - _TimeOutTime).Milliseconds < _TimeOut) Then
                        _isSendingKeepAliveCommand = False
                        If _Scale IsNot Nothing Then
                            _Scale.TryReconnect()
                        End If

                    End If
                End If
            End If

        End If

        ' A receiving suffix has arrived. When a receiving prefix is set and found before it, the
        ' answer is the text between them, otherwise everything before the suffix. With prefix "["
        ' and suffix "]", "zz[ABC]tail" gives "ABC" and leaves "tail" for the next tick. An empty
        ' suffix is found at index 0, so each tick frames an empty answer.
        If _InputBuffer.IndexOf(_ReceivingSuffix) <> -1 Then

            If _ReceivingPrefix <> "" And _InputBuffer.IndexOf(_ReceivingPrefix) <> -1 And _InputBuffer.IndexOf(_ReceivingPrefix) < _InputBuffer.IndexOf(_ReceivingSuffix) Then
                Comando = _InputBuffer.Substring(_InputBuffer.IndexOf(_ReceivingPrefix) + _ReceivingPrefix.Length, _
                                                 _InputBuffer.IndexOf(_ReceivingSuffix) - (_InputBuffer.IndexOf(_ReceivingPrefix) + _ReceivingPrefix.Length))
            Else
                Comando = _InputBuffer.Substring(0, _
                                                 _InputBuffer.IndexOf(_ReceivingSuffix))
            End If

            ' A 485 device accepts only answers whose first two characters equal its address: with
            ' "05", "05..." is accepted and "07..." is dropped with the whole buffer.
            If Not Me.is485 Or (Me.is485 AndAlso Comando.Length >= 2 AndAlso Comando.Substring(0, 2) = Me.Address485) Then
                _GotTimeout = False
                _GotAnswer = True


                ' With checksums on, the six trailing checksum characters are dropped when the
                ' answer is longer than six.
                If _Checksum Then
                    If Comando.Length > 6 Then
                        Comando = Comando.Substring(0, Comando.Length - 6)
                    End If
                End If

                _LastScaleAnswer = Comando

                ' Data after the suffix stays in the buffer for the next answer.
                _InputBuffer = _InputBuffer.Substring(_InputBuffer.IndexOf(_ReceivingSuffix) + _ReceivingSuffix.Length)


                _ReceivingTime = Now

                ' While a parser is awaited, a VER answer builds it; when no code page is
                ' configured and no languages are known yet, LANG is queued next to discover one.
                If _WaitParser And Comando.IndexOf("VER") <> -1 Then


                    Dim GotAnswer As Boolean = False
                    If is485 Then

                        GotAnswer = SetupParser(Comando)
                        CType(_Scale, Class485Communication).CompletedAnswer()

                    Else

                        GotAnswer = SetupParser(Comando)
                    End If
                    If GotAnswer Then
                        _WaitParser = False
                    End If
                    If _CodePage = -1 And _Languages.Count = 0 Then
                        EnqueueCommand(New ClassEnqueueableCommand("LANG", True, CInt(Me.CommunicationCommandTimeout)))
                    End If
                    'Change language
                ElseIf _CommandReceived = "LANG" Then
                    Try
                        'check the answer is complete
                        If Comando.IndexOf(";") < Comando.Length - 1 Then

                            _Languages.Clear()

                            Dim Lingue() As String = Comando.Substring(Comando.IndexOf(";") + 1).Split(";")
                            For Each Lingua As String In Lingue
                                Dim Codici() As String = Lingua.Split(",")
                                If Codici.Length = 3 Then
                                    If IsNumeric(Codici(2)) Then
                                        _Languages.Add(New stLanguage(Codici(0), Codici(1), CInt(Codici(2))))
                                    End If
                                End If
                            Next
                            EnqueueCommand(New ClassEnqueueableCommand("RELF", True, CInt(Me.CommunicationCommandTimeout)))


                        End If
                    Catch
                    End Try

                ElseIf _CommandReceived = "RELF" Then
                    Try
                        ' Characters 18 and 19 of the RELF answer, once the 485 address is taken
                        ' off, are matched against the language codes. Shorter answers leave the
                        ' code page unchanged.
                        Comando = Comando.Substring(_Address485.Length)
                        If Comando.Length >= 20 Then


                            Dim Codice As String = Comando.Substring(18, 2)
                            For Each Lingua As stLanguage In _Languages
                                If Lingua.Code = Codice Then
                                    ' Setting the property, not the field, also rebuilds _Enc and
                                    ' updates the transport.
                                    Me.CodePage = Lingua.CodePage
                                    Exit For
                                End If
                            Next
                        End If
                    Catch
                    End Try
                Else

                    ' In listen mode every framed answer goes out raw, with no parser lookup,
                    ' under the name of the awaited command, which is then cleared. Leaving here
                    ' skips the operation time and the semaphore release; listen mode doesn't need
                    ' them because Send ignores the semaphore when listening.
                    If _OnlyListen Then
                        RaiseEvent GotRawData(Comando, True)
                        ManageAnswer(Me, _CommandReceived, Comando, Nothing)
                        _CommandReceived = ""
                        If _UseLog Then
                            AppendToLog("Rx Raw Command: " + Comando)
                        End If
                        Exit Sub
                    End If

                    ' Finds the parser command named like the awaited command, passes the
                    ' touch-screen flag, then requires the exact length and ValidateAnswer. With
                    ' an address the first two characters are dropped first: CommandLenght 10 and
                    ' address "01" accept a 12-character frame. No match, or an exception, sends
                    ' the answer on unparsed.
                    If _Parser IsNot Nothing Then
                        Dim _Command As ClassParser.ClassCommand = Nothing

                        Try
                            Try
                                For Each _Command In _Parser.CommandsList
                                    If _Command.CommandName = _CommandReceived Then
                                        _Command.IsTouchScreen = _IsTouchScreen
                                        If Not _OnlyListen Then
                                            If _Address485 = "" Then
                                                If _Command.CommandLenght = Comando.Length Then
                                                    If _Command.ValidateAnswer(Comando) Then
                                                        Trovato = True
                                                        ManageAnswer(Me, _CommandReceived, Comando, _Command)
                                                    End If
                                                End If
                                            Else
                                                If _Command.CommandLenght = Comando.Length - 2 Then
                                                    If _Command.ValidateAnswer(Comando.Substring(2)) Then
                                                        Trovato = True
                                                        ManageAnswer(Me, _CommandReceived, Comando.Substring(2), _Command)
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If Trovato Then
                                            Exit For
                                        End If
                                    End If
                                Next
                                If Not Trovato Then
                                    If Not _OnlyListen Then
                                        If _Address485 = "" Then
                                            ManageAnswer(Me, _CommandReceived, Comando, Nothing)
                                        Else
                                            ManageAnswer(Me, _CommandReceived, Comando.Substring(2), Nothing)
                                        End If
                                    Else
                                        ManageAnswer(Me, _CommandReceived, Comando, Nothing)
                                    End If
                                End If
                            Catch ex As Exception
                                LogFile.LOG_FILE.FileLog(ex)
                                If Not _OnlyListen Then
                                    If _Address485 = "" Then
                                        ManageAnswer(Me, _CommandReceived, Comando, Nothing)
                                    Else
                                        ManageAnswer(Me, _CommandReceived, Comando.Substring(2), Nothing)
                                    End If
                                Else
                                    ManageAnswer(Me, _CommandReceived, Comando, Nothing)
                                End If

                            End Try
                        Finally
                            _Command = Nothing
                        End Try

                    Else


                        If Not _OnlyListen Then
                            If _Address485 = "" Then
                                ManageAnswer(Me, _CommandReceived, Comando, Nothing)
                            Else
                                ManageAnswer(Me, _CommandReceived, Comando.Substring(2), Nothing)
                            End If
                        Else
                            ManageAnswer(Me, _CommandReceived, Comando, Nothing)

                        End If

                    End If
                End If

                ' A command sent outside a timed loop stops the timer after its answer.
                If Not _IsTimeredCommand Then
                    StopDialog()
                End If
                If Not _OnlyListen Then
                    Try

                        ' Operation time runs from the cycle start to now; the row shows it only
                        ' above 30 ms and when more than six subitems exist.
                        _OperationTime = New Decimal(((Now - _SendingTime).Seconds * 1000) + (Now - _SendingTime).Milliseconds)

                        RaiseEvent GotOperationTime(_OperationTime)
                        If _Monitor IsNot Nothing Then
                            If _Monitor.IsAlive Then
                                _Monitor.Speed = _OperationTime.ToString + " ms"
                            End If
                        End If
                        If ListItem IsNot Nothing And _OperationTime > 30 Then
                            If ListItem.SubItems.Count > 6 Then
                                ListItem.SubItems(5).Text = _OperationTime.ToString + " ms"
                            End If
                        End If
                        RaiseEvent GotCommandStatistic(Convert.ToInt32(_OperationTime), _SleepTime)

                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                End If
                ' Releasing the semaphore lets the next tick's Send go ahead.
                _SemaforoInUso = False
            Else
                System.Diagnostics.Debug.WriteLine("ERRORE bilancia " & Me._Address485 & ": Risposta 485 di un altra bilancia " & IIf(_InputBuffer.Length >= 2, "(bilancia " & _InputBuffer.Substring(0, 2) & ")", ""))
                _InputBuffer = String.Empty
            End If
        Else
            If Not _OnlyListen Then
                If ((Now.Subtract(_SendingTime).Minutes * 60000) + (Now.Subtract(_SendingTime).Seconds * 1000) + Now.Subtract(_SendingTime).Milliseconds) > DEFAULT_COMMAND_TIMEOUT_TIME And Not _WaitingBeforeSend Then
                    'DISCONNECTION EVENT
                    If _UseLog Then AppendToLog("Disconnection")
                    OnGotDisconnection()
                    If _Collector IsNot Nothing Then
                        _Collector.ScaleDisconnection(Me)
                    End If
                    _SemaforoInUso = False
                    If _ForceReconnection And _IsTimeredCommand Then
                        If _CommandReceived <> _OldCommandToSend Then
                            _CommandReceived = _OldCommandToSend
                        End If
                        StartDialog(_CommandReceived, _WaitAnswer, _TimerInterval, _TimeOut, _ForceReconnection)
                    Else
                        TimerScale.Stop()
                        TimerScale.Enabled = False
                    End If
                Else
                    'We must check if the Timeout is expired
                    'Otherwise nothing happen

                    If ((Now.Subtract(_TimeOutTime).Minutes * 60000) + (Now.Subtract(_TimeOutTime).Seconds * 1000) + Now.Subtract(_TimeOutTime).Milliseconds) > _TimeOut And Not _WaitingBeforeSend Then
                        'TIMEOUT EVENT
                        OnGotTimeout(_Enc.GetString(_CommandToSend))
                        _SemaforoInUso = False
                        _GotAnswer = True

                        _GotTimeout = True
                    End If
                End If
            End If
        End If

        ' Partial data is reported on every tick through GotRawData with isFinish False until the
        ' answer completes.
        If Not _GotAnswer And _InputBuffer.Trim.Length > 0 Then
            RaiseEvent GotRawData(_InputBuffer, False)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the cached XML from the latest parsed command and moves each client one step:
    ''' IsWaiting clients receive it now and become ReceivedAnswer; ReceivedAnswer clients go back
    ''' to Normal, so their next UPDATE is answered at once.
    ''' </summary>
    Private Sub Purge()
        Dim Client As ClassClientInQueue = Nothing
        Try
            Try

                _LastXMLAnswer = GenerateXMLStructuredAnswer()

                If _ClientQueue IsNot Nothing Then
                    For Each Client In _ClientQueue.ClientQueue
                        If Client IsNot Nothing Then
                            Select Case Client.State
                                Case ClassClientInQueue.ClientState.Normal
                                    Client.State = ClassClientInQueue.ClientState.Normal
                                Case ClassClientInQueue.ClientState.ReceivedAnswer
                                    Client.State = ClassClientInQueue.ClientState.Normal
                                Case ClassClientInQueue.ClientState.IsWaiting
                                    _Listener.SendAnswer(Client.Client, _LastXMLAnswer)
                                    Client.State = ClassClientInQueue.ClientState.ReceivedAnswer
                            End Select
                        End If
                    Next
                End If

            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            End Try
        Finally
            If Client IsNot Nothing Then
                Client = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads and discards whatever is pending before listen mode starts; without a transport it
    ''' reports disconnection and frees the semaphore.
    ''' </summary>
    Private Sub EmptyRxBuffer()
        If _Scale IsNot Nothing Then
            _InputBuffer &= _Scale.Read
        Else
            RaiseEvent GotDisconnection(Me)
            If _Collector IsNot Nothing Then
                _Collector.ScaleDisconnection(Me)
            End If
            _SemaforoInUso = False
        End If
        _InputBuffer = String.Empty
    End Sub

    ''' <summary>
    ''' Same steps as ReLoadParser, used by Go once the connection is up.
    ''' </summary>
    Private Sub LoadParser()
        If OnlyListen Then Exit Sub
        If _ExpertMode Then
            SetupParserExpertMode()
        Else
            _WaitParser = True
            EnqueueCommand(New ClassEnqueueableCommand("VER", True, _VerTimeout))
            _LastVERsending = _NowTime
        End If
    End Sub

    ''' <summary>
    ''' Sums the character codes and prints them with at least six digits: "AB" gives 65 + 66 = 131,
    ''' so "000131". Returns "" when checksums are off, so Send adds nothing.
    ''' </summary>
    Private Function GetCheck(ByVal str As String) As String
        If _Checksum Then
            Dim i As Integer = 0
            Dim Sum As Integer = 0
            For i = 0 To str.Length - 1
                Sum += Asc(str(i))
            Next
            Return Format(Sum, "000000")
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Connects and, only on success, sets the row icon (12 for listen mode, 1 otherwise), loads
    ''' the parser and starts the loop. A failed connection does nothing more here, and its error
    ''' text is dropped.
    ''' </summary>
    Public Sub Go()
        Dim Succesfull As Boolean = False
        Dim Errore As String = Nothing
        Succesfull = Connect(Errore, True)
        If Succesfull Then
            If _ListItem IsNot Nothing Then
                If OnlyListen Then
                    _ListItem.ImageIndex = 12 '12 è bilancia in listen
                Else
                    _ListItem.ImageIndex = 1
                End If
            End If
            LoadParser()

            ' Expert mode polls its configured command and never starts the TCP listener.
            If _ExpertMode Then

                StartDialog(_CommunicationCommand, True, TimerScaleInterval, CInt(_CommunicationCommandTimeout), True)
            Else
                ' Outside expert mode DefaultCommunicationCommand replaces the configured polling
                ' command.
                _CommunicationCommand = DefaultCommunicationCommand
                ' The short sleep with DoEvents lets queued window messages run before the timer
                ' loop begins.
                Thread.Sleep(100)
                Application.DoEvents()
                If Not OnlyListen Then
                    StartDialog(_CommunicationCommand, True, TimerScaleInterval, CInt(_CommunicationCommandTimeout), True)
                Else
                    StartListen(_TimerInterval, True)
                End If

                Thread.Sleep(100)
                Application.DoEvents()
                'Starting listener only if selected
                If _UseListener Then
                    ' Go passes the device's ReceivingSuffix as the listener's CommandTerminator
                    ' and its CommandTerminator as the ReceivingSuffix parameter.
                    StartListener(ListenerIPAddress, ListenerTCPPort, ListenerPendingConnectionQueueLenght, ReceivingSuffix, CommandTerminator)
                End If

            End If

        End If
    End Sub

#Region " Command Enqueue Management "

    ''' <summary>
    ''' Creates the queue on first use; returns False only when Enqueue throws. Send dequeues these
    ''' before listener commands and the polling command.
    ''' </summary>
    Public Function EnqueueCommand(ByVal EnqueueableCommand As IEnqueueableCommand) As Boolean
        EnqueueCommand = False
        Try
            Try
                If _Queue Is Nothing Then
                    _Queue = New Queue
                End If
                _Queue.Enqueue(EnqueueableCommand)
                Return True
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                Return False
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Queues a listener command; Send serves this queue only while the device queue is empty.
    ''' </summary>
    Public Function EnqueueCommand(ByVal EnqueueableCommand As ClassListenerEnqueueableCommand) As Boolean
        EnqueueCommand = False
        Try
            Try
                If _CommandQueue Is Nothing Then
                    _CommandQueue = New Queue
                End If
                _CommandQueue.Enqueue(EnqueueableCommand)
                Return True
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                Return False
            End Try
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Nothing items are skipped; the result is False when any enqueue fails, True otherwise, even
    ''' for an empty array.
    ''' </summary>
    Public Function EnqueueCommands(ByVal EnqueueableCommands() As IEnqueueableCommand) As Boolean
        Dim EnqueueableCommand As IEnqueueableCommand = Nothing
        EnqueueCommands = True
        Try
            Try
                If _Queue Is Nothing Then
                    _Queue = New Queue
                End If

                For Each EnqueueableCommand In EnqueueableCommands
                    If EnqueueableCommand IsNot Nothing Then
                        If Not EnqueueCommand(EnqueueableCommand) Then
                            EnqueueCommands = False
                        Else
                            If EnqueueCommands Then
                                EnqueueCommands = True
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                Return False
            End Try
        Finally
            EnqueueableCommand = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Nothing items are skipped, and the result is that of the last non-Nothing item.
    ''' </summary>
    Public Function EnqueueCommands(ByVal EnqueueableCommands() As ClassListenerEnqueueableCommand) As Boolean
        Dim EnqueueableCommand As ClassListenerEnqueueableCommand = Nothing
        EnqueueCommands = True
        Try
            Try
                If _CommandQueue Is Nothing Then
                    _CommandQueue = New Queue
                End If

                For Each EnqueueableCommand In EnqueueableCommands
                    If EnqueueableCommand IsNot Nothing Then
                        EnqueueCommands = EnqueueCommand(EnqueueableCommand)
                    End If
                Next
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                Return False
            End Try
        Finally
            EnqueueableCommand = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns Nothing when the queue doesn't exist yet or is empty.
    ''' </summary>
    Private Function DequeueCommand() As IEnqueueableCommand
        Dim EnqueueableCommand As IEnqueueableCommand = Nothing
        Try
            Try
                If _Queue Is Nothing Then Return Nothing
                If _Queue.Count > 0 Then
                    EnqueueableCommand = _Queue.Dequeue
                    Return EnqueueableCommand
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                Return Nothing
            End Try
        Finally
        End Try
    End Function

    Private Function DequeueListenerCommand() As ClassListenerEnqueueableCommand
        Dim EnqueueableCommand As ClassListenerEnqueueableCommand = Nothing
        Try
            Try
                If _CommandQueue Is Nothing Then Return Nothing
                If _CommandQueue.Count > 0 Then
                    EnqueueableCommand = _CommandQueue.Dequeue
                    Return EnqueueableCommand
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                Return Nothing
            End Try
        Finally
        End Try
    End Function

#End Region


#Region " Dialog Management "

    ''' <summary>
    ''' Enters polling mode. The command and its settings are stored both as current and as the
    ''' non-queued fallback that Send returns to after queued commands. Transport timeouts are set
    ''' and a disconnected transport is reconnected; _GotAnswer and _FirstRun make the first tick
    ''' send at once without reading.
    ''' </summary>
    Private Sub StartDialog(ByVal Command As String, _
                            ByVal WaitAnswer As Boolean, _
                            ByVal TimerInterval As Integer, _
                            ByVal CommandTimeOutTime As Integer, _
                           Optional ByVal ForceReconnection As Boolean = False)

        _SemaforoInUso = False
        _OnlyListen = False

        _CommandReceived = Command
        _OldCommandToSend = _CommandReceived
        _WaitAnswer = WaitAnswer
        _NonQueuedCommandWaitAnswer = _WaitAnswer
        _TimeOut = CommandTimeOutTime
        _NonQueuedCommandTimeOut = _TimeOut
        _Timer.Enabled = False
        _Timer.Stop()
        Try

            _Scale.WriteTimeOut = CommandTimeOutTime
            _Scale.ReadTimeOut = CommandTimeOutTime

            If _Scale.CommunicationStatus = CommunicationStatus.Disconnected Then
                _Scale.Connect("")
            End If


            _Working = True
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try

        _GotAnswer = True
        _GotTimeout = False
        _IsTimeredCommand = True
        _InputBuffer = String.Empty
        _FirstRun = True

        _ForceReconnection = ForceReconnection

        ' A Windows Forms timer doesn't accept an interval below 1, so 0 becomes 1 ms.
        If TimerInterval = 0 Then
            TimerInterval = 1
        End If
        _TimerInterval = TimerInterval
        _Timer.Interval = _TimerInterval
        _Timer.Enabled = True
        _Timer.Start()

    End Sub

    ''' <summary>
    ''' Also leaves listen mode and frees the semaphore, so a later StartDialog or StartListen
    ''' starts clean.
    ''' </summary>
    Public Sub StopDialog()
        _Timer.Stop()
        _Timer.Enabled = False
        _Working = False
        _OnlyListen = False
        _IsTimeredCommand = False
        _SemaforoInUso = False
    End Sub

    ''' <summary>
    ''' Enters listen mode: no polling command is sent, ticks only read, and queued commands such as
    ''' keep-alive VER are still sent. Pending input is discarded first so only new data is framed.
    ''' </summary>
    Public Sub StartListen(ByVal TimerInterval As Integer, _
                           Optional ByVal ForceReconnection As Boolean = False)


        _OnlyListen = True

        _SemaforoInUso = False

        _Timer.Enabled = False
        _Timer.Stop()

        Try
            If _Scale.CommunicationStatus = CommunicationStatus.Disconnected Then
                _Scale.Connect("")
            End If

        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try

        EmptyRxBuffer()
        _GotAnswer = False
        _IsTimeredCommand = True
        _InputBuffer = String.Empty
        _ForceReconnection = ForceReconnection
        _TimerInterval = TimerInterval
        _Timer.Interval = _TimerInterval
        _Timer.Enabled = True
        _Timer.Start()
    End Sub

    ''' <summary>
    ''' Stops only the TCP listener; listen mode itself ends through StopDialog.
    ''' </summary>
    Public Sub StopListen()
        StopListener()
    End Sub
    ''' <summary>
    ''' The interval is reapplied on every tick, so changes to _TimerInterval take effect at once.
    ''' Listen mode reads, then sends only queued commands outside the pause; polling mode reads
    ''' unless this is the first tick, then sends when the last command was answered, timed out or
    ''' expected no answer.
    ''' </summary>
    Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Timer.Tick
        If _isFreeze Then
            Exit Sub
        End If
        _Timer.Interval = _TimerInterval
        If _OnlyListen Then

            ReadAnswer()
            If _WaitBeforeSend > Now Then
                _WaitingBeforeSend = True
            Else
                _WaitingBeforeSend = False
            End If

            If _Queue IsNot Nothing Then
                If _Queue.Count > 0 Then
                    If Not _WaitingBeforeSend Then
                        Send()
                    End If
                End If
            End If

        Else

            If Not _FirstRun Then

                If _WaitAnswer Then
                    'Checks if already got an answer
                    ReadAnswer()
                End If

                If _WaitBeforeSend > Now Then
                    _WaitingBeforeSend = True
                Else
                    _WaitingBeforeSend = False
                End If
            Else
                _FirstRun = False
            End If
            If ((_WaitAnswer And _GotAnswer) Or _GotTimeout Or Not _WaitAnswer) And (Not _OnlyListen) And Not _WaitingBeforeSend Then
                Send()
            End If
        End If

    End Sub
#End Region

#Region " Listener Management "

    ''' <summary>
    ''' ListenerState follows the result of StartListen; an existing listener object is reused.
    ''' </summary>
    Public Function StartListener(ByVal IPAddress As String, ByVal TCPPort As Integer, ByVal MaxPendingConnectionQueueLenght As Integer, ByVal CommandTerminator As String, ByVal ReceivingSuffix As String) As Boolean

        If _Listener Is Nothing Then
            _Listener = New ClassTCPListener
        End If

        If _Listener.StartListen(IPAddress, TCPPort, MaxPendingConnectionQueueLenght, CommandTerminator, ReceivingSuffix) Then
            _ListenerState = CommunicationStatus.OnLine
            Return True
        Else
            _ListenerState = CommunicationStatus.OffLine
            Return False
        End If

    End Function


    ''' <summary>
    ''' The state is set OffLine even when no listener exists.
    ''' </summary>
    Private Sub StopListener()
        If _Listener IsNot Nothing Then
            _Listener.StopListen()
        End If
        _ListenerState = CommunicationStatus.OffLine
    End Sub

    Private Sub SendAnswer(ByVal Client As Socket, ByVal Answer As String)
        If _Listener IsNot Nothing Then
            _Listener.SendAnswer(Client, Answer)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Keeps a single monitor window per device and creates a new one when the previous window is
    ''' no longer alive; ManageAnswer and ReadAnswer push the model and speed into it while alive.
    ''' </summary>
    Public Overridable Sub LoadMonitor(Optional ByVal MDIParentForm As Form = Nothing)

        If _Monitor Is Nothing Then
            Try

                _Monitor = New FormMonitor

                _Monitor.MonitoringScale = Me
                _Monitor.Model = _Model
                If MDIParentForm IsNot Nothing Then

                    _Monitor.MdiParent = MDIParentForm

                End If

                _Monitor.Show()

            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                _Monitor.Dispose()
            End Try
        Else
            If _Monitor.IsAlive = False Then
                Try

                    _Monitor = New FormMonitor

                    _Monitor.MonitoringScale = Me
                    _Monitor.Model = _Model

                    If MDIParentForm IsNot Nothing Then

                        _Monitor.MdiParent = MDIParentForm

                    End If

                    _Monitor.Show()

                Catch ex As Exception
                    LogFile.LOG_FILE.FileLog(ex)
                    _Monitor.Dispose()
                    Exit Sub
                End Try
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the configuration file name without its extension, so "C:\cfg\Scale1.xml" gives
    ''' "Scale1", even when that file doesn't exist; an empty argument gives "".
    ''' </summary>
    Public Shared Function GetDescription(Optional ByVal ConfigurationFileName As String = "")
        Dim FInfo As FileInfo = Nothing
        If ConfigurationFileName <> "" Then
            FInfo = New FileInfo(ConfigurationFileName)
            If Not FInfo.Exists Then
                ConfigurationFileName = My.Application.Info.DirectoryPath + "\Configuration\ComConfig\Scales\Configuration.xml"
            End If
            Return FInfo.Name.Substring(0, FInfo.Name.Length - FInfo.Extension.Length)
        Else
            ConfigurationFileName = My.Application.Info.DirectoryPath + "\Configuration\ComConfig\Scales\Configuration.xml"
            Return ""
        End If
    End Function
    Public Sub LoadConfig(Optional ByVal ConfigurationFileName As String = "")
        If ConfigurationFileName <> "" Then
            LoadScaleConfiguration(ConfigurationFileName)
        Else
            LoadScaleConfiguration()
        End If
    End Sub
    ''' <summary>
    ''' The description comes from the file name before deserialising, so AppendToLog writes to a
    ''' file named after the configuration; DeSerializeConfig then fills this instance, and any
    ''' exception is only logged.
    ''' </summary>
    Public Sub LoadScaleConfiguration(Optional ByVal ConfigurationFileName As String = "")


        Dim MyConfiguration As ClassDeSerConfiguration = Nothing
        Dim SerialConfiguration As UCCommunication = Nothing

        Description = GetDescription(ConfigurationFileName)


        Try
            MyConfiguration = New ClassDeSerConfiguration
            SerialConfiguration = New UCCommunication(ConfigurationFileName)


            MyConfiguration.DeSerializeConfig(ConfigurationFileName, Me)

        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            MyConfiguration = Nothing
            SerialConfiguration = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows icon 2 and connection text; the listener column reflects whether a listener is
    ''' configured, not its current state. In listen mode the reconnect timer is armed: every 10000
    ''' ms with keep-alive (one VER per tick), otherwise every 2000 ms for the ping checks.
    ''' </summary>
    Protected Overridable Sub OnGotConnection()
        Try
            Try
                _ListItem.ImageIndex = 2
                _ListItem.SubItems(2).Text = _Text_ConnectionScaleMessage
                If _UseListener Then
                    _ListItem.SubItems(3).Text = _Text_OnLineScaleMessage
                Else
                    _ListItem.SubItems(3).Text = _Text_OffLineScaleMessage
                End If
                _ListItem.SubItems(4).Text = ""
                _ListItem.SubItems(5).Text = ""
                _ListItem.SubItems(6).Text = ""
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)

            End Try
        Finally

            _ScaleState = CommunicationStatus.Connected

        End Try


        If OnlyListen Then
            If Not _TimerReconnect.Enabled Then
                _TimerReconnect.Interval = IIf(_UseKeepAliveCommand, DEFAULT_COMMAND_TIMEOUT_TIME, 2000)
                _TimerReconnect.Enabled = True
            End If
        End If

        RaiseEvent BilanciaConnessa()
        RaiseEvent GotConnection(Me)

    End Sub

    ''' <summary>
    ''' Writes extra text into column 6, only when the row has more than six subitems.
    ''' </summary>
    Public Sub WriteAdvancedData(ByVal Value As String)
        If _ListItem IsNot Nothing AndAlso _ListItem.SubItems.Count > 6 Then
            _ListItem.SubItems(6).Text = Value
        End If
    End Sub

    ''' <summary>
    ''' The 485 transport pauses and resumes polling through here; resuming also restarts the timing
    ''' fields through isFreeze.
    ''' </summary>
    Private Sub FreezeChanged(ByVal Freezed As Boolean)
        isFreeze = Freezed
    End Sub

    ''' <summary>
    ''' Removes address, sending prefix and sending suffix, then the six checksum characters when
    ''' enabled. With address "01", no prefix, a two-character suffix and checksums on,
    ''' "01READ000284" plus suffix becomes "READ". Text too short for these cuts is returned
    ''' unchanged.
    ''' </summary>
    Private Function ExtractCommandOnly(ByVal _FullCommand As String) As String
        Try

            Dim TempCmd As String = _FullCommand
            If Not String.IsNullOrEmpty(_Address485) Then
                TempCmd = TempCmd.Substring(_Address485.Length)
            End If


            If Not String.IsNullOrEmpty(_SendingPrefix) Then
                TempCmd = TempCmd.Substring(_SendingPrefix.Length)
            End If
            If Not String.IsNullOrEmpty(_SendingSuffix) Then
                TempCmd = TempCmd.Substring(0, TempCmd.Length - _SendingSuffix.Length)
            End If

            If _Checksum Then
                TempCmd = TempCmd.Substring(0, TempCmd.Length - 6)
            End If

            Return TempCmd
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            Return _FullCommand
        End Try

    End Function

    ''' <summary>
    ''' One log file per device, named after Description under the application folder; CR and LF
    ''' become visible markers so each entry stays on one line, and any write failure is only
    ''' logged.
    ''' </summary>
    Private Sub AppendToLog(ByVal ErrorMessage As String, Optional ByVal AddDateAndTime As Boolean = True)

        Dim Filename As String = String.Empty

        Try
            Filename = Application.StartupPath & "\Configuration\ComConfig\Scales\" & _Description & ".txt"

            If AddDateAndTime Then
                IO.File.AppendAllText(Filename, Now.ToShortDateString & " " + Now.ToLongTimeString & "." & Format(Now.Millisecond, "000") & vbTab)
            End If
            IO.File.AppendAllText(Filename, ErrorMessage.Replace(vbCr, "<CR>").Replace(vbLf, "<LF>") + vbCrLf)
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Raised only by StartActivity and StopActivity; the class itself does nothing else with
    ''' activity.
    ''' </summary>
    Public Event ChangeMyActivityStatus(ByVal sender As ClassScale, ByVal value As Boolean)

    Public Sub StartActivity()
        RaiseEvent ChangeMyActivityStatus(Me, True)
    End Sub

    Public Sub StopActivity()
        RaiseEvent ChangeMyActivityStatus(Me, False)
    End Sub

#End Region

End Class
