' Parser definition format (one plain XML file per scale type, Configuration\ComConfig\Parsers\<ScaleType>.xml;
' expert mode reads the same format from the file it names):
'
'   <Parser ScaleType="SIM100" FirmwareVersion="">
'     <Command Name="READ" Length="18" Display="{Weight} {Unit}" TouchScreenDisplay="{Weight}">
'       <Parameter Name="Status" Start="0" Length="2" Values="ST|US" />
'       <Parameter Name="Weight" Start="6" Length="9" Numeric="True" />
'     </Command>
'   </Parser>
'
' - Command Name is the command sent to the scale; Length is the length of its answer without the 485
'   address, the prefix, the checksum and the suffix (-1: any length).
' - Parameter: Start (0-based) and Length (-1: up to the end) of the field in the answer; its value is the
'   trimmed text there ("" past the end). Optional checks: Values (allowed values, '|'-separated) and
'   Numeric="True" (the field must be a number).
' - Display: the display value, "{Name}" replaced by that parameter's value and "{ScaleType}" by the scale
'   type; without it the display value is the trimmed answer. TouchScreenDisplay (optional) replaces it when
'   the scale is a touch screen.
' - Load(VER answer) takes ScaleType and FirmwareVersion from the answer "VER,<ScaleType>,<FirmwareVersion>"
'   (any text before VER, such as a 485 address, is skipped; ',' or blanks separate the fields); LoadExpertMode
'   takes them from the attributes of Parser.

''' <summary>
''' Reads a scale type's answers: the commands it knows, the length of each answer and its parameters.
''' </summary>
Public Class ClassParser

#Region " Fields "

    Private _CommandsList As New List(Of ClassCommand)
    Private _ScaleType As String = String.Empty
    Private _FirmwareVersion As String = String.Empty

#End Region

#Region " Properties "

    ''' <summary>
    ''' The commands of the definition, in file order.
    ''' </summary>
    Public ReadOnly Property CommandsList As List(Of ClassCommand)
        Get
            Return _CommandsList
        End Get
    End Property

    ''' <summary>
    ''' Scale type, from the VER answer (or from the definition in expert mode).
    ''' </summary>
    Public ReadOnly Property ScaleType As String
        Get
            Return _ScaleType
        End Get
    End Property

    ''' <summary>
    ''' Firmware version, from the VER answer (or from the definition in expert mode).
    ''' </summary>
    Public ReadOnly Property FirmwareVersion As String
        Get
            Return _FirmwareVersion
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Builds the parser for the scale that gave this VER answer, from
    ''' Configuration\ComConfig\Parsers\ScaleType.xml. Returns Nothing when the answer names no type or
    ''' the type has no readable definition.
    ''' </summary>
    Public Shared Function Load(ByVal Version As String) As ClassParser
        Dim Parser As ClassParser = Nothing
        Try
            If String.IsNullOrEmpty(Version) OrElse Version.IndexOf("VER") = -1 Then Return Nothing

            Dim Fields() As String = Version.Substring(Version.IndexOf("VER") + 3).Split(New Char() {","c, " "c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            If Fields.Length = 0 Then Return Nothing

            Dim FileName As String = My.Application.Info.DirectoryPath & "\Configuration\ComConfig\Parsers\" & Fields(0) & ".xml"
            Parser = ReadDefinition(FileName)
            If Parser IsNot Nothing Then
                Parser._ScaleType = Fields(0)
                If Fields.Length > 1 Then
                    Parser._FirmwareVersion = Fields(1)
                End If
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            Parser = Nothing
        End Try
        Return Parser
    End Function

    ''' <summary>
    ''' Builds the parser from the given definition file (expert mode). Returns Nothing when it cannot be read.
    ''' </summary>
    Public Shared Function LoadExpertMode(ByVal XMLFile As String) As ClassParser
        Dim Parser As ClassParser = Nothing
        Try
            Parser = ReadDefinition(XMLFile)
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            Parser = Nothing
        End Try
        Return Parser
    End Function

    Private Shared Function ReadDefinition(ByVal XMLFile As String) As ClassParser
        Dim Parser As New ClassParser
        Dim Document As New System.Xml.XmlDocument

        If String.IsNullOrEmpty(XMLFile) OrElse Not IO.File.Exists(XMLFile) Then Return Nothing

        Using Stream As IO.FileStream = IO.File.OpenRead(XMLFile)
            Document.Load(Stream)
        End Using
        Dim Root As System.Xml.XmlElement = Document.DocumentElement
        If Root Is Nothing OrElse Root.Name <> "Parser" Then Return Nothing

        Parser._ScaleType = Root.GetAttribute("ScaleType")
        Parser._FirmwareVersion = Root.GetAttribute("FirmwareVersion")

        For Each CommandNode As System.Xml.XmlElement In Root.GetElementsByTagName("Command")
            Dim Command As New ClassCommand(CommandNode.GetAttribute("Name"),
                                           If(CommandNode.HasAttribute("Length"), CInt(CommandNode.GetAttribute("Length")), -1),
                                           CommandNode.GetAttribute("Display"),
                                           CommandNode.GetAttribute("TouchScreenDisplay"))
            For Each ParameterNode As System.Xml.XmlElement In CommandNode.GetElementsByTagName("Parameter")
                Command.ParametersList.Add(New ClassParameter(ParameterNode.GetAttribute("Name"),
                                                              CInt(ParameterNode.GetAttribute("Start")),
                                                              If(ParameterNode.HasAttribute("Length"), CInt(ParameterNode.GetAttribute("Length")), -1),
                                                              ParameterNode.GetAttribute("Values"),
                                                              String.Equals(ParameterNode.GetAttribute("Numeric"), "True", StringComparison.OrdinalIgnoreCase)))
            Next
            Parser._CommandsList.Add(Command)
        Next
        Return Parser
    End Function

    ''' <summary>
    ''' Clears the answer, the display value and the parameter values of every command.
    ''' </summary>
    Public Sub InitializeDisplay()
        For Each Command As ClassCommand In _CommandsList
            Command.Clear()
        Next
    End Sub

    ''' <summary>
    ''' The first command with this name whose answer length is CommandLenght; -1 (given or defined) matches
    ''' any length. Nothing when there is none.
    ''' </summary>
    Public Function GetCommand(ByVal CommandName As String, ByVal CommandLenght As Integer) As ClassCommand
        For Each Command As ClassCommand In _CommandsList
            If Command.CommandName = CommandName Then
                If CommandLenght = -1 Or Command.CommandLenght = -1 Or Command.CommandLenght = CommandLenght Then
                    Return Command
                End If
            End If
        Next
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' A command of the scale and its last parsed answer.
    ''' </summary>
    Public Class ClassCommand

