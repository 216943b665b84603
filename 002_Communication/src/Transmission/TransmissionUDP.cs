using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using LogFile;

namespace Communication.Transmission
{
	/// <summary>
	/// UDP client link to Network_Address:Network_Port; sends add the terminator and go out in
	/// datagrams of at most Network_Send_PacketSize, reads collect datagrams until the terminator
	/// arrives or a read times out.
	/// </summary>
	public class TransmissionUDP : TransmissionBase
	{
		#region Properties
		public override Encoding Encoding { get; set; }
		public override int SendTimeout { get; set; }
		public override int ReadTimeout { get; set; }
		public override byte[] Terminator { get; set; }
		#endregion

		#region Fields
		protected UdpClient _udp = null;
		/// <summary>
		/// Where sends go; the server sets it to the peer it last heard from.
		/// </summary>
		protected IPEndPoint _remote = null;
		/// <summary>
		/// Bytes of a received datagram not yet taken by ReadByte.
		/// </summary>
		private byte[] _pending = new byte[0];
		#endregion

		#region Methods
		public TransmissionUDP(TransmissionParams parameters) : base(parameters)
		{
			this.SendTimeout = TransmissionBase.DEFAULT_TIMEOUT_SEND;
			this.ReadTimeout = TransmissionBase.DEFAULT_TIMEOUT_READ;
			this.Encoding = Encoding.ASCII;
			this.Terminator = TransmissionBase.DEFAULT_TERMINATOR;
		}

		public override bool Connect()
		{
			if (!isConnected())
			{
				try
				{
					_udp = CreateClient();
				}
				catch (Exception ex)
				{
					System.Diagnostics.Debug.WriteLine(ex.Message);
					_udp = null;
				}
			}
			return isConnected();
		}

		/// <summary>
		/// A client socket on any local port, sending to the configured address.
		/// </summary>
		protected virtual UdpClient CreateClient()
		{
			_remote = new IPEndPoint(Params.Network_Address, Params.Network_Port);
			return new UdpClient(Params.Network_Address.AddressFamily);
		}

		public override void Disconnect()
		{
			if (_udp != null)
			{
				_udp.Close();
				_udp = null;
			}
			_pending = new byte[0];
		}

		public override bool isConnected()
		{
			return _udp != null;
		}

		public override bool SendByte(ref byte b)
		{
			return Write(new byte[] { b });
		}

		public override bool Send(byte[] value)
		{
			return Write(TransmissionTools.AddTerminator(value, this.Terminator));
		}

		private bool Write(byte[] value)
		{
			bool ret = false;
			if (isConnected() && _remote != null)
			{
				try
				{
					_udp.Client.SendTimeout = this.SendTimeout;
					foreach (byte[] packet in Common.SplitBytes(ref value, Params.Network_Send_PacketSize))
						_udp.Send(packet, packet.Length, _remote);
					ret = true;
				}
				catch (Exception ex)
				{
					LOG_FILE.FileLog(ex);
				}
			}
			return ret;
		}

		public override bool ReadByte(ref byte b)
		{
			bool ret = false;
			if (_pending.Length == 0 && isConnected())
				_pending = ReadChunk();
			if (_pending.Length > 0)
			{
				b = _pending[0];
				Array.Copy(_pending, 1, _pending, 0, _pending.Length - 1);
				Array.Resize(ref _pending, _pending.Length - 1);
				ret = true;
			}
			return ret;
		}

		public override byte[] Read()
		{
			if (!isConnected())
				return new byte[0];
			return TransmissionTools.ReadUntilTerminator(ReadChunk, this.Terminator);
		}

		/// <summary>
		/// Bytes left by ReadByte, else the next datagram received within ReadTimeout, or none.
		/// </summary>
		private byte[] ReadChunk()
		{
			byte[] chunk = _pending;
			_pending = new byte[0];
			if (chunk.Length == 0 && TransmissionTools.WaitData(this))
			{
				try
				{
					IPEndPoint from = new IPEndPoint(IPAddress.Any, 0);
					chunk = _udp.Receive(ref from);
					OnReceivedFrom(from);
				}
				catch (Exception ex)
				{
					LOG_FILE.FileLog(ex);
					chunk = new byte[0];
				}
			}
			return chunk;
		}

		/// <summary>
		/// Called with the sender of each datagram received.
		/// </summary>
		protected virtual void OnReceivedFrom(IPEndPoint from)
		{
		}

		public override int AvailableBytes()
		{
			int ret = _pending.Length;
			if (isConnected())
			{
				try
				{
					ret += _udp.Available;
				}
				catch (Exception ex)
				{
					System.Diagnostics.Debug.WriteLine(ex.Message);
				}
			}
			return ret;
		}

		/// <summary>
		/// PARAMS form read back by Device.LoadFileContent: UDP:address:port.
		/// </summary>
		public override string ToString()
		{
			return string.Format("UDP:{0}:{1}", Params.Network_Address, Params.Network_Port);
		}
		#endregion
	}
}
