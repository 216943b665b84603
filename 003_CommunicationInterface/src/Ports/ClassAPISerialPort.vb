Imports System.IO.Ports

''' <summary>
''' The serial port chosen by number ("kernel API" in the configuration): port 3 is COM3. It opens
''' the line through the serial link of Communication like ClassCOMCommunication, so there is one
''' serial layer; the kernel API settings are turned into the System.IO.Ports ones.
''' </summary>
Friend Class ClassAPISerialPort
    Inherits ClassCOMCommunication

#Region " Methods "
    Public Sub New(ByVal Port As Integer, ByVal Baudrate As Integer, ByVal DataBits As Integer, ByVal Parity As Parity, ByVal StopBits As StopBits)
        MyBase.New("COM" & Port, Baudrate, Parity, DataBits, StopBits)
    End Sub

    Public Sub New(ByVal Port As Integer, ByVal Baudrate As Integer, ByVal DataBits As Integer, ByVal Parity As ClassAPIRS232.DataParity, ByVal StopBits As ClassAPIRS232.DataStopBit)
        MyBase.New("COM" & Port, Baudrate, CType(CInt(Parity), IO.Ports.Parity), DataBits, ToStopBits(StopBits))
    End Sub

    Private Shared Function ToStopBits(ByVal StopBit As ClassAPIRS232.DataStopBit) As StopBits
        Select Case StopBit
            Case ClassAPIRS232.DataStopBit.One5StopBits
                Return IO.Ports.StopBits.OnePointFive
            Case ClassAPIRS232.DataStopBit.TwoStopBits
                Return IO.Ports.StopBits.Two
            Case Else
                Return IO.Ports.StopBits.One
        End Select
    End Function
#End Region

End Class
