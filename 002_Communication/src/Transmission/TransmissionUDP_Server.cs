using System.Net;
using System.Net.Sockets;

namespace Communication.Transmission
{
	/// <summary>
	/// UDP link listening on Network_Address:Network_Port; it answers the peer it last heard
	/// from, so nothing can be sent before a first datagram arrives.
	/// </summary>
	public class TransmissionUDP_Server : TransmissionUDP
	{
		#region Methods
		public TransmissionUDP_Server(TransmissionParams parameters) : base(parameters)
		{
		}

		protected override UdpClient CreateClient()
		{
			_remote = null;
			return new UdpClient(new IPEndPoint(Params.Network_Address, Params.Network_Port));
		}

		protected override void OnReceivedFrom(IPEndPoint from)
		{
			_remote = from;
		}

		/// <summary>
		/// PARAMS form read back by Device.LoadFileContent: UDP:address:port:server.
		/// </summary>
		public override string ToString()
		{
			return base.ToString() + ":server";
		}
		#endregion
	}
}
