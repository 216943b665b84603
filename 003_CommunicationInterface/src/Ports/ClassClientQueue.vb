Imports System.Net.Sockets

''' <summary>
''' The remote clients of a scale's listener, one entry per client socket, with their state.
''' </summary>
Friend Class ClassClientQueue

    ''' <summary>
    ''' The same states as ClassClientInQueue.ClientState.
    ''' </summary>
    Enum State
        Normal
        ReceivedAnswer
        IsWaiting
    End Enum

#Region " Variables "
    Private _ClientQueue As New List(Of ClassClientInQueue)
#End Region

#Region " Properties "
    Public ReadOnly Property ClientQueue As List(Of ClassClientInQueue)
        Get
            Return _ClientQueue
        End Get
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' The client's state; a client not in the queue is Normal.
    ''' </summary>
    Public Function GetFlag(ByVal Client As Socket) As ClassClientInQueue.ClientState
        Dim Item As ClassClientInQueue = Find(Client)
        If Item IsNot Nothing Then
            Return Item.State
        Else
            Return ClassClientInQueue.ClientState.Normal
        End If
    End Function

    ''' <summary>
    ''' Adds the client, or sets the state and last command of a client already there. Clients
    ''' whose socket has closed leave the queue.
    ''' </summary>
    Public Sub AddClient(ByVal Client As Socket, ByVal Command As String, ByVal State As ClassClientQueue.State)
        Try
            _ClientQueue.RemoveAll(Function(Item) Item.Client IsNot Client AndAlso Not IsOpen(Item.Client))
            Dim Found As ClassClientInQueue = Find(Client)
            If Found Is Nothing Then
                _ClientQueue.Add(New ClassClientInQueue(Client, Command, CType(State, ClassClientInQueue.ClientState)))
            Else
                Found.Command = Command
                Found.State = CType(State, ClassClientInQueue.ClientState)
            End If
        Catch ex As Exception
            LogFile.LOG_FILE.FileLog(ex)
        End Try
    End Sub

    Private Function Find(ByVal Client As Socket) As ClassClientInQueue
        Return _ClientQueue.Find(Function(Item) Item.Client Is Client)
    End Function

    Private Shared Function IsOpen(ByVal Client As Socket) As Boolean
        Return Client IsNot Nothing AndAlso Client.Connected
    End Function
#End Region

End Class
