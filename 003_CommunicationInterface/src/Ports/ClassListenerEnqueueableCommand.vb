Imports System.Net.Sockets

''' <summary>
''' A command a remote client sent through the listener; the answer goes back to that client.
''' </summary>
Public Class ClassListenerEnqueueableCommand

#Region " Variables "
    ''' <summary>
    ''' The socket of the remote client that sent this command. The answer is written back on this
    ''' same socket.
    ''' </summary>
    Private _Client As Socket = Nothing
    Private _Command As String = String.Empty
    ''' <summary>
    ''' The constructor always overwrites this default.
    ''' </summary>
    Private _WaitAnswer As Boolean = True
    Private _TimeOutTime As Integer = 0
#End Region

#Region " Properties "
    Public ReadOnly Property TimeOutTime As Integer
        Get
            Return _TimeOutTime
        End Get
    End Property

    Public ReadOnly Property WaitAnswer As Boolean
        Get
            Return _WaitAnswer
        End Get
    End Property

    Public ReadOnly Property Command As String
        Get
            Return _Command
        End Get
    End Property

    Public ReadOnly Property Client As Socket
        Get
            Return _Client
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The constructor sets all four values, and the class has no setters, so a queued command
    ''' cannot change after it is created. The class does not implement IEnqueueableCommand and
    ''' keeps the command as text, not bytes.
    ''' </summary>
    Public Sub New(ByVal Client As Socket, ByVal Command As String, ByVal WaitAnswer As Boolean, ByVal TimeOut As Integer)
        _Client = Client
        _Command = Command
        _WaitAnswer = WaitAnswer
        _TimeOutTime = TimeOut
    End Sub

End Class
