/*
 * Opens a SerialPort from the COM_ values of Params on Connect and moves bytes over it until
 * Disconnect closes and disposes it. Send runs the message through TransmissionTools.AddTerminator
 * before Write, while SendByte writes its one byte as is. Read passes ReadChunk to
 * TransmissionTools.ReadUntilTerminator, so a reply is built from whatever BytesToRead reports
 * each time WaitData sees data within ReadTimeout. Failures are caught inside each method: open
 * and byte-count errors go to Debug output, transfer errors to LOG_FILE, and callers get false,
 * zero or an empty array.
 */
using System;
using System.IO.Ports;
using System.Text;
using LogFile;

namespace Communication.Transmission
{
	/// <summary>
	/// Serial (RS-232) link on a COM port; sends add the terminator and reads collect bytes until
	/// it arrives or a read times out.
	/// </summary>
	public class TransmissionRS232 : TransmissionBase
	{
		#region Properties
		public override Encoding Encoding { get; set; }
		public override int SendTimeout { get; set; }
		public override int ReadTimeout { get; set; }
		public override byte[] Terminator { get; set; }
		#endregion

		#region Fields
		private SerialPort _port = null;
		#endregion

		#region Methods
		public TransmissionRS232(TransmissionParams parameters) : base(parameters)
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
					// The port takes its settings once, here; Encoding is copied before Open, so
					// changing this link's Encoding later does not reach an open port.
					_port = new SerialPort(Params.COM_Port, Params.COM_Baudrate, Params.COM_Parity, Params.COM_Databits, Params.COM_Stopbits);
					_port.Encoding = this.Encoding;
					_port.Open();
				}
				catch (Exception ex)
				{
					System.Diagnostics.Debug.WriteLine(ex.Message);
					// A failed open leaves _port null, so isConnected reports false and a later
					// Connect tries again from scratch.
					_port = null;
				}
			}
			return isConnected();
		}

		public override void Disconnect()
		{
			if (_port != null)
			{
				try
				{
					_port.Close();
				}
				catch (Exception ex)
				{
					System.Diagnostics.Debug.WriteLine(ex.Message);
				}
				// Dispose and null the port even when Close threw, so the next Connect builds a
				// new SerialPort.
				_port.Dispose();
				_port = null;
			}
		}

		public override bool isConnected()
		{
			return _port != null && _port.IsOpen;
		}

		public override bool SendByte(ref byte b)
		{
			return Write(new byte[] { b });
		}

		public override bool Send(byte[] value)
		{
			// With Terminator {13,10}, "PING" goes out as "PING\r\n"; a message already ending in
			// \r\n is sent unchanged.
			return Write(TransmissionTools.AddTerminator(value, this.Terminator));
		}

		private bool Write(byte[] value)
		{
			bool ret = false;
			if (isConnected())
			{
				try
				{
					// Set on every write, so a changed SendTimeout applies from the next send.
					_port.WriteTimeout = this.SendTimeout;
					_port.Write(value, 0, value.Length);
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
			// WaitData polls AvailableBytes for up to ReadTimeout, so with no data this returns
			// false instead of blocking in ReadByte.
			if (isConnected() && TransmissionTools.WaitData(this))
			{
				try
				{
					b = (byte)_port.ReadByte();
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
					// The buffer is sized from BytesToRead and trimmed to the count Read really
					// returned.
					chunk = new byte[_port.BytesToRead];
					Array.Resize(ref chunk, _port.Read(chunk, 0, chunk.Length));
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
					ret = _port.BytesToRead;
				}
				catch (Exception ex)
				{
					System.Diagnostics.Debug.WriteLine(ex.Message);
				}
			}
			return ret;
		}

		/// <summary>
		/// PARAMS form read back by Device.LoadFileContent, e.g. COM3:9600:None:8:One.
		/// </summary>
		public override string ToString()
		{
			// Port, baud rate, parity, data bits and stop bits joined with colons.
			return string.Format("{0}:{1}:{2}:{3}:{4}", Params.COM_Port, Params.COM_Baudrate, Params.COM_Parity, Params.COM_Databits, Params.COM_Stopbits);
		}
		#endregion
	}
}
