Imports System.Text
Imports Communication.Transmission

''' <summary>
''' A port to one scale. ClassScale polls it on its timer: Read returns at once whatever has
''' arrived (ClassScale frames answers itself by prefix, suffix and 485 address), and WriteBytes
''' sends a frame exactly as ClassScale built it. The serial, TCP and UDP ports drive the matching
''' link of Communication with no terminator and no read wait, because a link that waits for its
''' own terminator would block the timer and cut frames that ClassScale must see whole.
''' Answers are read by polling, so the ports do not raise GotAnswer, GotNoAnswer or GotTimeout;
''' ClassScale measures the timeouts itself.
''' </summary>
Friend MustInherit Class InterfacePort

#Region " Events "
    Public Event GotConnection(ByVal CommunicationClass As Object)
    Public Event GotConnectionError(ByVal CommunicationClass As Object, ByVal ErrorMessage As String)
    Public Event GotDisconnection(ByVal CommunicationClass As Object)
    Public Event GotDisconnectionError(ByVal CommunicationClass As Object, ByVal ErrorMessage As String)
    Public Event GotAnswer(ByVal CommunicationClass As Object, ByVal Command As String, ByVal Answer As String)
    Public Event GotNoAnswer()
    Public Event GotTimeout(ByVal CommunicationClass As Object, ByVal Command As String)
#End Region

#Region " Variables "
    Protected _Link As TransmissionBase = Nothing
    ''' <summary>
    ''' Decodes what Read returns. Code pages below 0 fall back to 1252, as in ClassScale.
    ''' </summary>
    Protected _Enc As Encoding = Encoding.GetEncoding(1252)
    Protected _ReadTimeOut As Integer = TransmissionBase.DEFAULT_TIMEOUT_READ
    Protected _WriteTimeOut As Integer = TransmissionBase.DEFAULT_TIMEOUT_SEND
    Protected _ConnectionTimeOut As Integer = TransmissionBase.DEFAULT_TIMEOUT_CONNECT
#End Region

#Region " Properties "
    Public Overridable WriteOnly Property CodePage As Integer
        Set(ByVal value As Integer)
            If value > -1 Then
                _Enc = Encoding.GetEncoding(value)
            Else
                _Enc = Encoding.GetEncoding(1252)
            End If
            If _Link IsNot Nothing Then
                _Link.Encoding = _Enc
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property CommunicationStatus As ClassScale.CommunicationStatus
        Get
            If _Link IsNot Nothing AndAlso _Link.isConnected() Then
                Return ClassScale.CommunicationStatus.Connected
            Else
                Return ClassScale.CommunicationStatus.Disconnected
            End If
        End Get
    End Property

    ''' <summary>
    ''' Kept for the port; Read never waits, so the command timeout is measured by ClassScale.
    ''' </summary>
    Public WriteOnly Property ReadTimeOut As Integer
        Set(ByVal value As Integer)
            _ReadTimeOut = value
        End Set
    End Property

    Public Overridable WriteOnly Property WriteTimeOut As Integer
        Set(ByVal value As Integer)
            _WriteTimeOut = value
            If _Link IsNot Nothing Then
                _Link.SendTimeout = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept for the port; the TCP link of Communication waits TransmissionBase.DEFAULT_TIMEOUT_CONNECT.
    ''' </summary>
    Public WriteOnly Property ConnectionTimeOut As Integer
        Set(ByVal value As Integer)
            _ConnectionTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' The line this port opens, e.g. "COM3" or "TCP 127.0.0.1:4001". Ports with the same name
    ''' share one RS-485 line.
    ''' </summary>
    Public MustOverride ReadOnly Property LinkName As String
#End Region

#Region " Methods "
    ''' <summary>
    ''' Builds the Communication link from the port settings.
    ''' </summary>
    Protected Overridable Function CreateLink() As TransmissionBase
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens a new link: no terminator is added or waited for and a read takes only what is there.
    ''' </summary>
    Protected Function OpenLink() As Boolean
        _Link = CreateLink()
        _Link.Terminator = New Byte() {}
        _Link.ReadTimeout = 0
        _Link.SendTimeout = _WriteTimeOut
        _Link.Encoding = _Enc
        Return _Link.Connect()
    End Function

    Friend Sub CloseLink()
        If _Link IsNot Nothing Then
            _Link.Disconnect()
            _Link = Nothing
        End If
    End Sub

    Public Overridable Function Connect(ByRef ErrorMessage As String) As Boolean
        Try
            If CommunicationStatus = ClassScale.CommunicationStatus.Connected Then Return True
            If OpenLink() Then
                RaiseGotConnection()
                Return True
            Else
                CloseLink()
                ErrorMessage = "Unable to open " & LinkName
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            ErrorMessage = ex.Message
        End Try
        RaiseGotConnectionError(ErrorMessage)
        Return False
    End Function

    Public Overridable Function Disconnect(ByRef ErrorMessage As String) As Boolean
        Try
            CloseLink()
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            ErrorMessage = ex.Message
            _Link = Nothing
            RaiseGotDisconnectionError(ErrorMessage)
            Return False
        End Try
        RaiseGotDisconnection()
        Return True
    End Function

    ''' <summary>
    ''' Whatever has arrived since the last call, or "" at once when nothing has.
    ''' </summary>
    Public Overridable Function Read() As String
        Try
            If _Link IsNot Nothing AndAlso _Link.isConnected() AndAlso _Link.AvailableBytes() > 0 Then
                Return _Enc.GetString(_Link.Read())
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Sends the frame as it is. A lost scale is found by ClassScale's own timeout and silence
    ''' checks, which then reconnect.
    ''' </summary>
    Public Overridable Sub WriteBytes(ByVal Data As Byte())
        Try
            If _Link IsNot Nothing AndAlso _Link.isConnected() Then
                _Link.Send(Data)
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Closes and reopens the link, reporting the connection or the error.
    ''' </summary>
    Public Overridable Sub TryReconnect()
        Try
            CloseLink()
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            _Link = Nothing
        End Try
        Connect("")
    End Sub

    Protected Sub RaiseGotConnection()
        RaiseEvent GotConnection(Me)
    End Sub

    Protected Sub RaiseGotConnectionError(ByVal ErrorMessage As String)
        RaiseEvent GotConnectionError(Me, ErrorMessage)
    End Sub

    Protected Sub RaiseGotDisconnection()
        RaiseEvent GotDisconnection(Me)
    End Sub

    Protected Sub RaiseGotDisconnectionError(ByVal ErrorMessage As String)
        RaiseEvent GotDisconnectionError(Me, ErrorMessage)
    End Sub
#End Region

End Class
