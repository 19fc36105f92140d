/*
 * Decodes a tagged binary buffer into fields and converts each field's bytes to numbers or text.
 * Get reads one field header at the current position: an optional 0xFF marker, a tag, an access
 * value when the marker is present, and a type, each as a variable-length integer. It then works
 * out the data length and moves past the data. The returned IDSItem records where that data sits,
 * and the Get* value methods read it from the same buffer, converting between types and returning
 * 0 or an empty string when a conversion throws. Get must be called in sequence, but items can be
 * read in any order afterwards.
 */
using System;
using System.Text;

namespace Lantetix
{
    /// <summary>
    /// One decoded field: its tag, access value and type code, and the offset and length of its
    /// data in the decoder's buffer.
    /// </summary>
    public class IDSItem
    {
        public IDSItem()
        {
            tag = 0;
            access = 0;
            type = 0;
            datapos = 0;
            datalen = 0;
        }

        public int tag;
        public int access;
        public int type;
        public int datalen;
        public int datapos;
    }

    public class DecodeIDS
    {
        /// <summary>
        /// Copies inSize bytes from unmanaged memory into a private array, so the decoder no longer
        /// depends on the source memory.
        /// </summary>
        public DecodeIDS(IntPtr inBuf, int inSize)
        {
            buf = new byte[inSize];
            System.Runtime.InteropServices.Marshal.Copy(inBuf, buf, 0, inSize);
        }

        /// <summary>
        /// Uses the given array directly without copying, so later changes to it are seen by the
        /// decoder.
        /// </summary>
        public DecodeIDS(byte[] inbuf)
        {
            buf = inbuf;
            bufpos = 0;
        }

        public void Restart()
        {
            bufpos = 0;
        }

        /// <summary>
        /// True while the read position is before the end of the buffer; once it is false, Get
        /// returns null.
        /// </summary>
        public bool HasMore()
        {
            return buf.Length > bufpos;
        }

        /// <summary>
        /// Little-endian 32-bit read. The four parts do not overlap, so adding them equals OR-ing
        /// them, and the top byte can make the result negative.
        /// </summary>
        public static int ToInt32(byte[] data, int offset)
        {
            int i1 = data[offset + 0] << 00;
            int i2 = data[offset + 1] << 08;
            int i3 = data[offset + 2] << 16;
            int i4 = data[offset + 3] << 24;
            return i1 + i2 + i3 + i4;
        }

        /// <summary>
        /// The low half goes through uint, so a negative low word such as -1 adds 0xFFFFFFFF
        /// instead of sign-extending into the high half.
        /// </summary>
        public static Int64 ToInt64(byte[] data, int offset)
        {
            var l1 = ToInt32(data, offset + 0);
            var l2 = ToInt32(data, offset + 4);
            return ((uint)l1 + ((long)l2 << 32));
        }

        /// <summary>
        /// Returns a copy of the field's bytes; the length check uses a subtraction, so datapos +
        /// datalen cannot overflow.
        /// </summary>
        public byte[] GetBuf(IDSItem item)
        {
            if (item.datapos < 0 || item.datalen < 0 || item.datapos > buf.Length || item.datalen > buf.Length - item.datapos)
                throw new ArgumentOutOfRangeException("item");
            var res = new byte[item.datalen];
            Array.Copy(buf, item.datapos, res, 0, item.datalen);
            return res;
        }

        /// <summary>
        /// Converts any known type to int: float, double and BCD values are truncated toward zero,
        /// and strings are parsed.
        /// </summary>
        public int GetInt32(IDSItem item)
        {
            try
            {
                int datalen = 0;

                switch (item.type)
                {
                    case IDS_DATA_IDSINT:
                        return (int)GetIds(buf, item.datapos, ref datalen);
                    case IDS_DATA_INT:
                        return ToInt32(buf, item.datapos);
                    case IDS_DATA_FLOAT:
                        return (int)GetDouble(item);
                    case IDS_DATA_DOUBLE:
                        return (int)GetDouble(item);
                    case IDS_DATA_BCD:
                        return (int)GetBCD(item);
                    case IDS_DATA_INT64:
                        return (int)ToInt64(buf, item.datapos);
                    case IDS_DATA_STRING:
                        return Convert.ToInt32(GetString(item));
                }
            }
            catch { }

            // Reached for unknown type codes and after an exception has been swallowed.
            return 0;
        }

