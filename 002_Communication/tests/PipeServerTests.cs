/*
 * Runs a PipeServer against TransmissionPipeClient instances on their own pipe names. One test
 * checks that the server takes one client after another and raises one connect and one disconnect
 * per client. Another checks that a client Read that timed out does not lose data the server sends
 * later. The last checks that Stop with a client still attached leaves the server stopped and the
 * pipe closed to new clients.
 */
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
					// The reply ends in \r\n because the client's Send added the terminator, which
					// the handler echoes with the text.
					Assert.Equal("GOT CLIENT " + i + "\r\n", client.ReadString());
					Assert.True(server.isClientConnected);
					client.Disconnect();
					Stopwatch s = Stopwatch.StartNew();
					// Disconnect events arrive asynchronously, so the loop polls for up to 10 s
					// before checking the counts.
					while (disconnects < i && s.ElapsedMilliseconds < 10000)
						Thread.Sleep(20);
					// After client i, both counters equal i: one connect and one disconnect per
					// client, with none repeated.
					Assert.Equal(i, connects);
					Assert.Equal(i, disconnects);
				}
			}
			finally
			{
				server.Stop();
			}
		}

		[Fact]
		public void ClientReadAfterATimedOutReadGetsTheData()
		{
			PipeServer server = new PipeServer("commtest_pipe3", Encoding.ASCII);
			server.Start();
			try
			{
				TransmissionPipeClient client = new TransmissionPipeClient(new TransmissionParams("commtest_pipe3", false));
				// A short timeout makes the empty Read below return quickly; the following
				// ReadString must still get data sent after that timeout.
				client.ReadTimeout = 300;
				Assert.True(client.Connect());
				Assert.Empty(client.Read());
				server.Send(Encoding.ASCII.GetBytes("LATE\r\n"));
				Assert.Equal("LATE\r\n", client.ReadString());
				client.Disconnect();
			}
			finally
			{
				server.Stop();
			}
		}

		[Fact]
		public void StopWithAClientConnected_ServerStaysStoppedAndClientReadsTheEnd()
		{
			PipeServer server = new PipeServer("commtest_pipe4", Encoding.ASCII);
			server.Start();
			TransmissionPipeClient client = new TransmissionPipeClient(new TransmissionParams("commtest_pipe4", false));
			Assert.True(client.Connect());
			Stopwatch s = Stopwatch.StartNew();
			// Wait until the server reports the client, so Stop runs with a connection open.
			while (!server.isClientConnected && s.ElapsedMilliseconds < 5000)
				Thread.Sleep(20);
			server.Stop();
			byte b = 0;
			// Once the server has stopped, the client's ReadByte reports failure instead of
			// returning a byte.
			Assert.False(client.ReadByte(ref b));
			client.Disconnect();
			Thread.Sleep(500);
			Assert.False(server.isRunning);
			// A new client cannot connect because nothing serves the pipe name anymore.
			Assert.False(new TransmissionPipeClient(new TransmissionParams("commtest_pipe4", false)).Connect());
		}
	}
}
