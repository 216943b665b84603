using Communication.Enums;
using System;
using System.IO.Pipes;
using System.Text;
using System.Threading;
using System.Diagnostics;
using LogFile;

namespace Communication.Transmission
{
    /// <summary>
    /// Client of a local named pipe; sends add the terminator and reads collect bytes until it
    /// arrives or a read times out.
    /// </summary>
    public class TransmissionPipeClient : TransmissionBase
    {
		#region Properties
		public override Encoding Encoding { get; set; }
		public override int SendTimeout { get; set; }
		public override int ReadTimeout { get; set; }
		public override byte[] Terminator { get; set; }
		#endregion

		#region Fields
		private NamedPipeClientStream _client = null;
		private bool _connected = false;

		private byte[] bufferIN = new byte[0];
		private IAsyncResult pendingRead = null;
		private int readed = 0;
		private bool sent = false;
		#endregion

		#region Methods
		public TransmissionPipeClient(TransmissionParams parameters) : base(parameters)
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
				_client = new NamedPipeClientStream(".", Params.PIPE_Name, PipeDirection.InOut, PipeOptions.Asynchronous);
				pendingRead = null;
				try
				{
					// A connect failure is only logged; the result comes from isConnected below.
					_client.Connect(2000);
				}
				catch (Exception ex)
				{
					Debug.WriteLine(ex.Message);
				}
			}

			return isConnected();
		}

		public override void Disconnect()
		{
			// A client whose server already dropped the pipe is closed as well.
			if (_client != null)
			{
				_client.Close();
				_client.Dispose();
				_client = null;
			}
		}

		public override bool isConnected()
		{
			return _client != null && _client.IsConnected;
		}

		public override bool SendByte(ref byte b)
		{
			if (isConnected())
			{
				try
				{
					_client.WriteByte(b);
					return true;
				}
				catch (Exception ex)
				{
					Debug.WriteLine(ex.Message);
				}
			}
			return false;
		}
		public override bool Send(byte[] value)
		{
			if (isConnected())
			{
				//adiciona o terminador para envio
				//Se tiver finalizador de linha, adiciona na string para ser enviado
				byte[] term = this.Terminator;
				if (term.Length > 0)
				{
					// The terminator is added only when the message does not already end with it,
					// so it is never doubled.
					if (!Common.ArraysEndsWith(ref value, ref term))
					{
						Array.Resize(ref value, value.Length + term.Length);
						Array.Copy(term, 0, value, value.Length - term.Length, term.Length);
					}
				}

				this.sent = false;
				// Writing on its own thread lets SendTimeout bound a blocking write.
				Thread t = new Thread(() => Task_Write(value));
				t.Priority = ThreadPriority.Highest;
				t.Start();

				// Wait for response
				DateTime timeOut = DateTime.Now.AddMilliseconds(this.SendTimeout);
				while (DateTime.Now < timeOut)
				{
					if (this.sent)
					{
						break;
					}
					Thread.Sleep(10);
				}
				// A write still running at the timeout is aborted and the send reports false.
				if (t.IsAlive)
					t.Abort();

				return this.sent;
			}
			return false;
		}

		public override bool ReadByte(ref byte b)
		{
			bool ret = false;
			if (isConnected())
			{
				try
				{
					// ReadByte gives -1 at the end of the stream (the server closed the pipe).
					int value = _client.ReadByte();
					ret = value >= 0;
					if (ret)
						b = (byte)value;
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
			byte[] buffer = new byte[0];

			//Se tiver finalizador de linha, adiciona na string para ser retornado
			byte[] term = this.Terminator;
			if (isConnected())
			{
				// Each pass waits up to ReadTimeout for data; the loop ends when the buffer ends
				// with the terminator or a pass reads nothing, so a partial message may be
				// returned. A pass that times out leaves its read pending, and the next pass
				// waits on that read and its buffer instead of starting another.
				do
				{
					if (pendingRead == null)
					{
						bufferIN = new byte[2048];
						readed = 0;
						pendingRead = _client.BeginRead(bufferIN, 0, bufferIN.Length, new AsyncCallback(Read_callback), null);
					}
					// Wait for response
					DateTime timeOut = DateTime.Now.AddMilliseconds(this.ReadTimeout);
					while (DateTime.Now < timeOut)
					{
						if (this.readed > 0)
						{
							break;
						}
						Thread.Sleep(10);
					}


					if (readed > 0)
					{
						pendingRead = null;
						int size = buffer.Length;
						Array.Resize(ref buffer, size + readed);
						Array.Copy(bufferIN, 0, buffer, size, readed);
					}

					//se retornou completo, retorna do while
					if (Common.ArraysEndsWith(ref buffer, ref term))
					{
						break; //retorna do do...loop
					}
				} while (readed > 0);
			}

			return buffer;
		}
		

		public override int AvailableBytes()
		{
			if (isConnected() && _client.CanRead)
				return 4096;
			else
				return 0;
		}

		public override string ToString()
		{
			return string.Format("PIPE:{0}:client", this.Params.PIPE_Name);
		}
		#endregion

		#region AsyncMethods
		private void Read_callback(IAsyncResult ar)
		{			
			this.readed = 0;
			if (_client != null)
				this.readed = _client.EndRead(ar);
			// Shrinks bufferIN to the bytes received.
			Array.Resize(ref this.bufferIN, readed);
		}
		private void Send_callback(IAsyncResult ar)
		{			
			this._client.EndWrite(ar);
			this.sent = true;
		}

		private void Task_Write(byte[] buffer)
		{
			sent = false;
			try
			{
				_client.Write(buffer, 0, buffer.Length);
				sent = true;
			}
			catch(Exception ex)
			{
				LOG_FILE.FileLog(ex);
				sent = false;
			}
		}

		private void Task_Read(byte[] buffer)
		{
			readed = 0;
			try
			{
				readed = _client.Read(buffer, 0, buffer.Length);
				Array.Resize(ref buffer, readed);
			}
			catch (Exception ex)
			{
				LOG_FILE.FileLog(ex);
				_client.Flush();
				_client.Close();
			}
		}
		#endregion

	}
}
