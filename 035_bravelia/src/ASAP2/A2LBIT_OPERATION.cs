using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;


namespace bravelia.ASAP2
{
    /// <summary>
    /// Bit operation entry: an optional left or right shift with a step count, plus an optional
    /// sign-extend flag.
    /// </summary>
    public sealed class A2LBIT_OPERATION : A2LNODE
    {
        public A2LBIT_OPERATION() : base() { Type = A2LType.BIT_OPERATION; }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // Only the two shift types are written, each with its count. Any other
                // BitOperation value writes no shift line.
                switch (this.BitOperation)
                {
                    case BITOPERATION_TYPE.LEFT_SHIFT:
                    case BITOPERATION_TYPE.RIGHT_SHIFT:
                        writeValue(wr, indent, this.BitOperation.ToString(), this.Count.ToString());
                        break;
                }
                // The sign-extend keyword is always written after the shift line.
                if (this.SignExtend)
                    writeValue(wr, indent, null, A2LNODE.A2LC_SignExtend);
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

        internal A2LBIT_OPERATION(int startLine) : base(startLine) { }

        /// <summary>
        /// Enumeration to specify left- or right-shift operation for bit operands. Shifting is done in the numerical data domain.
        /// No-operation (zero-shift) may be used for SIGN_EXTEND only. The shift operation is only applicable to integer-type
        /// (unsigned and signed) arithmetic.
        /// </summary>
        [Category(Constants.CATData)]
        public BITOPERATION_TYPE BitOperation { get; set; }
        /// <summary>
        /// Attribute describing the number of steps for the bit shift operation.
        /// </summary>
        [Category(Constants.CATData)]
        public int Count { get; set; }
        /// <summary>
        /// Attribute keyword to perform a sign-extend operation on a bitwise shifted integer numerical value. Shifting and extending occur within the numerical space and
        /// lead to an integer number to be converted into the physical conversion unit (e.g. BIT_MASK 7 → RIGHT_SHIFT 5 → SIGN_EXTEND).
        /// </summary>
        [Category(Constants.CATData)]
        public bool SignExtend { get; set; }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            // A shift keyword consumes the following token as its count. A later shift keyword
            // overrides an earlier one. Unrecognised tokens are skipped.
            while (offset < parameterList.Count)
            {
                switch (parameterList[offset++])
                {
                    case "LEFT_SHIFT":
                        BitOperation = BITOPERATION_TYPE.LEFT_SHIFT;
                        Count = (int)parameterList[offset++].parse2IntVal();
                        break;
                    case "RIGHT_SHIFT":
                        BitOperation = BITOPERATION_TYPE.RIGHT_SHIFT;
                        Count = (int)parameterList[offset++].parse2IntVal();
                        break;
                    case A2LC_SignExtend:
                        SignExtend = true;
                        break;
                }
            }
            return true;
        }
    }
}
