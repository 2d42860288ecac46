/*
 * Holds a KWP TP_BLOB node of an A2L description and converts it between a flat token list and
 * text. parseParameterList picks one of two layouts from the second token. A KWP_VERSION name
 * selects the layout with byte order, K_LINE and DATA_ACCESS blocks. Any other token starts the
 * layout with addresses, stimulation mode, base address, SERAM, BAUD_DEF and TIME_DEF blocks.
 * writeNode emits the same tokens in the same order, choosing the layout by switching on the
 * stored kwpVersion, so reader and writer must change together; SECURITY_ACCESS entries belong to
 * both layouts and are written after either.
 */
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System;
using System.IO;
using System.Xml.Serialization;

/*
NOTE: If we want to access flash areas or areas in RAM in the ECU
      to upload / download code, we have to do the following:

      Request SECURITY_ACCESS
      (calculate the password from seed by using the CALC_MODE sent by ECU)
      Send allowed PROJECT_BASE_ADRESS as defined in TP_BLOB (request includes PC - program counter)
      Request loader access to flash or RAM area defined in TP_BLOB
 */

namespace bravelia.ASAP2.KWP
{
    ///<Summary>
    /// Description of KWP interface protocol (SubTyp of PROTOCOL)
    ///</Summary>
    public sealed class A2LKWP_TP_BLOB : A2LKWP_NODE
    {
        /// <summary>
        /// Default constructor tags the node as TP_BLOB; the properties stay at their type defaults
        /// until parseParameterList or a caller fills them.
        /// </summary>
        public A2LKWP_TP_BLOB()
        {
            Type = A2LType.TP_BLOB;
        }

        /// <summary>
        /// Writes Version, then the layout-specific tokens chosen by kwpVersion, then every
        /// SECURITY_ACCESS entry, each through writeValue at the node's indent. Within each block,
        /// token order matches what parseParameterList reads back: keyword first, values after.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                // The indent is computed once and shared by every writeValue call of this node.
                var wo = getContextIndent(this, true);
                wr.WriteLine();
                writeValue(wr, wo, null, toHex(Version));

                // The CAN block is a separate child node looked up here; only the VDA_1996 branch
                // writes it, through the child's own beginWrite and writeNode.
                var canObj = getNode<A2LKWP_CAN>();

