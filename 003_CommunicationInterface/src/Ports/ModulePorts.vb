Namespace Global.Common

    ''' <summary>
    ''' Port helpers shared by all the scales.
    ''' </summary>
    Friend Module ModulePorts

        ''' <summary>
        ''' Releases the turn a scale holds on its shared RS-485 line, so the next scale can send.
        ''' The scale stays on the line: the port's own Disconnect takes it off.
        ''' </summary>
        Friend Sub DisconnectScale(ByVal Port As CommunicationInterface.InterfacePort)
            If TypeOf Port Is CommunicationInterface.Class485Communication Then
                ' The line goes to the next scale, as when this scale's frame times out.
                CType(Port, CommunicationInterface.Class485Communication).ManageTimeout()
            End If
        End Sub

    End Module

End Namespace
