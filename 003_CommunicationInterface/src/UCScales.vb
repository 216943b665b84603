' A WinForms user control that lists the configured scales in a ListView. Each row's Tag holds its
' ClassScale, and each scale's ListItem points back to that row. LoadScales and LoadScale build
' rows from XML files under Configuration\ComConfig\Scales and can connect each scale.
' ConfigureScale and ConfigureSelectedScale open FormConfiguration, save through SaveConfiguration
' and reload the file. Events from the WithEvents ClassScales collection update row icons and
' status text through RefreshListItem before they are re-raised to the host. Selection and check
' handlers keep the shared SelectedScales list in step with the rows, and translated texts are
' stored by setters and applied by RefreshText and the SetText overloads.
Imports System.IO

Public Class UCScales
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Owner form handed to ClassScale.LoadMonitor when the details view is opened. It stays
    ''' Nothing unless the host sets ParentContainer.
    ''' </summary>
    Private _ParentContainer As Form = Nothing
    Public Property ParentContainer As Form
        Get
            Return _ParentContainer
        End Get
        Set(value As Form)
            _ParentContainer = value
        End Set
    End Property

    ''' <summary>
    ''' Shared list of the scales the user has picked. It stays Nothing until a selection or check
    ''' handler, LoadScales or ConfigureSelectedScale creates it, so readers of SelectedScales must
    ''' allow for Nothing before any of these has run.
    ''' </summary>
    Private _SelectedScales As List(Of ClassScale)
    ''' <summary>
    ''' Starts as _Connected, the first value of the enum. Only RefreshListItem called with
    ''' _Nodisplay changes it. Once it is set, Scales_GotScaleData stops updating rows and
    ''' forwarding data, and nothing here sets it back.
    ''' </summary>
    Private Mode As _Mode
    Private m_IniFile As String
    Private m_UseDebug As Boolean
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whatever collection is assigned
    ''' here. Replacing it, through LoadScales or AllScales, moves every handler to the new
    ''' collection and detaches it from the old one.
    ''' </summary>
    Private WithEvents Scales As ClassScales = Nothing
    ''' <summary>
    ''' Upper bound on list rows, checked before any add. SetMaxScales can change it, and a value of
    ''' -1 is turned back into 255 when LoadScales runs. With the default, the 255th row disables
    ''' the add menu item, and a further add attempt shows the limit message instead.
    ''' </summary>
    Private _MAXScales As Short = 255
    ''' <summary>
    ''' Holds the Name of the list currently shown. RefreshText compares it with ListViewScales.Name
    ''' to choose between the scales caption and the printers caption. The constructor sets it to
    ''' the scales list.
    ''' </summary>
    Private _ListViewVisibile As String = String.Empty
    Private _ShowKeyboardOnScreen As Boolean = False
    ''' <summary>
    ''' Backing field for AllowScaleManagement. When False the management menu items are hidden, and
    ''' MouseDown keeps the add item disabled at every right click.
    ''' </summary>
    Private m_AllowScaleManagement As Boolean = True
    ''' <summary>
    ''' Default English texts. Each can be replaced through its write-only property, but it reaches
    ''' the controls only when RefreshText or a SetText overload runs after the change.
    ''' </summary>
    Private _Text_AvailableScales As String = "Available Scales"
    Private _Text_AvailablePrinters As String = "Available Printers"
    Private _Text_Disconnected As String = "Disconnected"
    Private _Text_Remove As String = "Remove"
    Private _Text_OnLine As String = "On Line"
    Private _Text_OffLine As String = "Off Line"
    Private _Text_GenericError As String = "Error"
    Private _Text_ErrorSavingConfiguration As String = "Error saving configuration !"
    'Colonne list view
    Private _Text_ListColumnScale As String = "Scales"
    Private _Text_ListColumnConnection As String = "Connection"
    Private _Text_ListColumnStatus As String = "Status"
    Private _Text_ListColumnListener As String = "Listener"
    Private _Text_ListColumnData As String = "Data"
    Private _Text_ListColumnSpeed As String = "Speed"
    Private _Text_ListColumnAdvanced As String = "Advanced"
    Private _Text_ListColumnPrinter As String = "Printers"
    Private _Text_ListColumnPrinterConnection As String = "Connection"
    Private _Text_ListColumnStatusPrinter As String = "Status"
    'Menu contestuale
    Private _Text_ContextMenuAddNewScale As String = "Add new scale"
    Private _Text_ContextMenuConfigure As String = "Configure"
    Private _Text_ContextMenuDelete As String = "Delete"
    Private _Text_ContextMenuConnect As String = "Connect"
    Private _Text_ContextMenuDisconnect As String = "Disconnect"
    Private _Text_ContextMenuStartListener As String = "Start Listener"
    Private _Text_ContextMenuStopListener As String = "Stop Listener"
    Private _Text_ContextMenuDetails As String = "Details"
    Private _Text_ContextMenuAddNewPrinter As String = "Add new scale"
    Private _Text_ContextMenuConfigurePrinter As String = "Configure"
    Private _Text_ContextMenuDeletePrinter As String = "Delete"
    'Radio Button
    Private _Text_Switch_Panel_Printer As String = "Printers"
    Private _Text_Switch_Panel_Scales As String = "Scales"
    'Elementi Di testo
    Private _Text_LoadMessage As String = "Loading Data ..."
    Private _Text_ConnectionScaleMessage As String = "Connected"
    Private _Text_DisconnectionScaleMessage As String = "Disconnected"
    Private _Text_OnLineScaleMessage As String = "On Line"
    Private _Text_OffLineScaleMessage As String = "Off Line"
    Private _Text_AlreadyDisconnectedScaleMessage As String = "Already Disconnected"
    Private _Text_ObjectNothingMessage As String = "Object is nothing"
    Private _Text_NotConnectedToScale As String = "Not Connected to scale"
    Private _Text_CommunicationConfiguration As String = "Communication Configuration"
    Private _Text_BasicTabPage As String = "Basic"
    Private _Text_COMTabPage As String = "COM"
    Private _Text_TCPTabPage As String = "TCP-IP"
    Private _Text_AdvantageTabPage As String = "Advanced"
    Private _Text_ServerTabPage As String = "Server"
    Private _Text_CommunicationModeSelection As String = "Select communication mode"
    Private _Text_TCPCommunicationMode As String = "TCP - IP (Network)"
    Private _Text_COMCommunicationMode As String = "COM (Serial Port)"
    Private _Text_SerialPortConfiguration As String = "Serial port configuration"
    Private _Text_SerialPort As String = "Serial Port"
    Private _Text_Baudrate As String = "Baudrate"
    Private _Text_Parity As String = "Parity"
    Private _Text_Databit As String = "Databit"
    Private _Text_Stopbit As String = "Stopbit"
    Private _Text_NetworkConfiguration As String = "Network configuration"
    Private _Text_IPAddress As String = "IP Address"
    Private _Text_Port As String = "Port"
    Private _Text_UseProxyServer As String = "Use proxy server"
    Private _Text_TestConnection As String = "Test Connection"
    Private _Text_AdvancedSettings As String = "Advanced settings"
    Private _Text_Address485 As String = "Address 485"
    Private _Text_TransmissionSuffix As String = "Transmission suffix"
    Private _Text_ReceivingSuffix As String = "Receiving suffix"
    Private _Text_TimerRequest As String = "Timer request"
    Private _Text_UnitaDiMisura As String = "Unit of Measure"
    Private _Text_UseKernelAPI As String = "Use kernel API"
    Private _Text_ServerSettings As String = "Server Settings"
    Private _Text_EnableServer As String = "Enable Server"
    Private _Text_SelectLocalAddress As String = "Select Local Address"
    Private _Text_SelectLocalPort As String = "Select Local Port"
    Private _Text_MaxPendingConnectionQueueLenght As String = "Max Pending Connection Queue Lenght"
    Private _Text_Platform_Error_Message As String = "Configure one platform at least"
    Private _Text_Platform As String = "Platform"
    Private _Text_Platform_Capacity As String = "Capacity:"
    Private _Text_Platform_Division As String = "Division:"
    Private _Text_Platform_Decimals As String = "Decimals:"
    Private _Text_Metrical As String = "Metrical Info"
    Private _Text_Extra As String = "Generic Info"
    Private _Text_Alibi As String = "With Alibi Memory"
    Private _Text_Approved As String = "Approved"
    Private _Text_ListenMode As String = "Listen Mode"
    Private _Text_CheckListenMode As String = "Use only listen Mode"
    Private _Text_UseKeepAlive As String = "Use keep alive command"
    Private _Text_Class As String = "Class"
    Private _TextFormConfiguration As String = "Configuration"
    Private _TextScaleConfiguration As String = "Scale Configuration"
    Private _TextScaleDescription As String = "Scale Description"
    Private _TextTabScaleConfiguration As String = "Communication"
    Private _TextTabMetricalInfo As String = "Metrical Info"
    Private _ErrorDescriptionMessage As String = "Insert a valid description"
    Private _TextDescriptionExists As String = "Another scale has been configured with this description. Cannot continue."
    Private _TextMaxScaleNumberExceededError As String = "Max configurable scale number is :"
    Private _Text_Automatic_Search As String = "Automatic Search"
    Private _Text_UdpNetwork_Scales As String = "UDP (Network)"
    Private _Text_CheckSum As String = "Calcola CheckSum"
    Private _Text_Reciving_Prefix As String = "Receiving Prefix"
    Private _Text_TransmissionPrefix As String = "Transmission prefix"
    Private _Text_CommandTimeout As String = "Command Timeout"
    Private _Text_ExperMode_Title As String = "Expert Mode"
    Private _Text_Expert_Mode As String = "Enable Expert Mode"
    Private _Text_LogSettings As String = "Log Settings"
    Private _Text_Enable_Log As String = "Enable Log"
    Private _Text_OKButton As String = "OK"
    Private _Text_DescriptionErrorMessage As String = "Insert a valid description"
    Private _Text_Remote As String = "Remote"
    ''' <summary>
    ''' Copied onto each FormConfiguration that ConfigureScale or ConfigureSelectedScale creates,
    ''' through the form's PiattaformeObbligatorie property.
    ''' </summary>
    Private m_PiattaformeObbligatorie As Boolean = False
    ''' <summary>
    ''' Decides whether the touch-screen add item is visible. It is read at Load and again whenever
    ''' AllowScaleManagement is set to True.
    ''' </summary>
    Private _TouchScreenCompatible As Boolean = False

    ''' <summary>
    ''' The designer controls must exist before _ListViewVisibile can read ListViewScales.Name.
    ''' RefreshText then writes the default texts into the caption, the column headers and the menu
    ''' items.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _ListViewVisibile = ListViewScales.Name
        RefreshText()
    End Sub

    ''' <summary>
    ''' Replacing the collection here rewires the WithEvents handlers but does not rebuild the rows.
    ''' The list keeps showing whatever LoadScales or LoadScale added earlier.
    ''' </summary>
    Public Property AllScales As ClassScales
        Get
            Return Scales
        End Get
        Set(value As ClassScales)
            Scales = value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through to the ListView. The check and selection handlers branch on it, so changing it
    ''' at run time changes how SelectedScales is maintained from then on.
    ''' </summary>
    Public Property ShowCheckBoxes As Boolean
        Get
            Return ListViewScales.CheckBoxes
        End Get
        Set(value As Boolean)
            ListViewScales.CheckBoxes = value
        End Set
    End Property

    ''' <summary>
    ''' Pass-through to ListView.MultiSelect. Both the ItemChecked and the ItemSelectionChanged
    ''' handlers choose their single or multi branch from this value.
    ''' </summary>
    Public Property EnableMultiSelect As Boolean
        Get
            Return ListViewScales.MultiSelect
        End Get
        Set(value As Boolean)
            ListViewScales.MultiSelect = value
        End Set
    End Property

    Public Property TouchScreenCompatible As Boolean
        Get
            Return _TouchScreenCompatible
        End Get
        Set(value As Boolean)
            _TouchScreenCompatible = value
        End Set
    End Property

    ''' <summary>
    ''' Built anew on every read from the row tags, so it follows the list's order and skips rows
    ''' whose Tag is Nothing. If a cast fails, the error is logged and the list gathered so far is
    ''' returned. AddScale reads it twice per call and gets a fresh list each time.
    ''' </summary>
    Public ReadOnly Property ScaleCollection As List(Of ClassScale)
        Get
            Dim _List As List(Of ClassScale) = Nothing
            Try
                _List = New List(Of ClassScale)
                For Each _Item As ListViewItem In ListViewScales.Items
                    If _Item IsNot Nothing Then
                        If CType(_Item.Tag, ClassScale) IsNot Nothing Then _List.Add(CType(_Item.Tag, ClassScale))
                    End If
                Next
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            End Try
            Return _List
        End Get
    End Property

    ''' <summary>
    ''' The same list object is handed out and accepted, so callers that add or remove items change
    ''' what the handlers see. Perform_ConfigureClick clears and refills it, so it must already hold
    ''' a list when a scale is configured.
    ''' </summary>
    Public Property SelectedScales As List(Of ClassScale)
        Get
            Return _SelectedScales
        End Get
        Set(value As List(Of ClassScale))
            _SelectedScales = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; SetMaxScales is the only way to change the limit from outside the control.
    ''' </summary>
    Public ReadOnly Property MAXScales As Short
        Get
            Return _MAXScales
        End Get
    End Property

    ''' <summary>
    ''' Shown before the limit in the warning box. With the default text and limit the message reads
    ''' "Max configurable scale number is : 255".
    ''' </summary>
    Public Property TextMaxScaleNumberExceededError As String
        Get
            Return _TextMaxScaleNumberExceededError
        End Get
        Set(value As String)
            _TextMaxScaleNumberExceededError = value
        End Set
    End Property

    ''' <summary>
    ''' Setting True enables the add item only while the row count is below _MAXScales: 254 of 255
    ''' enables it, 255 of 255 disables it. The touch-screen add item is shown only when
    ''' TouchScreenCompatible is set. Setting False hides every management item. Connect and
    ''' Disconnect are not touched by either branch. The right-click handlers recompute the add item
    ''' and the listener items, so these values hold only until the next right click.
    ''' </summary>
    Public Property AllowScaleManagement As Boolean
        Get
            Return m_AllowScaleManagement
        End Get
        Set(value As Boolean)
            m_AllowScaleManagement = value
            If m_AllowScaleManagement Then
                If ListViewScales.Items.Count >= _MAXScales Then
                    ToolStripMenuItemAdd.Enabled = False
                Else
                    ToolStripMenuItemAdd.Enabled = True
                End If
                ToolStripMenuItemAdd.Visible = True
                ToolStripMenuItemAddTS.Visible = _TouchScreenCompatible
                ToolStripMenuItemConfigure.Visible = True
                ToolStripMenuItemDelete.Visible = True
                StartListenerToolStripMenuItem.Visible = True
                StopListenerToolStripMenuItem.Visible = True
                ToolStripMenuItemDetails.Visible = True
            Else
                ToolStripMenuItemAdd.Visible = False
                ToolStripMenuItemAddTS.Visible = False
                ToolStripMenuItemConfigure.Visible = False
                ToolStripMenuItemDelete.Visible = False
                StartListenerToolStripMenuItem.Visible = False
                StopListenerToolStripMenuItem.Visible = False
                ToolStripMenuItemDetails.Visible = False
            End If
        End Set
    End Property

#Region "Translation"
    ''' <summary>
    ''' Stored here and copied onto each configuration form opened from this control.
    ''' </summary>
    Public Property PiattaformeObbligatorie As Boolean
        Get
            Return m_PiattaformeObbligatorie
        End Get
        Set(ByVal value As Boolean)
            m_PiattaformeObbligatorie = value
        End Set
    End Property

    ''' <summary>
    ''' Copied onto each configuration form opened from this control, both for new scales and for
    ''' reconfigured ones.
    ''' </summary>
    Public Property ShowKeyboardOnScreen As Boolean
        Get
            Return _ShowKeyboardOnScreen
        End Get
        Set(value As Boolean)
            _ShowKeyboardOnScreen = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only translation setters: each one only stores the text. Column, caption and menu
    ''' texts take effect on the next RefreshText. Configuration form texts are copied by
    ''' SetText(FormConfiguration) each time a form is opened. Status messages reach the collection
    ''' through SetText(ClassScales).
    ''' </summary>
    Public WriteOnly Property Text_AvailableScales() As String
        Set(ByVal value As String)
            _Text_AvailableScales = value
        End Set
    End Property

    ''' <summary>
    ''' Used as the caption only when _ListViewVisibile names a list other than ListViewScales.
    ''' </summary>
    Public WriteOnly Property Text_AvailablePrinters As String
        Set(value As String)
            _Text_AvailablePrinters = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnPrinter As String
        Set(value As String)
            _Text_ListColumnPrinter = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnPrinterConnection As String
        Set(value As String)
            _Text_ListColumnPrinterConnection = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuAddNewPrinter As String
        Set(value As String)
            _Text_ContextMenuAddNewPrinter = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuConfigurePrinter As String
        Set(value As String)
            _Text_ContextMenuConfigurePrinter = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuDeletePrinter As String
        Set(value As String)
            _Text_ContextMenuDeletePrinter = value
        End Set
    End Property

    Public WriteOnly Property Text_Switch_Panel_Printer() As String
        Set(ByVal value As String)
            _Text_Switch_Panel_Printer = value
        End Set
    End Property

    Public WriteOnly Property Text_Switch_Panel_Scales() As String
        Set(ByVal value As String)
            _Text_Switch_Panel_Scales = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnStatusPrinter() As String
        Set(ByVal value As String)
            _Text_ListColumnStatusPrinter = value
        End Set
    End Property

    ''' <summary>
    ''' Written into the status column when rows are built and when a disconnection or connection
    ''' error arrives. Perform_DisconnectClick writes it into both the status column and the data
    ''' column.
    ''' </summary>
    Public WriteOnly Property Text_Disconnected As String
        Set(ByVal value As String)
            _Text_Disconnected = value
        End Set
    End Property

    Public WriteOnly Property Text_Remove As String
        Set(ByVal value As String)
            _Text_Remove = value
        End Set
    End Property

    ''' <summary>
    ''' Written into the listener column by the Start Listener menu handler; the matching off-line
    ''' text is written by the Stop Listener handler.
    ''' </summary>
    Public WriteOnly Property Text_OnLine As String
        Set(ByVal value As String)
            _Text_OnLine = value
        End Set
    End Property

    Public WriteOnly Property Text_OffLine As String
        Set(ByVal value As String)
            _Text_OffLine = value
        End Set
    End Property

    ''' <summary>
    ''' Shown in an error box when SaveConfiguration returns False after a configuration dialog was
    ''' confirmed.
    ''' </summary>
    Public WriteOnly Property Text_GenericError As String
        Set(ByVal value As String)
            _Text_GenericError = value
        End Set
    End Property

    Public WriteOnly Property Text_ErrorSavingConfiguration As String
        Set(ByVal value As String)
            _Text_ErrorSavingConfiguration = value
        End Set
    End Property

    ''' <summary>
    ''' This and the following message texts are copied onto the scale collection by
    ''' SetText(ClassScales). LoadScales calls it right after creating the collection, so a text set
    ''' later has no effect until the next LoadScales.
    ''' </summary>
    Public WriteOnly Property Text_LoadMessage As String
        Set(ByVal value As String)
            _Text_LoadMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Also written into the status column by RefreshListItem when a scale connects or sends data.
    ''' </summary>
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

    ''' <summary>
    ''' The communication texts from here on are copied by SetText(FormConfiguration) to the form's
    ''' own properties and to its UCCommunication control. Some of them, such as the IP address and
    ''' port texts, feed more than one label there.
    ''' </summary>
    Public WriteOnly Property Text_CommunicationConfiguration As String
        Set(ByVal value As String)
            _Text_CommunicationConfiguration = value
        End Set
    End Property

    Public WriteOnly Property Text_BasicTabPage As String
        Set(ByVal value As String)
            _Text_BasicTabPage = value
        End Set
    End Property

    Public WriteOnly Property Text_COMTabPage As String
        Set(ByVal value As String)
            _Text_COMTabPage = value
        End Set
    End Property

    Public WriteOnly Property Text_TCPTabPage As String
        Set(ByVal value As String)
            _Text_TCPTabPage = value
        End Set
    End Property

    Public WriteOnly Property Text_AdvantageTabPage As String
        Set(ByVal value As String)
            _Text_AdvantageTabPage = value
        End Set
    End Property

    Public WriteOnly Property Text_ServerTabPage As String
        Set(ByVal value As String)
            _Text_ServerTabPage = value
        End Set
    End Property

    Public WriteOnly Property Text_CommunicationModeSelection As String
        Set(ByVal value As String)
            _Text_CommunicationModeSelection = value
        End Set
    End Property

    Public WriteOnly Property Text_TCPCommunicationMode As String
        Set(ByVal value As String)
            _Text_TCPCommunicationMode = value
        End Set
    End Property

    Public WriteOnly Property Text_COMCommunicationMode As String
        Set(ByVal value As String)
            _Text_COMCommunicationMode = value
        End Set
    End Property

    Public WriteOnly Property Text_SerialPortConfiguration As String
        Set(ByVal value As String)
            _Text_SerialPortConfiguration = value
        End Set
    End Property

    Public WriteOnly Property Text_SerialPort As String
        Set(ByVal value As String)
            _Text_SerialPort = value
        End Set
    End Property

    Public WriteOnly Property Text_Baudrate As String
        Set(ByVal value As String)
            _Text_Baudrate = value
        End Set
    End Property

    Public WriteOnly Property Text_Parity As String
        Set(ByVal value As String)
            _Text_Parity = value
        End Set
    End Property

    Public WriteOnly Property Text_Databit As String
        Set(ByVal value As String)
            _Text_Databit = value
        End Set
    End Property

    Public WriteOnly Property Text_Stopbit As String
        Set(ByVal value As String)
            _Text_Stopbit = value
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

    Public WriteOnly Property Text_UseProxyServer As String
        Set(ByVal value As String)
            _Text_UseProxyServer = value
        End Set
    End Property

    Public WriteOnly Property Text_TestConnection As String
        Set(ByVal value As String)
            _Text_TestConnection = value
        End Set
    End Property

    Public WriteOnly Property Text_AdvancedSettings As String
        Set(ByVal value As String)
            _Text_AdvancedSettings = value
        End Set
    End Property

    Public WriteOnly Property Text_Address485 As String
        Set(ByVal value As String)
            _Text_Address485 = value
        End Set
    End Property

    Public WriteOnly Property Text_TransmissionSuffix As String
        Set(ByVal value As String)
            _Text_TransmissionSuffix = value
        End Set
    End Property

    Public WriteOnly Property Text_ReceivingSuffix As String
        Set(ByVal value As String)
            _Text_ReceivingSuffix = value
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

    Public WriteOnly Property Text_UseKernelAPI As String
        Set(ByVal value As String)
            _Text_UseKernelAPI = value
        End Set
    End Property

    Public WriteOnly Property Text_ServerSettings() As String
        Set(ByVal value As String)
            _Text_ServerSettings = value
        End Set
    End Property

    Public WriteOnly Property Text_EnableServer() As String
        Set(ByVal value As String)
            _Text_EnableServer = value
        End Set
    End Property

    Public WriteOnly Property Text_SelectLocalAddress() As String
        Set(ByVal value As String)
            _Text_SelectLocalAddress = value
        End Set
    End Property

    Public WriteOnly Property Text_SelectLocalPort() As String
        Set(ByVal value As String)
            _Text_SelectLocalPort = value
        End Set
    End Property

    Public WriteOnly Property Text_MaxPendingConnectionQueueLenght() As String
        Set(ByVal value As String)
            _Text_MaxPendingConnectionQueueLenght = value
        End Set
    End Property

    ''' <summary>
    ''' Shown by the configuration form. The platform labels that follow are copied to it in the
    ''' same SetText pass.
    ''' </summary>
    Public WriteOnly Property Text_Platform_Error_Message As String
        Set(ByVal value As String)
            _Text_Platform_Error_Message = value
        End Set
    End Property

    Public WriteOnly Property Text_Platform As String
        Set(ByVal value As String)
            _Text_Platform = value
        End Set
    End Property

    Public WriteOnly Property Text_Platform_Capacity As String
        Set(ByVal value As String)
            _Text_Platform_Capacity = value
        End Set
    End Property

    Public WriteOnly Property Text_Platform_Division As String
        Set(ByVal value As String)
            _Text_Platform_Division = value
        End Set
    End Property

    Public WriteOnly Property Text_Platform_Decimals As String
        Set(ByVal value As String)
            _Text_Platform_Decimals = value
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

    Public WriteOnly Property ErrorDescriptionMessage As String
        Set(ByVal value As String)
            _ErrorDescriptionMessage = value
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

    ''' <summary>
    ''' The property name and the field name differ; this setter fills _Text_UseKeepAlive, which
    ''' SetText passes on as Text_UseKeepAliveCommand.
    ''' </summary>
    Public WriteOnly Property Text_UseKeepAliveCommand As String
        Set(ByVal value As String)
            _Text_UseKeepAlive = value
        End Set
    End Property

    Public WriteOnly Property Text_Automatic_Search As String
        Set(value As String)
            _Text_Automatic_Search = value
        End Set
    End Property

    Public WriteOnly Property Text_UdpNetwork_Scale As String
        Set(ByVal value As String)
            _Text_UdpNetwork_Scales = value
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
        Set(value As String)
            _Text_TransmissionPrefix = value
        End Set
    End Property

    Public WriteOnly Property Text_CommandTimeout As String
        Set(ByVal value As String)
            _Text_CommandTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' The property name and the field name differ; this setter fills _Text_ExperMode_Title.
    ''' </summary>
    Public WriteOnly Property Text_ExpertMode_Title() As String
        Set(ByVal value As String)
            _Text_ExperMode_Title = value
        End Set
    End Property
    Public WriteOnly Property Text_Expert_Mode() As String
        Set(ByVal value As String)
            _Text_Expert_Mode = value
        End Set
    End Property

    Public WriteOnly Property Text_LogSetting() As String
        Set(ByVal value As String)
            _Text_LogSettings = value
        End Set
    End Property

    Public WriteOnly Property Text_Enable_Log() As String
        Set(ByVal value As String)
            _Text_Enable_Log = value
        End Set
    End Property

    Public WriteOnly Property Text_OKButton() As String
        Set(Value As String)
            _Text_OKButton = value
        End Set
    End Property
    ''' <summary>
    ''' Sets Text description For error message
    ''' </summary>
    Public WriteOnly Property Text_DescriptionErrorMessage As String
        Set(value As String)
            _Text_DescriptionErrorMessage = value
        End Set
    End Property
    ''' <summary>
    ''' Sets translated text for Remote capacity
    ''' </summary>
    Public WriteOnly Property Text_Remote As String
        Set(value As String)
            _Text_Remote = value
        End Set
    End Property

