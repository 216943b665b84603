/*
 * Holds connection settings for a serial port, a TCP or UDP endpoint, or a named pipe, and Type
 * tells Device which transport to build. Each constructor sets Type and its own group and leaves
 * the rest at their defaults, such as 9600 baud, 8 data bits, no parity and one stop bit.
 */
using Communication.Enums;
using System;
using System.IO.Ports;
using System.Net;

namespace Communication.Transmission
{
    public class TransmissionParams
    {
		public eTransmissionType Type = eTransmissionType.Unknown;

		// Configuração da RS232
		public string COM_Port = string.Empty;
		public int COM_Baudrate = 9600;
		public Parity COM_Parity = Parity.None;
		public int COM_Databits = 8;
		public StopBits COM_Stopbits = StopBits.One;
		public bool USB_Serial = false;
		
		// Configuração da TCP-IP
		public IPAddress Network_Address = IPAddress.None;
		public int Network_Port = 0;
		public bool Network_Server = false;
		public int Network_Send_PacketSize = 1024 * 8;

        //Configuração do PIPEs (comunicação local)
        public string PIPE_Name = string.Empty;
        public bool PIPE_Server = false;


		public TransmissionParams()
        {
        }

		/// <summary>
		/// Construtor de porta serial com as demais configurações default
		/// </summary>
		/// <param name="serialPort"></param>
		public TransmissionParams(string serialPort)
		{
			Type = eTransmissionType.Serial_COM;
			COM_Port = serialPort;
		}
		public TransmissionParams(string serialPort, int baudrate)
		{
			Type = eTransmissionType.Serial_COM;
			COM_Port = serialPort;
			COM_Baudrate = baudrate;
		}
		public TransmissionParams(string serialPort, int baudrate, Parity parity, int databits, StopBits stopbits)
		{
			Type = eTransmissionType.Serial_COM;
			COM_Port = serialPort;
			COM_Baudrate = baudrate;
			COM_Parity = parity;
			COM_Databits = databits;
			COM_Stopbits = stopbits;
		}
		
		/// <summary>
		/// IPAddress.Parse throws FormatException on anything that is not an IP literal, so host
		/// names fail here. Type comes from the caller.
		/// </summary>
		public TransmissionParams(string ipAddress, int port, eTransmissionType type)
		{
			Type = type;
			Network_Address = IPAddress.Parse(ipAddress);
			Network_Port = port;
		}
		/// <summary>
		/// Type is always UDP, and udpServer makes Device build the UDP server transport instead of
		/// the client.
		/// </summary>
		public TransmissionParams(string ipAddress, int port, bool udpServer)
		{
			Type = eTransmissionType.UDP;
			Network_Address = IPAddress.Parse(ipAddress);
			Network_Port = port;
			Network_Server = udpServer;
		}
        public TransmissionParams(string pipeName, bool serverMode)
        {
            Type = eTransmissionType.PIPE;
            PIPE_Name = pipeName;
            PIPE_Server = serverMode;
        }

    }
}
