using System;
using System.Diagnostics;
using System.Threading;

namespace Communication.Transmission
{
	/// <summary>
	/// Steps the serial, TCP and UDP links share: the terminator added on send and the read that
	/// collects bytes until the terminator arrives or a read timeout passes with nothing new.
	/// </summary>
	internal static class TransmissionTools
	{
		#region Methods
		/// <summary>
		/// Adds the terminator when the message does not already end with it, as
		/// TransmissionPipeClient.Send does.
		/// </summary>
		internal static byte[] AddTerminator(byte[] value, byte[] term)
		{
			if (term.Length > 0 && !Common.ArraysEndsWith(ref value, ref term))
			{
				Array.Resize(ref value, value.Length + term.Length);
				Array.Copy(term, 0, value, value.Length - term.Length, term.Length);
			}
			return value;
		}

		/// <summary>
		/// Waits up to the link's ReadTimeout for AvailableBytes to become non-zero.
		/// </summary>
		internal static bool WaitData(TransmissionBase link)
		{
			Stopwatch s = Stopwatch.StartNew();
			while (link.AvailableBytes() <= 0)
			{
				if (s.ElapsedMilliseconds >= link.ReadTimeout)
					return false;
				Thread.Sleep(10);
			}
			return true;
		}

		/// <summary>
		/// Appends each chunk readChunk gives until the buffer ends with the terminator or a chunk
		/// is empty, so a partial message may be returned.
		/// </summary>
		internal static byte[] ReadUntilTerminator(Func<byte[]> readChunk, byte[] term)
		{
			byte[] buffer = new byte[0];
			byte[] chunk;
			do
			{
				chunk = readChunk();
				int size = buffer.Length;
				Array.Resize(ref buffer, size + chunk.Length);
				Array.Copy(chunk, 0, buffer, size, chunk.Length);
			} while (chunk.Length > 0 && !Common.ArraysEndsWith(ref buffer, ref term));
			return buffer;
		}
		#endregion
	}
}
