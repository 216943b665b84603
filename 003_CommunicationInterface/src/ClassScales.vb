Imports System.IO
Imports LogFile

''' <summary>
''' The configured scales: loads them from their files and raises, for the control that lists them,
''' the events its scales report.
''' </summary>
Public Class ClassScales
    Inherits List(Of ClassScale)

#Region " Events "
    ''' <summary>
    ''' Scale is passed ByRef, so a handler may swap in another scale or set it to Nothing.
    ''' LoadScale then adds the replacement, or nothing.
    ''' </summary>
    Public Event GotNewScale(ByRef Scale As ClassScale, ByVal ConfigurationFileName As String)
    ''' <summary>
    ''' The Scale* methods at the end of the class are the only places these events are raised.
    ''' </summary>
    Public Event GotScaleData(ByVal Item As ClassScale, ByVal CommandName As String, ByVal Value As String, ByVal XMLValueArray() As String, ByVal Parser As ClassParser)
    Public Event GotConnection(ByVal Scale As ClassScale)
    Public Event GotConnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String)
    Public Event GotDisconnection(ByVal Scale As ClassScale)
    Public Event GotDisconnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String)
    Public Event GotNoAnswer(ByVal Scale As ClassScale)
    Public Event GotParser(ByVal Scale As ClassScale)
    Public Event GotParserError(ByVal Scale As ClassScale)
    Public Event GotTimeout(ByVal Scale As ClassScale, ByVal command As String)
    Public Event ListenerOffLine(ByVal Scale As ClassScale)
    Public Event ListenerOnLine(ByVal Scale As ClassScale)
#End Region

#Region " Variables "
    ''' <summary>
    ''' The load message starts as "", which means no log line. The other texts start as Nothing,
    ''' meaning "not set", so SetText leaves the scale's own text in place.
    ''' </summary>
    Private _Text_LoadMessage As String = String.Empty
    Private _Text_ConnectionScaleMessage As String = Nothing
    Private _Text_DisconnectionScaleMessage As String = Nothing
    Private _Text_OnLineScaleMessage As String = Nothing
    Private _Text_OffLineScaleMessage As String = Nothing
    Private _Text_AlreadyDisconnectedScaleMessage As String = Nothing
    Private _Text_ObjectNothingMessage As String = Nothing
    Private _Text_NotConnectedToScale As String = Nothing
#End Region

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' This setter does not call SetTextAll: only LoadScale uses the load message, and it is never
    ''' handed to scales.
    ''' </summary>
    Public WriteOnly Property Text_LoadMessage As String
        Set(ByVal value As String)
            _Text_LoadMessage = value
        End Set
    End Property
    ''' <summary>
    ''' Each text setter pushes the new text at once to every scale already held, and scales loaded
    ''' later get it through SetText in LoadScale, so setting texts before or after loading ends the
    ''' same. Setting Nothing does not reset the scales, because SetText skips Nothing.
    ''' </summary>
    Public WriteOnly Property Text_ConnectionScaleMessage As String
        Set(ByVal value As String)
            _Text_ConnectionScaleMessage = value
            SetTextAll()
        End Set
    End Property
    Public WriteOnly Property Text_DisconnectionScaleMessage As String
        Set(ByVal value As String)
            _Text_DisconnectionScaleMessage = value
            SetTextAll()
        End Set
    End Property
    Public WriteOnly Property Text_OnLineScaleMessage As String
        Set(ByVal value As String)
            _Text_OnLineScaleMessage = value
            SetTextAll()
        End Set
    End Property
    Public WriteOnly Property Text_OffLineScaleMessage As String
        Set(ByVal value As String)
            _Text_OffLineScaleMessage = value
            SetTextAll()
        End Set
    End Property
    Public WriteOnly Property Text_AlreadyDisconnectedScaleMessage As String
        Set(ByVal value As String)
            _Text_AlreadyDisconnectedScaleMessage = value
            SetTextAll()
        End Set
    End Property
    Public WriteOnly Property Text_ObjectNothingMessage As String
        Set(ByVal value As String)
            _Text_ObjectNothingMessage = value
            SetTextAll()
        End Set
    End Property
    Public WriteOnly Property Text_NotConnectedToScale As String
        Set(ByVal value As String)
            _Text_NotConnectedToScale = value
            SetTextAll()
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Loads every scale configuration file (*.xml) of the Scales folder, in name order, up to
    ''' MaxScales, and adds each scale to the collection.
    ''' </summary>
    ''' <param name="RaiseNewScaleEvent">Raises GotNewScale for each scale loaded.</param>
    ''' <param name="MaxScales">Maximum number of scales to load.</param>
    Public Sub LoadAllScales(ByVal RaiseNewScaleEvent As Boolean, ByVal MaxScales As Short)
        ' The folder is fixed beside the program's directory and built with backslash separators.
        Dim _Folder As String = My.Application.Info.DirectoryPath & "\Configuration\ComConfig\Scales\"
        Dim _Files() As String = Nothing
        Dim _Loaded As Integer = 0
        Try
            ' A missing folder means no scales and no error.
            If Not Directory.Exists(_Folder) Then Exit Sub
            _Files = Directory.GetFiles(_Folder, "*.xml")
            ' Sorting is ordinal and ignores case, so the load order does not depend on the file
            ' system. Comparison goes character by character: "Scale1.xml", "Scale10.xml",
            ' "Scale2.xml".
            Array.Sort(_Files, StringComparer.OrdinalIgnoreCase)
            For Each _File As String In _Files
                ' Only successful loads use a slot. With MaxScales 2 and files A (unreadable), B,
                ' C and D, B and C are loaded. A MaxScales of 0 or less loads nothing.
                If _Loaded >= MaxScales Then Exit For
                If LoadScale(_File, RaiseNewScaleEvent) IsNot Nothing Then _Loaded += 1
            Next
        Catch ex As Exception
            ' Errors reaching here come mostly from listing the folder, since LoadScale catches
            ' its own. Scales added before the error stay in the collection.
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one scale from its configuration file, hands it this collection's texts and adds it
    ''' to the collection. Returns Nothing when the file does not exist or cannot be read.
    ''' </summary>
    ''' <param name="ConfigurationFileName">Full path of the scale's XML file.</param>
    ''' <param name="RaiseNewScaleEvent">Raises GotNewScale, whose handler may replace the scale.</param>
    Public Function LoadScale(ByVal ConfigurationFileName As String, ByVal RaiseNewScaleEvent As Boolean) As ClassScale
        Dim _Sc As ClassScale = Nothing
        ' The return value starts as Nothing for every path that exits early.
        LoadScale = Nothing
        Try
            If Not File.Exists(ConfigurationFileName) Then Return Nothing
            If _Text_LoadMessage <> "" Then LogFile.LOG_FILE.FileLog(_Text_LoadMessage & " " & ConfigurationFileName)
            _Sc = New ClassScale
            ' The description is set before reading. Because a scale is passed in,
            ' DeSerializeConfig keeps this description and ignores the file's Description element.
            _Sc.Description = ClassScale.GetDescription(ConfigurationFileName)
            ' DeSerializeConfig has already logged the failure. The scale is dropped without being
            ' added or counted.
            If New ClassDeSerConfiguration().DeSerializeConfig(ConfigurationFileName, _Sc) Is Nothing Then Return Nothing
            If RaiseNewScaleEvent Then RaiseEvent GotNewScale(_Sc, ConfigurationFileName)
            ' This check covers a GotNewScale handler that set the scale to Nothing; the method
            ' then returns Nothing.
            If _Sc IsNot Nothing Then
                ' The texts are handed over before Add, because SetTextAll reaches only scales
                ' already in the collection.
                SetText(_Sc)
                ' Collector points the scale back at this collection, whose Scale* methods raise
                ' the events.
                _Sc.Collector = Me
                Me.Add(_Sc)
            End If
            LoadScale = _Sc
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            LoadScale = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Hands this collection's texts to one scale. A text never set leaves the scale's own.
    ''' </summary>
    Private Sub SetText(ByVal Scale As ClassScale)
        If Scale Is Nothing Then Exit Sub
        If _Text_ConnectionScaleMessage IsNot Nothing Then Scale.Text_ConnectionScaleMessage = _Text_ConnectionScaleMessage
        If _Text_DisconnectionScaleMessage IsNot Nothing Then Scale.Text_DisconnectionScaleMessage = _Text_DisconnectionScaleMessage
        If _Text_OnLineScaleMessage IsNot Nothing Then Scale.Text_OnLineScaleMessage = _Text_OnLineScaleMessage
        If _Text_OffLineScaleMessage IsNot Nothing Then Scale.Text_OffLineScaleMessage = _Text_OffLineScaleMessage
        If _Text_AlreadyDisconnectedScaleMessage IsNot Nothing Then Scale.Text_AlreadyDisconnectedScaleMessage = _Text_AlreadyDisconnectedScaleMessage
        If _Text_ObjectNothingMessage IsNot Nothing Then Scale.Text_ObjectNothingMessage = _Text_ObjectNothingMessage
        If _Text_NotConnectedToScale IsNot Nothing Then Scale.Text_NotConnectedToScale = _Text_NotConnectedToScale
    End Sub

    ''' <summary>
    ''' Hands this collection's texts to every scale it holds.
    ''' </summary>
    Private Sub SetTextAll()
        ' The texts are pushed on every text setter call. With no scale loaded the loop does
        ' nothing.
        For Each _Sc As ClassScale In Me
            SetText(_Sc)
        Next
    End Sub
