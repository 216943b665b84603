/*
 * Serves one named pipe stream asynchronously and reports clients and data through events. Start
 * begins a wait for a client, and its callback completes the connection, raises ClientConnect and
 * starts a loop of 40 KB reads. Each read raises Receive with a copy of the bytes received. On a
 * zero-byte read or a lost connection, the server raises ClientDisconnect, disposes the stream,
 * makes a new one with the same name and waits again, so one client is served at a time.
 */
using System;
using System.ComponentModel;
using System.IO.Pipes;
using System.Text;

namespace Communication
{
	public class PipeServer
	{
		#region Properties

		/// <summary>
		/// ServerId gets a new GUID whenever the stream is recreated, so it changes after every
		/// client disconnect.
		/// </summary>
		public string ServerName { get; private set; } = string.Empty;
		public string ServerId { get; private set; } = string.Empty;

		/// <summary>
		/// Encoding
		/// </summary>
		public Encoding StreamEncoding { get; set; } = Encoding.Default;

		/// <summary>
		/// Only negates the stopping flag, so it is already true after construction, before Start.
		/// </summary>
		public bool isRunning
		{
			get { return !_isStopping; }
		}

		public bool isClientConnected { get; private set; }
		#endregion

		#region Constants
		private const int MAX_BUFFER_IN = 1024 * 40;
		private const int MAX_INSTANCES = 20;

		#endregion

		#region Fields
		private NamedPipeServerStream _pipeServer = null;
		private int _maxInstances = MAX_INSTANCES;
		private byte[] _bufferIN = new byte[0];
		private byte[] _bufferOUT = new byte[0];
		/// <summary>
		/// Starts true and is cleared by CreateServer. Callbacks test it to ignore completions that
		/// arrive after Stop.
		/// </summary>
		private bool _isStopping = true;
		#endregion

		#region Locks

		//Instance to locking
		private readonly object _lockingObject = new object();

		#endregion

		#region Methods
		public PipeServer(string name)
		{
			CreateServer(name, MAX_INSTANCES);
		}

		public PipeServer(string name, Encoding encoder)
		{
			StreamEncoding = encoder;
			CreateServer(name, MAX_INSTANCES);
		}

		public PipeServer(string name, int maxInstances, Encoding encoder)
		{
			StreamEncoding = encoder;
			CreateServer(name, maxInstances);
		}

		private void CreateServer(string name, int maxInstances)
		{
			ServerName = name;
			_maxInstances = maxInstances;
			_pipeServer = new NamedPipeServerStream(
					name,
					PipeDirection.InOut,
					maxInstances,
					PipeTransmissionMode.Byte,
					PipeOptions.Asynchronous);

			this.ServerId = System.Guid.NewGuid().ToString();
			this._isStopping = false;
		}

		private void WaitClient()
		{
			try
			{
				// If Stop closes the stream first, the callback still runs, but the stopping flag
				// makes it skip EndWaitForConnection.
				_pipeServer.BeginWaitForConnection(new AsyncCallback(WaitForConnectionCallBack), null);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Pipe Server -> WaitClient() Exception: " + ex.Message);
			}
		}
		private void WaitForConnectionCallBack(IAsyncResult result)
		{
			if (!_isStopping)
			{
				lock (_lockingObject)
				{
					// Tested again inside the lock because Stop may have set the flag between the
					// first test and taking the lock.
					if (!_isStopping)
					{
						_pipeServer.EndWaitForConnection(result);
						onClientConnect();
						BeginRead();
					}
				}
			}
		}

		/// <summary>
		/// Inicia este NamedPipeServer
		/// </summary>
		public void Start()
		{
			WaitClient();
		}

		/// <summary>
		/// Finaliza este NamedPipeServer
		/// </summary>
		public void Stop()
		{
			_isStopping = true;
			try
			{
				if (_pipeServer.IsConnected)
					_pipeServer.Disconnect();
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Pipe Server -> Stop() Exception: " + ex.Message);
			}
			finally
			{
				// Close and Dispose run even if Disconnect throws, and the stream is unusable
				// afterwards. That is why the read callback calls CreateServer after Stop.
				_pipeServer.Close();
				_pipeServer.Dispose();
			}
		}

