/*
 * Each test writes a settings file with NAME, PARAMS, TIMEOUT_RX and ENCODING, loads it into a
 * Device and talks to a peer on a background thread. The peer answers "ECHO " plus what it
 * received, and the Device is then saved and reloaded to compare the links. The TCP, UDP and
 * UDP-server tests use fixed loopback ports 47101 to 47103, and the pipe tests use fixed pipe
 * names. The serial test needs socat to create a pty pair in the working folder.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Ports;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Communication.Transmission;
using Xunit;

namespace Communication.Tests
{
	/// <summary>
	/// A Device loaded from a settings file talks over each link to a peer that answers
	/// "ECHO " + what it received; Save then Load gives back the same link and encoding.
	/// </summary>
	public class DeviceLinkTests
	{
		#region Methods
		private static Device LoadDevice(string name, string parameters, string encoding = "utf-8")
		{
			string file = Path.Combine(Path.GetTempPath(), "commtest_" + name + ".dev");
			// The 1500 ms TIMEOUT_RX is the value AssertSaveLoadKeepsLink expects to come back as
			// ReadTimeout after the save and reload.
			File.WriteAllText(file, "NAME=" + name + "\r\nPARAMS=" + parameters + "\r\nTIMEOUT_RX=1500\r\nENCODING=" + encoding + "\r\n");
			Device device = new Device();
			Assert.True(device.Load(file));
			return device;
		}

		private static void AssertTalks(Device device)
		{
			Assert.True(device.Connect());
			Assert.True(device.Send("PING 1"));
			// The reply ends in \r\n because Send added the terminator and each peer echoes it
			// back.
			Assert.Equal("ECHO PING 1\r\n", device.ReadString());
			device.Disconnect();
		}

		private static void AssertSaveLoadKeepsLink(Device device, string expectedParams)
		{
			string file = Path.Combine(Path.GetTempPath(), "commtest_" + device.Name + ".saved.dev");
			Assert.True(device.Save(file));
			Device loaded = new Device();
			Assert.True(loaded.Load(file));
			// The file does not set Terminator, yet {13,10} is expected after the reload, so the
			// loaded link must end up with it.
			Assert.Equal(device.Transmission.GetType(), loaded.Transmission.GetType());
			Assert.Equal(expectedParams, loaded.Transmission.ToString());
			Assert.Equal(1500, loaded.Transmission.ReadTimeout);
			Assert.Equal(new byte[] { 13, 10 }, loaded.Transmission.Terminator);
			Assert.Equal(device.Transmission.Encoding.WebName, loaded.Transmission.Encoding.WebName);
		}

		/// <summary>
		/// Peers run on threads of their own (a blocked pool thread would delay the callbacks the
		/// pipe links wait for); a peer that fails leaves the test to fail on the missing answer.
		/// </summary>
		private static void StartPeer(ThreadStart peer)
		{
			// Background threads keep a peer stuck in Accept, Receive or ReadTo from holding the
			// test process open.
			new Thread(() =>
			{
				try { peer(); }
				catch (Exception ex) { Debug.WriteLine(ex.Message); }
			}) { IsBackground = true }.Start();
		}

		private static byte[] Echo(byte[] received)
		{
			return Encoding.ASCII.GetBytes("ECHO " + Encoding.ASCII.GetString(received));
		}

		[Fact]
		public void Tcp()
		{
			TcpListener listener = new TcpListener(IPAddress.Loopback, 47101);
			listener.Start();
			StartPeer(() =>
			{
				using (TcpClient c = listener.AcceptTcpClient())
				{
					// ReadLine strips the line ending, so \r\n is added back to give the Device
					// the terminator it reads up to.
					string line = new StreamReader(c.GetStream()).ReadLine() + "\r\n";
					byte[] answer = Echo(Encoding.ASCII.GetBytes(line));
					c.GetStream().Write(answer, 0, answer.Length);
				}
			});
			Device device = LoadDevice("tcp", "TCP-IP:127.0.0.1:47101", "windows-1252");
			AssertTalks(device);
			// The save and reload that follow need no open connection.
			listener.Stop();
			AssertSaveLoadKeepsLink(device, "TCP-IP:127.0.0.1:47101");
		}

		[Fact]
		public void UdpClient()
		{
			// The peer is bound before the Device sends, so the first datagram has a listener to
			// reach.
			using (UdpClient peer = new UdpClient(new IPEndPoint(IPAddress.Loopback, 47102)))
			{
				StartPeer(() =>
				{
					IPEndPoint from = new IPEndPoint(IPAddress.Any, 0);
					byte[] answer = Echo(peer.Receive(ref from));
					peer.Send(answer, answer.Length, from);
				});
				Device device = LoadDevice("udp", "UDP:127.0.0.1:47102");
				AssertTalks(device);
				AssertSaveLoadKeepsLink(device, "UDP:127.0.0.1:47102");
			}
		}

		[Fact]
		public void UdpServer_AnswersThePeerItLastHeardFrom()
		{
			Device device = LoadDevice("udpserver", "UDP:127.0.0.1:47103:server");
			Assert.True(device.Connect());
			// Send fails here because the server has no peer to answer until a datagram arrives.
			Assert.False(device.Send("NOBODY YET"));
			foreach (string name in new[] { "A", "B" })
			{
				// Each peer binds a different ephemeral port, so B's answer arriving at B shows
				// that the reply address follows the last sender.
				using (UdpClient peer = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0)))
				{
					// With this timeout a missing answer fails the test instead of hanging it.
					peer.Client.ReceiveTimeout = 2000;
					byte[] hello = Encoding.ASCII.GetBytes("HELLO " + name + "\r\n");
					peer.Send(hello, hello.Length, new IPEndPoint(IPAddress.Loopback, 47103));
					Assert.Equal("HELLO " + name + "\r\n", device.ReadString());
					Assert.True(device.Send(Echo(hello)));
					IPEndPoint from = new IPEndPoint(IPAddress.Any, 0);
					Assert.Equal("ECHO HELLO " + name + "\r\n", Encoding.ASCII.GetString(peer.Receive(ref from)));
				}
			}
			device.Disconnect();
			AssertSaveLoadKeepsLink(device, "UDP:127.0.0.1:47103:server");
		}

		[Fact]
		public void Serial_OverPtyPair()
		{
			// socat null-modem pair COM11 <-> COM11b in the working folder; the test host runs
			// with stubs/ptyshim.c preloaded (see the csproj) so SerialPort opens a pty.
			string[] links = new[] { "COM11", "COM11b" };
			// Stale links are deleted first so the wait below sees the links the new socat
			// creates.
			Array.ForEach(links, File.Delete);
			Process socat = Process.Start(new ProcessStartInfo("socat", "pty,link=COM11,raw,echo=0 pty,link=COM11b,raw,echo=0") { UseShellExecute = false });
			try
			{
				Stopwatch s = Stopwatch.StartNew();
				// Wait up to 5 s for socat to create both links.
				while (!(File.Exists("COM11") && File.Exists("COM11b")) && s.ElapsedMilliseconds < 5000)
					Thread.Sleep(50);
				using (SerialPort peer = new SerialPort("COM11b", 9600))
				{
					peer.ReadTimeout = 3000;
					peer.Open();
					// ReadTo consumes and drops the \r\n, so the peer adds it back after the
					// echoed text.
					StartPeer(() => peer.Write("ECHO " + peer.ReadTo("\r\n") + "\r\n"));
					Device device = LoadDevice("serial", "COM11:9600:None:8:One");
					AssertTalks(device);
					AssertSaveLoadKeepsLink(device, "COM11:9600:None:8:One");
				}
			}
			finally
			{
				// Runs even on failure, so socat is stopped and its links are removed.
				socat.Kill();
				socat.WaitForExit();
				Array.ForEach(links, File.Delete);
			}
		}

		[Fact]
		public void Pipe()
		{
			PipeServer server = new PipeServer("commtest_pipe", Encoding.ASCII);
			// Echo has the same effect as the other peers, so AssertTalks can expect the same
			// reply.
			server.Receive += (sender, e) => server.Send(Echo(e.buffer));
			server.Start();
			try
			{
				Device device = LoadDevice("pipe", "PIPE:commtest_pipe:client");
				AssertTalks(device);
				AssertSaveLoadKeepsLink(device, "PIPE:commtest_pipe:client");
			}
			finally
			{
				server.Stop();
			}
		}

		[Fact]
		public void BadParams_LoadReturnsFalse()
		{
			string file = Path.Combine(Path.GetTempPath(), "commtest_bad.dev");
			// An address that cannot be parsed makes Load return false instead of throwing.
			File.WriteAllText(file, "NAME=bad\r\nPARAMS=TCP-IP:not-an-address:47100\r\n");
			Assert.False(new Device().Load(file));
		}

		[Fact]
		public void Load_ReadsAFileOthersHaveOpenForReading()
		{
			string file = Path.Combine(Path.GetTempPath(), "commtest_shared.dev");
			File.WriteAllText(file, "NAME=shared\r\nPARAMS=TCP-IP:127.0.0.1:47100\r\n");
			// This handle shares only Read, so Load succeeds only if it opens the file for reading
			// alone and allows other readers.
			using (new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read))
			{
				Device device = new Device();
				Assert.True(device.Load(file));
				Assert.Equal("shared", device.Name);
			}
		}
		#endregion
	}
}