#Region " Fields "

        Private _CommandName As String = String.Empty
        Private _CommandLenght As Integer = -1
        Private _Display As String = String.Empty
        Private _TouchScreenDisplay As String = String.Empty
        Private _Answer As String = String.Empty
        Private _DisplayValue As String = String.Empty
        Private _IsTouchScreen As Boolean = False
        Private _ParametersList As New List(Of ClassParameter)

#End Region

        Friend Sub New(ByVal CommandName As String, ByVal CommandLenght As Integer, ByVal Display As String, ByVal TouchScreenDisplay As String)
            _CommandName = CommandName
            _CommandLenght = CommandLenght
            _Display = Display
            _TouchScreenDisplay = TouchScreenDisplay
        End Sub

#Region " Properties "

        Public ReadOnly Property CommandName As String
            Get
                Return _CommandName
            End Get
        End Property

        ''' <summary>
        ''' Length of the answer without 485 address, prefix, checksum and suffix; -1 for any length.
        ''' </summary>
        Public ReadOnly Property CommandLenght As Integer
            Get
                Return _CommandLenght
            End Get
        End Property

        ''' <summary>
        ''' The last answer parsed.
        ''' </summary>
        Public ReadOnly Property Answer As String
            Get
                Return _Answer
            End Get
        End Property

        ''' <summary>
        ''' The last answer as it is shown.
        ''' </summary>
        Public ReadOnly Property DisplayValue As String
            Get
                Return _DisplayValue
            End Get
        End Property

        Public ReadOnly Property ParametersList As List(Of ClassParameter)
            Get
                Return _ParametersList
            End Get
        End Property

        ''' <summary>
        ''' When set, the display value follows TouchScreenDisplay where the definition gives one.
        ''' </summary>
        Public Property IsTouchScreen As Boolean
            Get
                Return _IsTouchScreen
            End Get
            Set(value As Boolean)
                _IsTouchScreen = value
            End Set
        End Property