		/// <summary>
		/// Starts receiving data.
		/// </summary>
		private void BeginRead()
		{
			try
			{
				_bufferIN = new byte[MAX_BUFFER_IN];
				_pipeServer.BeginRead(_bufferIN, 0, _bufferIN.Length, new AsyncCallback(EndReadCallBack), _pipeServer);
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine("Pipe Server -> BeginRead() Exception: " + ex.Message);
			}
		}
		private void EndReadCallBack(IAsyncResult result)
		{
			// A read ended by Stop is left alone: its stream is disposed and the server stays
			// stopped.
			if (_isStopping)
				return;
			// Reads continue while connected; a zero-byte read (the client closed) or a lost pipe
			// starts the recreate cycle below.
			int bytesRead = _pipeServer.EndRead(result);
			if (bytesRead > 0)
			{
				byte[] ReceivedBuff = new byte[bytesRead];
				// Only bytesRead bytes are copied, so Receive handlers get an exact-length array.
				Array.Copy(_bufferIN, ReceivedBuff, ReceivedBuff.Length);

				//se recebeu algo, manda o evento para ser processado
				this.onReceive(ReceivedBuff);
			}


			if (bytesRead > 0 && _pipeServer.IsConnected)
			{
				BeginRead();
			}
			else
			{
				// The order matters. Stop sets the flag and disposes the stream, CreateServer
				// clears the flag and makes a new stream, and Start waits for the next client.
				onClientDisconnect();
				Stop();
				CreateServer(ServerName, _maxInstances);
				Start();
			}
		}
		/// <summary>
		/// Send a single byte.
		/// </summary>
		/// <param name="b">The byte to send.</param>
		public void SendByte(byte b)
		{
			Send(new byte[] { b });
		}

		/// <summary>
		/// Send a buffer.
		/// </summary>
		/// <param name="buffer">The buffer to send.</param>
		public void Send(byte[] buffer)
		{
			// Writes synchronously and raises Sent only while a client is connected. Otherwise the
			// buffer is dropped without notice.
			if (_pipeServer != null)
			{
				if (_pipeServer.IsConnected)
				{
					_pipeServer.Write(buffer, 0, buffer.Length);
					onSent(buffer);
				}
			}
		}
		#endregion

		#region Events

		public event EventHandler ClientConnect;
		public event EventHandler ClientDisconnect;
		public event EventHandler<StreamEvent> Sent;
		public event EventHandler<StreamEvent> Receive;

		private void onClientConnect()
		{
			isClientConnected = true;
			this.RaiseEventOnUIThread(ClientConnect, new object[] { this, new EventArgs() });
		}
		private void onClientDisconnect()
		{
			isClientConnected = false;
			this.RaiseEventOnUIThread(ClientDisconnect, new object[] { this, new EventArgs() });
		}

		private void onSent(byte[] buffer)
		{
			this.RaiseEventOnUIThread(Sent, new object[] { this, new StreamEvent(buffer) });
		}
		private void onReceive(byte[] buffer)
		{
			this.RaiseEventOnUIThread(Receive, new object[] { this, new StreamEvent(buffer) });
		}

		private void RaiseEventOnUIThread(Delegate theEvent, object[] args)
		{
			if (theEvent == null) return;
			foreach (Delegate handler in theEvent.GetInvocationList())
			{
				// Handlers whose target implements ISynchronizeInvoke, such as a Windows Forms
				// control, are queued with BeginInvoke. Others run synchronously on the pipe
				// thread through DynamicInvoke.
				ISynchronizeInvoke syncer = handler.Target as ISynchronizeInvoke;
				if (syncer == null) handler.DynamicInvoke(args);
				else
				{
					syncer.BeginInvoke(handler, args);
				}
			}
		}
		#endregion

	}
}
