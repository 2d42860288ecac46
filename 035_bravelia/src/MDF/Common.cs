/*
 * Shared helpers for the MDF code. They convert fixed-size zero-padded byte fields to and from
 * strings, order channels so that masters come first, and read conversion coefficients from a
 * reader. The coefficients are turned into a RationalCoeffs, which toValue then applies in either
 * direction.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.IO;
using System.Text;

namespace bravelia.MDF
{

    /// <summary>
    /// Index of the rational conversion parameters P1 to P6.
    /// </summary>
    internal enum RationFormulaCoeffs { cfdprbP1, cfdprbP2, cfdprbP3, cfdprbP4, cfdprbP5, cfdprbP6 }

    internal static class Common
    {
        #region Fields
        /// <summary>
        /// Created without a DateTimeKind, so its Kind is Unspecified.
        /// </summary>
        internal static DateTime Epoch = new DateTime(1970, 1, 1);
        internal static readonly string[] exclude = { "ASAP2Lib", "ASAP2L00" };
        #endregion Fields

        #region Methods


        internal static string getString(byte[] bytes) => getEncodedString(bytes, Encoding.ASCII);
        /// <summary>
        /// Trim removes leading and trailing NULs, and anything after an embedded NUL is then cut
        /// off, so bytes "AB\0CD\0\0" give "AB". Null input gives an empty string rather than null.
        /// </summary>
        internal static string getEncodedString(byte[] bytes, Encoding encoding)
        {
            if (bytes == null)
                return String.Empty;
            string s = encoding.GetString(bytes).Trim('\0');
            if ((s.IndexOf('\0')) >= 0)
                s = s.Substring(0, s.IndexOf('\0'));
            return s;
        }

        /// <summary>
        /// Always allocates a zeroed array of desiredSize, so a null or empty string yields all
        /// zero bytes. With truncate set, at most desiredSize - 1 characters are copied and the
        /// last byte stays zero as a terminator: size 4 and "HELLO" give "HEL" plus a zero. The
        /// copy length is counted from s.Length and the text is encoded with Encoding.Default.
        /// </summary>
        internal static void setStringBytes(out byte[] bytes, int desiredSize, string s, bool truncate = true)
        {
            bytes = new byte[desiredSize];
            if (!String.IsNullOrEmpty(s))
                Buffer.BlockCopy(Encoding.Default.GetBytes(s), 0, bytes, 0, Math.Min(s.Length, truncate ? desiredSize - 1 : desiredSize));
        }

        /// <summary>
        /// Master and virtual master channels sort first. Channels of the same kind are ordered by
        /// name.
        /// </summary>
        internal static int CompareByTypeAndName(ICNBLOCK x, ICNBLOCK y)
        {
            // Reference-equal channels compare as equal. Otherwise a master or virtual master x
            // comes before any other kind of y, and a master-kind y puts x after it. Names are
            // compared with string.CompareTo, which is culture-sensitive.
            if (x == y)
                return 0;
            if (x.ChannelType == ChannelType.Master || x.ChannelType == ChannelType.VirtualMaster)
                return (y.ChannelType == ChannelType.Master || y.ChannelType == ChannelType.VirtualMaster) ? x.Name.CompareTo(y.Name) : -1;
            if (y.ChannelType == ChannelType.Master || y.ChannelType == ChannelType.VirtualMaster)
                return 1;
            return x.Name.CompareTo(y.Name);
        }

        /// <summary>
        /// Reads count consecutive doubles from the reader's current position, advancing it by 8 ×
        /// count bytes. compuCoeffs is null unless count is 2 or 6.
        /// </summary>
        internal static double[] getCoefficients(BinaryReader br, int count, out RationalCoeffs compuCoeffs)
        {
            double[] coeffs = new double[count];
            for (int i = 0; i < count; i++)
                coeffs[i] = br.ReadDouble();
            compuCoeffs = getCompuCoeffs(coeffs);
            return coeffs;
        }

        internal static RationalCoeffs getCompuCoeffs(double[] coeffs)
        {
            // Two values are passed swapped, as (coeffs[1], coeffs[0]). Six values are taken as
            // the rational P1..P6 set. Any other length gives null, and toValue dereferences c, so
            // that null must not reach it.
            switch (coeffs.Length)
            {
                case 2:
                    return new RationalCoeffs(coeffs[1], coeffs[0]); //linear
                case 6:
                    return new RationalCoeffs(coeffs, false); //rational
                default:
                    return null; //unknown
            }
        }

        internal static double toValue(double value, RationalCoeffs c, bool toRaw = false)
        {
            // toRaw inverts the conversion towards a FLOAT64_IEEE raw value; otherwise the value
            // is converted to physical.
            if (toRaw)
                return c.toRaw(value, DATA_TYPE.FLOAT64_IEEE);
            return c.toPhysical(value);
        }


        #endregion Methods

    }
}