        public Int64 GetInt64(IDSItem item)
        {
            try
            {
                int datalen = 0;

                switch (item.type)
                {
                    case IDS_DATA_IDSINT:
                        return GetIds(buf, item.datapos, ref datalen);
                    case IDS_DATA_INT:
                        return ToInt32(buf, item.datapos);
                    case IDS_DATA_FLOAT:
                        return (long)GetDouble(item);
                    case IDS_DATA_DOUBLE:
                        return (long)GetDouble(item);
                    case IDS_DATA_BCD:
                        return (long)GetBCD(item);
                    case IDS_DATA_INT64:
                        return ToInt64(buf, item.datapos);
                    case IDS_DATA_STRING:
                        return Convert.ToInt64(GetString(item));
                }
            }
            catch { }

            return 0;
        }

        /// <summary>
        /// Numeric types are formatted by Convert.ToString using the current culture; strings are
        /// read as datalen bytes of UTF-8.
        /// </summary>
        public string GetString(IDSItem item)
        {
            int datalen = 0;
            try
            {
                switch (item.type)
                {
                    case IDS_DATA_IDSINT:
                        return Convert.ToString(GetIds(buf, item.datapos, ref datalen));
                    case IDS_DATA_INT:
                        return Convert.ToString(ToInt32(buf, item.datapos));
                    case IDS_DATA_FLOAT:
                        return Convert.ToString(GetDouble(item));
                    case IDS_DATA_DOUBLE:
                        return Convert.ToString(GetDouble(item));
                    case IDS_DATA_BCD:
                        return Convert.ToString(GetBCD(item));
                    case IDS_DATA_INT64:
                        return Convert.ToString(ToInt64(buf, item.datapos));
                    case IDS_DATA_STRING:
                        if (item.datalen == 0)
                            return "";
                        return Encoding.UTF8.GetString(buf, item.datapos, item.datalen);
                }
            }
            catch { }

            return "";
        }

        /// <summary>
        /// Float and double are read by BitConverter in the machine's byte order; the other types
        /// follow the same rules as GetInt64.
        /// </summary>
        public double GetDouble(IDSItem item)
        {
            try
            {
                int datalen = 0;

                switch (item.type)
                {
                    case IDS_DATA_IDSINT:
                        return GetIds(buf, item.datapos, ref datalen);
                    case IDS_DATA_INT:
                        return ToInt32(buf, item.datapos);
                    case IDS_DATA_FLOAT:
                        return BitConverter.ToSingle(buf, item.datapos);
                    case IDS_DATA_DOUBLE:
                        return BitConverter.ToDouble(buf, item.datapos);
                    case IDS_DATA_BCD:
                        return GetBCD(item);
                    case IDS_DATA_INT64:
                        return ToInt64(buf, item.datapos);
                    case IDS_DATA_STRING:
                        return Convert.ToDouble(GetString(item));
                }
            }
            catch { }

            return 0;
        }

