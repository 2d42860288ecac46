/*
 * Holds a calibration handle node: an optional text and a list of unsigned handle values.
 * parseParameterList walks the tokens from startIndex. The token after CALIBRATION_HANDLE_TEXT
 * becomes the text, and every other token is parsed as a number and appended. writeNode writes the
 * text first, then all handles as one block with one hex value per line.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;


namespace bravelia.ASAP2
{
    public sealed class A2LCALIBRATION_HANDLE : A2LNODE
    {
        public A2LCALIBRATION_HANDLE()
            : base()
        {
            Type = A2LType.CALIBRATION_HANDLE;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                if (!string.IsNullOrEmpty(this.Text))
                    write(wr, indent, true, "CALIBRATION_HANDLE_TEXT", Text);
                StringBuilder sb = new StringBuilder();
                // A null or empty Handles list writes no value block at all.
                if (null != Handles && Handles.Count > 0)
                {
                    for (int i = 0; i < Handles.Count; i++)
                    {
                        // Each handle adds indent, hex value and newline. For handles 1 and 2 this
                        // gives indent, hex1, newline, indent, hex2, newline before trimming.
                        sb.AppendFormat("{0}{1}{2}", indent, toHex(Handles[i]), Environment.NewLine);
                    }
                    // The first indent and the final newline are cut, so the block starts with the
                    // first value and ends without a line break; the indent is passed to
                    // writeValue separately.
                    sb.Remove(0, indent.Length);
                    sb.Remove(sb.Length - Environment.NewLine.Length, Environment.NewLine.Length);
                    writeValue(wr, indent, null, sb.ToString());
                }
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // Because this call sits in finally, base.writeNode runs even when writing the
                // fields above throws.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LCALIBRATION_HANDLE(int startLine) : base(startLine) {}

        /// <summary>
        /// Description of a calibration handle .
        /// </summary>
        [Category(Constants.CATData)]
        public List<uint> Handles { get; set; }
        /// <summary>
        /// Description of a calibration handle .
        /// </summary>
        [Category(Constants.CATData)]
        public string Text { get; set; }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            while (offset < parameterList.Count)
            {
                // The keyword must be followed by a token. Both tokens are consumed, so the text
                // is never also parsed as a handle.
                if (parameterList[offset] == "CALIBRATION_HANDLE_TEXT")
                {
                    Text = parameterList[++offset];
                    ++offset;
                }
                else
                {
                    // Handles is created only when a numeric token appears, so it stays null
                    // otherwise; writeNode checks for that.
                    if (null == Handles)
                        Handles = new List<uint>();
                    Handles.Add((uint)parameterList[offset++].parse2IntVal());

                }
            }
            return true;
        }
    }
}
