using System;
using System.IO;
using System.Text;
using Communication;

namespace CommunicationExample
{
	/// <summary>
	/// CommunicationExample &lt;device settings file&gt; &lt;text&gt;: loads the Device, connects, sends the
	/// text and prints the reply and the link's PARAMS.
	/// CommunicationExample &lt;pipe name&gt;: runs a PipeServer that prints what a client sends and
	/// answers it, until Enter.
	/// </summary>
	internal class Program
	{
		private static int Main(string[] args)
		{
			if (args.Length == 1)
			{
				PipeServer server = new PipeServer(args[0], Encoding.ASCII);
				server.ClientConnect += (sender, e) => Console.WriteLine("client connected");
				server.ClientDisconnect += (sender, e) => Console.WriteLine("client disconnected");
				server.Receive += (sender, e) =>
				{
					string text = Encoding.ASCII.GetString(e.buffer);
					Console.WriteLine("received: " + text.TrimEnd());
					server.Send(Encoding.ASCII.GetBytes("ECHO " + text));
				};
				server.Start();
				Console.WriteLine("pipe server '" + args[0] + "' running, Enter stops it");
				Console.ReadLine();
				server.Stop();
				return 0;
			}
			if (args.Length != 2)
			{
				Console.WriteLine("usage: CommunicationExample <device settings file> <text> | <pipe name>");
				return 2;
			}

			Device device = new Device();
			if (!device.Load(args[0]) || device.Transmission == null)
			{
				Console.WriteLine("cannot load " + args[0]);
				return 1;
			}
			Console.WriteLine("PARAMS=" + device.Transmission.ToString());
			if (!device.Connect())
			{
				Console.WriteLine("cannot connect");
				return 1;
			}
			device.Send(args[1]);
			Console.WriteLine("reply: " + device.ReadString().TrimEnd());
			device.Disconnect();
			return 0;
		}
	}
}