#End Region

#Region " Scale callbacks "
    ''' <summary>
    ''' Each callback only re-raises its event with the same arguments, so handlers get the scale
    ''' that reported.
    ''' </summary>
    Public Sub ScaleConnection(ByVal Scale As ClassScale)
        RaiseEvent GotConnection(Scale)
    End Sub
    Public Sub ScaleConnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String)
        RaiseEvent GotConnectionError(Scale, ErrorMessage)
    End Sub
    Public Sub ScaleDisconnectionError(ByVal Scale As ClassScale, ByVal ErrorMessage As String)
        RaiseEvent GotDisconnectionError(Scale, ErrorMessage)
    End Sub
    Public Sub ScaleDisconnection(ByVal Scale As ClassScale)
        RaiseEvent GotDisconnection(Scale)
    End Sub
    Public Sub ScaleParserError(ByVal Scale As ClassScale)
        RaiseEvent GotParserError(Scale)
    End Sub
    Public Sub ScaleParser(ByVal Scale As ClassScale)
        RaiseEvent GotParser(Scale)
    End Sub
    Public Sub ScaleGotData(ByVal Scale As ClassScale, ByVal Command As String, ByVal Answer As String, ByVal Values() As String, ByVal Parser As ClassParser)
        RaiseEvent GotScaleData(Scale, Command, Answer, Values, Parser)
    End Sub
    Public Sub ScaleNoAnswer(ByVal Scale As ClassScale)
        RaiseEvent GotNoAnswer(Scale)
    End Sub
    Public Sub ScaleTimeout(ByVal Scale As ClassScale, ByVal Command As String)
        RaiseEvent GotTimeout(Scale, Command)
    End Sub
    Public Sub ScaleListenerOffLine(ByVal Scale As ClassScale)
        RaiseEvent ListenerOffLine(Scale)
    End Sub
    Public Sub ScaleListenerOnLine(ByVal Scale As ClassScale)
        RaiseEvent ListenerOnLine(Scale)
    End Sub
#End Region

End Class
