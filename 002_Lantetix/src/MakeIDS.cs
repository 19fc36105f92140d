/*
 * Builds a tagged binary request in a fixed 8192-byte buffer that RequestData sends from its start
 * up to bufpos. Each Add method writes the tag as a variable-length integer, then one type byte,
 * then the value. Reset rewinds bufpos so the buffer can be refilled.
 */
using System;

namespace Lantetix
{
	public class MakeIDS
	{
		public byte[] buf;
		public int bufpos;

		public MakeIDS()
		{
			buf = new byte[8192];
			bufpos = 0;
		}

		public void Reset()
		{
			bufpos = 0;
		}

		/// <summary>
		/// The number of leading 1 bits in the first byte gives the count of extra bytes that
		/// follow, from 0 to 6. The first byte's low bits hold the value's lowest bits, and the
		/// remaining bits follow in little-endian order. For example, 100 becomes 0x84 then 0x03:
		/// 100 &amp; 0x1f is 4, and 100 &gt;&gt; 5 is 3.
		/// </summary>
		private void AddIdsInt(long data)
		{
			int	num = 0;

			if (data < 64L)
				buf[bufpos++] = (byte)data;
			else if (data < 8192L) {
				buf[bufpos++] = (byte)(0x80 | (data & 0x1f));
				data >>= 5;
				buf[bufpos++] = (byte)(data & 0xff);
			} else if (data < 1048576L) {
				buf[bufpos++] = (byte)(0xc0 | (data & 0xf));
				data >>= 4;
				num = 2;
			} else if (data < 134217728L) {
				buf[bufpos++] = (byte)(0xe0 | (data & 0x7));
				data >>= 3;
				num = 3;
			} else if (data < 17179869184L) {
				buf[bufpos++] = (byte)(0xf0 | (data & 0x3));
				data >>= 2;
				num = 4;
			} else if (data < 2199023255552L) {
				buf[bufpos++] = (byte)(0xf8 | (data & 1));
				data >>= 1;
				num = 5;
			} else if (data < 281474976710656L) {
				buf[bufpos++] = 0xfc;
				num = 6;
			}

			for (int i = 0; i < num; i++) {
				buf[bufpos++] = (byte)(data & 0xff);
				data >>= 8;
			}
		}

		public void Add(int tag, int data)
		{
			AddIdsInt(tag);
			buf[bufpos++] = (byte)0x00;
			AddIdsInt(data);
		}

		public void AddInt32(int tag,int data)
		{
			AddIdsInt(tag);
			buf[bufpos++] = (byte)0x03;
			unsafe 
			{
				if (bufpos + 4 > buf.Length)
					throw new IndexOutOfRangeException();
				fixed (byte* bufPtr = &(buf[bufpos])) {
					*(Int32*)bufPtr = data;
					bufpos += 4;
				}
			}
		}

		public void AddInt64(int tag, Int64 data)
		{
			AddIdsInt(tag);
			buf[bufpos++] = (byte)0x1a;
			AddIdsInt(8);
			unsafe {
				if (bufpos + 8 > buf.Length)
					throw new IndexOutOfRangeException();
				fixed (byte* bufPtr = &(buf[bufpos])) {
					*(Int64*)bufPtr = data;
					bufpos += 8;
				}
			}
		}

		/// <summary>
		/// The length written is the character count, which equals the byte count because ASCII
		/// encoding yields one byte per character.
		/// </summary>
		public void Add(int tag, string data)
		{
			AddIdsInt(tag);
			buf[bufpos++] = (byte)0x11;
			AddIdsInt(data.Length);
			Buffer.BlockCopy(System.Text.Encoding.ASCII.GetBytes(data), 0, buf, bufpos, data.Length);
			bufpos += data.Length;
		}

		public void Add(int tag, byte[] data, int length)
		{
			AddIdsInt(tag);
			buf[bufpos++] = (byte)0x16;
			AddIdsInt(length);
			Buffer.BlockCopy(data, 0, buf, bufpos, length);
			bufpos += length;
		}

		public void Add(int tag, double data)
		{
			AddIdsInt(tag);
			buf[bufpos++] = (byte)0x02;
			unsafe {
				if (bufpos + 8 > buf.Length)
					throw new IndexOutOfRangeException();
				fixed (byte* bufPtr = &(buf[bufpos])) {
					*(Double*)bufPtr = data;
					bufpos += 8;
				}
			}
		}
	}
}
