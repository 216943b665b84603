/*
 * Checks the two Common helpers the links rely on: ArraysEndsWith, used to detect the terminator,
 * and SplitBytes, used to cut sends into packets.
 */
using System.Collections.Generic;
using Xunit;

namespace Communication.Tests
{
	public class CommonTests
	{
		/// <summary>
		/// An empty compare array gives false, so ReadUntilTerminator with no terminator keeps
		/// reading until a chunk comes back empty.
		/// </summary>
		[Theory]
		[InlineData(new byte[] { 1, 13, 10 }, new byte[] { 13, 10 }, true)]
		[InlineData(new byte[] { 13, 10 }, new byte[] { 13, 10 }, true)]
		[InlineData(new byte[] { 13, 10, 1 }, new byte[] { 13, 10 }, false)]
		[InlineData(new byte[] { 10 }, new byte[] { 13, 10 }, false)]
		[InlineData(new byte[] { 1 }, new byte[0], false)]
		public void ArraysEndsWith(byte[] source, byte[] compare, bool expected)
		{
			Assert.Equal(expected, Common.ArraysEndsWith(ref source, ref compare));
		}

		/// <summary>
		/// Every chunk is at most maxSize, the last holds the remainder, a zero length gives no
		/// chunks, and the chunks joined in order give the source back.
		/// </summary>
		[Theory]
		[InlineData(10, 4, new[] { 4, 4, 2 })]
		[InlineData(8, 4, new[] { 4, 4 })]
		[InlineData(0, 4, new int[0])]
		public void SplitBytes(int length, int maxSize, int[] sizes)
		{
			byte[] source = new byte[length];
			for (int i = 0; i < length; i++)
				source[i] = (byte)i;
			List<byte[]> chunks = Common.SplitBytes(ref source, maxSize);
			List<byte> joined = new List<byte>();
			Assert.Equal(sizes, chunks.ConvertAll(c => c.Length).ToArray());
			chunks.ForEach(joined.AddRange);
			Assert.Equal(source, joined.ToArray());
		}
	}
}
