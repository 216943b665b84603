Imports System.IO.Ports

''' <summary>
''' One scale, with its own RS-485 address, on a line (serial port, TCP or UDP socket) that it
''' shares with the other scales of the same line. Every scale keeps its own object; the objects of
''' one line share its port.
''' Turn rule: one scale at a time owns the line, from the frame it sends until CompletedAnswer,
''' ManageTimeout or ManageStopWaitingAnswer. While it waits, ChangeFreeze(True) pauses the other
''' scales that send on the line. A frame sent while the line is owned is held and the scale is
''' paused; when the line is released, the next held frame after the releasing scale (in the order
''' the scales joined) goes out and its scale resumes. So scales that poll take turns.
''' </summary>
Friend Class Class485Communication
    Inherits InterfacePort

#Region " Classes "
    ''' <summary>
    ''' A shared line: its port, its scales and the scale that waits for its answer.
    ''' </summary>
    Private Class ClassLine
        Public WithEvents Port As InterfacePort
        Public Members As New List(Of Class485Communication)
        Public Owner As Class485Communication = Nothing

        Public Sub New(ByVal LinePort As InterfacePort)
            Port = LinePort
        End Sub

        ''' <summary>
        ''' Two scales cannot share an address on one line: a new object with the address of a
        ''' member replaces it (ClassScale builds a new port on every connect).
        ''' </summary>
        Public Sub Join(ByVal Member As Class485Communication)
            For Each Other As Class485Communication In Members.ToArray
                If Other IsNot Member AndAlso Other._Address485 = Member._Address485 Then
                    Leave(Other)
                End If
            Next
            If Not Members.Contains(Member) Then
                Members.Add(Member)
            End If
        End Sub

        Public Sub Leave(ByVal Member As Class485Communication)
            Members.Remove(Member)
            Member._Line = Nothing
            Member._Pending = Nothing
            Member._PendingNoAnswer = False
            Member.SetFreeze(False)
            If Owner Is Member Then
                Release(Member)
            End If
        End Sub

        Public Sub Write(ByVal Member As Class485Communication, ByVal Data As Byte())
            Member._HasWritten = True
            ' The owner keeps the line for a frame sent on an answer that ClassScale does not
            ' complete (LANG, RELF, a relayed command).
            If Owner Is Nothing OrElse Owner Is Member Then
                Transmit(Member, Data)
            Else
                Member._Pending = Data
                Member.SetFreeze(True)
            End If
        End Sub

        Private Sub Transmit(ByVal Member As Class485Communication, ByVal Data As Byte())
            Owner = Member
            Member._Pending = Nothing
            For Each Other As Class485Communication In Members.ToArray
                If Other IsNot Member AndAlso Other._HasWritten Then
                    Other.SetFreeze(True)
                End If
            Next
            Member.SetFreeze(False)
            Port.WriteBytes(Data)
            If Member._PendingNoAnswer Then
                Member._PendingNoAnswer = False
                Release(Member)
            End If
        End Sub

        ''' <summary>
        ''' Frees the line if Member owns it and hands it to the next held frame, or resumes all.
        ''' </summary>
        Public Sub Release(ByVal Member As Class485Communication)
            If Owner IsNot Member Then Exit Sub
            Owner = Nothing
            Dim NextMember As Class485Communication = NextPending(Member)
            If NextMember IsNot Nothing Then
                Transmit(NextMember, NextMember._Pending)
            Else
                For Each Other As Class485Communication In Members.ToArray
                    Other.SetFreeze(False)
                Next
            End If
        End Sub

        Private Function NextPending(ByVal After As Class485Communication) As Class485Communication
            Dim Start As Integer = Members.IndexOf(After)
            For i As Integer = 1 To Members.Count
                Dim Candidate As Class485Communication = Members((Start + i + Members.Count) Mod Members.Count)
                If Candidate._Pending IsNot Nothing Then Return Candidate
            Next
            Return Nothing
        End Function

        Private Sub Port_GotConnection(ByVal CommunicationClass As Object) Handles Port.GotConnection
            For Each Member As Class485Communication In Members.ToArray
                Member.RaiseGotConnection()
            Next
        End Sub

        Private Sub Port_GotConnectionError(ByVal CommunicationClass As Object, ByVal ErrorMessage As String) Handles Port.GotConnectionError
            For Each Member As Class485Communication In Members.ToArray
                Member.RaiseGotConnectionError(ErrorMessage)
            Next
        End Sub
    End Class
#End Region

#Region " Events "
    Public Event ChangeFreeze(ByVal Freezed As Boolean)
#End Region

#Region " Variables "
    ''' <summary>
    ''' The open lines by LinkName.
    ''' </summary>
    Private Shared _Lines As New Dictionary(Of String, ClassLine)

    Private _Address485 As String = String.Empty
    ''' <summary>
    ''' The port built from this scale's settings; a line already open under its name is used instead.
    ''' </summary>
    Private _LinePort As InterfacePort = Nothing
    Private _Line As ClassLine = Nothing
    Private _Pending As Byte() = Nothing
    Private _PendingNoAnswer As Boolean = False
    Private _HasWritten As Boolean = False
    Private _Freezed As Boolean = False
#End Region

#Region " Properties "
    Public Overrides ReadOnly Property LinkName As String
        Get
            Return _LinePort.LinkName
        End Get
    End Property

    Public Overrides WriteOnly Property CodePage As Integer
        Set(ByVal value As Integer)
            _LinePort.CodePage = value
            If _Line IsNot Nothing Then
                _Line.Port.CodePage = value
            End If
        End Set
    End Property

    Public Overrides WriteOnly Property WriteTimeOut As Integer
        Set(ByVal value As Integer)
            _LinePort.WriteTimeOut = value
            If _Line IsNot Nothing Then
                _Line.Port.WriteTimeOut = value
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property CommunicationStatus As ClassScale.CommunicationStatus
        Get
            If _Line IsNot Nothing Then
                Return _Line.Port.CommunicationStatus
            Else
                Return ClassScale.CommunicationStatus.Disconnected
            End If
        End Get
    End Property
#End Region

#Region " Methods "
    Public Sub New(ByVal Address485 As String, ByVal PortName As String, ByVal Baudrate As Integer, ByVal Parity As Parity, ByVal DataBits As Integer, ByVal StopBits As StopBits)
        MyBase.New()
        _Address485 = Address485
        _LinePort = New ClassCOMCommunication(PortName, Baudrate, Parity, DataBits, StopBits)
    End Sub

    Public Sub New(ByVal Address485 As String, ByVal Address As String, ByVal Port As String, ByVal UseProxy As Boolean, ByVal ProxyAddress As String, ByVal ProxyPort As String)
        MyBase.New()
        _Address485 = Address485
        _LinePort = New ClassTCPCommunication(Address, Port, UseProxy, ProxyAddress, ProxyPort)
    End Sub

    Public Sub New(ByVal Address485 As String, ByVal Address As String, ByVal Port As Long)
        MyBase.New()
        _Address485 = Address485
        _LinePort = New ClassUDPCommunication(Address, Port)
    End Sub

    ''' <summary>
    ''' Joins the line of this port's name, opening it if it is not open yet.
    ''' </summary>
    Public Overrides Function Connect(ByRef ErrorMessage As String) As Boolean
        Try
            SyncLock _Lines
                Dim Line As ClassLine = Nothing
                If Not _Lines.TryGetValue(_LinePort.LinkName, Line) Then
                    Line = New ClassLine(_LinePort)
                    _Lines.Add(_LinePort.LinkName, Line)
                End If
                If Line.Port.CommunicationStatus <> ClassScale.CommunicationStatus.Connected Then
                    If Not Line.Port.Connect(ErrorMessage) Then
                        If Line.Members.Count = 0 Then
                            _Lines.Remove(_LinePort.LinkName)
                        End If
                        RaiseGotConnectionError(ErrorMessage)
                        Return False
                    End If
                End If
                Line.Join(Me)
                _Line = Line
            End SyncLock
            RaiseGotConnection()
            Return True
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
            ErrorMessage = ex.Message
            RaiseGotConnectionError(ErrorMessage)
            Return False
        End Try
    End Function

    Public Overrides Function Disconnect(ByRef ErrorMessage As String) As Boolean
        LeaveLine()
        RaiseGotDisconnection()
        Return True
    End Function

    ''' <summary>
    ''' Leaves the line; the last scale to leave closes it.
    ''' </summary>
    Friend Sub LeaveLine()
        Try
            SyncLock _Lines
                Dim Line As ClassLine = _Line
                If Line Is Nothing Then Exit Sub
                Line.Leave(Me)
                If Line.Members.Count = 0 Then
                    _Lines.Remove(Line.Port.LinkName)
                    Line.Port.CloseLink()
                End If
            End SyncLock
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the scale that owns the line, or any scale while the line is free, takes what arrived.
    ''' </summary>
    Public Overrides Function Read() As String
        Dim Line As ClassLine = _Line
        If Line Is Nothing Then Return String.Empty
        If Line.Owner Is Nothing OrElse Line.Owner Is Me Then
            Return Line.Port.Read
        End If
        Return String.Empty
    End Function

    Public Overrides Sub WriteBytes(ByVal Data As Byte())
        Try
            If _Line IsNot Nothing Then
                _Line.Write(Me, Data)
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    Public Overrides Sub TryReconnect()
        If _Line IsNot Nothing Then
            _Line.Port.TryReconnect()
        End If
    End Sub

    ''' <summary>
    ''' The answer to this scale's frame is complete: the line goes to the next scale.
    ''' </summary>
    Public Sub CompletedAnswer()
        If _Line IsNot Nothing Then _Line.Release(Me)
    End Sub

    ''' <summary>
    ''' This scale's frame got no answer in time: the line goes to the next scale.
    ''' </summary>
    Public Sub ManageTimeout()
        If _Line IsNot Nothing Then _Line.Release(Me)
    End Sub

    ''' <summary>
    ''' This scale's frame wants no answer: the line is released once the frame has gone out.
    ''' </summary>
    Public Sub ManageStopWaitingAnswer()
        If _Line Is Nothing Then Exit Sub
        If _Line.Owner Is Me Then
            _Line.Release(Me)
        ElseIf _Pending IsNot Nothing Then
            _PendingNoAnswer = True
        End If
    End Sub

    Private Sub SetFreeze(ByVal Freezed As Boolean)
        If _Freezed <> Freezed Then
            _Freezed = Freezed
            RaiseEvent ChangeFreeze(Freezed)
        End If
    End Sub
#End Region

End Class
