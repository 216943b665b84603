Imports Communication.Enums
Imports Communication.Transmission

''' <summary>
''' A scale reached by UDP datagrams, through the UDP link of Communication.
''' </summary>
Friend Class ClassUDPCommunication
    Inherits InterfacePort

#Region " Variables "
    Private _Address As String = String.Empty
    ''' <summary>
    ''' The port is stored as a Long, and CreateLink narrows it with CInt. A value outside the
    ''' Integer range raises OverflowException there, at connect time.
    ''' </summary>
    Private _Port As Long = 0
#End Region

#Region " Methods "
    Public Sub New(ByVal Address As String, ByVal Port As Long)
        MyBase.New()
        _Address = Address
        _Port = Port
    End Sub

    Public Overrides ReadOnly Property LinkName As String
        Get
            ' Shows the address exactly as configured, before name resolution, so the name stays
            ' the same across reconnects.
            Return "UDP " & _Address & ":" & _Port
        End Get
    End Property

    Protected Overrides Function CreateLink() As TransmissionBase
        ' ResolveAddress runs on every new link, so a host name is looked up again at each connect
        ' and turned into its first IPv4 address.
        Return New TransmissionUDP(New TransmissionParams(ClassTCPCommunication.ResolveAddress(_Address), CInt(_Port), eTransmissionType.UDP))
    End Function
#End Region

End Class