                switch (kwpVersion)
                {
                    // Older layout: ECU address, tester address, stimulation, byte order,
                    // diagnosis flag and base address in fixed order, then the optional keyword
                    // blocks.
                    case KWP_VERSION.NotSet:
                        writeValue(wr, wo, null, toHex(ECUAddress));
                        writeValue(wr, wo, null, toHex(TesterAddress));
                        // Dropping the first character removes the enum's leading underscore, so
                        // _5Baud is written as 5Baud, which the reader compares against the same
                        // Substring(1) text; any token it does not match reads back as _WuP.
                        writeValue(wr, wo, null, StimulationMode.ToString().Substring(1));
                        writeValue(wr, wo, null, ByteOrder.ToString());
                        // Written as 1 or 0; the reader treats only the exact token 1 as true.
                        writeValue(wr, wo, null, StartDiagWithoutBdSwitch ? "1" : "0");
                        writeValue(wr, wo, null, toHex(ProjectBaseAdress));

                        // Null blocks are skipped entirely, so an absent SERAM, baud list or time
                        // list writes no keyword and the reader leaves that property unset.
                        if (SERAM != null)
                        {
                            writeValue(wr, wo, null, A2LC_DATA_SERAM);
                            // Values go out in the order A, O, U, E, which is the order the reader
                            // assigns them, not the declaration order of KWP_SERAM.
                            writeValue(wr, wo, null, toHex(SERAM.A));
                            writeValue(wr, wo, null, toHex(SERAM.O));
                            writeValue(wr, wo, null, toHex(SERAM.U));
                            writeValue(wr, wo, null, toHex(SERAM.E));
                            writeValue(wr, wo, null, toHex(SERAM.AdrFLASH));
                            writeValue(wr, wo, null, toHex(SERAM.AdrRAM));
                            // Each of the four flags becomes its own 1 or 0 token in the fixed
                            // order ReadData, VerifyCode, ReadCode, RWOnlyOnActivePage; for
                            // example Flags = ReadData | ReadCode writes the tokens 1, 0, 1, 0.
                            writeValue(wr, wo, null, (SERAM.Flags & KWP_DATA_ACCESS_FLAGS.ReadData) > 0 ? "1" : "0");
                            writeValue(wr, wo, null, (SERAM.Flags & KWP_DATA_ACCESS_FLAGS.VerifyCode) > 0 ? "1" : "0");
                            writeValue(wr, wo, null, (SERAM.Flags & KWP_DATA_ACCESS_FLAGS.ReadCode) > 0 ? "1" : "0");
                            writeValue(wr, wo, null, (SERAM.Flags & KWP_DATA_ACCESS_FLAGS.RWOnlyOnActivePage) > 0 ? "1" : "0");
                        }

                        if (BAUD_DEFs != null)
                            foreach (var bdfs in BAUD_DEFs)
                            {
                                // One BAUD_DEF keyword per entry, each followed by exactly three
                                // values; BaudRate goes out in decimal through ToString while the
                                // other two use toHex.
                                writeValue(wr, wo, null, A2LC_BAUD_DEF);
                                writeValue(wr, wo, null, bdfs.BaudRate.ToString());
                                writeValue(wr, wo, null, toHex(bdfs.DiagMode));
                                writeValue(wr, wo, null, toHex(bdfs.ik));
                            }

                        if (TIME_DEFs != null)
                            foreach (var tm in TIME_DEFs)
                            {
                                // Six timing values follow each TIME_DEF keyword, in the order the
                                // reader assigns p1Max through p4Min.
                                writeValue(wr, wo, null, A2LC_TIME_DEF);
                                writeValue(wr, wo, null, toHex(tm.p1Max));
                                writeValue(wr, wo, null, toHex(tm.p2Min));
                                writeValue(wr, wo, null, toHex(tm.p2Max));
                                writeValue(wr, wo, null, toHex(tm.p3Min));
                                writeValue(wr, wo, null, toHex(tm.p3Max));
                                writeValue(wr, wo, null, toHex(tm.p4Min));
                            }

                        break;
                    // Newer layout: the version name stands where the older layout has the ECU
                    // address, which is what lets the reader tell the two layouts apart.
                    case KWP_VERSION.VDA_1996:

                        // EVersion returns kwpVersion, so this writes the enum name VDA_1996, a
                        // token the reader's Enum.IsDefined check accepts.
                        writeValue(wr, wo, null, EVersion.ToString());
                        writeValue(wr, wo, null, ByteOrder.ToString());

                        // K_LINE
                        if (K_LINE != null)
                        {
                            writeValue(wr, wo, null, A2LC_KLINE);
                            switch (K_LINE.StimulationMode)
                            {
                                // _WuP is written as its bare name, while 5-baud uses the keyword
                                // constant that the reader's switch also matches. Any other mode
                                // writes its enum name, which the reader consumes and ignores.
                                case KWP_STIMULATION_MODE._WuP:
                                    writeValue(wr, wo, null, K_LINE.StimulationMode.ToString().Substring(1));
                                    break;
                                case KWP_STIMULATION_MODE._5Baud:
                                    writeValue(wr, wo, null, A2LC_STIMULATION5BAUD);
                                    break;
                                default:
                                    writeValue(wr, wo, null, K_LINE.StimulationMode.ToString());
                                    break;
                            }
                            // The two addresses follow the stimulation token in every case,
                            // matching the two value reads the reader does after the mode.
                            writeValue(wr, wo, null, toHex(K_LINE.ECUAddress));
                            writeValue(wr, wo, null, toHex(K_LINE.TesterAddress));
                        }

                        // CAN
                        if (canObj != null)
                        {
                            canObj.beginWrite(wr);
                            canObj.writeNode(wr, major, minor, filteredNodes);
                        }

                        // DATA_ACCESS
                        if (DATA_ACCESS != null)
                        {
                            // Same flag encoding as SERAM, but without SERAM's four leading
                            // values.
                            writeValue(wr, wo, null, A2LC_DATA_ACCESS);
                            writeValue(wr, wo, null, toHex(DATA_ACCESS.AdrFLASH));
                            writeValue(wr, wo, null, toHex(DATA_ACCESS.AdrRAM));
                            writeValue(wr, wo, null, (DATA_ACCESS.Flags & KWP_DATA_ACCESS_FLAGS.ReadData) > 0 ? "1" : "0");
                            writeValue(wr, wo, null, (DATA_ACCESS.Flags & KWP_DATA_ACCESS_FLAGS.VerifyCode) > 0 ? "1" : "0");
                            writeValue(wr, wo, null, (DATA_ACCESS.Flags & KWP_DATA_ACCESS_FLAGS.ReadCode) > 0 ? "1" : "0");
                            writeValue(wr, wo, null, (DATA_ACCESS.Flags & KWP_DATA_ACCESS_FLAGS.RWOnlyOnActivePage) > 0 ? "1" : "0");
                        }
                        break;
                    // Any other kwpVersion value writes neither layout, leaving only Version and
                    // the security entries.
                    default:
                        break;
                }