        // Practicaly all BCD encoders are broken, ie they do not follow the description, the numbers
        // on all systems has been encoded before the BCD but ignore it. 
        public double GetBCD(IDSItem item)
        {
            // The high nibble of the first byte gives the nibble count. Reading starts at that
            // byte's low nibble and then takes each later byte high nibble first. Digits build up
            // resMinor; 0xA marks the decimal point, 0xB a minus sign, and 0xC to 0xF multiply the
            // digits so far by 100 to 100000. Example: bytes 41 2A 50 give nibbles 1, 2, A, 5, so
            // res becomes 12 at the point, nDec reaches 2, and the result is 12 + 5 × 10^-1 =
            // 12.5.
            double res = 0, resMinor = 0;
            int nDec = 0;
            // A start outside the buffer yields 0; a count that runs past the end stops early and
            // keeps the digits read so far.
            if (item.datapos < 0 || item.datapos >= buf.Length)
                return 0;
            int nLen = buf[item.datapos] >> 4; //first nibble contains length
            int pos = item.datapos;
            bool sign = false;

            for (int i = 1; i <= nLen; ++i)
            {
                if (pos >= buf.Length)
                    break;

                // After the point, nDec counts every nibble read, digit or not, so the digits
                // after the point are scaled by 10^-(nDec-1).
                if (nDec > 0)
                    ++nDec;

                byte nibble = buf[pos];

                // if odd use first nibble in byte, if even use second, and go to next character
                if ((i & 1) == 1)
                {
                    nibble &= 0xF;
                    ++pos;
                }
                else
                    nibble >>= 4;

                if (nibble < 10)
                {
                    resMinor *= 10;
                    resMinor += nibble;
                }
                else
                {
                    switch (nibble)
                    {
                        case 0x0A:
                            res = resMinor; resMinor = 0;
                            nDec = 1;
                            break;
                        case 0x0B:
                            sign = true;
                            break;
                        case 0x0C:
                            resMinor *= 100;
                            break;
                        case 0x0D:
                            resMinor *= 1000;
                            break;
                        case 0x0E:
                            resMinor *= 10000;
                            break;
                        case 0x0F:
                            resMinor *= 100000;
                            break;
                    }
                }
            }

            // Without a point, all the digits form the integer value.
            if (nDec > 0)
                res = res + (resMinor * Math.Pow(10, (-nDec + 1)));
            else
                res = resMinor;

            if (sign)
                res = -res;

            return res;
        }


        /// <summary>
        /// Total byte length of a variable-length integer, taken from its first byte as one more
        /// than its number of leading 1 bits: 0x05 gives 1, 0x85 gives 2 and 0xC5 gives 3. An
        /// all-ones byte gives 0.
        /// </summary>
        int IdsLength(byte data)
        {
            data ^= 0xFF;
            if ((data & 0x80) == 0x80) return 1;
            if ((data & 0x40) == 0x40) return 2;
            if ((data & 0x20) == 0x20) return 3;
            if ((data & 0x10) == 0x10) return 4;
            if ((data & 0x08) == 0x08) return 5;
            if ((data & 0x04) == 0x04) return 6;
            if ((data & 0x02) == 0x02) return 7;
            if ((data & 0x01) == 0x01) return 8;
            return 0;
        }

        /// <summary>
        /// Reads one variable-length integer at the read position and moves past it.
        /// </summary>
        long GetIds()
        {
            int datalen = 0;

            long retval = GetIds(buf, bufpos, ref datalen);

            bufpos += datalen;
            return retval;
        }

        /// <summary>
        /// Decodes a variable-length integer at bufpos without moving the decoder's position;
        /// datalen receives its byte count. Lengths 2 to 4 keep the masked low bits of the first
        /// byte and place each later byte above them, little-endian. Example: 0x85 0x02 gives 5 +
        /// (2 &lt;&lt; 5) = 69.
        /// </summary>
        long GetIds(byte[] buf, int bufpos, ref int datalen)
        {
            long retval = 0;
            byte firstByte = buf[bufpos];

            datalen = IdsLength(firstByte);

            if (datalen == 1)
                return buf[bufpos++];

            byte firstByteMask;

            switch (datalen)
            {
                case 1: return buf[bufpos++];
                case 2:
                    firstByteMask = 0x1F;
                    retval = ((buf[bufpos + 0] & firstByteMask) + (buf[bufpos + 1] << 5));
                    break;
                case 3:
                    firstByteMask = 0x0F;
                    retval = ((buf[bufpos + 0] & firstByteMask) + (buf[bufpos + 1] << 4) + (buf[bufpos + 2] << 12));
                    break;
                case 4:
                    firstByteMask = 0x07;
                    retval = ((buf[bufpos + 0] & firstByteMask) + (buf[bufpos + 1] << 3) + (buf[bufpos + 2] << 11) + (buf[bufpos + 3] << 19));
                    break;
                default:
                    // For five or more bytes the first byte's low bits come first (none in the
                    // eight-byte form), then the datalen - 1 further bytes above them, little-endian.
                    byte nShift = (byte)(datalen < 8 ? 7 - datalen : 0);
                    // For lengths 5, 6 and 7 the first byte adds 2, 1 and 0 low bits; for length 8
                    // it adds none.
                    retval = buf[bufpos++] & ((1 << nShift) - 1);
                    for (int i = 0; i < datalen - 1; i++)
                    {
                        long nData = buf[bufpos++];
                        nData <<= nShift;
                        retval |= nData;
                        nShift += 8;
                    }
                    break;
            }

            return retval;
        }

