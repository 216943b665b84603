/*
 * Event data carrying the bytes a PipeServer sent or received.
 */
using System;

namespace Communication
{
	public class StreamEvent : EventArgs
	{
		public byte[] buffer { get; private set; }
		public StreamEvent(byte[] b)
		{
			buffer = b;
		}
	}
}