#Region "Column Listview Scale"

    ''' <summary>
    ''' Column header texts, applied by RefreshText. TranslateAll overwrites the same headers from
    ''' the language module.
    ''' </summary>
    Public WriteOnly Property Text_ListColumnScale() As String
        Set(ByVal value As String)
            _Text_ListColumnScale = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnConnection() As String
        Set(ByVal value As String)
            _Text_ListColumnConnection = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnStatus() As String
        Set(ByVal value As String)
            _Text_ListColumnStatus = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnListener() As String
        Set(ByVal value As String)
            _Text_ListColumnListener = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnData() As String
        Set(ByVal value As String)
            _Text_ListColumnData = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnSpeed() As String
        Set(ByVal value As String)
            _Text_ListColumnSpeed = value
        End Set
    End Property

    Public WriteOnly Property Text_ListColumnAdvanced() As String
        Set(ByVal value As String)
            _Text_ListColumnAdvanced = value
        End Set
    End Property

#End Region


#Region "ContextMenu"

    ''' <summary>
    ''' Context menu texts, applied by RefreshText to the matching menu items on its next run.
    ''' </summary>
    Public WriteOnly Property Text_ContextMenuAddNewScale() As String
        Set(ByVal value As String)
            _Text_ContextMenuAddNewScale = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuConfigure() As String
        Set(ByVal value As String)
            _Text_ContextMenuConfigure = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuDelete() As String
        Set(ByVal value As String)
            _Text_ContextMenuDelete = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuConnect() As String
        Set(ByVal value As String)
            _Text_ContextMenuConnect = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuDisconnect() As String
        Set(ByVal value As String)
            _Text_ContextMenuDisconnect = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuStartListener() As String
        Set(ByVal value As String)
            _Text_ContextMenuStartListener = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuStopListener() As String
        Set(ByVal value As String)
            _Text_ContextMenuStopListener = value
        End Set
    End Property

    Public WriteOnly Property Text_ContextMenuDetails() As String
        Set(ByVal value As String)
            _Text_ContextMenuDetails = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Copied to FormConfiguration so the form can report a description that another scale already
    ''' uses.
    ''' </summary>
    Public WriteOnly Property TextDescriptionExists As String
        Set(ByVal value As String)
            _TextDescriptionExists = value
        End Set
    End Property
#End Region

#Region "Events"

    ''' <summary>
    ''' Events re-raised to the host. Most of them mirror ClassScales events through the handlers at
    ''' the end of the class, after the row has been updated. GotNewScale is forwarded by
    ''' OnGotNewScale with a ByRef scale, so a replacement made by a host handler flows back to the
    ''' collection.
    ''' </summary>
    Public Event GotScaleData(ByVal Item As ClassScale, ByVal CommandName As String, ByVal Value As String, ByVal XMLValue() As String, ByVal Parser As ClassParser)
    Public Event GotConnection(ByVal Scale As ClassScale)
    Public Event GotDisconnection(ByVal Scale As ClassScale)
    Public Event GotTimeout(ByVal Scale As ClassScale, ByVal command As String)
    Public Event GotConnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String)
    Public Event GotDisconnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String)
    Public Event GotNoAnswer(ByVal Scale As ClassScale)
    Public Event GotListenerOnLine(ByVal Scale As ClassScale)
    Public Event GotListenerOffLine(ByVal Scale As ClassScale)
    Public Event GotParser(ByVal Scale As ClassScale)
    Public Event GotParserError(ByVal Scale As ClassScale)
    Public Event GotChangeScale()
    ''' <param name="ConfigurationFileName"></param>
    Public Event GotNewScale(ByRef Scale As ClassScale, ByVal ConfigurationFileName As String)
    ''' <param name="Scale"></param>
    Public Event GotStartConfigureScale(ByVal Scale As ClassScale)
    Public Event GotConfiguredScale(ByRef Scale As ClassScale)
    Public Event GotDroppedScale(ByVal Scale As ClassScale)
    Public Event GotDataRefresh()
    ''' <summary>
    ''' Raised with Cancel set to False before the add dialog opens. A host handler that sets it to
    ''' True stops Perform_AddScaleClick before ConfigureScale runs.
    ''' </summary>
    Public Event GotStartAddingNewScale(ByRef Cancel As Boolean)

#End Region

    ''' <summary>
    ''' Entry point for adding a scale, from the menu or from code. The row limit is checked first.
    ''' Below the limit the host may cancel; otherwise ConfigureScale(Nothing) opens an empty
    ''' configuration form. At the limit, for example 255 rows with the default, a warning shows the
    ''' limit and nothing is added.
    ''' </summary>
    Public Sub Perform_AddScaleClick()
        If ListViewScales.Items.Count < _MAXScales Then
            Dim _Cancel As Boolean = False
            RaiseEvent GotStartAddingNewScale(_Cancel)
            If _Cancel = False Then
                ConfigureScale(Nothing)
            End If
        Else
            MessageBox.Show(_TextMaxScaleNumberExceededError & " " & _MAXScales.ToString, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Same limit check as Perform_AddScaleClick, but without the cancel event. ConfigureScale runs
    ''' in touch-screen mode, which marks both the form and its UCCommunication as touch screen.
    ''' </summary>
    Public Sub Perform_AddTouchScreenClick()
        If ListViewScales.Items.Count < _MAXScales Then
            ConfigureScale(Nothing, True)
        Else
            MessageBox.Show(_TextMaxScaleNumberExceededError & " " & _MAXScales.ToString, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    ''' <summary>
    ''' With no argument, the scale in the first selected row is used; with nothing selected, the
    ''' call does nothing. ClassScale.Go starts the connection. The row's icon and status change
    ''' later, when the collection raises GotConnection or GotConnectionError. Exceptions are
    ''' logged, not rethrown.
    ''' </summary>
    Public Sub Perform_ConnectClick(Optional ByVal _Sc As ClassScale = Nothing)
        Try
            If _Sc Is Nothing Then
                If ListViewScales.SelectedItems IsNot Nothing Then
                    If ListViewScales.SelectedItems.Count > 0 Then
                        _Sc = CType(ListViewScales.SelectedItems(0).Tag, ClassScale)
                    End If
                End If
            End If

            If _Sc IsNot Nothing Then
                _Sc.Go()
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Targets the given scale or the first selected row. Besides disconnecting, it stops and
    ''' disables the scale's TimerScale. It then finds the row by reference and resets it: the
    ''' status and data columns show the disconnected text, the icon returns to image 0 and the
    ''' listener column is cleared.
    ''' </summary>
    Public Sub Perform_DisconnectClick(Optional ByVal _Sc As ClassScale = Nothing)
        Try
            If _Sc Is Nothing Then
                If ListViewScales.SelectedItems IsNot Nothing Then
                    If ListViewScales.SelectedItems.Count > 0 Then
                        _Sc = CType(ListViewScales.SelectedItems(0).Tag, ClassScale)
                    End If
                End If
            End If
            If _Sc IsNot Nothing Then
                _Sc.Disconnect("")
                _Sc.TimerScale.Stop()
                _Sc.TimerScale.Enabled = False
                ' Rows are compared by reference rather than by description, so only the row whose
                ' Tag is this very object is reset. The loop stops at the first match.
                For _I As Integer = 0 To ListViewScales.Items.Count - 1
                    If CType(ListViewScales.Items(_I).Tag, ClassScale) Is _Sc Then
                        ListViewScales.Items(_I).SubItems(2).Text = _Text_Disconnected
                        ListViewScales.Items(_I).SubItems(4).Text = _Text_Disconnected
                        ListViewScales.Items(_I).ImageIndex = 0
                        ListViewScales.Items(_I).SubItems(3).Text = ""
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Removal needs a Yes in the confirmation box. The box shows the remove text, then the scale's
    ''' description, then a question mark. RemoveScale does the work and raises GotDroppedScale only
    ''' when the scale's XML file was found.
    ''' </summary>
    Public Sub Perform_DeleteClick(Optional ByVal _Sc As ClassScale = Nothing)
        If _Sc Is Nothing Then
            If ListViewScales.SelectedItems IsNot Nothing Then
                If ListViewScales.SelectedItems.Count > 0 Then
                    _Sc = CType(ListViewScales.SelectedItems(0).Tag, ClassScale)
                End If
            End If
        End If
        If _Sc IsNot Nothing Then
            If MessageBox.Show(_Text_Remove & " " + _Sc.Description + " ?", My.Application.Info.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                RemoveScale(_Sc)
            End If
        End If
    End Sub


    ''' <summary>
    ''' The TypeOf test means a row whose Tag is not a ClassScale yields nothing, instead of a cast
    ''' error. The monitor is opened with ParentContainer as owner, which may be Nothing.
    ''' </summary>
    Public Sub Perform_ViewDetailsClick(Optional ByVal _Sc As ClassScale = Nothing)
        If _Sc Is Nothing Then
            If ListViewScales.SelectedItems IsNot Nothing Then
                If ListViewScales.SelectedItems.Count > 0 Then
                    If TypeOf (ListViewScales.SelectedItems(0).Tag) Is ClassScale Then
                        _Sc = CType(ListViewScales.SelectedItems(0).Tag, ClassScale)
                    End If
                End If
            End If
        End If
        If _Sc IsNot Nothing Then
            _Sc.LoadMonitor(_ParentContainer)
        End If
    End Sub

    ''' <summary>
    ''' The steps run in order. The scale is disconnected, the host is told through
    ''' GotStartConfigureScale, the scale's dialog is stopped, and a listener failure is only
    ''' logged. Only then does the form open. ConfigureSelectedScale returns a freshly loaded
    ''' ClassScale rather than the old object, so the host receives the new instance through
    ''' GotConfiguredScale, and SelectedScales is cut down to that instance.
    ''' </summary>
    Public Sub Perform_ConfigureClick(Optional ByVal _Sc As ClassScale = Nothing, Optional ByVal _AutoConnectScale As Boolean = True)
        Dim _Scale As ClassScale = Nothing
        If _Sc Is Nothing Then
            If ListViewScales.SelectedItems IsNot Nothing Then
                If ListViewScales.SelectedItems.Count > 0 Then
                    _Sc = CType(ListViewScales.SelectedItems.Item(0).Tag, ClassScale)
                End If
            End If
        End If
        If _Sc IsNot Nothing Then
            _Sc.Disconnect("")
            RaiseEvent GotStartConfigureScale(_Sc)
            _Sc.StopDialog()
            If _Sc.ListenerUseListener Then
                Try
                    _Sc.StopListen()
                Catch ex As Exception
                    LogFile.LOG_FILE.FileLog(ex)
                End Try
            End If
            _Scale = ConfigureSelectedScale(_Sc, _AutoConnectScale)
            RaiseEvent GotConfiguredScale(_Scale)
            SelectedScales.Clear()
            SelectedScales.Add(_Scale)
        End If
    End Sub

    ''' <summary>
    ''' The menu click handlers below only forward to the public Perform_ methods. Mouse actions and
    ''' calls from code therefore go through the same checks.
    ''' </summary>
    Private Sub ToolStripMenuItemAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemAdd.Click
        Perform_AddScaleClick()
    End Sub

    Private Sub ToolStripMenuItemAddTS_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAddTS.Click
        Perform_AddTouchScreenClick()
    End Sub

    Private Sub ToolStripMenuItemConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemConnect.Click
        Perform_ConnectClick()
    End Sub


    Private Sub ToolStripMenuItemDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemDisconnect.Click
        Perform_DisconnectClick()
    End Sub


    Private Sub ToolStripMenuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemDelete.Click
        Perform_DeleteClick()
    End Sub

    Private Sub ToolStripMenuItemDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemDetails.Click
        Perform_ViewDetailsClick()
    End Sub

    Private Sub ToolStripMenuItemConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemConfigure.Click
        Perform_ConfigureClick()
    End Sub

    ''' <summary>
    ''' Acts only on the first selected row, and only when its scale is set to use the listener. The
    ''' listener's address, port, pending-connection queue length, receiving suffix and command
    ''' terminator all come from the scale's own settings. The listener column shows the on-line
    ''' text once StartListener returns without throwing.
    ''' </summary>
    Private Sub StartListenerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartListenerToolStripMenuItem.Click
        Try
            If ListViewScales.SelectedItems IsNot Nothing Then
                If ListViewScales.SelectedItems.Count > 0 Then
                    If CType(ListViewScales.SelectedItems(0).Tag, ClassScale) IsNot Nothing Then
                        If CType(ListViewScales.SelectedItems(0).Tag, ClassScale).ListenerUseListener Then
                            CType(ListViewScales.SelectedItems(0).Tag, ClassScale).StartListener(CType(ListViewScales.SelectedItems(0).Tag, ClassScale).ListenerIPAddress, CType(ListViewScales.SelectedItems(0).Tag, ClassScale).ListenerTCPPort, CType(ListViewScales.SelectedItems(0).Tag, ClassScale).ListenerPendingConnectionQueueLenght, CType(ListViewScales.SelectedItems(0).Tag, ClassScale).ReceivingSuffix, CType(ListViewScales.SelectedItems(0).Tag, ClassScale).CommandTerminator)
                            ListViewScales.SelectedItems(0).SubItems.Item(3).Text = _Text_OnLine
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the start handler. For a listener-enabled scale it calls StopListen, then writes the
    ''' off-line text into the listener column. A failure is logged and leaves the column unchanged.
    ''' </summary>
    Private Sub StopListenerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopListenerToolStripMenuItem.Click
        Try
            If ListViewScales.SelectedItems IsNot Nothing Then
                If ListViewScales.SelectedItems.Count > 0 Then
                    If CType(ListViewScales.SelectedItems(0).Tag, ClassScale) IsNot Nothing Then
                        If CType(ListViewScales.SelectedItems(0).Tag, ClassScale).ListenerUseListener Then
                            CType(ListViewScales.SelectedItems(0).Tag, ClassScale).StopListen()
                            ListViewScales.SelectedItems(0).SubItems.Item(3).Text = _Text_OffLine
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps SelectedScales in step with the check marks. In multi-select mode every row is walked
    ''' on each check change. Checked rows are added once, since Contains prevents duplicates, and
    ''' painted yellow. Unchecked rows are removed and painted white. As a result, every checked row
    ''' is in the list and no unchecked row is. An error on one row is logged and the walk
    ''' continues.
    ''' </summary>
    Private Sub ListViewScales_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewScales.ItemChecked
        Dim _Ls As ListViewItem = Nothing
        If EnableMultiSelect Then
            Try
                ' Created on first use, so a check made before LoadScales has run still has a list
                ' to fill.
                If _SelectedScales Is Nothing Then _SelectedScales = New List(Of ClassScale)
                For Each _Ls In ListViewScales.Items
                    Try
                        If _Ls.Checked Then
                            If _SelectedScales IsNot Nothing Then
                                If Not _SelectedScales.Contains(CType(_Ls.Tag, ClassScale)) Then
                                    _SelectedScales.Add(CType(_Ls.Tag, ClassScale))
                                End If
                            End If
                            _Ls.BackColor = Color.Yellow
                        Else
                            If _SelectedScales IsNot Nothing Then
                                If _SelectedScales.Contains(CType(_Ls.Tag, ClassScale)) Then
                                    _SelectedScales.Remove(CType(_Ls.Tag, ClassScale))
                                End If
                            End If
                            _Ls.BackColor = Color.White
                        End If
                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                Next
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            Finally
                If _Ls IsNot Nothing Then _Ls = Nothing
            End Try
        Else
            Try
                If _SelectedScales Is Nothing Then _SelectedScales = New List(Of ClassScale)
                For Each _Ls In ListViewScales.Items
                    Try
                        ' In single mode only the row behind the event keeps its check. When it is
                        ' checked, every other row is unchecked and dropped, so at most one scale
                        ' stays selected; unchecking a row (also from here) leaves the others alone.
                        If _Ls.Index = e.Item.Index Then
                            If e.Item.Checked Then
                                If _SelectedScales IsNot Nothing Then
                                    If Not _SelectedScales.Contains(CType(_Ls.Tag, ClassScale)) Then
                                        _SelectedScales.Add(CType(_Ls.Tag, ClassScale))
                                    End If
                                End If
                                _Ls.BackColor = Color.Yellow
                            Else
                                If _SelectedScales IsNot Nothing Then
                                    If _SelectedScales.Contains(CType(_Ls.Tag, ClassScale)) Then
                                        _SelectedScales.Remove(CType(_Ls.Tag, ClassScale))
                                    End If
                                End If
                                _Ls.BackColor = Color.White
                            End If
                        ElseIf e.Item.Checked Then
                            If _SelectedScales IsNot Nothing Then
                                If _SelectedScales.Contains(CType(_Ls.Tag, ClassScale)) Then
                                    _SelectedScales.Remove(CType(_Ls.Tag, ClassScale))
                                End If
                            End If
                            _Ls.BackColor = Color.White
                            ' Unchecking here raises ItemChecked again for that row. The nested
                            ' call takes the unchecked branch and changes only that row, then this
                            ' walk continues.
                            _Ls.Checked = False
                        End If
                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                Next
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            Finally
                If _Ls IsNot Nothing Then _Ls = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The handler's selection work runs only when check boxes are hidden, because then selection,
    ''' not checking, decides SelectedScales. In multi-select mode the list is rebuilt from each
    ''' row's Selected state, and selected rows are painted yellow.
    ''' </summary>
    Private Sub ListViewScales_ItemSelectionChanged(ByVal sender As System.Object,
                                                    ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles ListViewScales.ItemSelectionChanged
        Dim _Ls As ListViewItem
        If EnableMultiSelect Then
            If Not ShowCheckBoxes Then
                _Ls = Nothing
                Try
                    If _SelectedScales Is Nothing Then _SelectedScales = New List(Of ClassScale)
                    For Each _Ls In ListViewScales.Items
                        ' Each row is first painted white and dropped from the list. It is added
                        ' back and painted yellow only while it is still selected.
                        _Ls.BackColor = Color.White
                        Try
                            If _SelectedScales IsNot Nothing Then
                                If _SelectedScales.Contains(CType(_Ls.Tag, ClassScale)) Then
                                    _SelectedScales.Remove(CType(_Ls.Tag, ClassScale))
                                End If
                            End If

                            ' Every row is cleared first and then added back while it is selected,
                            ' so _SelectedScales holds all the selected rows.
                            If _Ls.Selected Then
                                If Not _SelectedScales.Contains(CType(_Ls.Tag, ClassScale)) Then
                                    _SelectedScales.Add(CType(_Ls.Tag, ClassScale))
                                    _Ls.BackColor = Color.Yellow
                                End If
                            End If
                        Catch ex As Exception
                            LogFile.LOG_FILE.FileLog(ex)
                        End Try
                    Next
                Catch ex As Exception
                    LogFile.LOG_FILE.FileLog(ex)
                Finally
                    If _Ls IsNot Nothing Then _Ls = Nothing
                End Try

            End If
        Else
            ' In single mode the list is emptied on every selection change, even when check boxes
            ' are shown, and refilled only when they are hidden. Moving to another row raises two
            ' events. The event for the old row leaves the list empty. The event for the new row
            ' adds it, paints it yellow and raises GotChangeScale once.
            If _SelectedScales IsNot Nothing Then _SelectedScales.Clear()
            If Not ShowCheckBoxes Then
                _Ls = Nothing
                Try
                    If _SelectedScales Is Nothing Then _SelectedScales = New List(Of ClassScale)
                    For Each _Ls In ListViewScales.Items
                        _Ls.BackColor = Color.White
                        Try
                            If _Ls Is e.Item And e.IsSelected Then
                                If Not _SelectedScales.Contains(CType(e.Item.Tag, ClassScale)) Then
                                    _SelectedScales.Add(CType(e.Item.Tag, ClassScale))
                                    e.Item.BackColor = Color.Yellow
                                    RaiseEvent GotChangeScale()
                                End If
                            End If
                        Catch ex As Exception
                            LogFile.LOG_FILE.FileLog(ex)
                        End Try
                    Next
                Catch ex As Exception
                    LogFile.LOG_FILE.FileLog(ex)
                Finally
                    If _Ls IsNot Nothing Then _Ls = Nothing
                End Try

            End If
        End If
    End Sub
    ''' <summary>
    ''' Used to disable options on the contextmenu
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ListViewScales_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewScales.MouseClick
        'gestisce la visibilita degli item del menu contestuale in relazione 
        'alla selezione che é avvenuta nella listview
        If ListViewScales.SelectedItems Is Nothing Then Exit Sub
        ' On a right click, the listener items are shown only for a scale that uses a listener,
        ' and only while scale management is allowed. The separator depends on the listener
        ' setting alone. If the row's Tag cannot be read as a scale, all three are hidden.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If ListViewScales.SelectedItems.Count > 0 Then
                Try
                    StartListenerToolStripMenuItem.Visible = CType(ListViewScales.SelectedItems.Item(0).Tag, ClassScale).ListenerUseListener And (AllowScaleManagement = True)
                    StopListenerToolStripMenuItem.Visible = CType(ListViewScales.SelectedItems.Item(0).Tag, ClassScale).ListenerUseListener And (AllowScaleManagement = True)
                    ToolStripSeparator3.Visible = CType(ListViewScales.SelectedItems.Item(0).Tag, ClassScale).ListenerUseListener
                Catch ex As Exception
                    LogFile.LOG_FILE.FileLog(ex)
                    StartListenerToolStripMenuItem.Visible = False
                    StopListenerToolStripMenuItem.Visible = False
                    ToolStripSeparator3.Visible = False
                End Try
            End If
        End If
    End Sub

    Private Sub ListViewScales_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewScales.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' MouseDown fires before the context menu opens, so the add item's Enabled state is
            ' recomputed at each right click. With the default limit, having 255 rows or turning
            ' management off disables it.
            If ListViewScales.Items.Count >= _MAXScales Or AllowScaleManagement = False Then
                ToolStripMenuItemAdd.Enabled = False
            Else
                ToolStripMenuItemAdd.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Public shortcut that fires the configure menu item, so it goes through
    ''' Perform_ConfigureClick on the first selected row. The function overload with the same name
    ''' takes the scale explicitly instead.
    ''' </summary>
    Public Sub ConfigureSelectedScale()
        ToolStripMenuItemConfigure.PerformClick()
    End Sub

    '''<summary>Carika le iniziali in base alla lingua selezionata</summary>
    Public Sub RefreshText()

        'Titolo
        UcGradientLabelAvailableScales.Caption = CType(IIf(_ListViewVisibile = ListViewScales.Name, _
                                                         _Text_AvailableScales, _Text_AvailablePrinters), String)

        'Header Columns
        ColumnHeaderScale.Text = _Text_ListColumnScale
        ColumnHeaderConnection.Text = _Text_ListColumnConnection
        ColumnHeaderConnectionState.Text = _Text_ListColumnStatus
        ColumnHeaderListenerState.Text = _Text_ListColumnListener
        ColumnHeaderData.Text = _Text_ListColumnData
        ColumnHeaderTime.Text = _Text_ListColumnSpeed
        ColumnHeaderAdvanced.Text = _Text_ListColumnAdvanced

        'Contextmenu
        ToolStripMenuItemAdd.Text = _Text_ContextMenuAddNewScale
        ' Only the stored fields are used here, so RefreshText sets no text on the touch-screen
        ' add item. That item gets its text from the designer or from TranslateAll.
        ToolStripMenuItemConfigure.Text = _Text_ContextMenuConfigure
        ToolStripMenuItemDelete.Text = _Text_ContextMenuDelete
        ToolStripMenuItemConnect.Text = _Text_ContextMenuConnect
        ToolStripMenuItemDisconnect.Text = _Text_ContextMenuDisconnect
        StartListenerToolStripMenuItem.Text = _Text_ContextMenuStartListener
        StopListenerToolStripMenuItem.Text = _Text_ContextMenuStopListener
        ToolStripMenuItemDetails.Text = _Text_ContextMenuDetails

    End Sub


    '''<summary>Carika le iniziali in base alla lingua selezionata,
    '''Scales.SetText
    '''SetText(Scales)</summary>
    '''<param name="Value"></param>
    Public Sub SetText(ByRef Value As ClassScales)

        ' Copies the status messages onto the collection held in Scales. LoadScales passes that
        ' same collection right after creating it, so the messages are in place before
        ' LoadAllScales runs. A Nothing argument does nothing.
        If Value IsNot Nothing Then
            'Elementi di Testo
            Scales.Text_LoadMessage = _Text_LoadMessage
            Scales.Text_ConnectionScaleMessage = _Text_ConnectionScaleMessage
            Scales.Text_DisconnectionScaleMessage = _Text_DisconnectionScaleMessage
            Scales.Text_OnLineScaleMessage = _Text_OnLineScaleMessage
            Scales.Text_OffLineScaleMessage = _Text_OffLineScaleMessage
            Scales.Text_AlreadyDisconnectedScaleMessage = _Text_AlreadyDisconnectedScaleMessage
            Scales.Text_ObjectNothingMessage = _Text_ObjectNothingMessage
            Scales.Text_NotConnectedToScale = _Text_NotConnectedToScale
        End If

    End Sub


    '''<summary>Aggiorna la variabile privata relativa al numero massimo di bilance
    '''a cui ci si vuole connettere.</summary>
    '''<param name="Value">Numero massimo di bilance da caricare.</param>
    Public Sub SetMaxScales(ByVal Value As Short)
        ' Stores the limit as given. LoadScales later turns -1 into 255. The new limit applies to
        ' the next add check and to the next LoadAllScales.
        _MAXScales = Value
    End Sub

    ''' <summary>
    ''' Add all scales found into the Configuration\ComConfig\Scales folder
    ''' </summary>
    ''' <param name="_AutoConnectScales">Defines if va autoconnect at the startup.</param>
    Public Sub LoadScales(Optional ByVal _AutoConnectScales As Boolean = True)

        Dim _Item As ListViewItem = Nothing
        Dim _Sc As ClassScale = Nothing
        'Setto variabile di modalità debug
        m_UseDebug = True
        ' A limit of -1 is replaced by 255 before it is logged, passed to LoadAllScales and used
        ' by the add checks.
        If _MAXScales = -1 Then _MAXScales = 255
        ' A new collection replaces the old one, which also moves the WithEvents handlers. The
        ' messages are set on it before any scale is loaded.
        Scales = New ClassScales
        SetText(Scales)
        LogFile.LOG_FILE.FileLog("LoadScales 1 _MAxScale " & Str(_MAXScales))
        Scales.LoadAllScales(True, _MAXScales)

        ' Rows from any earlier load are dropped before the new ones are built from the freshly
        ' loaded collection.
        ListViewScales.Items.Clear()

        For Each _Sc In Scales
            'Puo essere nothing in caso di errore durante il reload
            Try
                If _Sc IsNot Nothing Then
                    Dim _Conn As String = String.Empty
                    ' Each scale keeps a link to its collection and, further down, to its row. The
                    ' row's Tag points back to the scale, so handlers that receive only a scale
                    ' can reach its row through ListItem.
                    _Sc.Collector = Scales
                    _Item = New ListViewItem(_Sc.Description)
                    _Item.ImageIndex = 1
                    Select Case _Sc.CommunicationMode
                        Case ClassScale.ComunicationMode.UseCOM
                            ' COM rows show the port, a colon, then baud, parity and data bits
                            ' separated by commas, and finally the stop bits converted to an
                            ' integer. For example, a 9600 baud port with 8 data bits reads
                            ' "<port>:9600,<parity>,8,<stop bits>".
                            _Conn = _Sc.COM_Port.ToString & ":" & _Sc.COM_Baudrate.ToString & "," & _Sc.COM_Parity.ToString & "," & _Sc.COM_Databits.ToString & "," & CInt(_Sc.COM_StopBits).ToString
                            _Item.SubItems.Add(_Conn)
                            _Item.SubItems.Add(_Text_Disconnected)

                        Case ClassScale.ComunicationMode.UseTCP
                            ' TCP scales flagged as touch screens are labelled TS instead of TCP.
                            ' Both labels continue with the address and the port, for example
                            ' "TS:<address>,<port>".
                            If _Sc.IsTouchScreen Then
                                _Conn = "TS:" & _Sc.Socket_IPAddress & "," & _Sc.Socket_TCPPort
                            Else
                                _Conn = "TCP:" & _Sc.Socket_IPAddress & "," & _Sc.Socket_TCPPort
                            End If
                            _Item.SubItems.Add(_Conn)
                            _Item.SubItems.Add(_Text_Disconnected)
                        Case ClassScale.ComunicationMode.UseUDP
                            _Conn = "UDP:" & _Sc.Socket_IPAddress & "," & _Sc.Socket_TCPPort
                            _Item.SubItems.Add(_Conn)
                            _Item.SubItems.Add(_Text_Disconnected)
                        ' An unrecognised mode gets an empty connection text, and
                        ' ConnectionDescription is then set to that empty string.
                        Case Else
                            _Item.SubItems.Add("")
                            _Item.SubItems.Add(_Text_Disconnected)
                    End Select

                    ' Five empty sub-items follow, so a row built here has sub-item indices 0 to
                    ' 7: description, connection and status, then columns that the handlers fill
                    ' later, such as listener (3) and data (4).
                    _Item.SubItems.Add("")
                    _Item.SubItems.Add("")
                    _Item.SubItems.Add("")
                    _Item.SubItems.Add("")
                    _Item.SubItems.Add("")
                    _Item.Tag = _Sc
                    _Sc.ConnectionDescription = _Conn
                    _Sc.ListItem = _Item
                    ' Go runs before the row is added to the list. ListItem is already set, so a
                    ' connection event can still update the row object.
                    If _AutoConnectScales Then
                        _Sc.Go()
                    End If

                    _Item = ListViewScales.Items.Add(_Item)

                End If
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
            Finally
                If _Item IsNot Nothing Then _Item = Nothing
            End Try
        Next

        If _Sc IsNot Nothing Then _Sc = Nothing
        If ListViewScales IsNot Nothing Then
            If ListViewScales.SelectedItems IsNot Nothing Then
                ' When nothing is selected after loading, the first row is selected, recorded in
                ' SelectedScales and, if check boxes are shown, checked. Setting Selected and
                ' Checked also runs the selection and check handlers.
                If ListViewScales.SelectedItems.Count = 0 And ListViewScales.Items.Count > 0 Then
                    Try
                        ListViewScales.Items(0).Selected = True
                        If _SelectedScales Is Nothing Then _SelectedScales = New List(Of ClassScale)
                        If Not _SelectedScales.Contains(CType(ListViewScales.Items(0).Tag, ClassScale)) Then _SelectedScales.Add(CType(ListViewScales.Items(0).Tag, ClassScale))
                        If ShowCheckBoxes Then ListViewScales.Items(0).Checked = True
                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    '''Carica la bilancia recuperando la configurazione specificata da file.
    '''Viene inserito un elemento nella soggetta ListView.
    ''' al termine della procedura.
    ''' </summary>
    ''' <param name="ConfigurationFileName"></param> 
    ''' <param name="_AutoConnectScale"></param>
    Public Function LoadScale(ByVal ConfigurationFileName As String, Optional ByVal _AutoConnectScale As Boolean = True) As ClassScale
        Dim _Item As ListViewItem = Nothing
        Dim _Sc As ClassScale = Nothing
        Dim _Scale As ClassScale = Nothing
        LoadScale = Nothing

        'carica la bilancia da file
        If Scales Is Nothing Then Scales = New ClassScales
        ' A collection is created on demand, so one file can be loaded without LoadScales.
        ' Scales.LoadScale reads the file and builds the scale. A Nothing result adds no row, and
        ' the function returns Nothing.
        Try
            _Sc = Scales.LoadScale(ConfigurationFileName, False)
            If _Sc IsNot Nothing Then
                _Sc.Collector = Scales
                _Item = New ListViewItem(_Sc.Description)
                ' Listen-only scales start with image 12 and all others with image 1;
                ' RefreshListItem applies the same rule when a scale connects.
                If _Sc.OnlyListen Then
                    _Item.ImageIndex = 12
                Else
                    _Item.ImageIndex = 1
                End If

                Select Case _Sc.CommunicationMode
                    Case ClassScale.ComunicationMode.UseCOM
                        _Item.SubItems.Add(_Sc.COM_Port.ToString & ":" & _Sc.COM_Baudrate.ToString & "," & _Sc.COM_Parity.ToString & "," & _Sc.COM_Databits.ToString & "," & CInt(_Sc.COM_StopBits).ToString)
                        _Item.SubItems.Add(_Text_Disconnected)

                    Case ClassScale.ComunicationMode.UseTCP
                        If _Sc.IsTouchScreen Then
                            _Item.SubItems.Add("TS:" & _Sc.Socket_IPAddress & "," & _Sc.Socket_TCPPort)
                        Else
                            _Item.SubItems.Add("TCP:" & _Sc.Socket_IPAddress & "," & _Sc.Socket_TCPPort)
                        End If

                        _Item.SubItems.Add(_Text_Disconnected)
                    Case ClassScale.ComunicationMode.UseUDP
                        _Item.SubItems.Add("UDP:" & _Sc.Socket_IPAddress & "," & _Sc.Socket_TCPPort)
                        _Item.SubItems.Add(_Text_Disconnected)
                    Case Else
                        _Item.SubItems.Add("")
                        _Item.SubItems.Add(_Text_Disconnected)

                End Select

                ' Four empty sub-items follow, so a row built here has sub-item indices 0 to 6.
                _Item.SubItems.Add("")
                _Item.SubItems.Add("")
                _Item.SubItems.Add("")
                _Item.SubItems.Add("")

                _Item.Tag = _Sc
                _Scale = _Sc
                ' The result is stored before Go runs and before the row is added. Clearing _Scale
                ' in Finally does not touch it. Any exception sets the result back to Nothing.
                LoadScale = _Scale
                _Scale.ListItem = _Item
                If _AutoConnectScale Then
                    _Scale.Go()
                End If

                _Item = ListViewScales.Items.Add(_Item)

            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            LoadScale = Nothing
        Finally
            If _Item IsNot Nothing Then _Item = Nothing
            If _Scale IsNot Nothing Then _Scale = Nothing
        End Try

        If _Sc IsNot Nothing Then _Sc = Nothing
    End Function
    ''' <summary>
    ''' Opens the configuration window and adds the configured scale
    ''' </summary>
    ''' <param name="Value">Defines the selected scale of type ClassScale</param>
    ''' <param name="IsTouchScreen">Defines if the scale is a touchscreen</param>
    Public Sub ConfigureScale(ByVal Value As ClassScale, Optional ByVal IsTouchScreen As Boolean = False)

        'Configura la bilancia richiamando la finestra di configurazione
        'ed al termine della configurazione la crea e aggiunge un nuovo elemento nella ListView.

        Dim _ConfigurazioneEseguita As Boolean = False
        Dim _Frm As FormConfiguration = Nothing
        Dim _Scale As ClassScale = Nothing

        ' An existing scale is disconnected before the form opens. The add paths pass Nothing, so
        ' they skip this step.
        If Value IsNot Nothing Then Value.Disconnect("")

        ' _Frm is Nothing at this point, so every call creates a new form and fills it with the
        ' stored texts.
        If _Frm Is Nothing Then _Frm = New FormConfiguration
        SetText(_Frm)

        _Frm.UCCommunication.IsTouchScreen = IsTouchScreen
        _Frm.IsTouchScreen = IsTouchScreen
        _Frm.ShowKeyboardOnScreen = _ShowKeyboardOnScreen
        _Frm.PiattaformeObbligatorie = m_PiattaformeObbligatorie

        If Value IsNot Nothing Then
            _Frm.Capacities = Value.Capacities
        Else
            ' A new scale starts with five capacities named 1 to 4 and Remote, each with zero
            ' values and Kg and g units. An existing scale passes its own list instead.
            Dim _Cap As New List(Of ClassCapacity)
            _Cap.Add(New ClassCapacity(False, "1", 0, ClassCapacity.eUnitaDiMisura.Kg, 0, ClassCapacity.eUnitaDiMisura.g, 0))
            _Cap.Add(New ClassCapacity(False, "2", 0, ClassCapacity.eUnitaDiMisura.Kg, 0, ClassCapacity.eUnitaDiMisura.g, 0))
            _Cap.Add(New ClassCapacity(False, "3", 0, ClassCapacity.eUnitaDiMisura.Kg, 0, ClassCapacity.eUnitaDiMisura.g, 0))
            _Cap.Add(New ClassCapacity(False, "4", 0, ClassCapacity.eUnitaDiMisura.Kg, 0, ClassCapacity.eUnitaDiMisura.g, 0))
            _Cap.Add(New ClassCapacity(False, "Remote", 0, ClassCapacity.eUnitaDiMisura.Kg, 0, ClassCapacity.eUnitaDiMisura.g, 0))
            _Frm.Capacities = _Cap
        End If

        ' Only OK continues. The form's settings are gathered and written to <application
        ' folder>\Configuration\ComConfig\Scales\<name>.xml. That file is then loaded back, which
        ' adds the row and, by LoadScale's default, connects the scale.
        If _Frm.ShowDialog() = DialogResult.OK Then

            _Frm.GetGlobalConfiguration()

            ' If the save fails, the generic error is shown, and the load below is still
            ' attempted.
            If Not SaveConfiguration(_Frm.UCCommunication, _Frm.Capacities, _Frm.ConfigurationFileName) Then
                MessageBox.Show(_Text_GenericError, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                _ConfigurazioneEseguita = True
            End If

            _Scale = LoadScale(My.Application.Info.DirectoryPath & _
                             "\Configuration\ComConfig\Scales\" & _Frm.ConfigurationFileName & ".xml")

            ' The new scale goes to AddScale only when the save succeeded and the file loaded. The
            ' description passed along is read back from the saved file.
            If _ConfigurazioneEseguita And _Scale IsNot Nothing Then
                _ConfigurazioneEseguita = False
                AddScale(_Scale, CStr(ClassScale.GetDescription(My.Application.Info.DirectoryPath & _
                            "\Configuration\ComConfig\Scales\" & _Frm.ConfigurationFileName & ".xml")))
            End If

        End If

        If _Scale IsNot Nothing Then _Scale = Nothing
        _Frm = Nothing

    End Sub
    ''' <summary>
    ''' Add a scale on scales collections
    ''' </summary>
    ''' <param name="NewScale"></param>
    ''' <param name="NewDesc"></param>
    Private Sub AddScale(ByRef NewScale As ClassScale, ByVal NewDesc As String)
        ' ScaleCollection is rebuilt from the rows on each read, so this check also sees the row
        ' that LoadScale added just before. The loop does not stop early; it only records that a
        ' match was found.
        Dim _GiaPresenteInLista As ClassScale = Nothing
        Dim _DescrizioneGiàPresenteInElencoBilance As Boolean = False
        Try
            If ScaleCollection IsNot Nothing Then
                For Each _GiaPresenteInLista In ScaleCollection
                    If _GiaPresenteInLista.Description = NewDesc Then
                        _DescrizioneGiàPresenteInElencoBilance = True
                    End If
                Next
            End If
            'Il test al if successivo è stato aggiunto per il caso in cui la descrizione non venga inserita,
            'verrebbe assegnata come descrizione il nome del file ma in questo caso abbiamo un file senza nome.
            If _DescrizioneGiàPresenteInElencoBilance = False Then
                ' A scale with an empty description is not added, and neither is one whose
                ' description is already used by a listed scale.
                If NewScale.Description <> "" Then Scales.Add(NewScale)
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        Finally
            If _GiaPresenteInLista IsNot Nothing Then _GiaPresenteInLista = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the collection's GotNewScale. The ByRef parameter lets a replacement made by a host
    ''' handler reach the collection.
    ''' </summary>
    Private Sub OnGotNewScale(ByRef _Scale As ClassScale, ByVal _ConfigurationFileName As String) Handles Scales.GotNewScale
        RaiseEvent GotNewScale(_Scale, _ConfigurationFileName)
    End Sub
    ''' <summary>
    ''' Save configuration parameters to file
    ''' </summary>
    ''' <param name="Configuration"></param>
    ''' <param name="Capacities"></param>
    ''' <param name="FileName"></param>
    Public Function SaveConfiguration(ByVal Configuration As UCCommunication, ByVal Capacities As List(Of ClassCapacity), ByVal FileName As String) As Boolean
        ' Builds a ClassDeSerConfiguration from the communication control, with the file name as
        ' its Description and the given capacities, then serializes it into the Scales
        ' configuration folder. ".xml" is appended only when missing, so "Line1" and "Line1.xml"
        ' both write Line1.xml. Returns True unless an exception is raised, in which case it is
        ' logged and False is returned.
        Dim _Ser As ClassDeSerConfiguration = Nothing
        Dim _UCCom As UCCommunication = Nothing
        SaveConfiguration = True
        Try
            _UCCom = Configuration
            _Ser = New ClassDeSerConfiguration(_UCCom)
            _Ser.Description = FileName
            _Ser.Capacities = Capacities
            If Not FileName.EndsWith(".xml") Then FileName &= ".xml"
            _Ser.SerializeConfig(My.Application.Info.DirectoryPath & "\Configuration\ComConfig\Scales\" & FileName)
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            SaveConfiguration = False
        Finally
            _Ser = Nothing
            _UCCom = Nothing
        End Try
    End Function


    ''' <summary>
    ''' The file name comes from the scale's Description. If no such file exists, nothing happens,
    ''' not even the event. Otherwise the file is deleted first. Then the scale is disconnected,
    ''' taken out of the collection and its row removed by reference, and GotDroppedScale is raised.
    ''' An error partway through leaves the earlier steps done and is only logged.
    ''' </summary>
    Public Sub RemoveScale(ByVal Item As ClassScale)

        'Rimuove l'elemento selezionato dalla ListView.

        Dim _File As System.IO.FileInfo = Nothing
        Dim _I As Integer

        If Item Is Nothing Then Exit Sub

        Try
            _File = New FileInfo(My.Application.Info.DirectoryPath & "\Configuration\ComConfig\Scales\" & _
                                Item.Description & ".xml")

            If _File.Exists Then
                _File.Delete()
                Item.Disconnect("")
                Scales.Remove(Item)
                ' The row is matched by reference, so only the row that holds this exact object is
                ' removed.
                For _I = 0 To ListViewScales.Items.Count - 1
                    If CType(ListViewScales.Items(_I).Tag, ClassScale) Is Item Then
                        ListViewScales.Items(_I).Remove()
                        Exit For
                    End If
                Next
                RaiseEvent GotDroppedScale(Item)
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
        If _File IsNot Nothing Then _File = Nothing

    End Sub

    ''' <summary>
    ''' Reconfigures an existing scale by replacing its file and its row. It needs the scale's XML
    ''' file, found by Description; without it, or with a Nothing scale, it returns Nothing. Once
    ''' the file exists, the old row and collection entry are removed whatever the dialog result.
    ''' The scale is then reloaded from file, so the returned object is a new ClassScale.
    ''' Item.Description is overwritten with the new name, which the caller sees through ByRef.
    ''' </summary>
    Public Function ConfigureSelectedScale(ByRef Item As ClassScale, ByVal _AutoConnectScale As Boolean) As ClassScale
        Dim _Frm As FormConfiguration = Nothing
        Dim _OldScale As ClassScale = Nothing
        Dim _DeSer As ClassDeSerConfiguration = Nothing
        Dim _File As FileInfo = Nothing
        Dim _Sc As ClassScale = Nothing
        ConfigureSelectedScale = Nothing

        If Item Is Nothing Then
            ConfigureSelectedScale = Nothing
        Else

            If Item Is Nothing Then
                ConfigureSelectedScale = Nothing
            Else

                Try
                    _File = New FileInfo(My.Application.Info.DirectoryPath & "\Configuration\ComConfig\Scales\" & _
                                        Item.Description & ".xml")
                    If _File.Exists Then

                        Item.Disconnect("")
                        'Richiama la finestra di configurazione
                        _OldScale = Item

                        If _Frm Is Nothing Then _Frm = New FormConfiguration(_File.FullName)

                        SetText(_Frm)

                        'Carica da file la configurazione della bilancia.
                        'Cosa che non avverrebbe automaticamente perchè non è ancora stata creata.
                        Try
                            _DeSer = New ClassDeSerConfiguration
                            ' The form is fed from a fresh read of the file rather than from Item,
                            ' so it shows the saved settings. A failure here is logged and the
                            ' method carries on.
                            _Sc = _DeSer.DeSerializeConfig(_File.FullName, Nothing)
                            _Frm.Capacities = _Sc.Capacities
                            _Frm.UCCommunication.OScale = _Sc
                            _Frm.UCCommunication.ReloadScale()
                        Catch ex As Exception
                            LogFile.LOG_FILE.FileLog(ex)
                        Finally
                            _DeSer = Nothing
                        End Try

                        _Frm.OnConfigure = True

                        _Frm.IsTouchScreen = _Sc.IsTouchScreen
                        _Frm.ShowKeyboardOnScreen = _ShowKeyboardOnScreen
                        _Frm.PiattaformeObbligatorie = m_PiattaformeObbligatorie
                        ' On OK the old file is deleted before the new one is saved, so a renamed
                        ' scale leaves no old file behind. On Cancel the result is set to
                        ' _OldScale, which marks the save step below to be skipped, and the
                        ' untouched file is reloaded.
                        If _Frm.ShowDialog = DialogResult.OK Then
                            _File.Delete()
                        Else
                            ConfigureSelectedScale = _OldScale
                        End If

                        ' Removal happens on both paths, so the list never holds the old object
                        ' next to its reloaded copy.
                        If Scales IsNot Nothing Then Scales.Remove(Item)
                        For _I As Integer = 0 To ListViewScales.Items.Count - 1
                            If CType(ListViewScales.Items(_I).Tag, ClassScale) Is Item Then
                                ListViewScales.Items.Remove(ListViewScales.Items(_I))
                                Exit For
                            End If

                        Next
                        _Frm.GetGlobalConfiguration()
                        ' Reduces a full path to its base name. For "...\Scales\Line2.xml", the
                        ' part before ".xml" is cut after the last backslash, giving "Line2". A
                        ' name where ".xml" is not found past position 0 is used as it is.
                        If _Frm.ConfigurationFileName.LastIndexOf(".xml") > 0 Then
                            Dim _Name As String = _Frm.ConfigurationFileName.Substring(0, _Frm.ConfigurationFileName.LastIndexOf(".xml"))
                            _Name = _Name.Substring(_Name.LastIndexOf("\") + 1)
                            Item.Description = _Name
                        Else
                            Item.Description = _Frm.ConfigurationFileName
                        End If

                        ' The result still equals _OldScale only after a Cancel, so only a
                        ' confirmed dialog leads to a save.
                        If ConfigureSelectedScale IsNot _OldScale Then
                            'ho confermato la configurazione si deve salvare

                            If Not SaveConfiguration(_Frm.UCCommunication, _Frm.Capacities, _Frm.ConfigurationFileName) Then
                                MessageBox.Show(_Text_GenericError, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If

                        End If

                        ' Reloading by the new description adds a fresh row and, when requested,
                        ' connects the scale. The reloaded scale becomes the return value.
                        ConfigureSelectedScale = LoadScale(My.Application.Info.DirectoryPath & _
                                                           "\Configuration\ComConfig\Scales\" & _
                                                           Item.Description & ".xml", _AutoConnectScale)
                        _Frm = Nothing

                        ' As after LoadScales, the first row is selected and recorded when
                        ' removing the old row left nothing selected.
                        If ListViewScales IsNot Nothing Then
                            If ListViewScales.SelectedItems IsNot Nothing Then
                                If ListViewScales.SelectedItems.Count = 0 And ListViewScales.Items.Count > 0 Then
                                    Try
                                        ListViewScales.Items(0).Selected = True
                                        If _SelectedScales Is Nothing Then _SelectedScales = New List(Of ClassScale)
                                        If Not _SelectedScales.Contains(CType(ListViewScales.Items(0).Tag, ClassScale)) Then _SelectedScales.Add(CType(ListViewScales.Items(0).Tag, ClassScale))
                                        If ShowCheckBoxes Then ListViewScales.Items(0).Checked = True
                                    Catch ex As Exception
                                        LogFile.LOG_FILE.FileLog(ex)
                                    End Try
                                End If
                            End If
                        End If

                    End If
                Catch ex As Exception
                    LogFile.LOG_FILE.FileLog(ex)
                    ConfigureSelectedScale = Nothing
                Finally
                    If _File IsNot Nothing Then _File = Nothing
                    If _Frm IsNot Nothing Then _Frm = Nothing
                    If _DeSer IsNot Nothing Then _DeSer = Nothing
                End Try
            End If
        End If
    End Function


#Region "Configurazione"


    '''<param name="Value"></param>
    Public Sub SetText(ByRef Value As FormConfiguration)

        ' Copies every stored text onto the form and its UCCommunication control. Some fields feed
        ' several targets; for example, the IP address text labels both the network address field
        ' and the proxy address field.
        If Value IsNot Nothing Then

            'Text Configuration
            Value.Text_Address485 = _Text_Address485
            Value.Text_UseKernelAPI = _Text_UseKernelAPI
            Value.Text_AdvancedSettings = _Text_AdvancedSettings
            Value.Text_ReceivingSuffix = _Text_ReceivingSuffix
            Value.Text_TransmissionSuffix = _Text_TransmissionSuffix
            Value.Text_AdvantageTabPage = _Text_AdvantageTabPage
            Value.Text_TimerRequest = _Text_TimerRequest
            Value.Text_UnitaDiMisura = _Text_UnitaDiMisura
            Value.Text_TimerRequest = _Text_TimerRequest
            Value.Text_CommunicationModeSelection = _Text_CommunicationModeSelection
            Value.Text_COMCommunicationMode = _Text_COMCommunicationMode
            Value.Text_TCPCommunicationMode = _Text_TCPCommunicationMode
            Value.Text_BasicTabPage = _Text_BasicTabPage
            Value.Text_SerialPortConfiguration = _Text_SerialPortConfiguration
            Value.Text_Baudrate = _Text_Baudrate
            Value.Text_Databit = _Text_Databit
            Value.Text_Parity = _Text_Parity
            Value.Text_SerialPort = _Text_SerialPort
            Value.Text_Stopbit = _Text_Stopbit
            Value.Text_COMTabPage = _Text_COMTabPage
            Value.Text_ServerSettings = _Text_ServerSettings
            Value.Text_SelectLocalAddress = _Text_SelectLocalAddress
            Value.Text_SelectLocalPort = _Text_SelectLocalPort
            Value.Text_MaxPendingConnectionQueueLenght = _Text_MaxPendingConnectionQueueLenght
            Value.Text_ServerTabPage = _Text_ServerTabPage
            Value.Text_NetworkConfiguration = _Text_NetworkConfiguration
            Value.Text_IPAddress = _Text_IPAddress
            Value.Text_Port = _Text_Port
            Value.Text_IPAddress = _Text_IPAddress
            Value.Text_Port = _Text_Port
            Value.Text_TestConnection = _Text_TestConnection
            Value.Text_TCPTabPage = _Text_TCPTabPage
            Value.Text_UseProxyServer = _Text_UseProxyServer
            Value.Text_ListenMode = _Text_ListenMode
            Value.Text_CheckListenMode = _Text_CheckListenMode
            Value.Text_UseKeepAliveCommand = _Text_UseKeepAlive
            Value.Text_Metrical = _Text_Metrical
            Value.Text_Extra = _Text_Extra
            Value.Text_Alibi = _Text_Alibi
            Value.Text_Approved = _Text_Approved

            'Configurations
            Value.TextFormConfiguration = _TextFormConfiguration
            Value.TextScaleConfiguration = _TextScaleConfiguration
            Value.TextScaleDescription = _TextScaleDescription
            Value.TextTabScaleConfiguration = _TextTabScaleConfiguration
            Value.TextTabMetricalInfo = _TextTabMetricalInfo
            Value.DescriptionErrorMessage = _ErrorDescriptionMessage

            'UC Communication
            Value.UCCommunication.Text_Description = _Text_CommunicationConfiguration
            Value.UCCommunication.PageBasicSettings_Text = _Text_BasicTabPage
            Value.UCCommunication.PageBasicSettings_Description = _Text_CommunicationModeSelection
            Value.UCCommunication.PageBasicSettings_RadioCOM_Text = _Text_COMCommunicationMode
            Value.UCCommunication.PageBasicSettings_RadioTCP_Text = _Text_TCPCommunicationMode
            Value.UCCommunication.PageAdvancedSettings_CheckAPI_Text = _Text_UseKernelAPI

            'PageCOM
            Value.UCCommunication.PageCOMSettings_Description = _Text_SerialPortConfiguration
            Value.UCCommunication.PageCOMSettings_DropDownSerial_Text = _Text_SerialPort
            Value.UCCommunication.PageCOMSettings_DropDownBaud_Text = _Text_Baudrate
            Value.UCCommunication.PageCOMSettings_DropDownParity_Text = _Text_Parity
            Value.UCCommunication.PageCOMSettings_DropDownDataBits_Text = _Text_Databit
            Value.UCCommunication.PageCOMSettings_DropDownStopBits_Text = _Text_Stopbit

            'PageTCP
            Value.UCCommunication.PageTCPSettings_Description = _Text_NetworkConfiguration
            Value.UCCommunication.PageTCPSettings_IPAddress_Text = _Text_IPAddress
            Value.UCCommunication.PageTCPSettings_UseProxy_Text = _Text_UseProxyServer
            Value.UCCommunication.PageTCPSettings_ProxyIPAddress_Text = _Text_IPAddress
            Value.UCCommunication.PageTCPSettings_ProxyIPPort_Text = _Text_Port
            Value.UCCommunication.PageTCPSettings_TestConnection_Text = _Text_TestConnection

            'Tabpage Adventagesettings
            Value.UCCommunication.PageAdvancedSettings_Text = _Text_AdvancedSettings
            Value.UCCommunication.PageAdvancedSettings_Description = _Text_AdvantageTabPage
            Value.UCCommunication.PageAdvancedSettings_485_Text = _Text_Address485
            Value.UCCommunication.PageAdvancedSettings_TXSuffix_Text = _Text_TransmissionSuffix
            Value.UCCommunication.PageAdvancedSettings_RXSuffix_Text = _Text_ReceivingSuffix
            Value.UCCommunication.PageAdvancedSettings_Timer_Text = _Text_TimerRequest

            'PageServer
            Value.UCCommunication.PageServerSettings_Text = _Text_ServerTabPage
            Value.UCCommunication.PageServerSettings_Text_EnableServer = _Text_EnableServer
            Value.UCCommunication.PageServerSettings_Description = _Text_ServerSettings
            Value.UCCommunication.PageServerSettings_IPAddressListText = _Text_SelectLocalAddress
            Value.UCCommunication.PageServerSettings_LocalPort = _Text_SelectLocalPort
            Value.UCCommunication.PageServerSettings_MaxPendingConnectionText = _Text_MaxPendingConnectionQueueLenght

            'TabControl
            Value.PlatformErrorMessage = _Text_Platform_Error_Message
            Value.Platform_Text = _Text_Platform
            Value.Platform_Capacity_Text = _Text_Platform_Capacity
            Value.Platform_Division_Text = _Text_Platform_Division
            Value.Platform_Decimals_Text = _Text_Platform_Decimals

            'Description
            Value.TextDescriptionExists = _TextDescriptionExists

            Value.Text_Automatic_Search = _Text_Automatic_Search
            Value.Text_UdpNetwork_Scale = _Text_UdpNetwork_Scales
            Value.Text_CheckSum = _Text_CheckSum
            Value.Text_Reciving_Prefix = _Text_Reciving_Prefix
            Value.Text_TransmissionPrefix = _Text_TransmissionPrefix
            Value.Text_CommandTimeout = _Text_CommandTimeout
            Value.Text_ExperMode_Title = _Text_ExperMode_Title
            Value.Text_Expert_Mode = _Text_Expert_Mode
            'Log
            Value.Text_LogSettings = _Text_LogSettings
            Value.Text_Enable_Log = _Text_Enable_Log
            Value.Text_OKButton = _Text_OKButton
            ' This overwrites the DescriptionErrorMessage set above from _ErrorDescriptionMessage,
            ' so this field's value is the one the form keeps.
            Value.DescriptionErrorMessage = _Text_DescriptionErrorMessage
            'Capacities
            Value.Text_Remote = _Text_Remote
            'Chiamare la procedura di aggiornamento delle lingue dopo avere impostato tutte le nuove lingue
            Value.SetText()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Maps a state to the row's look: its image and its status column text. Touch-screen scales
    ''' are skipped, so their rows keep the look they were given when loaded. The row is reached
    ''' through the scale's ListItem, and each case logs a failure instead of raising it.
    ''' </summary>
    Private Sub RefreshListItem(ByVal Item As ClassScale, Value As _Mode)
        'In base alla modalità richiesta aggiorna le diciture della bilancia.
        If Item.IsTouchScreen Then Exit Sub
        If Item IsNot Nothing Then
            Select Case Value
                Case _Mode._Connected
                    Try

                        ' Listen-only scales use image 12 and all others image 1, the same rule
                        ' used when the row is built.
                        If Item.OnlyListen Then
                            Item.ListItem.ImageIndex = 12
                        Else
                            Item.ListItem.ImageIndex = 1
                        End If


                        If Item.ListItem.SubItems.Count >= 2 Then Item.ListItem.SubItems.Item(2).Text = _Text_ConnectionScaleMessage

                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                Case _Mode._Disconnected
                    Try
                        Item.ListItem.ImageIndex = 0

                        If Item.ListItem.SubItems.Count >= 2 Then Item.ListItem.SubItems.Item(2).Text = _Text_Disconnected

                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try

                Case _Mode._TimeOut
                    Try
                        Item.ListItem.ImageIndex = 2
                        ' Unlike the other states, the timeout text is a literal and not one of
                        ' the translatable fields.
                        If Item.ListItem.SubItems.Count >= 2 Then Item.ListItem.SubItems.Item(2).Text = "Timeout"

                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                ' A parser error changes only the icon; the status text stays as it was.
                Case _Mode._NoParser
                    Try
                        Item.ListItem.ImageIndex = 14
                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
                Case _Mode._Nodisplay
                    Try
                        ' This also switches the whole control into the no-display mode that
                        ' Scales_GotScaleData checks.
                        Mode = _Mode._Nodisplay
                        Item.ListItem.ImageIndex = 15
                    Catch ex As Exception
                        LogFile.LOG_FILE.FileLog(ex)
                    End Try
            End Select
        End If
    End Sub
    ''' <summary>
    ''' States that RefreshListItem can draw. The first, _Connected, is also the starting value of
    ''' the Mode field.
    ''' </summary>
    Private Enum _Mode
        _Connected
        _Disconnected
        _TimeOut
        _NoParser
        _Nodisplay
    End Enum


#Region "Misc"

    ''' <summary>Disattiva la schermata gestione bilance.</summary>
    Public Sub Disable()
        ' Each listed scale is disconnected and its row removed, then the list is disabled. Enable
        ' only re-enables the list, so rows come back only through LoadScales or LoadScale.
        If ListViewScales IsNot Nothing Then
            For Each _Item As ListViewItem In ListViewScales.Items
                If _Item IsNot Nothing Then
                    If CType(_Item.Tag, ClassScale) IsNot Nothing Then
                        CType(_Item.Tag, ClassScale).Disconnect("")
                    End If
                    _Item.Remove()
                End If
            Next
            ListViewScales.Enabled = False
        End If
    End Sub

    ''' <summary>Attiva la schermata gestione bilance.</summary>
    Public Sub Enable()
        ListViewScales.Enabled = True
    End Sub


#End Region


    Public Sub HideDataColumn()
        Try
            ' Width zero hides the fifth column (index 4), which requires at least five columns;
            ' the row data itself stays in place.
            If ListViewScales IsNot Nothing AndAlso ListViewScales.Columns.Count >= 5 Then
                ListViewScales.Columns(4).Width = 0
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    Public Sub HideAdvancedColumn()
        Try
            If ListViewScales IsNot Nothing AndAlso ListViewScales.Columns.Count >= 6 Then
                ListViewScales.Columns(6).Width = 0
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

#Region "Event declaration from ClassScale"

    Private Sub Scales_GotScaleData(ByVal Item As ClassScale, ByVal CommandName As String, ByVal Value As String, ByVal XMLValueArray() As String, ByVal Parser As ClassParser) Handles Scales.GotScaleData

        ' Each data event marks the row connected before it is forwarded. Both branches forward
        ' the same arguments, so an empty array is passed on as well. In no-display mode neither
        ' step happens.
        If Mode <> _Mode._Nodisplay Then
            RefreshListItem(Item, _Mode._Connected)
            If XMLValueArray.Length >= 1 Then
                RaiseEvent GotScaleData(Item, CommandName, Value, XMLValueArray, Parser)
            Else
                'Invia comunque messaggio vuoto
                RaiseEvent GotScaleData(Item, CommandName, Value, XMLValueArray, Parser)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The collection handlers below update the row first and then re-raise, so a host handler
    ''' already sees the row in its new state.
    ''' </summary>
    Private Sub Scales_GotConnection(ByVal Scale As ClassScale) Handles Scales.GotConnection
        RefreshListItem(Scale, _Mode._Connected)
        RaiseEvent GotConnection(Scale)
    End Sub

    Private Sub Scales_GotConnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String) Handles Scales.GotConnectionError
        RefreshListItem(Scale, _Mode._Disconnected)
        RaiseEvent GotConnectionError(Scale, ErrorMessage)
    End Sub


    Private Sub Scales_GotDisconnection(ByVal Scale As ClassScale) Handles Scales.GotDisconnection
        RefreshListItem(Scale, _Mode._Disconnected)
        RaiseEvent GotDisconnection(Scale)
    End Sub

    ''' <summary>
    ''' A failed disconnection draws the row as connected again, with its connected icon and status
    ''' text.
    ''' </summary>
    Private Sub Scales_GotDisconnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String) Handles Scales.GotDisconnectionError
        RefreshListItem(Scale, _Mode._Connected)
        RaiseEvent GotDisconnectionError(Scale, ErrorMessage)
    End Sub

    ''' <summary>
    ''' No-answer events leave the row unchanged and are only forwarded, as are successful parser
    ''' events.
    ''' </summary>
    Private Sub Scales_GotNoAnswer(ByVal Scale As ClassScale) Handles Scales.GotNoAnswer
        RaiseEvent GotNoAnswer(Scale)
    End Sub

    Private Sub Scales_GotParser(ByVal Scale As ClassScale) Handles Scales.GotParser
        RaiseEvent GotParser(Scale)
    End Sub
    Private Sub Scales_GotParserError(ByVal Scale As ClassScale) Handles Scales.GotParserError
        RefreshListItem(Scale, _Mode._NoParser)
        RaiseEvent GotParserError(Scale)
    End Sub

    Private Sub Scales_GotTimeout(ByVal Scale As ClassScale, ByVal command As String) Handles Scales.GotTimeout
        RefreshListItem(Scale, _Mode._TimeOut)
        RaiseEvent GotTimeout(Scale, command)
    End Sub


    ''' <summary>
    ''' Listener state changes are only forwarded. The listener column is written by the menu
    ''' handlers, not here.
    ''' </summary>
    Private Sub Scales_ListenerOffLine(ByVal Scale As ClassScale) Handles Scales.ListenerOffLine
        RaiseEvent GotListenerOffLine(Scale)
    End Sub

    Private Sub Scales_ListenerOnLine(ByVal Scale As ClassScale) Handles Scales.ListenerOnLine
        RaiseEvent GotListenerOnLine(Scale)
    End Sub


#End Region

    ''' <summary>
    ''' Runs only when the language module has a selected language. CercaControlli is given this
    ''' control first. The headers and menu texts are then set from keyed lookups, each passing an
    ''' English text as its second argument. Unlike RefreshText, this also titles the touch-screen
    ''' add item.
    ''' </summary>
    Public Sub TranslateAll()
        '5) Inizializza inizializzazioni contenute in UCBilance
        If LanguageInterface.ModuleLanguage.Languages Is Nothing = False Then
            If LanguageInterface.ModuleLanguage.Languages.SelectedLanguage Is Nothing = False Then
                LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.CercaControlli(Me)
                'Column Header
                ColumnHeaderScale.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0002", "Scale")
                ColumnHeaderConnection.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0003", "Connection")
                ColumnHeaderConnectionState.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0004", "State")
                ColumnHeaderListenerState.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0005", "Listen")
                ColumnHeaderData.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0006", "Data")
                ColumnHeaderTime.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0007", "Speed")
                ColumnHeaderAdvanced.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0008", "Advanced")
                'Context Menu
                ToolStripMenuItemAdd.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0058", "Add New scales")
                ToolStripMenuItemAddTS.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0059", "Add new touch screen")
                ToolStripMenuItemConfigure.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0060", "configure")
                ToolStripMenuItemDelete.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0061", "Delete")
                ToolStripMenuItemConnect.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0062", "Connect")
                ToolStripMenuItemDisconnect.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0063", "Disconnect")
                StartListenerToolStripMenuItem.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0064", "Start Listen")
                StopListenerToolStripMenuItem.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0065", "Stop Listen")
                ToolStripMenuItemDetails.Text = LanguageInterface.ModuleLanguage.Languages.SelectedLanguage.GetValue("CMM0066", "Details")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The touch-screen add item follows TouchScreenCompatible as it was set before the control
    ''' loaded. A later change shows only through AllowScaleManagement.
    ''' </summary>
    Private Sub UCScales_Load(sender As Object, e As EventArgs) Handles Me.Load
        ToolStripMenuItemAddTS.Visible = _TouchScreenCompatible
    End Sub

    ''' <summary>
    ''' Double-clicking with exactly one row selected configures that row. Otherwise, below the row
    ''' limit, the add item is fired; its handler checks the limit again and gives the host its
    ''' chance to cancel.
    ''' </summary>
    Private Sub ListViewScales_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListViewScales.MouseDoubleClick
        If ListViewScales.SelectedIndices.Count = 1 Then
            ToolStripMenuItemConfigure.PerformClick()
        Else
            If ListViewScales.Items.Count < _MAXScales Then
                ToolStripMenuItemAdd.PerformClick()
            End If
        End If
    End Sub

End Class
