Imports System.IO.Ports
Imports Communication.Transmission

''' <summary>
''' A scale on a serial line, through the serial link of Communication.
''' </summary>
Friend Class ClassCOMCommunication
    Inherits InterfacePort

#Region " Variables "
    ''' <summary>
    ''' These five fields are the serial settings that CreateLink reads on each connect. A port
    ''' built with the parameterless constructor uses COM1, 9600 baud, no parity, 8 data bits and
    ''' one stop bit until SetComPort replaces them.
    ''' </summary>
    Private _PortName As String = "COM1"
    Private _Baudrate As Integer = 9600
    Private _Parity As Parity = Parity.None
    Private _DataBits As Integer = 8
    Private _StopBits As StopBits = StopBits.One
#End Region

#Region " Methods "
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The parameters come in the order name, baud, parity, data bits, stop bits, which differs
    ''' from ClassAPISerialPort's own order; that class reorders its arguments when it calls this
    ''' constructor.
    ''' </summary>
    Public Sub New(ByVal PortName As String, ByVal Baudrate As Integer, ByVal Parity As Parity, ByVal DataBits As Integer, ByVal StopBits As StopBits)
        MyBase.New()
        SetComPort(PortName, Baudrate, Parity, DataBits, StopBits)
    End Sub

    ''' <summary>
    ''' The settings take effect at the next Connect.
    ''' </summary>
    Public Sub SetComPort(ByVal PortName As String, ByVal Baudrate As Integer, ByVal Parity As Parity, ByVal DataBits As Integer, ByVal StopBits As StopBits)
        ' Only the fields change. A link that is already open keeps its old settings until
        ' CreateLink runs again through Connect or TryReconnect.
        _PortName = PortName
        _Baudrate = Baudrate
        _Parity = Parity
        _DataBits = DataBits
        _StopBits = StopBits
    End Sub

    ''' <summary>
    ''' The bare port name, such as "COM3", with no prefix. Two ports that return the same name
    ''' share one RS-485 line.
    ''' </summary>
    Public Overrides ReadOnly Property LinkName As String
        Get
            Return _PortName
        End Get
    End Property

    ''' <summary>
    ''' OpenLink calls this on every connect, so each connect gets a new serial link built from the
    ''' current fields. OpenLink then sets the terminator, the timeouts and the encoding on it.
    ''' </summary>
    Protected Overrides Function CreateLink() As TransmissionBase
        Return New TransmissionRS232(New TransmissionParams(_PortName, _Baudrate, _Parity, _DataBits, _StopBits))
    End Function
#End Region

End Class
