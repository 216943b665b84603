Imports System.Net.Sockets

''' <summary>
''' A remote client of the listener and where it stands with UPDATE: Normal (the next UPDATE is
''' answered at once), ReceivedAnswer (answered, waiting for a fresh reading), IsWaiting (will get
''' the next reading).
''' </summary>
Friend Class ClassClientInQueue

    Enum ClientState
        Normal
        ReceivedAnswer
        IsWaiting
    End Enum

#Region " Variables "
    Private _Client As Socket = Nothing
    Private _Command As String = String.Empty
    Private _State As ClientState = ClientState.Normal
#End Region

#Region " Properties "
    Public ReadOnly Property Client As Socket
        Get
            Return _Client
        End Get
    End Property

    Public Property Command As String
        Get
            Return _Command
        End Get
        Set(ByVal value As String)
            _Command = value
        End Set
    End Property

    Public Property State As ClientState
        Get
            Return _State
        End Get
        Set(ByVal value As ClientState)
            _State = value
        End Set
    End Property
#End Region

    Public Sub New(ByVal Client As Socket, ByVal Command As String, ByVal State As ClientState)
        _Client = Client
        _Command = Command
        _State = State
    End Sub

End Class