                // Written for every layout; AccessMode, CalcMode and Delaytime use ToString, so
                // they appear in decimal rather than through toHex.
                if (SECURITY_ACCESSs != null)
                    foreach (var sa in SECURITY_ACCESSs)
                    {
                        writeValue(wr, wo, null, A2LC_SECURITY_ACCESS);
                        writeValue(wr, wo, null, sa.AccessMode.ToString());
                        writeValue(wr, wo, null, sa.CalcMode.ToString());
                        writeValue(wr, wo, null, sa.Delaytime.ToString());
                    }
            }
            catch (Exception ex)
            {
                // Wraps any failure with this node as context; the finally block below still runs
                // base.writeNode before the wrapped exception propagates.
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // Runs on success and on failure alike, after this node's own tokens.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        /// <summary>
        /// Takes the line the node starts at and passes it to the base; it does not assign Type
        /// itself.
        /// </summary>
        internal A2LKWP_TP_BLOB(int startLine) :
            base(startLine)
        {
        }

        #region Properties

        /// <summary>
        /// Read as the first token and written first in every layout; ToString shows it as four hex
        /// digits.
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        public ushort Version { get; set; }

        /// <summary>
        /// Used only by the layout without a version name; the VDA_1996 branch of the writer
        /// ignores it, because K_LINE carries its own address there.
        /// </summary>
        [TypeConverter(typeof(TCHexType))]
        [Description("Only valid if version is smaller v2000")]
        [XmlAttribute]
        [Category("Data")]
        public ushort ECUAddress { get; set; }

        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        [Category("Data")]
        [Description("Only valid if version is smaller v2000")]
        public ushort TesterAddress { get; set; }

        [TypeConverter(typeof(TCByteOrder))]
        [XmlAttribute]
        [Category("Data")]
        public BYTEORDER_TYPE ByteOrder { get; set; }

        /// <summary>
        /// Older-layout mode; after that layout is parsed it is _5Baud or _WuP, never NotSet.
        /// </summary>
        [XmlAttribute]
        [Description("Only valid if version is smaller v2000")]
        [Category("Data")]
        [DefaultValue(KWP_STIMULATION_MODE.NotSet)]
        public KWP_STIMULATION_MODE StimulationMode { get; set; }

        /// <summary>
        /// Wraps kwpVersion, the field writeNode switches on, so setting it changes which layout is
        /// written.
        /// </summary>
        [Description("Only valid if version is equal or greater v2000")]
        [Category("Data")]
        [XmlAttribute]
        public KWP_VERSION EVersion
        {
            get { return kwpVersion; }
            set { kwpVersion = value; }
        }

        [XmlAttribute]
        [Description("Only valid if version is smaller v2000")]
        [Category("Data")]
        public bool StartDiagWithoutBdSwitch { get; set; }

        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        [Description("Only valid if version is smaller v2000")]
        public uint ProjectBaseAdress { get; set; }

        /// <summary>
        /// Filled only when the SERAM keyword appears; a repeated keyword replaces the earlier
        /// object, so the last one wins.
        /// </summary>
        [Description("Only valid if version is smaller v2000")]
        [Category("Data")]
        public KWP_SERAM SERAM { get; set; }

        /// <summary>
        /// Set by the DATA_ACCESS keyword in the newer layout; as with SERAM, the last occurrence
        /// wins.
        /// </summary>
        [Category("Data")]
        [Description("Only valid if version is equal or greater v2000")]
        public KWP_DATA_ACCESS DATA_ACCESS { get; set; }

        /// <summary>
        /// Set by the K_LINE keyword; its mode stays at the enum default when the mode token is
        /// neither WuP nor the 5-baud keyword.
        /// </summary>
        [Description("Only valid if version is equal or greater v2000")]
        [Category("Data")]
        public KWP_K_LINE K_LINE { get; set; }

        /// <summary>
        /// Assigned only when at least one BAUD_DEF was read, so with no keyword the property keeps
        /// its earlier value, null on a new node.
        /// </summary>
        [Category("Data")]
        [Description("Only valid if version is smaller v2000")]
        public BAUD_DEF[] BAUD_DEFs { get; set; }

        [Description("Only valid if version is smaller v2000")]
        [Category("Data")]
        public KWP_TIME_DEF[] TIME_DEFs { get; set; }

        /// <summary>
        /// Shared by both layouts; entries keep their file order, and an empty result leaves the
        /// property untouched.
        /// </summary>
        [Category("Data")]
        public SECURITY_ACCESS[] SECURITY_ACCESSs { get; set; }

        #region Sub-Types

        /// <summary>
        /// One security entry, read and written as three values in the order access mode, calc
        /// mode, delay time.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class SECURITY_ACCESS
        {
            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort AccessMode { get; set; }

            [TypeConverter(typeof(TCHexType))]
            [XmlAttribute]
            public ushort CalcMode { get; set; }

            [XmlAttribute]
            public ushort Delaytime { get; set; }
        }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class BAUD_DEF
        {
            [XmlAttribute]
            public uint BaudRate { get; set; }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort DiagMode { get; set; }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint ik { get; set; }
        }

        /// <summary>
        /// Seven values: the four numbers A, O, U, E, the two addresses and the flag set.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class KWP_SERAM
        {
            [TypeConverter(typeof(TCHexType))]
            [XmlAttribute]
            public uint A { get; set; }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint U { get; set; }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint O { get; set; }

            [TypeConverter(typeof(TCHexType))]
            [XmlAttribute]
            public uint E { get; set; }

            [TypeConverter(typeof(TCHexType))]
            [XmlAttribute]
            public uint AdrFLASH { get; set; }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public uint AdrRAM { get; set; }

            [XmlAttribute]
            public KWP_DATA_ACCESS_FLAGS Flags { get; set; }
        }

        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class KWP_DATA_ACCESS
        {
            [XmlAttribute]
            public uint AdrFLASH { get; set; }

            [XmlAttribute]
            public uint AdrRAM { get; set; }

            [XmlAttribute]
            public KWP_DATA_ACCESS_FLAGS Flags { get; set; }
        }

        /// <summary>
        /// Newer-layout K-line block: a stimulation mode followed by ECU and tester address.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class KWP_K_LINE
        {
            [XmlAttribute]
            public KWP_STIMULATION_MODE StimulationMode { get; set; }

            [XmlAttribute]
            [TypeConverter(typeof(TCHexType))]
            public ushort ECUAddress { get; set; }

            [TypeConverter(typeof(TCHexType))]
            [XmlAttribute]
            public ushort TesterAddress { get; set; }
        }
        #endregion

        #endregion

        /// <summary>
        /// Consumes tokens from startIndex onward: Version, then a layout selector, then fixed
        /// fields and a loop over keyword blocks until the list ends. Each keyword's values are
        /// read with i++, so a block cut short at the end of the list makes the list indexer throw.
        /// Tokens that match no keyword are skipped one at a time. Returns true whenever it does
        /// not throw.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            Version = (ushort)parameterList[i++].parse2IntVal();

            string s = parameterList[i++];

            // Collected in both branches and turned into an array once at the end.
            List<SECURITY_ACCESS> security_accessList = new List<SECURITY_ACCESS>();

            // The second token picks the layout. If it parses as a KWP_VERSION name, the newer
            // layout follows; otherwise it is read as the ECU address of the older layout. A
            // numeric token is never taken as a version. On failure, kwpVersion keeps the enum's
            // zero value, and the writer switches on that value to pick a layout again.
            if (Enum.IsDefined(typeof(KWP_VERSION), s) && Enum.TryParse(s, out kwpVersion))
            {
                // In the newer layout, byte order comes right after the version name.
                ByteOrder = parameterList[i++].parseEnum<BYTEORDER_TYPE>(parser, this, false);

                while (i < parameterList.Count)
                {
                    // Reading the keyword advances i, so each case starts at the keyword's first
                    // value.
                    switch (parameterList[i++])
                    {
                        case A2LC_SECURITY_ACCESS:
                            var sa = new SECURITY_ACCESS();
                            security_accessList.Add(sa);
                            sa.AccessMode = (ushort)parameterList[i++].parse2IntVal();
                            sa.CalcMode = (ushort)parameterList[i++].parse2IntVal();
                            sa.Delaytime = (ushort)parameterList[i++].parse2IntVal();
                            break;

                        case A2LC_DATA_ACCESS:
                            // A new object per keyword, so flags start clear and only the exact
                            // token 1 sets a bit; 0 or any other text leaves it clear.
                            DATA_ACCESS = new KWP_DATA_ACCESS();
                            DATA_ACCESS.AdrFLASH = (uint)parameterList[i++].parse2IntVal();
                            DATA_ACCESS.AdrRAM = (uint)parameterList[i++].parse2IntVal();
                            if (parameterList[i++] == "1")
                                DATA_ACCESS.Flags |= KWP_DATA_ACCESS_FLAGS.ReadData;
                            if (parameterList[i++] == "1")
                                DATA_ACCESS.Flags |= KWP_DATA_ACCESS_FLAGS.VerifyCode;
                            if (parameterList[i++] == "1")
                                DATA_ACCESS.Flags |= KWP_DATA_ACCESS_FLAGS.ReadCode;
                            if (parameterList[i++] == "1")
                                DATA_ACCESS.Flags |= KWP_DATA_ACCESS_FLAGS.RWOnlyOnActivePage;

                            break;

                        case A2LC_KLINE:
                            K_LINE = new KWP_K_LINE();
                            // WuP is compared as bare text and 5-baud through the keyword
                            // constant, mirroring the writer; any other token leaves the mode at
                            // its default but is still consumed.
                            switch (parameterList[i++])
                            {
                                case "WuP":
                                    K_LINE.StimulationMode = KWP_STIMULATION_MODE._WuP;
                                    break;
                                case A2LC_STIMULATION5BAUD:
                                    K_LINE.StimulationMode = KWP_STIMULATION_MODE._5Baud;
                                    break;
                                default:
                                    break;
                            }
                            K_LINE.ECUAddress = (ushort)parameterList[i++].parse2IntVal();
                            K_LINE.TesterAddress = (ushort)parameterList[i++].parse2IntVal();
                            break;
                        default:
                            break;
                    }
                }
            }
            else
            {
                // The token already read into s is the ECU address here, so no extra advance is
                // needed.
                ECUAddress = (ushort)s.parse2IntVal();
                TesterAddress = (ushort)parameterList[i++].parse2IntVal();
                // The stimulation token reads back as _5Baud when it names 5-baud, and as _WuP
                // otherwise.
                StimulationMode = (parameterList[i] == A2LC_STIMULATION5BAUD || parameterList[i] == KWP_STIMULATION_MODE._5Baud.ToString().Substring(1)) ? KWP_STIMULATION_MODE._5Baud : KWP_STIMULATION_MODE._WuP; i++;
                // Fixed fields are read in the same order the writer's NotSet branch writes them.
                ByteOrder = parameterList[i++].parseEnum<BYTEORDER_TYPE>(parser, this, false);
                StartDiagWithoutBdSwitch = parameterList[i++] == "1";
                ProjectBaseAdress = (uint)parameterList[i++].parse2IntVal();

                // The lists let any number of BAUD_DEF and TIME_DEF blocks appear in any order;
                // they become arrays only if non-empty.
                List<BAUD_DEF> baud_defList = new List<BAUD_DEF>();
                List<KWP_TIME_DEF> time_defList = new List<KWP_TIME_DEF>();

                while (i < parameterList.Count)
                {
                    switch (parameterList[i++])
                    {
                        case A2LC_DATA_SERAM:
                            SERAM = new KWP_SERAM();
                            // Assignment order A, O, U, E matches the writer's token order.
                            SERAM.A = (uint)parameterList[i++].parse2IntVal();
                            SERAM.O = (uint)parameterList[i++].parse2IntVal();
                            SERAM.U = (uint)parameterList[i++].parse2IntVal();
                            SERAM.E = (uint)parameterList[i++].parse2IntVal();
                            SERAM.AdrFLASH = (uint)parameterList[i++].parse2IntVal();
                            SERAM.AdrRAM = (uint)parameterList[i++].parse2IntVal();
                            if (parameterList[i++] == "1")
                                SERAM.Flags |= KWP_DATA_ACCESS_FLAGS.ReadData;
                            if (parameterList[i++] == "1")
                                SERAM.Flags |= KWP_DATA_ACCESS_FLAGS.VerifyCode;
                            if (parameterList[i++] == "1")
                                SERAM.Flags |= KWP_DATA_ACCESS_FLAGS.ReadCode;
                            if (parameterList[i++] == "1")
                                SERAM.Flags |= KWP_DATA_ACCESS_FLAGS.RWOnlyOnActivePage;
                            break;

                        case A2LC_BAUD_DEF:
                            var bd = new BAUD_DEF();
                            baud_defList.Add(bd);
                            bd.BaudRate = (uint)parameterList[i++].parse2IntVal();
                            bd.DiagMode = (ushort)parameterList[i++].parse2IntVal();
                            bd.ik = (ushort)parameterList[i++].parse2IntVal();
                            break;

                        case A2LC_TIME_DEF:
                            var td = new KWP_TIME_DEF();
                            time_defList.Add(td);

                            td.p1Max = (ushort)parameterList[i++].parse2IntVal();
                            td.p2Min = (ushort)parameterList[i++].parse2IntVal();
                            td.p2Max = (ushort)parameterList[i++].parse2IntVal();
                            td.p3Min = (ushort)parameterList[i++].parse2IntVal();
                            td.p3Max = (ushort)parameterList[i++].parse2IntVal();
                            td.p4Min = (ushort)parameterList[i++].parse2IntVal();

                            break;

                        // Handled the same way as in the newer layout, so security entries may be
                        // interleaved with the other keyword blocks.
                        case A2LC_SECURITY_ACCESS:
                            var sa = new SECURITY_ACCESS();
                            security_accessList.Add(sa);
                            sa.AccessMode = (ushort)parameterList[i++].parse2IntVal();
                            sa.CalcMode = (ushort)parameterList[i++].parse2IntVal();
                            sa.Delaytime = (ushort)parameterList[i++].parse2IntVal();
                            break;
                        default:
                            break;
                    }
                }

                if (baud_defList.Count > 0)
                    BAUD_DEFs = baud_defList.ToArray();
                if (time_defList.Count > 0)
                    TIME_DEFs = time_defList.ToArray();
            }

            // Both branches reach this point; an empty list leaves SECURITY_ACCESSs as it was.
            if (security_accessList.Count > 0)
                SECURITY_ACCESSs = security_accessList.ToArray();

            return true;
        }

        #region Overrides

        public override string ToString()
        {
            // X4 pads to four uppercase hex digits; for example Version 256 gives "KWP, Version:
            // 0100".
            return string.Format("KWP, Version: {0:X4}", Version);
        }

        #endregion

        #region Attributes

        /// <summary>
        /// Backing field for EVersion; the layout check in parseParameterList sets it and writeNode
        /// switches on it.
        /// </summary>
        KWP_VERSION kwpVersion;

        #endregion
    }

}
