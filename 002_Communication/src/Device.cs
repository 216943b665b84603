using Communication.Enums;
using Communication.Transmission;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Text;

namespace Communication
{
    /// <summary>
    /// A named device whose transmission is built from parameters or from a key=value settings
    /// file.
    /// </summary>
    public class Device
	{
		#region Properties

		/// <summary>
		/// Arquivo usado para carregar os dados deste device
		/// </summary>
		public string Filepath
		{
			get{return _filepath;}
		}
		public string Name
		{
			get{return _name;}
			// value.ToString() throws on null, so null names, models and firmware are rejected
			// here.
			set { _name = value.ToString(); }
		}
		public string Model
		{
			get { return _model; }
			set { _model = value.ToString(); }
		}

		public string Firmware
		{
			get { return _firmware; }
			set { _firmware = value.ToString(); }
		}

		public TransmissionBase Transmission
		{
			get { return _transmission; }
		}

		public bool isConnected
		{
			// Throws when no transmission was created, e.g. after the parameterless constructor or
			// a file without PARAMS.
			get { return _transmission.isConnected(); }
		}

		public Logs Log
		{
			get { return _log; }
		}
		#endregion

		#region Fields

		private string _filepath = string.Empty;
		private string _name = string.Empty;
		private string _model = string.Empty;
		private string _firmware = string.Empty;
		private TransmissionBase _transmission = null;
		private Logs _log = null;
		#endregion

		#region Methods

		public Device()
		{
		}

		/// <summary>
		/// Construtor parametrizado
		/// </summary>
		/// <param name="name">Nome do device</param>
		/// <param name="parameters">Params</param>
		public Device(string name, TransmissionParams parameters)
		{
			_name = name;
			InitializeTransmission(parameters);
			_log = new Logs(_name + ".log");
		}

		/// <summary>
		/// Construtor parametrizado
		/// </summary>
		/// <param name="filepath">Arquivo em que este device será carregado</param>
		public Device(string filepath)
		{
			// This constructor creates no log, so Log stays null for devices loaded from a file.
			Load(filepath);
		}

		/// <summary>
		/// Inicializa as configurações deste device
		/// </summary>
		public void InitializeTransmission(TransmissionParams parameters)
		{
			// An unknown type leaves _transmission unchanged, which may be null.
			switch (parameters.Type)
			{
				case eTransmissionType.Serial_COM:
					_transmission = new TransmissionRS232(parameters);
					break;
				case eTransmissionType.TCP_IP:
					_transmission = new TransmissionTCP_IP(parameters);
					break;
				case eTransmissionType.UDP:
					if (parameters.Network_Server)
						_transmission = new TransmissionUDP_Server(parameters);
					else
						_transmission = new TransmissionUDP(parameters);
					break;
				case eTransmissionType.PIPE:
					_transmission = new TransmissionPipeClient(parameters);
					break;
			}
		}

		/// <summary>
		/// Conecta este device
		/// </summary>
		/// <returns>True caso sucesso</returns>
		public bool Connect()
		{
			return _transmission.Connect();
		}

		/// <summary>
		/// Desconecta este device
		/// </summary>

		public void Disconnect()
		{
			_transmission.Disconnect();
		}

		/// <summary>
		/// Envia valor para este device
		/// </summary>
		/// <param name="value">Valor a ser enviado</param>
		/// <returns>True caso sucesso</returns>
		public bool Send(byte[] value)
		{
			return Transmission.Send(value);
		}

		/// <summary>
		/// Envia valor para este device
		/// </summary>
		/// <param name="value">Valor a ser enviado</param>
		/// <returns>True caso sucesso</returns>
		public bool Send(string value)
		{
			return Transmission.Send(value);
		}

		/// <summary>
		/// Lê o valor atual deste device
		/// </summary>
		/// <returns>Valor lido</returns>
		public byte[] Read()
		{
			return Transmission.Read();
		}

		public virtual string ReadString()
		{
			return Transmission.ReadString();
		}

		/// <summary>
		/// Retorna o terminador da conexão no formato "[13][10]"
		/// </summary>
		/// <returns></returns>
		public string getTerminatorString()
		{
			string st = string.Empty;
			foreach (byte b in _transmission.Terminator)
			{
				// Each terminator byte is written as its decimal value in brackets; {13,10} gives
				// "[13][10]", the form the TERMINATOR key reads back.
				st += string.Format("[{0}]", b);
			}
			return st;
		}

		/// <summary>
		/// Retorna o terminador da conexão no formato ASCII codificado
		/// </summary>
		/// <returns></returns>
		public string getTerminator()
		{
			return Transmission.Encoding.GetString(Transmission.Terminator);
		}
		

		/// <summary>
		/// Carrega os dados deste device a partir de um arquivo
		/// </summary>
		/// <param name="filepath"></param>
		/// <returns></returns>
		public bool Load(string filepath)
		{
			_filepath = filepath;
			return Load();
		}

		public bool Load()
		{
			bool ret = false;
			if (File.Exists(_filepath))
			{
				using (FileStream fs = new FileStream(_filepath, FileMode.Open, FileAccess.Read))
				{
					using (StreamReader sr = new StreamReader(fs))
					{
						// Lines are split on CR and on LF, so files with either line end load;
						// the empty pieces between CR and LF hold no '=' and are skipped.
						string[] lines = sr.ReadToEnd().Split('\r', '\n');
						ret = LoadFileContent(ref lines);
						sr.Close();
					}
					fs.Close();
				}
			}
			return ret;
		}