#End Region

#Region " Methods "

        Friend Sub Clear()
            _Answer = String.Empty
            _DisplayValue = String.Empty
            For Each Parameter As ClassParameter In _ParametersList
                Parameter.Value = String.Empty
            Next
        End Sub

        ''' <summary>
        ''' Takes the parameter values from the answer and builds the display value. Invalid is set when the
        ''' answer does not fit the definition (see ValidateAnswer); the values are taken all the same.
        ''' </summary>
        Public Sub ParseAnswer(ByVal Answer As String, ByRef Invalid As Boolean, ByVal ScaleType As String)
            Try
                If Answer Is Nothing Then Answer = String.Empty
                _Answer = Answer
                For Each Parameter As ClassParameter In _ParametersList
                    Parameter.Value = Parameter.Extract(Answer)
                Next
                Invalid = Not ValidateAnswer(Answer)

                Dim Display As String = If(_IsTouchScreen And _TouchScreenDisplay <> "", _TouchScreenDisplay, _Display)
                If Display = "" Then
                    _DisplayValue = Answer.Trim
                Else
                    For Each Parameter As ClassParameter In _ParametersList
                        Display = Display.Replace("{" & Parameter.ParameterName & "}", Parameter.Value)
                    Next
                    _DisplayValue = Display.Replace("{ScaleType}", ScaleType)
                End If
            Catch ex As Exception
                LogFile.LOG_FILE.FileLog(ex)
                Invalid = True
            End Try
        End Sub

        ''' <summary>
        ''' True when the answer has the defined length (unless -1) and every parameter with Values holds
        ''' one of them and every Numeric parameter a number.
        ''' </summary>
        Public Function ValidateAnswer(ByVal Answer As String) As Boolean
            If Answer Is Nothing Then Return False
            If _CommandLenght <> -1 And Answer.Length <> _CommandLenght Then Return False
            For Each Parameter As ClassParameter In _ParametersList
                If Not Parameter.IsValid(Parameter.Extract(Answer)) Then Return False
            Next
            Return True
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A field of an answer, by position.
    ''' </summary>
    Public Class ClassParameter

#Region " Fields "

        Private _ParameterName As String = String.Empty
        Private _Start As Integer = 0
        Private _Length As Integer = -1
        Private _Values() As String = New String() {}
        Private _Numeric As Boolean = False
        Private _Value As String = String.Empty

#End Region

        Friend Sub New(ByVal ParameterName As String, ByVal Start As Integer, ByVal Length As Integer, ByVal Values As String, ByVal Numeric As Boolean)
            _ParameterName = ParameterName
            _Start = Start
            _Length = Length
            If Values <> "" Then
                _Values = Values.Split("|"c)
            End If
            _Numeric = Numeric
        End Sub

#Region " Properties "

        Public ReadOnly Property ParameterName As String
            Get
                Return _ParameterName
            End Get
        End Property

        ''' <summary>
        ''' The value taken from the last answer parsed.
        ''' </summary>
        Public Property Value As String
            Get
                Return _Value
            End Get
            Friend Set(value As String)
                _Value = value
            End Set
        End Property

#End Region

#Region " Methods "

        Friend Function Extract(ByVal Answer As String) As String
            If _Start >= Answer.Length Then Return String.Empty
            If _Length = -1 Or _Start + _Length > Answer.Length Then
                Return Answer.Substring(_Start).Trim
            End If
            Return Answer.Substring(_Start, _Length).Trim
        End Function

        Friend Function IsValid(ByVal FieldValue As String) As Boolean
            If _Values.Length > 0 AndAlso Array.IndexOf(_Values, FieldValue) = -1 Then Return False
            If _Numeric Then
                Dim Number As Double
                Return Double.TryParse(FieldValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Number)
            End If
            Return True
        End Function

#End Region

    End Class

End Class
