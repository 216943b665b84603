''' <summary>
''' A command the scale sends for itself (VER, LANG, RELF). Its bytes are the command in the
''' scale's encoding; ClassScale adds address, prefix, checksum and suffix.
''' </summary>
Friend Class ClassEnqueueableCommand
    Implements IEnqueueableCommand

#Region " Variables "
    ''' <summary>
    ''' The plain command text, with no framing. GetCommand encodes it at send time with whatever
    ''' encoding the caller passes, so the same command gives different bytes under different code
    ''' pages.
    ''' </summary>
    Private _Command As String = String.Empty
    Private _WaitAnswer As Boolean = True
    Private _TimeOutTime As Integer = 0
    ''' <summary>
    ''' No constructor parameter or setter assigns this field, so WaitAfterCommand is 0 for every
    ''' instance of this class.
    ''' </summary>
    Private _WaitAfterCommand As Integer = 0
#End Region

#Region " Properties "
    Public ReadOnly Property TimeOutTime As Integer Implements IEnqueueableCommand.TimeOutTime
        Get
            Return _TimeOutTime
        End Get
    End Property

    Public ReadOnly Property WaitAfterCommand As Integer Implements IEnqueueableCommand.WaitAfterCommand
        Get
            Return _WaitAfterCommand
        End Get
    End Property

    Public ReadOnly Property WaitAnswer As Boolean Implements IEnqueueableCommand.WaitAnswer
        Get
            Return _WaitAnswer
        End Get
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' TimeOut is in ms, as IEnqueueableCommand describes. WaitAfterCommand is not a parameter and
    ''' stays 0.
    ''' </summary>
    Public Sub New(ByVal Command As String, ByVal WaitAnswer As Boolean, ByVal TimeOut As Integer)
        _Command = Command
        _WaitAnswer = WaitAnswer
        _TimeOutTime = TimeOut
    End Sub

    ''' <summary>
    ''' Decodes the result of GetCommand instead of returning _Command. The string therefore shows
    ''' what the encoded bytes read back as, which can differ from _Command when the encoding lacks
    ''' some of its characters.
    ''' </summary>
    Public Function GetCommandString(ByVal Enc As System.Text.Encoding) As String Implements IEnqueueableCommand.GetCommandString
        Return Enc.GetString(GetCommand(Enc))
    End Function

    ''' <summary>
    ''' Each call encodes the text again. An empty command gives an empty byte array.
    ''' </summary>
    Public Function GetCommand(ByVal Enc As System.Text.Encoding) As Byte() Implements IEnqueueableCommand.GetCommand
        Return Enc.GetBytes(_Command)
    End Function
#End Region

End Class
