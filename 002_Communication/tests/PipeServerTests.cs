using System;
using System.Diagnostics;
using System.Text;
using System.Threading;
using Communication.Transmission;
using Xunit;

namespace Communication.Tests
{
	public class PipeServerTests
	{
		[Fact]
		public void TakesTheNextClientAfterADisconnect()
		{
			int connects = 0, disconnects = 0;
			PipeServer server = new PipeServer("commtest_pipe2", Encoding.ASCII);
			server.ClientConnect += (sender, e) => Interlocked.Increment(ref connects);
			server.ClientDisconnect += (sender, e) => Interlocked.Increment(ref disconnects);
			server.Receive += (sender, e) => server.Send(Encoding.ASCII.GetBytes("GOT " + Encoding.ASCII.GetString(e.buffer)));
			server.Start();
			try
			{
				for (int i = 1; i <= 2; i++)
				{
					TransmissionPipeClient client = new TransmissionPipeClient(new TransmissionParams("commtest_pipe2", false));
					Assert.True(client.Connect());
					Assert.True(client.Send("CLIENT " + i));
					Assert.Equal("GOT CLIENT " + i + "\r\n", client.ReadString());
					Assert.True(server.isClientConnected);
					client.Disconnect();
					Stopwatch s = Stopwatch.StartNew();
					while (disconnects < i && s.ElapsedMilliseconds < 10000)
						Thread.Sleep(20);
					Assert.Equal(i, connects);
					Assert.Equal(i, disconnects);
				}
			}
			finally
			{
				server.Stop();
			}
		}
	}
}
