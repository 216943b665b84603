using System;
using System.Text;

namespace Communication.Transmission
{
    /// <summary>
    /// Common contract for every link: settings, encoding, timeouts in milliseconds and a message
    /// terminator.
    /// </summary>
    public abstract class TransmissionBase
    {
		#region Properties
		public TransmissionParams Params { get; private set; }
		public abstract Encoding Encoding { get; set; }
		public abstract int SendTimeout { get; set; }
		public abstract int ReadTimeout { get; set; }
		public abstract byte[] Terminator { get; set; }
		public string Address_485 { get; set; }
		#endregion

		#region Constants
		public static int DEFAULT_TIMEOUT_CONNECT = 4000;
		public static int DEFAULT_TIMEOUT_SEND = 2000;
		public static int DEFAULT_TIMEOUT_READ = 2000;
		public static byte[] DEFAULT_TERMINATOR = new byte[] { 13, 10 };
		#endregion

		#region Methods

		public TransmissionBase(TransmissionParams param)
		{
			Params = param;
			// Derived constructors run after this, so their own assignments override these
			// defaults.
			Terminator = DEFAULT_TERMINATOR;
			Address_485 = string.Empty;
		}

		/// <summary>
		/// Conecta neste device
		/// </summary>
		/// <returns></returns>
		public abstract bool Connect();

		/// <summary>
		/// Desconecta neste device
		/// </summary>
		public abstract void Disconnect();

		/// <summary>
		/// Retorna se este device está conectado
		/// </summary>
		/// <returns></returns>
		public abstract bool isConnected();

		/// <summary>
		/// Envia um byte ao device
		/// </summary>
		/// <param name="b">Byte a ser enviado</param>
		/// <returns>True caso sucesso</returns>
		public abstract bool SendByte(ref byte b);

		/// <summary>
		/// Envia dados ao device
		/// </summary>
		/// <param name="value">Texto a ser enviado</param>
		/// <returns>True caso sucesso</returns>
		public virtual bool Send(string value)
        {
            // Strings go through the byte overload, so a derived transport adds the terminator in
            // one place.
            return Send(Encoding.GetBytes(value));
        }
        public abstract bool Send(byte[] value);
		public abstract bool ReadByte(ref byte b);


		/// <summary>
		/// Lê uma resposta do device
		/// </summary>
		/// <returns>Byte array com a resposta</returns>
		public abstract byte[] Read();

        public virtual string ReadString()
        {
			string ret = this.Encoding.GetString(this.Read());
            return ret;
        }

		public virtual int AvailableBytes()
		{
			return 0;
		}
        public bool is485()
		{
			// A non-empty Address_485 marks the link as RS-485; the constructor sets it empty so
			// it is never null.
			return this.Address_485.Length > 0;
		}
		public override string ToString()
		{
			// Empty by default; Device.Save writes this as PARAMS, so a transport that keeps the
			// default cannot be reloaded.
			return string.Empty;
		}
		#endregion

	}
}