		/// <summary>
		/// Keys are matched case-insensitively and unknown keys are ignored. PARAMS must come
		/// before the timeout, terminator, 485 and encoding keys, since those apply only to an
		/// existing transmission. Any parse error stops reading and returns false, keeping values
		/// set so far.
		/// </summary>
		private bool LoadFileContent(ref string[] lines)
		{
			bool ret = true;
			try
			{
				foreach (string line in lines)
				{
					if (line.Contains("="))
					{
						// Splits on the first '=', so values may themselves contain '='.
						string campo = line.Substring(0, line.IndexOf("=")).Trim();
						string valor = line.Substring(line.IndexOf("=") + 1).Trim();

						switch (campo.ToUpper())
						{
							case "NAME":
								_name = valor;
								break;
							case "MODEL":
								_model = valor;
								break;
							case "FIRMWARE":
								_firmware = valor;
								break;
							case "PARAMS":
								TransmissionParams parameters = null;
								string[] pValues = valor.Split(':');
								// Serial form is port:baud:parity:databits:stopbits, e.g.
								// COM3:9600:None:8:One; parity and stop bits are parsed by enum
								// name, ignoring case.
								if (valor.StartsWith("COM"))
								{
									Parity par = (Parity)Enum.Parse(typeof(Parity), pValues[2], true);
									StopBits stop = (StopBits)Enum.Parse(typeof(StopBits), pValues[4], true);
									parameters = new TransmissionParams(pValues[0], Convert.ToInt32(pValues[1]), par, Convert.ToInt32(pValues[3]), stop);
								}
								else if (valor.StartsWith("TCP-IP"))
								{
									parameters = new TransmissionParams(pValues[1], Convert.ToInt32(pValues[2]), eTransmissionType.TCP_IP);
								}
								else if (valor.StartsWith("UDP"))
								{
									// Any value containing "server" selects UDP server mode,
									// wherever it appears.
									bool server = valor.Contains("server");
									parameters = new TransmissionParams(pValues[1], Convert.ToInt32(pValues[2]), server);
								}
								else if (valor.StartsWith("PIPE"))
								{
									// PIPE form is PIPE:name:client or PIPE:name:server.
									bool server = pValues[2].ToLower() == "server";
									parameters = new TransmissionParams(pValues[1], server);
								}
								else
								{
									parameters = new TransmissionParams();
								}
								this.InitializeTransmission(parameters);
								break;
							case "TIMEOUT_RX":
								if (_transmission != null)
									_transmission.ReadTimeout = Convert.ToInt32(valor);
								break;
							case "TIMEOUT_TX":
								if (_transmission != null)
									_transmission.SendTimeout = Convert.ToInt32(valor);
								break;
							case "TERMINATOR":
								if (_transmission != null)
								{
									List<byte> term = new List<byte>();
									// Every run of digits becomes one byte; "[13][10]" gives
									// {13,10}. Values over 255 are truncated by the byte cast.
									System.Text.RegularExpressions.MatchCollection digits = System.Text.RegularExpressions.Regex.Matches(valor, @"\d{1,}");
									foreach (System.Text.RegularExpressions.Match match in digits)
									{
										term.Add((byte)Convert.ToInt32(match.Value));
									}
									_transmission.Terminator = term.ToArray();
								}
								break;
							case "ADDRESS_485":
								if (_transmission != null)
									_transmission.Address_485 = valor;
								break;
							case "ENCODING":
								if (_transmission != null)
									_transmission.Encoding = Encoding.GetEncoding(valor);
								break;
						}
					}
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.Message);
				ret = false;
			}
			return ret;
		}

		/// <summary>
		/// Salva esta configuração no arquivo
		/// </summary>
		/// <param name="filepath">Arquivo em que estas configurações serão salvas</param>
		/// <returns></returns>
		public bool Save(string filepath)
		{
			_filepath = filepath;
			return Save();
		}

		/// <summary>
		/// Salva esta configuração no arquivo
		/// </summary>
		/// <returns></returns>
		public bool Save()
		{
			bool ret = false;
			StringBuilder sb = new StringBuilder();
			sb.AppendFormat("NAME={0}\r\n", _name);
			sb.AppendFormat("MODEL={0}\r\n", _model);
			sb.AppendFormat("FIRMWARE={0}\r\n", _firmware);
			// PARAMS comes from the transmission's ToString, so only transports that format their
			// settings round-trip through Load. A device without a transmission saves only its
			// name, model and firmware, as Load reads a file without PARAMS.
			if (_transmission != null)
			{
				sb.AppendFormat("PARAMS={0}\r\n", _transmission.ToString());
				sb.AppendFormat("ADDRESS_485={0}\r\n", _transmission.Address_485);
				sb.AppendFormat("TIMEOUT_RX={0}\r\n", _transmission.ReadTimeout);
				sb.AppendFormat("TIMEOUT_TX={0}\r\n", _transmission.SendTimeout);
				sb.AppendFormat("TERMINATOR={0}\r\n", getTerminatorString());
				sb.AppendFormat("ENCODING={0}\r\n", _transmission.Encoding.WebName);
			}
			try
			{
				File.WriteAllText(_filepath, sb.ToString());
				ret = true;
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.Message);
			}
			return ret;
		}

		#endregion

	}
}
