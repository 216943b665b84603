// Stand-in for the weighing scale (type SIM100) that ClassScale of CommunicationInterface talks to: it
// answers over TCP, UDP and a serial line (one end of a socat pty pair, see ../serial-pair.sh) the
// commands ClassScale sends.
// Frame in:  [485 address][command prefix]COMMAND[6-digit checksum][command suffix]
// Frame out: [answer prefix][485 address]ANSWER[6-digit checksum][answer suffix]
// The checksum is the sum of the character codes of COMMAND (or ANSWER), six digits ("READ" -> 000284).
// With addresses given, only frames for those addresses are answered, each address being its own scale.
// Answers (computed on each request):
//   VER  -> VER,SIM100,1.02
//   READ -> ST,GS,+0012.345,kg   (ST stable / US moving, gross, weight that changes with time, unit)
//   WREC -> WREC,000001,+0012.345,kg   (stores the current weight as the next record)
//   LANG -> LANG;EN,English,1252;IT,Italiano,1252;PL,Polski,1250;RU,Russkij,1251
//   RELF -> RELF,<release, 12 chars>,<language code>   (the code at characters 18-19)
//   anything else, or a wrong checksum -> ERR
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace ScaleSimulator
{
	public class Simulator
	{
		#region Properties
		public int TcpPort { get; set; } = 0;
		public int UdpPort { get; set; } = 0;
		/// <summary>Path of the simulator's end of a pty pair (e.g. COM31b), or "" for none.</summary>
		public string SerialPath { get; set; } = "";
		/// <summary>RS-485 addresses served (e.g. "01", "02"); empty: frames carry no address.</summary>
		public string[] Addresses { get; set; } = new string[0];
		public bool Checksum { get; set; } = false;
		public string CommandPrefix { get; set; } = "";
		public string CommandSuffix { get; set; } = "\r\n";
		public string AnswerPrefix { get; set; } = "";
		public string AnswerSuffix { get; set; } = "\r\n";
		public string ScaleType { get; set; } = "SIM100";
		public string Firmware { get; set; } = "1.02";
		public string Language { get; set; } = "EN";
		public bool Verbose { get; set; } = false;
		#endregion

		#region Fields
		private static readonly Encoding _enc = Encoding.GetEncoding(28591);
		private volatile bool _running = false;
		private TcpListener _tcpListener = null;
		private UdpClient _udpClient = null;
		private FileStream _serial = null;
		private readonly List<IDisposable> _open = new List<IDisposable>();
		private readonly Dictionary<string, int> _records = new Dictionary<string, int>();
		private readonly DateTime _started = DateTime.Now;
		#endregion

		#region Methods
		public void Start()
		{
			_running = true;
			if (TcpPort > 0)
			{
				_tcpListener = new TcpListener(IPAddress.Any, TcpPort);
				_tcpListener.Start();
				StartThread(AcceptLoop);
			}
			if (UdpPort > 0)
			{
				_udpClient = new UdpClient(UdpPort);
				StartThread(UdpLoop);
			}
			if (!string.IsNullOrEmpty(SerialPath))
			{
				_serial = new FileStream(SerialPath, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
				StartThread(() => StreamLoop(_serial));
			}
		}

		public void Stop()
		{
			_running = false;
			try
			{
				if (_tcpListener != null) _tcpListener.Stop();
				if (_udpClient != null) _udpClient.Close();
				lock (_open)
				{
					foreach (IDisposable item in _open) item.Dispose();
					_open.Clear();
				}
				if (_serial != null) _serial.Dispose();
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.Message);
			}
		}

		private static void StartThread(ThreadStart loop)
		{
			new Thread(loop) { IsBackground = true }.Start();
		}

		private void AcceptLoop()
		{
			try
			{
				while (_running)
				{
					TcpClient client = _tcpListener.AcceptTcpClient();
					lock (_open) _open.Add(client);
					StartThread(() => StreamLoop(client.GetStream()));
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.Message);
			}
		}

		/// <summary>Reads frames from a TCP client or the serial line and writes the answers back.</summary>
		private void StreamLoop(Stream stream)
		{
			StringBuilder buffer = new StringBuilder();
			byte[] data = new byte[4096];
			try
			{
				int count;
				while (_running && (count = stream.Read(data, 0, data.Length)) > 0)
				{
					buffer.Append(_enc.GetString(data, 0, count));
					foreach (string answer in TakeFrames(buffer))
					{
						byte[] bytes = _enc.GetBytes(answer);
						stream.Write(bytes, 0, bytes.Length);
						stream.Flush();
					}
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.Message);
			}
		}

		private void UdpLoop()
		{
			Dictionary<string, StringBuilder> buffers = new Dictionary<string, StringBuilder>();
			try
			{
				while (_running)
				{
					IPEndPoint remote = new IPEndPoint(IPAddress.Any, 0);
					byte[] data = _udpClient.Receive(ref remote);
					if (!buffers.ContainsKey(remote.ToString())) buffers[remote.ToString()] = new StringBuilder();
					StringBuilder buffer = buffers[remote.ToString()];
					buffer.Append(_enc.GetString(data));
					foreach (string answer in TakeFrames(buffer))
					{
						byte[] bytes = _enc.GetBytes(answer);
						_udpClient.Send(bytes, bytes.Length, remote);
					}
				}
			}
			catch (Exception ex)
			{
				System.Diagnostics.Debug.WriteLine(ex.Message);
			}
		}

		/// <summary>Takes the complete frames out of the buffer and returns their answer frames.</summary>
		private List<string> TakeFrames(StringBuilder buffer)
		{
			List<string> answers = new List<string>();
			while (buffer.Length > 0)
			{
				string text = buffer.ToString();
				int end = CommandSuffix == "" ? text.Length : text.IndexOf(CommandSuffix, StringComparison.Ordinal);
				if (end < 0) break;
				buffer.Remove(0, end + CommandSuffix.Length);
				string answer = AnswerFrame(text.Substring(0, end));
				if (Verbose) Console.WriteLine("Rx: " + Visible(text.Substring(0, end)) + "   Tx: " + Visible(answer ?? "(not for this scale)"));
				if (answer != null) answers.Add(answer);
			}
			return answers;
		}

		/// <summary>The answer frame for one command frame, or null when the frame is for another address.</summary>
		public string AnswerFrame(string frame)
		{
			string address = "";
			if (Addresses.Length > 0)
			{
				if (frame.Length < 2 || !Addresses.Contains(frame.Substring(0, 2))) return null;
				address = frame.Substring(0, 2);
				frame = frame.Substring(2);
			}
			if (CommandPrefix != "" && frame.StartsWith(CommandPrefix, StringComparison.Ordinal)) frame = frame.Substring(CommandPrefix.Length);
			string body;
			if (Checksum && (frame.Length < 6 || GetCheck(frame.Substring(0, frame.Length - 6)) != frame.Substring(frame.Length - 6)))
			{
				body = "ERR";
			}
			else
			{
				body = Answer(Checksum ? frame.Substring(0, frame.Length - 6) : frame, address);
			}
			return AnswerPrefix + address + body + (Checksum ? GetCheck(body) : "") + AnswerSuffix;
		}

		private string Answer(string command, string address)
		{
			switch (command)
			{
				case "VER":
					return "VER," + ScaleType + "," + Firmware;
				case "READ":
					return (IsStable(address) ? "ST" : "US") + ",GS," + FormatWeight(Weight(address, DateTime.Now)) + ",kg";
				case "WREC":
					lock (_records)
					{
						_records[address] = (_records.ContainsKey(address) ? _records[address] : 0) + 1;
						return "WREC," + _records[address].ToString("000000") + "," + FormatWeight(Weight(address, DateTime.Now)) + ",kg";
					}
				case "LANG":
					return "LANG;EN,English,1252;IT,Italiano,1252;PL,Polski,1250;RU,Russkij,1251";
				case "RELF":
					return "RELF," + (Firmware + " " + _started.ToString("yyMMdd")).PadRight(12).Substring(0, 12) + "," + Language;
				default:
					return "ERR";
			}
		}

		/// <summary>A load going on and off the platform every 20 s; each address has its own offset; 5 g steps.</summary>
		private double Weight(string address, DateTime time)
		{
			int number;
			int.TryParse(address, out number);
			double seconds = (time - _started).TotalSeconds;
			double weight = 12.5 + number + 7.5 * Math.Sin(2 * Math.PI * seconds / 20.0);
			return Math.Round(weight / 0.005) * 0.005;
		}

		private bool IsStable(string address)
		{
			DateTime now = DateTime.Now;
			return Math.Abs(Weight(address, now) - Weight(address, now.AddMilliseconds(-500))) < 0.2;
		}

		private static string FormatWeight(double weight)
		{
			return weight.ToString("+0000.000;-0000.000", CultureInfo.InvariantCulture);
		}

		/// <summary>Sum of the character codes, six digits, as ClassScale builds it.</summary>
		public static string GetCheck(string text)
		{
			int sum = 0;
			foreach (char c in text) sum += c;
			return sum.ToString("000000");
		}

		private static string Visible(string text)
		{
			return text.Replace("\r", "<CR>").Replace("\n", "<LF>");
		}

		private static string Unescape(string text)
		{
			return text.Replace("\\r", "\r").Replace("\\n", "\n").Replace("\\t", "\t");
		}

		/// <summary>
		/// ScaleSimulator [--tcp PORT] [--udp PORT] [--serial PATH] [--address 01,02] [--checksum]
		///   [--cmd-prefix S] [--cmd-suffix S] [--ans-prefix S] [--ans-suffix S] [--type T] [--firmware F] [--language L]
		/// Prefixes/suffixes take \r \n \t; suffixes default to \r\n. Runs until killed.
		/// </summary>
		public static int Main(string[] args)
		{
			Simulator simulator = new Simulator { Verbose = true };
			try
			{
				for (int i = 0; i < args.Length; i++)
				{
					string value = i + 1 < args.Length ? args[i + 1] : "";
					switch (args[i])
					{
						case "--tcp": simulator.TcpPort = int.Parse(value); i++; break;
						case "--udp": simulator.UdpPort = int.Parse(value); i++; break;
						case "--serial": simulator.SerialPath = value; i++; break;
						case "--address": simulator.Addresses = value.Split(','); i++; break;
						case "--checksum": simulator.Checksum = true; break;
						case "--cmd-prefix": simulator.CommandPrefix = Unescape(value); i++; break;
						case "--cmd-suffix": simulator.CommandSuffix = Unescape(value); i++; break;
						case "--ans-prefix": simulator.AnswerPrefix = Unescape(value); i++; break;
						case "--ans-suffix": simulator.AnswerSuffix = Unescape(value); i++; break;
						case "--type": simulator.ScaleType = value; i++; break;
						case "--firmware": simulator.Firmware = value; i++; break;
						case "--language": simulator.Language = value; i++; break;
						default: Console.Error.WriteLine("unknown argument " + args[i]); return 2;
					}
				}
				simulator.Start();
				Console.WriteLine("Scale simulator " + simulator.ScaleType + " running (tcp " + simulator.TcpPort + ", udp " + simulator.UdpPort + ", serial '" + simulator.SerialPath + "')");
				Thread.Sleep(Timeout.Infinite);
			}
			catch (Exception ex)
			{
				Console.Error.WriteLine(ex.Message);
				return 1;
			}
			return 0;
		}
		#endregion
	}
}
