/*
 * Round-trips records through the IDS binary encoding. MakeIDS appends tag-value fields to its
 * buffer, DecodeIDS steps through them with Get, and a typed getter converts the current item. It
 * also decodes hand-built packed BCD and eight-byte fields, and checks that Crypto's string
 * encryption depends on KeyEncrypt. Membership in the IDS session collection keeps it from running
 * in parallel with other tests that change the shared static key.
 */
using Lantetix;
using Xunit;

namespace Lantetix.Libraries.Tests
{
	[Collection("IDS session")]
	public class IdsEncodingTests
	{
		[Fact]
		public void RecordsWrittenByMakeIDSReadBackThroughDecodeIDS()
		{
			var mids = new MakeIDS();
			mids.Add(Tags.FEED, 5);
			mids.Add(Tags.LIMIT, 100);          // two-byte varint
			mids.Add(Tags.CHAIN_NAME, 70000);   // three-byte tag and value
			mids.Add(Tags.COMPANY_ID, 300814653); // five-byte value, read before the next field
			mids.Add(Tags.SYMBOL, "ACME");
			mids.Add(Tags.Last, 12.25);
			mids.AddInt32(Tags.Date, 20240102);
			mids.AddInt64(Tags.Volume, 1L << 40);

			// Only the first bufpos bytes of buf hold data, so the record is copied out at that
			// length; otherwise HasMore would not end at the last field.
			var buf = new byte[mids.bufpos];
			System.Array.Copy(mids.buf, buf, mids.bufpos);
			var dec = new DecodeIDS(buf);

			IDSItem it = dec.Get();
			// Each Get advances to the next field, and the getter reads that item without moving
			// on.
			Assert.Equal((Tags.FEED, 5), (it.tag, dec.GetInt32(it)));
			it = dec.Get();
			Assert.Equal((Tags.LIMIT, 100), (it.tag, dec.GetInt32(it)));
			it = dec.Get();
			Assert.Equal((Tags.CHAIN_NAME, 70000), (it.tag, dec.GetInt32(it)));
			it = dec.Get();
			Assert.Equal((Tags.COMPANY_ID, 300814653.0), (it.tag, dec.GetDouble(it)));
			it = dec.Get();
			Assert.Equal((Tags.SYMBOL, "ACME"), (it.tag, dec.GetString(it)));
			it = dec.Get();
			Assert.Equal((Tags.Last, 12.25), (it.tag, dec.GetDouble(it)));
			it = dec.Get();
			Assert.Equal((Tags.Date, 20240102), (it.tag, dec.GetInt32(it)));
			// The same Date item reads both as a number and as its digits in text.
			Assert.Equal("20240102", dec.GetString(it));
			it = dec.Get();
			Assert.Equal((Tags.Volume, 1L << 40), (it.tag, dec.GetInt64(it)));
			Assert.False(dec.HasMore());

			// Restart rewinds the decoder to the first field.
			dec.Restart();
			Assert.Equal(Tags.FEED, dec.Get().tag);

			// The eight-byte form: the first byte 0xFE holds no value bits, seven bytes follow.
			dec = new DecodeIDS(new byte[] { 9, 0, 0xFE, 5, 0, 0, 0, 0, 0, 1 });
			// The seven value bytes are read least significant first, so 5 in the first byte and 1
			// in the last give 5 + 2^48.
			Assert.Equal(5 + (double)(1L << 48), dec.GetDouble(dec.Get()));
			Assert.False(dec.HasMore());
			dec.Restart();
			Assert.Equal(5 + (1L << 48), dec.GetInt64(dec.Get()));
		}

		[Theory]
		[InlineData(new byte[] { 0x41, 0x2A, 0x50 }, 12.5)]        // 1 2 . 5
		[InlineData(new byte[] { 0x5B, 0x7A, 0x25 }, -7.25)]       // - 7 . 2 5
		[InlineData(new byte[] { 0x23, 0xC0 }, 300)]               // 3 then two zeros
		public void PackedBcdValuesAreDecoded(byte[] bcd, double expected)
		{
			// tag 9 (Last), type 4 (packed BCD), then the digits
			var buf = new byte[2 + bcd.Length];
			buf[0] = 9;
			buf[1] = 4;
			bcd.CopyTo(buf, 2);
			var dec = new DecodeIDS(buf);
			IDSItem item = dec.Get();
			// Reading the same item twice gives the same value, so BCD decoding does not consume
			// the item; values are compared to 6 decimal places.
			Assert.Equal(expected, dec.GetBCD(item), 6);
			Assert.Equal(expected, dec.GetBCD(item), 6);
		}

		[Fact]
		public void CryptoRoundTripsUnderItsKeyAndLeavesForeignTextAsItIs()
		{
			// KeyEncrypt is static, so the old key is restored in finally, whatever happens, for
			// the other tests that encrypt with it.
			string old = Crypto.KeyEncrypt;
			try
			{
				Crypto.KeyEncrypt = "a key";
				string secret = Crypto.Encrypt("p@ssw0rd é");
				Assert.NotEqual("p@ssw0rd é", secret);
				Assert.Equal("p@ssw0rd é", Crypto.Decrypt(secret));

				Crypto.KeyEncrypt = "another key";
				// Under another key, decryption yields different text without throwing, and text
				// that is not base64 comes back unchanged.
				Assert.NotEqual("p@ssw0rd é", Crypto.Decrypt(secret));
				Assert.Equal("not base64!", Crypto.Decrypt("not base64!"));
			}
			finally
			{
				Crypto.KeyEncrypt = old;
			}
		}
	}
}
