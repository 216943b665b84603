/*
 * Connects a TcpClient to Network_Address:Network_Port and gives up if the connection is not made
 * within DEFAULT_TIMEOUT_CONNECT. Send adds the terminator and writes the bytes to the client's
 * NetworkStream in pieces from Common.SplitBytes. SendByte writes one byte with no terminator.
 * Read assembles a reply through TransmissionTools.ReadUntilTerminator from chunks sized by
 * Available, each waited for up to ReadTimeout. Exceptions are caught in place: connect and
 * byte-count errors go to Debug output, transfer errors to LOG_FILE, and callers get false, zero
 * or an empty array.
 */
using System;
using System.Net.Sockets;
using System.Text;
using LogFile;

namespace Communication.Transmission
{
	/// <summary>
	/// TCP client link to Network_Address:Network_Port; sends add the terminator and go out in
	/// packets of Network_Send_PacketSize, reads collect bytes until the terminator arrives or a
	/// read times out.
	/// </summary>
	public class TransmissionTCP_IP : TransmissionBase
	{
		#region Properties
		public override Encoding Encoding { get; set; }
		public override int SendTimeout { get; set; }
		public override int ReadTimeout { get; set; }
		public override byte[] Terminator { get; set; }
		#endregion

		#region Fields
		private TcpClient _client = null;
		#endregion

		#region Methods
		public TransmissionTCP_IP(TransmissionParams parameters) : base(parameters)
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
				// A new client is made for each attempt, because a failed attempt closes and drops
				// the previous one.
				_client = new TcpClient();
				try
				{
					// A connect that does not finish within DEFAULT_TIMEOUT_CONNECT fails.
					IAsyncResult ar = _client.BeginConnect(Params.Network_Address, Params.Network_Port, null, null);
					// If the wait runs out, EndConnect is not called, Connected stays false and
					// the Disconnect below closes the client with the attempt still pending.
					if (ar.AsyncWaitHandle.WaitOne(TransmissionBase.DEFAULT_TIMEOUT_CONNECT))
						_client.EndConnect(ar);
				}
				catch (Exception ex)
				{
					System.Diagnostics.Debug.WriteLine(ex.Message);
				}
				// Disconnect also sets _client to null, so isConnected returns false after any
				// failed attempt.
				if (!_client.Connected)
					Disconnect();
			}
			return isConnected();
		}

		public override void Disconnect()
		{
			if (_client != null)
			{
				_client.Close();
				_client = null;
			}
		}

		public override bool isConnected()
		{
			return _client != null && _client.Connected;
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
			if (isConnected())
			{
				try
				{
					NetworkStream stream = _client.GetStream();
					stream.WriteTimeout = this.SendTimeout;
					// Packets are at most Network_Send_PacketSize long; 10 bytes with a size of 4
					// go out as writes of 4, 4 and 2, in order.
					foreach (byte[] packet in Common.SplitBytes(ref value, Params.Network_Send_PacketSize))
						stream.Write(packet, 0, packet.Length);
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
			if (isConnected() && TransmissionTools.WaitData(this))
			{
				try
				{
					b = (byte)_client.GetStream().ReadByte();
					ret = true;
				}
				catch (Exception ex)
				{
					LOG_FILE.FileLog(ex);
				}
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
		/// Bytes waiting after up to ReadTimeout, or none.
		/// </summary>
		private byte[] ReadChunk()
		{
			byte[] chunk = new byte[0];
			if (TransmissionTools.WaitData(this))
			{
				try
				{
					// Available sizes the buffer, and the Resize keeps only the bytes Read
					// returned.
					chunk = new byte[_client.Available];
					Array.Resize(ref chunk, _client.GetStream().Read(chunk, 0, chunk.Length));
				}
				catch (Exception ex)
				{
					LOG_FILE.FileLog(ex);
					chunk = new byte[0];
				}
			}
			return chunk;
		}

		public override int AvailableBytes()
		{
			int ret = 0;
			if (isConnected())
			{
				try
				{
					ret = _client.Available;
				}
				catch (Exception ex)
				{
					System.Diagnostics.Debug.WriteLine(ex.Message);
				}
			}
			return ret;
		}

		/// <summary>
		/// PARAMS form read back by Device.LoadFileContent: TCP-IP:address:port.
		/// </summary>
		public override string ToString()
		{
			// The TCP-IP prefix lets the loaded PARAMS value be told apart from the serial and UDP
			// forms.
			return string.Format("TCP-IP:{0}:{1}", Params.Network_Address, Params.Network_Port);
		}
		#endregion
	}
}
