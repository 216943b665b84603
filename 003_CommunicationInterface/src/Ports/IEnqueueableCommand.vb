''' <summary>
''' A command waiting in a scale's queue, sent before the polling command.
''' </summary>
Public Interface IEnqueueableCommand
    ''' <summary>
    ''' How long, in ms, the scale waits for the answer.
    ''' </summary>
    ReadOnly Property TimeOutTime As Integer
    ''' <summary>
    ''' How long, in ms, the next send waits after the answer.
    ''' </summary>
    ReadOnly Property WaitAfterCommand As Integer
    ReadOnly Property WaitAnswer As Boolean
    Function GetCommandString(ByVal Enc As System.Text.Encoding) As String
    Function GetCommand(ByVal Enc As System.Text.Encoding) As Byte()
End Interface
