/*
 * Groups static helpers for decoding and encoding measurement values. They validate dotted
 * identifiers, swap byte order, do alignment and hex arithmetic, parse numbers that may carry a 0x
 * prefix, format values as decimal, hex or binary text, and move marshalable classes to and from
 * byte arrays. Reading a value runs through getSingleRawValue: it pulls the DATA_TYPE-sized
 * integer or float from a buffer, swaps it with changeEndianess when needed and, for integers,
 * masks and shifts it with setBitmask and getShiftCount. getSingleRawValueBuffer goes the other
 * way, clamping a double into the type's range and emitting bytes in the requested order. The
 * string formatters share castToObjType, and toBinaryString takes its width from getSizeInBit.
 * getXmlSerializer changes the process-wide current directory for the length of one constructor
 * call, and the file also holds small event-argument classes, constants and a min/max pair.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml.Serialization;
using System.Text.RegularExpressions;
using System.Text;
using System.IO.MemoryMappedFiles;

#pragma warning disable CA1034, CS1591

namespace bravelia.Helpers
{
    public static class Extensions
    {
        #region (const) REG EX

        /// <summary>
        /// A part starts with a letter or underscore, continues with letters, digits or
        /// underscores, and may end in any number of bracketed decimal indexes. With IgnoreCase on
        /// the match below, lower case letters pass too, so "abc_1[2][10]" is a full match.
        /// </summary>
        public const string IdentifierRegEx = @"[A-Z_]+[A-Z0-9_]*(\[\d+\])*";
        /// <summary>
        /// The pattern has no anchors, so Match can succeed on a substring; callers that need a
        /// whole-string match must compare lengths as isValidDesignator does.
        /// </summary>
        public static readonly Regex IdentifierMatch = new Regex(IdentifierRegEx, RegexOptions.IgnoreCase | RegexOptions.Singleline);

        #endregion

        #region Identifier

        /// <summary>
        /// Separator for the parts of a dotted designator, held in a static field so Split does not
        /// need a new array on each call.
        /// </summary>
        private static readonly char[] sep = new char[] { '.' };

        /// <summary>
        /// Splits the name at dots and requires every part to be non-empty and matched from its
        /// first to its last character. "a.b[1]" passes and "a..b" fails on the empty part. An
        /// empty name fails because Split returns one empty part, and a null name throws from
        /// Split.
        /// </summary>
        public static bool isValidDesignator(this string name)
        {
            var strs = name.Split(sep);
            foreach (var s in strs)
            {
                if (0 == s.Length) return false;
                var mc = IdentifierMatch.Match(s);
                if (!mc.Success) return false;
                // An unanchored match as long as the part must start at index 0 and cover all of
                // it. For "1a" the match is "a" (length 1 against 2), and for "x-y" it is "x", so
                // both are rejected.
                if (mc.Groups[0].Value.Length != s.Length) return false;
            }
            return true;
        }

        #endregion 

        #region Byte arrays

        /// <summary>
        /// Copies count bytes one at a time in ascending address order; both pointers must address
        /// at least count accessible bytes, and a count of zero copies nothing.
        /// </summary>
        public static unsafe void copyMemory(IntPtr dst, IntPtr src, uint count)
        {
            byte* src2 = (byte*)src.ToPointer();
            byte* dst2 = (byte*)dst.ToPointer();
            for (int i = 0; i < count; i++)
                dst2[i] = src2[i];
        }

        /// <summary>
        /// Pins the array so its elements can be written through a pointer, then stores fillByte in
        /// every element.
        /// </summary>
        public static unsafe void fillMemory(this byte[] dst, byte fillByte)
        {
            fixed (byte* dst2 = dst)
                for (int i = 0; i < dst.Length; i++)
                    dst2[i] = fillByte;
        }

        /// <summary>
        /// Swaps each 32-bit half and exchanges the halves, so 0x0102030405060708 becomes
        /// 0x0807060504030201.
        /// </summary>
        public static UInt64 changeEndianess(this UInt64 value)
        {
            return ((UInt64)changeEndianess((UInt32)value) << 32) | (UInt64)changeEndianess((UInt32)(value >> 32));
        }

        /// <summary>
        /// Same scheme one level down: each 16-bit half is swapped and the halves trade places, so
        /// 0x11223344 becomes 0x44332211.
        /// </summary>
        public static UInt32 changeEndianess(this UInt32 value)
        {
            return ((UInt32)changeEndianess((UInt16)value) << 16) | (UInt32)changeEndianess((UInt16)(value >> 16));
        }

        /// <summary>
        /// The low byte moves up eight bits and the high byte down, so 0x1234 becomes 0x3412.
        /// </summary>
        public static UInt16 changeEndianess(this UInt16 value)
        {
            return (UInt16)(((UInt16)((byte)value << 8)) | ((byte)(value >> 8)));
        }

        /// <summary>
        /// Reverses the four bytes of the float's bit pattern through the byte-array overload and
        /// reinterprets the result as a float.
        /// </summary>
        public static float changeEndianess(this float value)
        {
            return BitConverter.ToSingle(changeEndianess(BitConverter.GetBytes(value), 0, 4), 0);
        }

        public static double changeEndianess(this double value)
        {
            return BitConverter.ToDouble(changeEndianess(BitConverter.GetBytes(value), 0, 8), 0);
        }

        /// <summary>
        /// Only lengths 4 and 8 are handled; anything else throws ArgumentException. The bytes at
        /// offset are read as one integer in host order, swapped and written to a new array of that
        /// length, and data itself is left unchanged.
        /// </summary>
        public static byte[] changeEndianess(this byte[] data, int offset, int len)
        {
            switch (len)
            {
                case 4:
                    return BitConverter.GetBytes(changeEndianess(BitConverter.ToUInt32(data, offset)));

                case 8:
                    return BitConverter.GetBytes(changeEndianess(BitConverter.ToUInt64(data, offset)));

                default:
                    throw new ArgumentException();
            }
        }

        /// <summary>
        /// dataSize must be a power of two for the mask to work. Adding dataSize - 1 and clearing
        /// the low bits rounds up: alignUp(13, 4) = 16 &amp; ~3 = 16, while alignUp(16, 4) = 19
        /// &amp; ~3 = 16 stays put.
        /// </summary>
        public static int alignUp(this int address, int dataSize)
        {
            return (address + (dataSize - 1)) & ~(dataSize - 1);
        }

        /// <summary>
        /// Clears the low bits to round down, so alignDown(13, 4) = 12; dataSize must be a power of
        /// two.
        /// </summary>
        public static int alignDown(this int address, int dataSize)
        {
            return (address & ~(dataSize - 1));
        }

        /// <summary>
        /// Ceiling division by eight: 12 bits need 1 + 1 = 2 bytes, and 16 bits need exactly 2.
        /// </summary>
        public static int getByteLenFromBitLen(this int bitLength) => (bitLength / 8) + ((bitLength % 8) > 0 ? 1 : 0);

        /// <summary>
        /// Reads the two hex characters at offset as one byte; offset is passed by value, so the
        /// caller's index does not move.
        /// </summary>
        public static byte toByte(this string s, int offset)
        {
            return (byte)fromHexStr(s, ref offset, 2);
        }

        /// <summary>
        /// Accumulates four bits per character from offset up to offset + len, or to the end of the
        /// string when len is 0, and leaves offset just past the last character read. Characters
        /// are not checked: anything below 'A' is taken as a decimal digit, and anything else is
        /// folded to upper case with 0x5F. "1f" gives 1, then 1 * 16 + 15 = 31. The result is an
        /// int, so only the last eight digits survive the shifts.
        /// </summary>
        public static int fromHexStr(string s, ref int offset, int len = 0)
        {
            int r = 0;
            int endIdx = offset + ((len == 0) ? (s.Length - offset) : len);
            while (offset < endIdx)
            {
                r <<= 4;
                var val = s[offset++];
                if (val < 'A')
                    r += val - '0';
                else
                    r += (val & 0x5F) - 'A' + 0xA;
            }
            return r;
        }

        /// <summary>
        /// Appends len upper-case hex digits from the low nibbles of value to s, most significant
        /// first; higher digits are dropped. Each new digit is inserted just before the i digits
        /// already written, so for 0x2A and len 2 the text grows from "A" to "2A".
        /// </summary>
        public static void toHexStr(StringBuilder s, int value, int len)
        {
            for (int i = 0; i < len; i++)
            {
                var val = (value & 0xF);
                var ch = (char)((val < 0xA) ? ('0' + val) : ('A' + val - 0xA));
                s.Insert(s.Length - i, ch); // Number of remaining digits before we insert
                value >>= 4;
            }
        }

        /// <summary>
        /// Builds the serializer with the current directory set to the temp folder and restores the
        /// old directory in finally, even if the constructor throws. The current directory belongs
        /// to the whole process, so other threads see the temp folder in the meantime. Null or
        /// empty extraTypes selects the single-type constructor.
        /// </summary>
        public static XmlSerializer getXmlSerializer(Type type, Type[] extraTypes = null)
        {
            var currDir = Environment.CurrentDirectory;
            try
            {
                Environment.CurrentDirectory = Path.GetTempPath();
                return (extraTypes == null || extraTypes.Length == 0) ? new XmlSerializer(type) : new XmlSerializer(type, extraTypes);
            }
            finally
            {
                // A failure to restore the directory is swallowed, so it cannot replace the
                // serializer result or the constructor's exception.
                try { Environment.CurrentDirectory = currDir; } catch { }
            }
        }

        /// <summary>
        /// Reads one XML document from the stream and casts it to T; serializer and cast exceptions
        /// reach the caller.
        /// </summary>
        public static T deserialize<T>(Stream stream, Type[] extraTypes = null)
        {
            return (T)getXmlSerializer(typeof(T), extraTypes).Deserialize(stream);
        }

        /// <summary>
        /// Both properties are null when there is no entry assembly, for example when called from
        /// unmanaged code.
        /// </summary>
        public static string AppName => Assembly.GetEntryAssembly()?.GetName()?.Name;

        public static Version AppVersion => Assembly.GetEntryAssembly()?.GetName()?.Version;

        #endregion

        #region castToObjType

        /// <summary>
        /// Converts a double into the unsigned bit pattern of the given type and reports its width
        /// in bits. Integer types are truncated toward zero by casts, signed and unsigned alike, so
        /// UBYTE 200.9 gives 200. The float types return their IEEE bits, so FLOAT32_IEEE 1.0 gives
        /// 0x3F800000. FLOAT16_IEEE and any other type throw NotSupportedException, which the
        /// formatters below do not catch.
        /// </summary>
        private static ulong castToObjType(double rawValue, DATA_TYPE dataType, out int dataSize)
        {
            switch (dataType)
            {
                case DATA_TYPE.UBYTE:
                case DATA_TYPE.SBYTE:
                    dataSize = 8;
                    return (byte)rawValue;

                case DATA_TYPE.UWORD:
                case DATA_TYPE.SWORD:
                    dataSize = 16;
                    return (ushort)rawValue;

                case DATA_TYPE.ULONG:
                case DATA_TYPE.SLONG:
                    dataSize = 32;
                    return (uint)rawValue;

                case DATA_TYPE.A_UINT64:
                case DATA_TYPE.A_INT64:
                case DATA_TYPE.BITFIELD:
                    dataSize = 64;
                    return (ulong)rawValue;

                case DATA_TYPE.FLOAT32_IEEE:
                    var dblVal32 = Convert.ToSingle(rawValue);
                    uint _uint = BitConverter.ToUInt32(BitConverter.GetBytes(dblVal32), 0);
                    dataSize = 32;
                    return _uint;

                case DATA_TYPE.FLOAT64_IEEE:
                    ulong _ulong = BitConverter.ToUInt64(BitConverter.GetBytes(rawValue), 0);
                    dataSize = 64;
                    return _ulong;

                default:
                    throw new NotSupportedException(dataType.ToString());
            }
        }

        /// <summary>
        /// NaN short-circuits to "NaN". Otherwise the bit pattern from castToObjType is printed in
        /// decimal, so for float types the digits are the raw bits: FLOAT32_IEEE 1.0 prints
        /// 1065353216.
        /// </summary>
        public static string toDecimalString(this double rawValue, DATA_TYPE dataType)
        {
            if (Double.IsNaN(rawValue))
                return "NaN";
            try
            {
                var value = castToObjType(rawValue, dataType, out int dataSize);
                return value.ToString();
            }
            catch (OverflowException)
            {
                return "NaN";
            }
        }

        /// <summary>
        /// The value is already an integer, so dataType plays no part and the number is printed as
        /// it is.
        /// </summary>
        public static string toDecimalString(this ulong rawValue, DATA_TYPE dataType)
        {
            return rawValue.ToString();
        }

        public static string toHexString(this double rawValue, DATA_TYPE dataType, bool removeLeadingZeros)
        {
            if (Double.IsNaN(rawValue))
                return "NaN";
            try
            {
                var value = castToObjType(rawValue, dataType, out int dataSize);
                return toHexString(value, removeLeadingZeros);
            }
            catch (OverflowException)
            {
                return "NaN";
            }
        }

        /// <summary>
        /// The X format adds no padding, so 255 becomes "0xFF". The loop strips zeros after the
        /// prefix but stops at one remaining digit, which keeps zero as "0x0".
        /// </summary>
        public static string toHexString(this ulong rawValue, bool removeLeadingZeros)
        {
            var s = new StringBuilder($"0x{rawValue:X}");
            if (removeLeadingZeros)
            {
                while (s.Length > 3)
                {
                    if (s[2] != '0')
                        break;
                    s.Remove(2, 1);
                }
            }
            return s.ToString();
        }

        public static string toBinaryString(this double rawValue, DATA_TYPE dataType, bool removeLeadingZeros)
        {
            if (Double.IsNaN(rawValue))
                return "NaN";
            try
            {
                var value = castToObjType(rawValue, dataType, out int dataSize);
                return toBinaryString(value, dataType, removeLeadingZeros);
            }
            catch (OverflowException)
            {
                return "NaN";
            }
        }

        /// <summary>
        /// Writes exactly getSizeInBit(dataType) digits, testing one bit per pass and inserting it
        /// at the front so the most significant bit ends up first; bits above that width are
        /// ignored. 5 with UBYTE gives "00000101", or "101" with removeLeadingZeros, and a zero
        /// value keeps a single "0". Types unknown to getSizeInByte throw NotSupportedException.
        /// </summary>
        public static string toBinaryString(this ulong rawValue, DATA_TYPE dataType, bool removeLeadingZeros)
        {
            var s = new StringBuilder();
            ulong bit = 1;
            int len = getSizeInBit(dataType);
            for (int i = 0; i < len; i++)
            {
                s.Insert(0, ((0UL < (bit & rawValue)) ? '1' : '0'));
                bit <<= 1;
            }
            if (removeLeadingZeros)
            {
                while (s.Length > 1)
                {
                    if (s[0] == '1')
                        break;
                    s.Remove(0, 1);
                }
            }
            return s.ToString();
        }

        #endregion

        #region Parsing

        /// <summary>
        /// Only the second character is tested, folded to upper case, and the string needs more
        /// than two characters. "0x1F" and "0X1F" count as hex, "0x" alone does not, and the first
        /// character may be anything.
        /// </summary>
        private static bool isHexString(string par)
            => (par.Length > 2) && ((par[1] & 0x5F) == 'X');

        /// <summary>
        /// Hex input goes through fromHexStr from index 2 to the end and is converted from that
        /// int. Other text is parsed with invariant-culture float rules and throws on bad input.
        /// </summary>
        public static float parse2SingleVal(this string par)
        {
            if (isHexString(par))
            {
                int offset = 2;
                return fromHexStr(par, ref offset);
            }
            else
                return float.Parse(par, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// With odx set, plain text is first tried as a decimal number and, only on failure, parsed
        /// as unprefixed hex, so "10" gives 10 and "1A" gives 26. Without odx, text without a
        /// prefix must be a decimal number or double.Parse throws.
        /// </summary>
        public static double parse2DoubleVal(this string par, bool odx = false)
        {
            if (isHexString(par))
            {
                int offset = 2;
                return fromHexStr(par, ref offset);
            }
            else if (odx)
            {
                if (double.TryParse(par, NumberStyles.Float, CultureInfo.InvariantCulture, out double value))
                    return value; // try double value
                else // otherwise hex value
                    return long.Parse(par, NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            }
            else
                return double.Parse(par, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Prefixed text is parsed as a 64-bit hex number after the prefix, so "0x10" yields 16; on
        /// failure, result is NaN and false is returned. Other text uses invariant double parsing.
        /// </summary>
        public static bool tryParse2DoubleVal(this string par, out double result)
        {
            if (isHexString(par))
            {
                var ret = long.TryParse(par.Substring(2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, out long hex);
                result = ret ? hex : Double.NaN;
                return ret;
            }
            else
                return double.TryParse(par, NumberStyles.Float, CultureInfo.InvariantCulture, out result);
        }

        /// <summary>
        /// Prefixed text goes through fromHexStr, whose result is an int, before widening to long.
        /// Other text is parsed as an invariant-culture integer and throws on bad input.
        /// </summary>
        public static long parse2IntVal(this string par)
        {
            if (isHexString(par))
            {
                int offset = 2;
                return fromHexStr(par, ref offset);
            }
            else
                return long.Parse(par, NumberStyles.Integer, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Drops the prefix and switches to hex digits for prefixed text. "0x" alone is not treated
        /// as hex, so it fails as a decimal integer and returns false.
        /// </summary>
        public static bool tryParse2IntVal(this string par, out long result)
        {
            var ns = NumberStyles.Integer;
            if (isHexString(par))
            {
                par = par.Substring(2);
                ns = NumberStyles.AllowHexSpecifier;
            }
            return long.TryParse(par, ns, CultureInfo.InvariantCulture, out result);
        }

        #endregion

        #region Byte conversion

        /// <summary>
        /// Counts trailing zero bits by shifting right until bit 0 is set, so 0x0F00 gives 8. A
        /// zero mask never sets bit 0, so the 64-pass limit ends the loop with 64.
        /// </summary>
        public static int getShiftCount(this ulong bitmask)
        {
            int sCount = 0;
            while (sCount < 64 && (bitmask & 1) == 0)
            {
                bitmask >>= 1;
                sCount++;
            }
            return sCount;
        }

        /// <summary>
        /// Sets the lowest length bits, so 3 gives 0b111 = 7. Length 0 throws; from 64 on, the
        /// extra shifts push ones out and all 64 bits stay set.
        /// </summary>
        public static ulong buildBitmask(int length)
        {
            if (length == 0)
                throw new ArgumentOutOfRangeException(nameof(length), "must be > 0");
            ulong result = 1;
            while (--length > 0)
            {
                result <<= 1;
                result |= 1;
            }
            return result;
        }

        /// <summary>
        /// Wraps text at spaces. Each word is appended and its length added to a counter that
        /// ignores spaces. Once the counter exceeds maxColumns after a word that does not end in a
        /// newline, CRLF follows and the counter restarts; otherwise a space follows. A line can
        /// run past maxColumns by the word that crossed it: "aaa bbb ccc" with 5 gives "aaa
        /// bbb\r\nccc". Null or empty text returns an empty string, and Trim drops the last
        /// separator.
        /// </summary>
        public static string getTrimmedText(this string text, int maxColumns)
        {
            if (string.IsNullOrEmpty(text))
                return string.Empty;
            var str = new StringBuilder();
            int i = 0, cnt = 0;
            var strs = text.Split(new char[] { ' ' });
            // i is incremented in the test, so the body sees 1..Length and indexes with i - 1.
            while (i++ < strs.Length)
            {
                string s = strs[i - 1];
                str.Append(s);
                cnt += s.Length;
                if (!s.EndsWith("\n") && cnt > maxColumns)
                {
                    str.Append("\r\n");
                    cnt = 0;
                }
                else
                    str.Append(' ');
            }
            return str.ToString().Trim();
        }

        public static bool convertToReference<T>(this byte[] data, out T result) where T : class
        {
            return convertToReference(data, 0, out result);
        }

        /// <summary>
        /// Pins the array at offset and lets the marshaler build a new T from the bytes there. T
        /// needs a layout Marshal can map, and at least Marshal.SizeOf(T) bytes must follow offset.
        /// An empty array throws IndexOutOfRangeException when data[offset] is addressed. The
        /// return value is always true; failures arrive as exceptions.
        /// </summary>
        public static bool convertToReference<T>(this byte[] data, int offset, out T result) where T : class
        {
            unsafe
            {
                fixed (byte* b = &data[offset])
                {
                    result = (T)Marshal.PtrToStructure((IntPtr)b, typeof(T));
                }
            }
            return true;
        }

        /// <summary>
        /// Marshals T from the start of the list and returns the bytes beyond Marshal.SizeOf(T) as
        /// additionalData, or null when there are none. With a 12-byte T and 20 bytes,
        /// additionalData holds the last 8.
        /// </summary>
        public static bool convertToReference<T>(this List<byte> data, out T result, out byte[] additionalData) where T : class
        {
            var bytes    = data.ToArray();
            additionalData = null;
            var refSize   = Marshal.SizeOf(typeof(T));
            var extraSize = bytes.Length - refSize;
            if (!convertToReference(bytes, out result))
                return false;
            if (extraSize > 0)
            {
                additionalData = new byte[extraSize];
                Buffer.BlockCopy(bytes, refSize, additionalData, 0, extraSize);
            }
            return true;
        }

        /// <summary>
        /// Marshals the instance into a temporary unmanaged block, copies the structure bytes back
        /// into a managed array and appends additionalBytes after them, so a 12-byte T with 3 extra
        /// bytes yields 15 bytes. The block is freed in finally whether or not marshaling throws.
        /// </summary>
        public static byte[] convertToByte<T>(this T instance, byte[] additionalBytes = null) where T : class
        {
            IntPtr ptr = IntPtr.Zero;
            try
            {
                int staticSize     = (UInt16)Marshal.SizeOf(typeof(T));
                int totalSize      = staticSize + (additionalBytes != null ? additionalBytes.Length : 0);
                ptr                = Marshal.AllocHGlobal(totalSize);
                // The block comes fresh from AllocHGlobal, so there are no old contents to free.
                Marshal.StructureToPtr(instance, ptr, false);
                byte[] result      = new byte[totalSize];
                Marshal.Copy(ptr, result, 0, staticSize);
                if (additionalBytes != null)
                    Buffer.BlockCopy(additionalBytes, 0, result, staticSize, additionalBytes.Length);
                return result;
            }
            finally
            {
                if (ptr != IntPtr.Zero)
                    Marshal.FreeHGlobal(ptr);
            }
        }

        /// <summary>
        /// Wraps each argument in a td cell inside one tr, adding an id attribute when id is set,
        /// with the text inserted as given. {"a","b"} with id "r1" gives &lt;tr
        /// id='r1'&gt;&lt;td&gt;a&lt;/td&gt;&lt;td&gt;b&lt;/td&gt;&lt;/tr&gt;.
        /// </summary>
        public static string buildHtmlTableLine(string[] args, string id = null)
        {
            var sb = new StringBuilder();
            sb.Append(string.IsNullOrEmpty(id) ? "<tr>" : "<tr id='" + id + "'>");
            foreach (var arg in args)
                sb.Append("<td>" + arg + "</td>");
            sb.Append("</tr>");
            return sb.ToString();
        }

        public static int getSizeInBit(this DATA_TYPE instance)
        {
            return getSizeInByte(instance) * 8;
        }

        /// <summary>
        /// BITFIELD counts as eight bytes here and FLOAT16_IEEE as two. Unlisted types throw
        /// NotSupportedException, and getSizeInBit multiplies this result by 8.
        /// </summary>
        public static int getSizeInByte(this DATA_TYPE instance)
        {
            switch (instance)
            {
                case DATA_TYPE.UBYTE:
                case DATA_TYPE.SBYTE:
                    return 1;

                case DATA_TYPE.UWORD:
                case DATA_TYPE.SWORD:
                case DATA_TYPE.FLOAT16_IEEE:
                    return 2;

                case DATA_TYPE.ULONG:
                case DATA_TYPE.SLONG:
                case DATA_TYPE.FLOAT32_IEEE:
                    return 4;

                case DATA_TYPE.A_UINT64:
                case DATA_TYPE.A_INT64:
                case DATA_TYPE.FLOAT64_IEEE:
                case DATA_TYPE.BITFIELD:
                    return 8;

                default:
                    throw new NotSupportedException(instance.ToString());
            }
        }

        /// <summary>
        /// On a little-endian host the most significant of the size low bytes comes first, so
        /// 0x0102 with size 2 becomes {0x01, 0x02}. On a big-endian host the second loop writes the
        /// least significant byte first.
        /// </summary>
        public static byte[] numToArray(this long num, int size)
        {
            var result = new byte[size];
            if (BitConverter.IsLittleEndian)
            {
                var offset = size - 1;
                for (int pos = offset; pos >= 0; pos--)
                    result[offset - pos] = (byte)((num >> (pos * 8)) & 0xFF);
                return result;
            }
            for (var i = 0; i < size; i++)
                result[i] = (byte)((num >> (i * 8)) & 0xFF);
            return result;
        }

        /// <summary>
        /// Reads size bytes starting at offset, most significant first, and advances offset by
        /// size. {0x01, 0x02} with size 2 returns 0x0102 = 258, matching numToArray on a
        /// little-endian host.
        /// </summary>
        public static long arrayToNum(this IList<byte> data, ref int offset, int size)
        {
            ulong addr = 0;
            var pos = size - 1;
            // The test uses pos before decrementing it, so inside the body pos + 1 is the tested
            // value. Shifts therefore run from (size - 1) * 8 down to 0, and the loop runs size
            // times.
            while (pos-- >= 0)
                addr |= ((ulong)data[offset++] << ((pos + 1) * 8));
            return (long)addr;
        }

        /// <summary>
        /// A mask of all ones returns the value untouched, without shifting. Otherwise the low bits
        /// of the type's width are ANDed with the mask cut to that width, and bits above the width
        /// are kept. The result is then shifted by the mask's trailing zero count: right when
        /// reading, left when writing. UWORD 0x1234 with mask 0x0F00 and shiftdown keeps 0x0200 and
        /// shifts it by 8 to 0x02. BITFIELD is not listed and throws.
        /// </summary>
        public static long setBitmask(long i64Value, DATA_TYPE dt, bool shiftdown, ulong bm = UInt64.MaxValue)
        {
            if (bm == UInt64.MaxValue)
                return i64Value;

            switch (dt)
            {
                case DATA_TYPE.UBYTE:
                case DATA_TYPE.SBYTE:
                    // ~0xFF widens to a 64-bit mask that keeps every bit above the byte, so only
                    // the byte itself is replaced by its masked value.
                    i64Value = (i64Value & (~0xFF)) + (((byte)i64Value) & (byte)bm);
                    break;

                case DATA_TYPE.UWORD:
                case DATA_TYPE.SWORD:
                case DATA_TYPE.FLOAT16_IEEE:
                    i64Value = (i64Value & (~0xFFFF)) + (((ushort)i64Value) & (ushort)bm);
                    break;

                case DATA_TYPE.ULONG:
                case DATA_TYPE.SLONG:
                case DATA_TYPE.FLOAT32_IEEE:
                    i64Value = (i64Value & (~0xFFFFFFFFL)) + (((uint)i64Value) & (uint)bm);
                    break;

                case DATA_TYPE.A_UINT64:
                case DATA_TYPE.A_INT64:
                case DATA_TYPE.FLOAT64_IEEE:
                    i64Value = i64Value & (long)bm;
                    break;

                default:
                    throw new NotSupportedException(dt.ToString());
            }

            // bm shiftdown
            if (shiftdown)
                i64Value >>= getShiftCount(bm);
            else
                i64Value <<= getShiftCount(bm);

            return i64Value;
        }

        /// <summary>
        /// Reads one value of type dt at buffer + offset. Bytes are swapped only when the host is
        /// little-endian and the data is MSB_FIRST. Signed types are sign-extended through their
        /// casts and unsigned ones zero-extended. Floats are returned straight from their bits,
        /// while integers pass through setBitmask with shiftdown. BITFIELD and FLOAT16_IEEE throw
        /// NotSupportedException.
        /// </summary>
        public static double getSingleRawValue(this IntPtr buffer, int offset, DATA_TYPE dt, BYTEORDER_TYPE bo, UInt64 bm = UInt64.MaxValue)
        {
            var bSwapEndianess = (BitConverter.IsLittleEndian && (bo == BYTEORDER_TYPE.MSB_FIRST));
            long i64Value;
            switch (dt)
            {
                case DATA_TYPE.UBYTE:
                    i64Value = Marshal.ReadByte(buffer, offset);
                    break;

                case DATA_TYPE.SBYTE:
                    i64Value = (sbyte)Marshal.ReadByte(buffer, offset);
                    break;

                case DATA_TYPE.UWORD:
                    i64Value = bSwapEndianess ? changeEndianess((ushort)Marshal.ReadInt16(buffer, offset))
                        : (ushort)Marshal.ReadInt16(buffer, offset);
                    break;

                case DATA_TYPE.SWORD:
                    i64Value = (short)(bSwapEndianess ? changeEndianess((ushort)Marshal.ReadInt16(buffer, offset))
                        : (ushort)Marshal.ReadInt16(buffer, offset));
                    break;

                case DATA_TYPE.ULONG:
                    // The swapped word is first cast to int to match ReadInt32, then the whole
                    // expression to uint, so a pattern of all ones reads as 4294967295 and not -1.
                    i64Value = (uint)(bSwapEndianess ? (int)changeEndianess((uint)Marshal.ReadInt32(buffer, offset))
                        : Marshal.ReadInt32(buffer, offset));
                    break;

                case DATA_TYPE.SLONG:
                    i64Value = bSwapEndianess ? (int)changeEndianess((uint)Marshal.ReadInt32(buffer, offset))
                        : Marshal.ReadInt32(buffer, offset);
                    break;

                case DATA_TYPE.A_UINT64:
                    i64Value = bSwapEndianess ? (long)changeEndianess((ulong)Marshal.ReadInt64(buffer, offset))
                        : Marshal.ReadInt64(buffer, offset);
                    break;

                case DATA_TYPE.A_INT64:
                    i64Value = bSwapEndianess ? (long)changeEndianess((ulong)Marshal.ReadInt64(buffer, offset))
                        : Marshal.ReadInt64(buffer, offset);
                    break;

                case DATA_TYPE.FLOAT32_IEEE:
                    var b32 = bSwapEndianess ? (int)changeEndianess((uint)Marshal.ReadInt32(buffer, offset)) : Marshal.ReadInt32(buffer, offset);
                    // GetBytes and ToSingle both use host order, so this reinterprets the 32 bits
                    // as a float without changing them.
                    return BitConverter.ToSingle(BitConverter.GetBytes((uint)b32), 0);

                case DATA_TYPE.FLOAT64_IEEE:
                    var b64 = bSwapEndianess ? (long)changeEndianess((ulong)Marshal.ReadInt64(buffer, offset)) : Marshal.ReadInt64(buffer, offset);
                    return BitConverter.ToDouble(BitConverter.GetBytes((ulong)b64), 0);

                default:
                    throw new NotSupportedException(dt.ToString());
            }

            return setBitmask(i64Value, dt, true, bm);
        }

        /// <summary>
        /// Performs the same decoding over a managed array, with BitConverter throwing when too few
        /// bytes follow offset. BITFIELD is first mapped to the narrowest unsigned type that holds
        /// bitfieldLen bits, so 12 bits are read as UWORD. Lengths outside 1..64 throw
        /// ArgumentException, and the mask then picks the field out.
        /// </summary>
        public static double getSingleRawValue(this byte[] buffer, int offset, DATA_TYPE dt, BYTEORDER_TYPE bo, UInt64 bm = UInt64.MaxValue, int bitfieldLen = 1)
        {
            var bSwapEndianess = (BitConverter.IsLittleEndian && (bo == BYTEORDER_TYPE.MSB_FIRST));
            if (dt == DATA_TYPE.BITFIELD)
            {
                if ((bitfieldLen < 1) || (bitfieldLen > 64))
                    throw new ArgumentException(string.Format("Length {0} not supported", bitfieldLen), nameof(bitfieldLen));
                if (bitfieldLen <= 8)
                    dt = DATA_TYPE.UBYTE;
                else if (bitfieldLen <= 16)
                    dt = DATA_TYPE.UWORD;
                else if (bitfieldLen <= 32)
                    dt = DATA_TYPE.ULONG;
                else
                    dt = DATA_TYPE.A_UINT64;
            }
            long i64Value;
            switch (dt)
            {
                case DATA_TYPE.UBYTE:
                    i64Value = buffer[offset];
                    break;

                case DATA_TYPE.SBYTE:
                    i64Value = (sbyte)buffer[offset];
                    break;

                case DATA_TYPE.UWORD:
                    i64Value = bSwapEndianess ? changeEndianess(BitConverter.ToUInt16(buffer, offset))
                        : BitConverter.ToUInt16(buffer, offset);
                    break;

                case DATA_TYPE.SWORD:
                    i64Value = (short)(bSwapEndianess ? changeEndianess(BitConverter.ToUInt16(buffer, offset))
                        : BitConverter.ToUInt16(buffer, offset));
                    break;

                case DATA_TYPE.ULONG:
                    i64Value = bSwapEndianess ? changeEndianess(BitConverter.ToUInt32(buffer, offset))
                        : BitConverter.ToUInt32(buffer, offset);
                    break;

                case DATA_TYPE.SLONG:
                    i64Value = (int)(bSwapEndianess ? changeEndianess(BitConverter.ToUInt32(buffer, offset))
                        : BitConverter.ToUInt32(buffer, offset));
                    break;

                case DATA_TYPE.A_UINT64:
                    i64Value = (long)(bSwapEndianess ? changeEndianess(BitConverter.ToUInt64(buffer, offset))
                        : BitConverter.ToUInt64(buffer, offset));
                    break;

                case DATA_TYPE.A_INT64:
                    i64Value = (long)(bSwapEndianess ? changeEndianess(BitConverter.ToUInt64(buffer, offset))
                        : BitConverter.ToUInt64(buffer, offset));
                    break;

                case DATA_TYPE.FLOAT32_IEEE:
                    var bA32 = bSwapEndianess ? changeEndianess(BitConverter.ToUInt32(buffer, offset)) : BitConverter.ToUInt32(buffer, offset);
                    return BitConverter.ToSingle(BitConverter.GetBytes(bA32), 0);

                case DATA_TYPE.FLOAT64_IEEE:
                    var bA64 = bSwapEndianess ? changeEndianess(BitConverter.ToUInt64(buffer, offset)) : BitConverter.ToUInt64(buffer, offset);
                    return BitConverter.ToDouble(BitConverter.GetBytes(bA64), 0);

                default:
                    throw new NotSupportedException(dt.ToString());
            }

            return setBitmask(i64Value, dt, true, bm);
        }

        /// <summary>
        /// Encodes a double as the bytes of type dt, with BITFIELD mapped to an unsigned type by
        /// bitfieldLen just as in the reader. Each integer case clamps the value into the type's
        /// range and truncates it: for UWORD, 70000 becomes 65535, -5 becomes 0 and 3.9 becomes 3.
        /// Float cases clamp to the largest finite magnitude and keep the IEEE bits. BitConverter
        /// produces the bytes in host order, and they are reordered afterwards.
        /// </summary>
        public static byte[] getSingleRawValueBuffer(this double rawValue, DATA_TYPE dt, BYTEORDER_TYPE bo, UInt64 bm = UInt64.MaxValue, int bitfieldLen = 1)
        {
            if (dt == DATA_TYPE.BITFIELD)
            {
                if ((bitfieldLen < 1) || (bitfieldLen > 64))
                    throw new ArgumentException(string.Format("Length {0} not supported", bitfieldLen), nameof(bitfieldLen));
                if (bitfieldLen <= 8)
                    dt = DATA_TYPE.UBYTE;
                else if (bitfieldLen <= 16)
                    dt = DATA_TYPE.UWORD;
                else if (bitfieldLen <= 32)
                    dt = DATA_TYPE.ULONG;
                else
                    dt = DATA_TYPE.A_UINT64;
            }

            byte[] buffer;
            switch (dt)
            {
                case DATA_TYPE.UBYTE:
                    { var uBV = (byte)Math.Max(0.0, Math.Min(rawValue, byte.MaxValue));
                        setBitmask(uBV, dt, false, bm);
                        buffer = new byte[] { uBV }; break; }

                case DATA_TYPE.SBYTE:
                    { var uBV = (byte)Math.Max(SByte.MinValue, Math.Min(rawValue, SByte.MaxValue));
                        setBitmask(uBV, dt, false, bm); buffer = new byte[] { uBV }; break; }

                case DATA_TYPE.UWORD: { var uUV = (ushort)Math.Max(0.0, Math.Min(rawValue, UInt16.MaxValue));
                        setBitmask(uUV, dt, false, bm); buffer = BitConverter.GetBytes(uUV); break; }

                case DATA_TYPE.SWORD:
                    { var uSV = (short)Math.Max(Int16.MinValue, Math.Min(rawValue, Int16.MaxValue));
                        setBitmask(uSV, dt, false, bm); buffer = BitConverter.GetBytes(uSV); break; }

                case DATA_TYPE.ULONG:
                    { var uL = (UInt32)Math.Max(0.0, Math.Min(rawValue, UInt32.MaxValue));
                        setBitmask(uL, dt, false, bm); buffer = BitConverter.GetBytes(uL); break; }

                case DATA_TYPE.SLONG:
                    { var sL = (Int32)Math.Max(Int32.MinValue, Math.Min(rawValue, Int32.MaxValue));
                        setBitmask(sL, dt, false, bm); buffer = BitConverter.GetBytes(sL); break; }

                case DATA_TYPE.A_UINT64:
                    { var uULL = (UInt64)Math.Max(0.0, Math.Min(rawValue, UInt64.MaxValue));
                        setBitmask((long)uULL, dt, false, bm); buffer = BitConverter.GetBytes(uULL); break; }

                case DATA_TYPE.A_INT64:
                    { var sLL = (Int64)Math.Max(Int64.MinValue, Math.Min(rawValue, Int64.MaxValue));
                        setBitmask(sLL, dt, false, bm); buffer = BitConverter.GetBytes(sLL); break; }

                case DATA_TYPE.FLOAT32_IEEE:
                    { rawValue = Math.Max(float.MinValue, Math.Min(rawValue, float.MaxValue));
                        var f32 = BitConverter.ToUInt32(BitConverter.GetBytes((float)rawValue), 0);
                        setBitmask(f32, dt, false, bm); buffer = BitConverter.GetBytes(f32); break; }

                case DATA_TYPE.FLOAT64_IEEE:
                    { rawValue = Math.Max(Double.MinValue, Math.Min(rawValue, Double.MaxValue));
                        var f64 = BitConverter.ToUInt64(BitConverter.GetBytes(rawValue), 0);
                        setBitmask((long)f64, dt, false, bm); buffer = BitConverter.GetBytes(f64); break; }

                default:
                    throw new NotSupportedException(dt.ToString());
            }

            // Bytes are reversed whenever host order and bo differ, in either direction, and never
            // for a single byte. UWORD 300 on a little-endian host is {0x2C, 0x01} and becomes
            // {0x01, 0x2C} for MSB_FIRST.
            if (buffer.Length > 1 && ( // swap endianess if needed
                (BitConverter.IsLittleEndian && (bo == BYTEORDER_TYPE.MSB_FIRST)) || (!BitConverter.IsLittleEndian && (bo == BYTEORDER_TYPE.MSB_LAST))))
                    Array.Reverse(buffer);

            return buffer;
        }

        /// <summary>
        /// Reverses the bit order of a byte with multiplies instead of a loop. The first multiply
        /// spreads copies of b across a 64-bit word, and the mask keeps one bit from each copy in
        /// its mirrored position. The second multiply sums those bits into one byte, and the shift
        /// and cast extract it. 0x01 gives 0x80, and 0xB0 gives 0x0D.
        /// </summary>
        public static byte reverse(byte b)
        {
            return (byte)(((b * 0x80200802UL) & 0x0884422110UL) * 0x0101010101UL >> 32);
        }

        #endregion

        /// <summary>
        /// Tries to map the whole file and return a read-only view over its full length, handing
        /// the mapping back through mmHandle; the caller must dispose both the stream and a
        /// non-null handle. If mapping or opening the view throws, any partly created handle is
        /// disposed and mmHandle is null. An exclusive read-only FileStream with an 8-byte buffer
        /// and a random-access hint is returned instead, and exceptions from that fallback reach
        /// the caller. A zero-length file cannot be mapped, so it ends up on the FileStream path.
        /// </summary>
        public static Stream tryGetMemoryMappedStream(this string file, out MemoryMappedFile mmHandle)
        {
            mmHandle = null;
            try
            {
                mmHandle = MemoryMappedFile.CreateFromFile(file);
                return mmHandle.CreateViewStream(0, new FileInfo(file).Length, MemoryMappedFileAccess.Read);
            }
            catch
            {
                mmHandle?.Dispose();
                mmHandle = null;
                return new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.None, 8, FileOptions.RandomAccess);
            }
        }
    }

    /// <summary>
    /// Carries a progress percentage fixed at construction and a Cancel flag that starts false and
    /// is the only member a handler can change.
    /// </summary>
    public sealed class ProgressArgs : EventArgs
    {
        public readonly int Percent;
        public bool Cancel;

        /// <summary>
        /// Large file progress notification
        /// </summary>
        /// <param name="percent">Between 0..100</param>
        public ProgressArgs(int percent)
        {
            Percent = percent;
        }
    }

    /// <summary>
    /// ExpandableObjectConverter lets property grids show the members as an expandable node. Each
    /// value is set once in the constructor, and TimeStamp records local time when the instance is
    /// created, not when the message is read.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    public sealed class ParserEventArgs : EventArgs
    {
        public DateTime TimeStamp { get; private set; }
        public object Source { get; private set; }
        public MessageType Type { get; private set; }
        public string Message { get; private set; }
        public ParserEventArgs(object source, MessageType type, string message)
        {
            TimeStamp = DateTime.Now;
            Source = source;
            Type = type;
            Message = message;
        }
    }

    /// <summary>
    /// Holds shared literal values. The const members are copied into calling code at compile time,
    /// while the static readonly arrays are single shared instances whose elements any caller can
    /// change.
    /// </summary>
    public static class Constants
    {
        public const string CATData = "Data";
        public const string CATDataXCPplus = "Data.XCPpLus";
        public const string CATDataLimit = "Data.Limit";
        public const string CATDataLink = "Data.Link";
        public const string CATNavigation = "Navigation";

        public const string DESCTagProperty = "This property may be used to bind any user reference to this instance.";
        public const string SHORT_NAME = "SHORT-NAME";
        public const string LONG_NAME = "LONG-NAME";
        public const string DESC = "DESC";

        /// <summary>
        /// FILE_CACHE is 1024 * 1024 = 1,048,576, and MAX_UNCOMPRESSED_ZIP is four times that,
        /// 4,194,304.
        /// </summary>
        public const int FILE_CACHE = 1024 * 1024;
        public const int MAX_POINTS_IN_MEMORY = 100000;
        public const int MAX_FRAMES_IN_MEMORY = 100000;
        public const int MAX_UNCOMPRESSED_ZIP = 4 * 1024 * 1024;
        public static readonly byte[] ZLIB_HEADER = new byte[] { 0x78, 0x01 };
        public static readonly char[] CRLF_DELIMITER = { '\r', '\n' };
        public static readonly char[] WS_DELIMITER = { ' ', '\t' };
    }

    /// <summary>
    /// A plain pair of doubles; nothing keeps Min at or below Max, and a default instance has both
    /// at zero.
    /// </summary>
    public struct sRange
    {
        public double Min, Max;

        public override string ToString()
        {
            // Each bound is rounded to two decimals using the current culture's separator, so Min
            // 1 and Max 2.5 print as "Range: 1.00..2.50" where that separator is a dot.
            return String.Format(CultureInfo.InvariantCulture, String.Format("Range: {0}..{1}", Min.ToString("f2"), Max.ToString("f2")));
        }
    }
}