        /// <summary>
        /// Returns null at the end of the buffer. Fixed-size types take their size from the type.
        /// BCD takes 1 + count/2 bytes from the nibble count in its first byte, so 4 nibbles give 3
        /// bytes. Variable-length integers take their size from their first byte. Every other type,
        /// strings included, reads an explicit length as a variable-length integer.
        /// </summary>
        public IDSItem Get()
        {
            if (!HasMore())
                return null;

            IDSItem retval = new IDSItem();

            // A leading 0xFF byte announces the extra access value after the tag and is skipped;
            // it is not part of the tag.
            bool hasAccessTags = buf[bufpos] == 0xFF;

            if (hasAccessTags)
                ++bufpos;

            retval.tag = (int)GetIds();

            if (hasAccessTags)
                retval.access = (int)GetIds();

            retval.type = (int)GetIds();

            switch (retval.type)
            {
                case IDS_DATA_INT:
                    retval.datalen = 4;
                    break;
                case IDS_DATA_FLOAT:
                    retval.datalen = 4;
                    break;
                case IDS_DATA_DOUBLE:
                    retval.datalen = 8;
                    break;
                case IDS_DATA_BCD:
                case IDS_DATA_DELTA_BCD:
                    retval.datalen = bufpos < buf.Length ? 1 + (buf[bufpos] >> 4) / 2 : 0;
                    break;
                case IDS_DATA_IDSINT:
                    retval.datalen = bufpos < buf.Length ? IdsLength(buf[bufpos]) : 0;
                    break;
                default:
                    retval.datalen = (int)GetIds();
                    break;
            }

            // A negative length, or one that runs past the end, is cut down to the bytes left, so
            // the field's data stays inside the buffer.
            int remaining = Math.Max(0, buf.Length - bufpos);
            if (retval.datalen < 0 || retval.datalen > remaining)
                retval.datalen = remaining;

            retval.datapos = bufpos;
            bufpos += retval.datalen;

            return retval;
        }

        /// <summary>
        /// Type codes read from each field header; Get and the value methods switch on them.
        /// </summary>
        private const int IDS_DATA_IDSINT = 0; // variable length integer (max 8 bytes)
        private const int IDS_DATA_FLOAT = 1; // 32-bit floating point number
        private const int IDS_DATA_DOUBLE = 2; // 64-bit floating point number
        private const int IDS_DATA_INT = 3; // Single 32-bit integer
        private const int IDS_DATA_BCD = 4; // Packed BCD
        private const int IDS_DATA_DELTA_BCD = 5; // BCD with reversible Delta implicit compression (flash only)
        private const int IDS_DATA_STRING = 17; // NULL-terminated string
        private const int IDS_DATA_INT64 = 26; //0x1a; 8 byte signed integer

        /// <summary>
        /// The buffer and read position shared by Get and the value methods; Restart rewinds the
        /// position so the fields can be read again from the start.
        /// </summary>
        byte[] buf;
        int bufpos;
    }
}
