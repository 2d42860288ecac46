/*
 * Holds a calibration method as a method name and an integer version. parseParameterList takes
 * exactly the first two tokens from startIndex in that order. writeNode writes them back in the
 * same order.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

using bravelia.Helpers;


namespace bravelia.ASAP2
{
    public sealed class A2LCALIBRATION_METHOD : A2LNODE
    {
        public A2LCALIBRATION_METHOD()
            : base()
        {
            Type = A2LType.CALIBRATION_METHOD;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // Method is written with true as the third argument of write, and Version with
                // false.
                write(wr, indent, true, null, Method);
                // Version is written through int.ToString, so it goes out as decimal text.
                write(wr, indent, false, null, Version.ToString());
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCALIBRATION_METHOD(int startLine) : base(startLine) {}

        [Category(Constants.CATData)]
        public string Method { get; set; }
        [Category(Constants.CATData), TypeConverter(typeof(TCHexType))]
        public int Version { get; set; }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            Method = parameterList[offset++];
            // Tokens after the second are not read.
            Version = (int)parameterList[offset++].parse2IntVal();
            return true;
        }
    }
}
