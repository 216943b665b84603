Imports System.Net
Imports Communication.Enums
Imports Communication.Transmission

''' <summary>
''' A scale on a TCP socket, through the TCP link of Communication. With UseProxy the socket goes
''' to the proxy address and port, which relays to the scale.
''' </summary>
Friend Class ClassTCPCommunication
    Inherits InterfacePort

#Region " Variables "
    Private _Address As String = String.Empty
    Private _Port As String = String.Empty
    Private _UseProxy As Boolean = False
    Private _ProxyAddress As String = String.Empty
    Private _ProxyPort As String = String.Empty
#End Region

#Region " Methods "
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Address As String, ByVal Port As String, ByVal UseProxy As Boolean, ByVal ProxyAddress As String, ByVal ProxyPort As String)
        MyBase.New()
        SetTCPPort(Address, Port, UseProxy, ProxyAddress, ProxyPort)
    End Sub

    ''' <summary>
    ''' The settings take effect at the next Connect.
    ''' </summary>
    Public Sub SetTCPPort(ByVal Address As String, ByVal Port As String, ByVal UseProxy As Boolean, ByVal ProxyAddress As String, ByVal ProxyPort As String)
        _Address = Address
        _Port = Port
        _UseProxy = UseProxy
        _ProxyAddress = ProxyAddress
        _ProxyPort = ProxyPort
    End Sub

    Public Overrides ReadOnly Property LinkName As String
        Get
            If _UseProxy Then
                Return "TCP " & _ProxyAddress & ":" & _ProxyPort
            Else
                Return "TCP " & _Address & ":" & _Port
            End If
        End Get
    End Property

    Protected Overrides Function CreateLink() As TransmissionBase
        If _UseProxy Then
            Return New TransmissionTCP_IP(New TransmissionParams(ResolveAddress(_ProxyAddress), CInt(_ProxyPort), eTransmissionType.TCP_IP))
        Else
            Return New TransmissionTCP_IP(New TransmissionParams(ResolveAddress(_Address), CInt(_Port), eTransmissionType.TCP_IP))
        End If
    End Function

    ''' <summary>
    ''' A host name becomes its first IPv4 address, since the link takes an IP address.
    ''' </summary>
    Friend Shared Function ResolveAddress(ByVal Address As String) As String
        Dim Parsed As IPAddress = Nothing
        If IPAddress.TryParse(Address, Parsed) Then Return Address
        For Each Candidate As IPAddress In Dns.GetHostAddresses(Address)
            If Candidate.AddressFamily = Sockets.AddressFamily.InterNetwork Then Return Candidate.ToString
        Next
        Return Address
    End Function
#End Region

End Class
