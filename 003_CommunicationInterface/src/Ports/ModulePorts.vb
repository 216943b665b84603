Namespace Global.Common

    ''' <summary>
    ''' Port helpers shared by all the scales.
    ''' </summary>
    Friend Module ModulePorts

        ''' <summary>
        ''' Takes a scale off its shared RS-485 line: it stops taking turns, and the last scale to
        ''' leave closes the line. Other ports own their line alone and are closed by Disconnect.
        ''' </summary>
        Friend Sub DisconnectScale(ByVal Port As CommunicationInterface.InterfacePort)
            If TypeOf Port Is CommunicationInterface.Class485Communication Then
                CType(Port, CommunicationInterface.Class485Communication).LeaveLine()
            End If
        End Sub

    End Module

End Namespace
