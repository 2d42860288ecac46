/*
 * Defines the node types for the KWP sections of an A2L description and converts each one between
 * a parsed token list and text. Each parseParameterList reads tokens from startIndex in a fixed
 * order and casts numbers to ushort, uint or byte. Runs of bytes that follow a keyword token are
 * gathered into arrays. Each writeNode writes the same fields back in the same order, indented by
 * getContextIndent, and wraps any error in a WriterException that carries the node. The base
 * writeNode runs in a finally block, so it runs even when writing fails. A2LKWP_FLASH_COPY derives
 * from A2LKWP_FLASH, reuses its three byte arrays and adds two copy-mode fields.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms.Design;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

#pragma warning disable 1573, 1591


namespace bravelia.ASAP2.KWP
{
    /// <summary>
    /// Holds any number of KWP_TIMING and USDTP_TIMING entries, which may appear mixed in any order
    /// in the token list.
    /// </summary>
    public sealed class A2LKWP_TIME_DEF : A2LKWP_NODE
    {
        /// <summary>
        /// Stays null until a parse finds at least one entry of its kind, and writeNode skips it
        /// while it is null or empty.
        /// </summary>
        KWP_TIME_DEF[] mTimeDefs;
        KWP_USDTP_TIMING[] mUSDTPTimings;

        public A2LKWP_TIME_DEF()
        {
            Type = A2LType.TIME_DEF;
        }

        /// <summary>
        /// Each kind of entry is built in one StringBuilder, one line per entry, with every value
        /// as four hex digits. For example, p1Max 20 is written as 0x0014.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string prefix = getContextIndent(this, true);
                wr.WriteLine();
                StringBuilder sb = new StringBuilder();
                if (TimeDefs != null && TimeDefs.Length>0)
                {
                    foreach (KWP_TIME_DEF d in TimeDefs)
                        sb.AppendFormat("{6}KWP_TIMING\t0x{0:X4}\t0x{1:X4}\t0x{2:X4}\t0x{3:X4}\t0x{4:X4}\t0x{5:X4}\r\n",
                            d.p1Max, d.p2Min, d.p2Max, d.p3Min, d.p3Max, d.p4Min, prefix);
                    // Removes the final CR LF that the last AppendFormat added, because WriteLine
                    // ends the line itself. The Length check above ensures the loop has added at
                    // least one line before this runs.
                    sb.Remove(sb.Length - 2, 2);
                    wr.WriteLine(sb);
                }
                if (USDTPTimings != null && USDTPTimings.Length>0)
                { 
                    // The builder is shared with the KWP_TIMING block, so it is cleared to keep
                    // those lines from being written a second time.
                    sb.Clear();
                    foreach (KWP_USDTP_TIMING d in USDTPTimings)
                        sb.AppendFormat("{3}USDTP_TIMING\t0x{0:X4}\t0x{1:X4}\t0x{2:X4}\r\n", d.AS, d.BS, d.CD, prefix);
                 sb.Remove(sb.Length - 2, 2);
                    wr.WriteLine(sb);
                }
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

        internal A2LKWP_TIME_DEF(int startLine) : base(startLine) { }

        [Category("Data")]
        public KWP_TIME_DEF[] TimeDefs
        {
            get { return mTimeDefs; }
            set { mTimeDefs = value; }
        }

        [Category("Data")]
        public KWP_USDTP_TIMING[] USDTPTimings
        {
            get { return mUSDTPTimings; }
            set { mUSDTPTimings = value; }
        }

        /// <summary>
        /// Reads a keyword token and then that keyword's fixed number of operands: six for
        /// KWP_TIMING, three for USDTP_TIMING. A token that matches neither keyword is skipped, one
        /// token at a time. For example, the tokens KWP_TIMING plus six numbers, then USDTP_TIMING
        /// 1 2 3, give one entry of each kind.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            List<KWP_TIME_DEF> timeDefs = new List<KWP_TIME_DEF>();
            List<KWP_USDTP_TIMING> usdtpTimings = new List<KWP_USDTP_TIMING>();
            while (index < parameterList.Count)
            {
                // The index moves past the keyword before the switch, so each case starts reading
                // at its first operand.
                switch (parameterList[index++])
                {
                    case "KWP_TIMING":
                        KWP_TIME_DEF def;
                        timeDefs.Add(def = new KWP_TIME_DEF());
                        def.p1Max = (ushort)parameterList[index++].parse2IntVal();
                        def.p2Min = (ushort)parameterList[index++].parse2IntVal();
                        def.p2Max = (ushort)parameterList[index++].parse2IntVal();
                        def.p3Min = (ushort)parameterList[index++].parse2IntVal();
                        def.p3Max = (ushort)parameterList[index++].parse2IntVal();
                        def.p4Min = (ushort)parameterList[index++].parse2IntVal();
                        break;
                    case "USDTP_TIMING":
                        KWP_USDTP_TIMING ut;
                        usdtpTimings.Add(ut = new KWP_USDTP_TIMING());
                        ut.AS = (ushort)parameterList[index++].parse2IntVal();
                        ut.BS = (ushort)parameterList[index++].parse2IntVal();
                        ut.CD = (ushort)parameterList[index++].parse2IntVal();
                        break;
                }
            }
            // An array is replaced only when entries were found, so a section with no entries of a
            // kind leaves that property unchanged.
            if (timeDefs.Count > 0) TimeDefs = timeDefs.ToArray();
            if (usdtpTimings.Count > 0) USDTPTimings = usdtpTimings.ToArray();
            return true;
        }
    }

    /// <summary>
    /// A copy mode and a diagnostic-mode byte, optionally followed by the COPY_PARA keyword and its
    /// bytes.
    /// </summary>
    public sealed class A2LKWP_COPY : A2LKWP_NODE
    {
        KWP_COPY_MODE mFLASHToRAMMode;
        byte mFLASHToRAMDiagMode;
        byte[] mCOPY_PARA;

        public A2LKWP_COPY()
        {
            Type = A2LType.COPY;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string prefix = getContextIndent(this, true);
                wr.WriteLine();
                // The fields are written in the same positional order that parseParameterList
                // reads them. The diagnostic mode is written through toHex.
                A2LNODE.writeValue(wr, prefix, null, FLASHToRAMMode.ToString());                
                A2LNODE.writeValue(wr, prefix, null, toHex(FLASHToRAMDiagMode));
                A2LNODE.writeArray(wr, prefix, A2LC_COPY_PARA, COPY_PARA, true);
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

        internal A2LKWP_COPY(int startLine) : base(startLine) { }

        [Category("Data"), XmlAttribute, DefaultValue(KWP_COPY_MODE.RAM_InitByECU)]
        public KWP_COPY_MODE FLASHToRAMMode
        {
            get { return mFLASHToRAMMode; }
            set { mFLASHToRAMMode = value; }
        }

        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public byte FLASHToRAMDiagMode
        {
            get { return mFLASHToRAMDiagMode; }
            set { mFLASHToRAMDiagMode = value; }
        }

        [Category("Data")]
        public byte[] COPY_PARA
        {
            get { return mCOPY_PARA; }
            set { mCOPY_PARA = value; }
        }

        /// <summary>
        /// The first two tokens are positional. If a third token exists and equals A2LC_COPY_PARA,
        /// every token after it is read as a byte. If the third token is anything else, the rest of
        /// the list is ignored.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            FLASHToRAMMode = parameterList[index++].parseEnum<KWP_COPY_MODE>(parser, this, false);
            FLASHToRAMDiagMode = (byte)parameterList[index++].parse2IntVal();
            if (index < parameterList.Count)
            {
                if (parameterList[index++] == A2LC_COPY_PARA)
                {
                    List<byte> list = new List<byte>();
                    while (index < parameterList.Count)
                        list.Add((byte)parameterList[index++].parse2IntVal());
                    // A keyword with no bytes after it leaves COPY_PARA unchanged rather than
                    // setting it to an empty array.
                    if (list.Count > 0) COPY_PARA = list.ToArray();
                }
            }
            return true;
        }
    }

    /// <summary>
    /// Not sealed, because A2LKWP_FLASH_COPY derives from it and fills the same three byte arrays.
    /// </summary>
    public class A2LKWP_FLASH : A2LKWP_NODE
    {
        KWP_FLASH_MODE mRAMToFLASHMode;
        ushort mRAMToFLASHRoutineNo;
        KWP_FLASH_RESULT mResult;
        byte[] mCOPY_FRAME;
        byte[] mRNC_RESULT;
        byte[] mCOPY_PARA;

        public A2LKWP_FLASH()
        {
            Type = A2LType.FLASH;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string prefix = getContextIndent(this, true);
                wr.WriteLine();
                A2LNODE.writeValue(wr, prefix, null, RAMToFLASHMode.ToString());
                A2LNODE.writeValue(wr, prefix, null, RAMToFLASHRoutineNo.ToString());
                A2LNODE.writeValue(wr, prefix, null, Result.ToString());
                A2LNODE.writeArray(wr, prefix, A2LC_COPY_FRAME, COPY_FRAME, false);
                A2LNODE.writeArray(wr, prefix, A2LC_RNC_RESULT, RNC_RESULT, true);
                A2LNODE.writeArray(wr, prefix, A2LC_COPY_PARA, COPY_PARA, true);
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

        internal A2LKWP_FLASH(int startLine) : base(startLine) { }

        [Category("Data"), XmlAttribute, DefaultValue(KWP_FLASH_MODE.TOOLFLASHBACK)]
        public KWP_FLASH_MODE RAMToFLASHMode
        {
            get { return mRAMToFLASHMode; }
            set { mRAMToFLASHMode = value; }
        }

        [Category("Data"), XmlAttribute]
        public ushort RAMToFLASHRoutineNo
        {
            get { return mRAMToFLASHRoutineNo; }
            set { mRAMToFLASHRoutineNo = value; }
        }

        [Category("Data"), XmlAttribute, DefaultValue(KWP_FLASH_RESULT.RequestRoutineResults)]
        public KWP_FLASH_RESULT Result
        {
            get { return mResult; }
            set { mResult = value; }
        }

        [Category("Data")]
        public byte[] COPY_FRAME
        {
            get { return mCOPY_FRAME; }
            set { mCOPY_FRAME = value; }
        }

        [Category("Data")]
        public byte[] RNC_RESULT
        {
            get { return mRNC_RESULT; }
            set { mRNC_RESULT = value; }
        }

        [Category("Data")]
        public byte[] COPY_PARA
        {
            get { return mCOPY_PARA; }
            set { mCOPY_PARA = value; }
        }

        /// <summary>
        /// Three positional tokens come first. After them, each keyword token selects which list
        /// receives the numbers that follow it. Example: the tokens frame-keyword, 1, 2,
        /// result-keyword, 3, frame-keyword, 4 give COPY_FRAME {1,2,4} and RNC_RESULT {3}, because
        /// naming a keyword again resumes appending to its list.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            RAMToFLASHMode = parameterList[index++].parseEnum<KWP_FLASH_MODE>(parser, this, false);
            RAMToFLASHRoutineNo = (ushort)parameterList[index++].parse2IntVal();
            Result = parameterList[index++].parseEnum<KWP_FLASH_RESULT>(parser, this, false);
            List<byte> frame = new List<byte>();
            List<byte> result = new List<byte>();
            List<byte> para = new List<byte>();
            // While this is null, numeric tokens that come before the first keyword are dropped.
            List<byte> list = null;
            while (index < parameterList.Count)
            {
                string val;
                switch (val = parameterList[index++])
                {
                    case A2LC_COPY_FRAME:
                        list = frame;
                        break;
                    case A2LC_RNC_RESULT:
                        list = result;
                        break;
                    case A2LC_COPY_PARA:
                        list = para;
                        break;
                    default:
                        if (list!=null) list.Add((byte)val.parse2IntVal());
                        break;
                }
            }
            // Only lists that received bytes replace the properties, so a keyword with no values
            // leaves its array unchanged.
            if (frame.Count > 0) COPY_FRAME = frame.ToArray();
            if (result.Count > 0) RNC_RESULT = result.ToArray();
            if (para.Count > 0) COPY_PARA = para.ToArray();
            return true;
        }
    }

    /// <summary>
    /// Adds the FLASH-to-RAM copy mode and diagnostic byte, which come after the three flash fields
    /// in both the token list and the written text.
    /// </summary>
    public sealed class A2LKWP_FLASH_COPY : A2LKWP_FLASH
    {
        KWP_COPY_MODE mFLASHToRAMMode;
        byte mFLASHToRAMDiagMode;

        public A2LKWP_FLASH_COPY()
        {
            Type = A2LType.FLASH_COPY;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                // Writes its own complete field sequence, with the two copy fields between Result
                // and the byte arrays. This matches the order used by parseParameterList below.
                string prefix = getContextIndent(this, true);
                wr.WriteLine();
                A2LNODE.writeValue(wr, prefix, null, RAMToFLASHMode.ToString());
                A2LNODE.writeValue(wr, prefix, null, RAMToFLASHRoutineNo.ToString());
                A2LNODE.writeValue(wr, prefix, null, Result.ToString());
                A2LNODE.writeValue(wr, prefix, null, FLASHToRAMMode.ToString());
                A2LNODE.writeValue(wr, prefix, null, toHex(FLASHToRAMDiagMode));
                A2LNODE.writeArray(wr, prefix, A2LC_COPY_FRAME, COPY_FRAME, false);
                A2LNODE.writeArray(wr, prefix, A2LC_RNC_RESULT, RNC_RESULT, true);
                A2LNODE.writeArray(wr, prefix, A2LC_COPY_PARA, COPY_PARA, true);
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

        internal A2LKWP_FLASH_COPY(int startLine) : base(startLine) { }

        [Category("Data"), XmlAttribute, DefaultValue(KWP_COPY_MODE.RAM_InitByECU)]
        public KWP_COPY_MODE FLASHToRAMMode
        {
            get { return mFLASHToRAMMode; }
            set { mFLASHToRAMMode = value; }
        }

        [Category("Data"), XmlAttribute]
        public byte FLASHToRAMDiagMode
        {
            get { return mFLASHToRAMDiagMode; }
            set { mFLASHToRAMDiagMode = value; }
        }

        /// <summary>
        /// Does not call the A2LKWP_FLASH parser. It reads five positional tokens and then runs the
        /// same keyword-driven loop that sorts bytes into the frame, result and parameter lists.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            RAMToFLASHMode = parameterList[index++].parseEnum<KWP_FLASH_MODE>(parser, this, false);
            RAMToFLASHRoutineNo = (ushort)parameterList[index++].parse2IntVal();
            Result = parameterList[index++].parseEnum<KWP_FLASH_RESULT>(parser, this, false);
            FLASHToRAMMode = parameterList[index++].parseEnum<KWP_COPY_MODE>(parser, this, false);
            FLASHToRAMDiagMode = (byte)parameterList[index++].parse2IntVal();
            List<byte> frame = new List<byte>();
            List<byte> result = new List<byte>();
            List<byte> para = new List<byte>();
            // Numbers that come before any keyword are discarded, because this stays null until a
            // keyword is seen.
            List<byte> list = null;
            while (index < parameterList.Count)
            {
                string val;
                switch (val = parameterList[index++])
                {
                    case A2LC_COPY_FRAME:
                        list = frame;
                        break;
                    case A2LC_RNC_RESULT:
                        list = result;
                        break;
                    case A2LC_COPY_PARA:
                        list = para;
                        break;
                    default:
                        if (list != null) list.Add((byte)val.parse2IntVal());
                        break;
                }
            }
            if (frame.Count > 0) COPY_FRAME = frame.ToArray();
            if (result.Count > 0) RNC_RESULT = result.ToArray();
            if (para.Count > 0) COPY_PARA = para.ToArray();
            return true;
        }
    }

    /// <summary>
    /// Two CAN identifiers, one for the ECU and one for the tester, read in that order.
    /// </summary>
    public sealed class A2LKWP_ADDRESS : A2LKWP_NODE
    {
        uint mCANIdECU;
        uint mCANIdTester;

        /// <summary>
        /// Returns true for every instance, overriding the base property with a constant value.
        /// </summary>
        public override bool FilterFromWrite { get { return true; } }

        public A2LKWP_ADDRESS()
        {
            Type = A2LType.ADDRESS;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string prefix = getContextIndent(this, true);
                wr.WriteLine();
                // Both identifiers are written through toHex in the order that parseParameterList
                // reads them.
                A2LNODE.writeValue(wr, prefix, null, toHex(CANIdECU));
                A2LNODE.writeValue(wr, prefix, null, toHex(CANIdTester));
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

        internal A2LKWP_ADDRESS(int startLine) : base(startLine) { }

        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint CANIdECU
        {
            get { return mCANIdECU; }
            set { mCANIdECU = value; }
        }

        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint CANIdTester
        {
            get { return mCANIdTester; }
            set { mCANIdTester = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // Reads exactly two positional tokens, and any tokens after them are ignored.
            int index = startIndex;
            CANIdECU = (uint)parameterList[index++].parse2IntVal();
            CANIdTester = (uint)parameterList[index++].parse2IntVal();
            return true;
        }
    }

    /// <summary>
    /// A checksum type, an active-page flag, a local routine number and a result mode, followed by
    /// optional RNC_RESULT bytes.
    /// </summary>
    public sealed class A2LKWP_CHECKSUM : A2LKWP_NODE
    {
        uint mChkSumType;
        bool mOnlyOnActivePage;
        ushort mLocalRoutineNo;
        KWP_FLASH_RESULT mResult;
        byte[] mRNC_RESULT;

        public A2LKWP_CHECKSUM()
        {
            Type = A2LType.CHECKSUM;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string prefix = getContextIndent(this, true);
                wr.WriteLine();
                A2LNODE.writeValue(wr, prefix, null, toHex(ChkSumType));
                // The flag is written as 1 or 0. This matches the parser below, which treats only
                // the exact token "1" as true.
                A2LNODE.writeValue(wr, prefix, null, OnlyOnActivePage ? "1" : "0");
                A2LNODE.writeValue(wr, prefix, null, LocalRoutineNo.ToString());
                A2LNODE.writeValue(wr, prefix, null, Result.ToString());
                A2LNODE.writeArray(wr, prefix, A2LC_RNC_RESULT, RNC_RESULT, true);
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

        internal A2LKWP_CHECKSUM(int startLine) : base(startLine) { }

        [Category("Data"), XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint ChkSumType
        {
            get { return mChkSumType; }
            set { mChkSumType = value; }
        }

        [Category("Data"), XmlAttribute]
        public bool OnlyOnActivePage
        {
            get { return mOnlyOnActivePage; }
            set { mOnlyOnActivePage = value; }
        }

        [Category("Data"), XmlAttribute]
        public ushort LocalRoutineNo
        {
            get { return mLocalRoutineNo; }
            set { mLocalRoutineNo = value; }
        }

        [Category("Data"), XmlAttribute, DefaultValue(KWP_FLASH_RESULT.RequestRoutineResults)]
        public KWP_FLASH_RESULT Result
        {
            get { return mResult; }
            set { mResult = value; }
        }

        [Category("Data")]
        public byte[] RNC_RESULT
        {
            get { return mRNC_RESULT; }
            set { mRNC_RESULT = value; }
        }

        /// <summary>
        /// Four positional tokens come first. After them, every token that follows an
        /// A2LC_RNC_RESULT keyword is parsed as a byte, and tokens before that keyword are dropped.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            ChkSumType = (uint)parameterList[index++].parse2IntVal();
            // Only the literal "1" sets the flag. Tokens such as "0x1" or "true" read as false.
            OnlyOnActivePage = parameterList[index++] == "1";
            LocalRoutineNo = (ushort)parameterList[index++].parse2IntVal();
            Result = parameterList[index++].parseEnum<KWP_FLASH_RESULT>(parser, this, false);
            List<byte> list = new List<byte>();
            // Stays null until the keyword is seen, and this is what makes any tokens before the
            // keyword get skipped.
            List<byte> result = null;
            while (index < parameterList.Count)
            {
                string val;
                // A repeated keyword points result at the same list again, so the bytes after each
                // occurrence are appended together.
                if ((val = parameterList[index++]) == A2LC_RNC_RESULT)
                    result = list;
                else if (result != null)
                    result.Add((byte)val.parse2IntVal());
            }
            // Leaves RNC_RESULT unchanged when no bytes followed the keyword, or when the keyword
            // never appeared.
            if (list.Count > 0) RNC_RESULT = list.ToArray();
            return true;
        }
    }
}

#pragma warning restore 1573, 1591
