/*
 * Builds and maintains an in-memory tree for ASAP2 description files. Each node carries its type,
 * its source line range, a parent link, a child list, a change state and a user tag. createNode
 * turns a parsed tag into the matching node class. Inside an IF_DATA block it picks XCP, CCP,
 * KWP2000 or CANAPE_ADDRESS_UPDATE classes, and it attaches the node without marking a change.
 * Writing runs through isForWriting, beginWrite, writeNode and endWrite, helped by static routines
 * that escape strings and format tags, references, arrays, matrix dimensions and alignments for a
 * target version. Search, sorting comparers, description building and deleteFromModel all walk the
 * same Parent and Childs links and report changes to the enclosing A2LPROJECT.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

using bravelia.Helpers;
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.Properties;
using bravelia.ASAP2.XCP;
using bravelia.ASAP2.CCP;
using bravelia.ASAP2.KWP;

namespace bravelia.ASAP2
{
    /// <summary>
    /// The A2LNODE class representing a ASAP2 node of an ASAP2 document.
    /// </summary>
    public abstract class A2LNODE
    {
        /// <summary>
        /// Change type of a node.
        /// </summary>
        private A2LChangedType mChangeType;
        /// <summary>
        /// The type of the node.
        /// </summary>
        private A2LType mType;
        /// <summary>
        /// The first line of the node in the file.
        /// </summary>
        private readonly int mStartLine;
        /// <summary>
        /// The last line of the node in the file. This value is calculated after parsing.
        /// </summary>
        private int mEndLine = -1;
        /// <summary>
        /// Tag for user bindings.
        /// </summary>
        private object mTag;
        /// <summary>
        /// Reference to direct parent node.
        /// </summary>
        private A2LNODE mParentNode;
        /// <summary>
        /// Childs of this node.
        /// </summary>
        private List<A2LNODE> mChilds;

        #region A2L match strings

        /// <summary>
        /// Regex with two groups: a run of digits, then word characters. For "10ms" they are "10"
        /// and "ms". Because \w also matches digits, a digits-only value such as "10" still matches
        /// by backtracking, giving "1" and "0".
        /// </summary>
        protected internal const string RESOLUTION_MATCH = @"(\d+)(\w+)";

        #region CHARACTERISTIC, MEASUREMENT, and others

        /// <summary>
        /// Keyword spellings for optional entries inside CHARACTERISTIC, MEASUREMENT and related
        /// blocks. They are protected internal, so derived node classes and the rest of the
        /// assembly can share one spelling.
        /// </summary>
        protected internal const string A2LC_ByteOrder = "BYTE_ORDER";
        protected internal const string A2LC_Deposit = "DEPOSIT";
        protected internal const string A2LC_DataSize = "DATA_SIZE";
        protected internal const string A2LC_Format = "FORMAT";
        protected internal const string A2LC_DisplayId = "DISPLAY_IDENTIFIER";
        protected internal const string A2LC_ReadOnly = "READ_ONLY";
        protected internal const string A2LC_PhysUnit = "PHYS_UNIT";
        protected internal const string A2LC_StepSize = "STEP_SIZE";
        protected internal const string A2LC_Monotony = "MONOTONY";
        protected internal const string A2LC_GuardRails = "GUARD_RAILS";
        protected internal const string A2LC_AdrExt = "ADDRESS_EXTENSION";
        protected internal const string A2LC_EcuAdrExt = "ECU_ADDRESS_EXTENSION";
        protected internal const string A2LC_BitMask = "BIT_MASK";
        protected internal const string A2LC_MatrixDim = "MATRIX_DIM";
        protected internal const string A2LC_RefMemSeg = "REF_MEMORY_SEGMENT";
        protected internal const string A2LC_SymbolLink = "SYMBOL_LINK";
        protected internal const string A2LC_SymbolTypeLink = "SYMBOL_TYPE_LINK";
        protected internal const string A2LC_ModelLink = "MODEL_LINK";
        protected internal const string A2LC_ExLimits = "EXTENDED_LIMITS";
        protected internal const string A2LC_MaxRefresh = "MAX_REFRESH";
        protected internal const string A2LC_Discrete = "DISCRETE";
        protected internal const string A2LC_AlByte = "ALIGNMENT_BYTE";
        protected internal const string A2LC_AlWord = "ALIGNMENT_WORD";
        protected internal const string A2LC_AlLong = "ALIGNMENT_LONG";
        protected internal const string A2LC_AlFloat16 = "ALIGNMENT_FLOAT16_IEEE";
        protected internal const string A2LC_AlFloat32 = "ALIGNMENT_FLOAT32_IEEE";
        protected internal const string A2LC_AlFloat64 = "ALIGNMENT_FLOAT64_IEEE";
        protected internal const string A2LC_AlInt64 = "ALIGNMENT_INT64";
        protected internal const string A2LC_RefUnit = "REF_UNIT";
        protected internal const string A2LC_UnitConv = "UNIT_CONVERSION";
        protected internal const string A2LC_SIExponents = "SI_EXPONENTS";
        protected internal const string A2LC_MaxGrad = "MAX_GRAD";

        /// <summary>
        /// Keywords of entries that refer to axes, conversion tables, status strings and record
        /// layouts.
        /// </summary>
        protected internal const string A2LC_AxisPtsRef = "AXIS_PTS_REF";
        protected internal const string A2LC_CurveAxisRef = "CURVE_AXIS_REF";
        protected internal const string A2LC_FixAxisPar = "FIX_AXIS_PAR";
        protected internal const string A2LC_FixAxisParDist = "FIX_AXIS_PAR_DIST";
        protected internal const string A2LC_Number = "NUMBER";
        protected internal const string A2LC_CalAccess = "CALIBRATION_ACCESS";
        protected internal const string A2LC_CoeffsLinear = "COEFFS_LINEAR";
        protected internal const string A2LC_CompuTabRef = "COMPU_TAB_REF";
        protected internal const string A2LC_Coeffs = "COEFFS";
        protected internal const string A2LC_StatStrRef = "STATUS_STRING_REF";
        protected internal const string A2LC_Layout = "LAYOUT";

        protected internal const string A2LC_EcuAdr = "ECU_ADDRESS";
        protected internal const string A2LC_ErrorMask = "ERROR_MASK";  //not defined for CHARACTERISTIC
        protected internal const string A2LC_ReadWrite = "READ_WRITE";  //not defined for CHARACTERISTIC
        protected internal const string A2LC_SignExtend = "SIGN_EXTEND"; //not defined for CHARACTERISTIC


        #endregion

        #region PROJECT and MODULE

        /// <summary>
        /// Keywords of the PROJECT, HEADER and MODULE level entries. The nested regions below group
        /// the keywords of CCP and KWP2000 blocks.
        /// </summary>
        protected internal const string A2LC_Version = "VERSION";
        protected internal const string A2LC_Supplier = "SUPPLIER";
        protected internal const string A2LC_Customer = "CUSTOMER";
        protected internal const string A2LC_CustomerNo = "CUSTOMER_NO";
        protected internal const string A2LC_User = "USER";
        protected internal const string A2LC_PhoneNo = "PHONE_NO";
        protected internal const string A2LC_Ecu = "ECU";
        protected internal const string A2LC_CpuType = "CPU_TYPE";
        protected internal const string A2LC_NoOfIFs = "NO_OF_INTERFACES";
        protected internal const string A2LC_Epk = "EPK";
        protected internal const string A2LC_AddrEpk = "ADDR_EPK";

        protected internal const string A2LC_EcuCalOffs = "ECU_CALIBRATION_OFFSET";
        protected internal const string A2LC_SysConst = "SYSTEM_CONSTANT";
        protected internal const string A2LC_FormulaInv = "FORMULA_INV";
        protected internal const string A2LC_DefaultValue = "DEFAULT_VALUE";
        protected internal const string A2LC_DefaultValueNum = "DEFAULT_VALUE_NUMERIC";

        protected internal const string A2LC_ProjectNo = "PROJECT_NO";           //not defined for MODULE

        #region CCP

        protected internal const string A2LC_PAGE_CODE = "PAGE_CODE";
        protected internal const string A2LC_ESCAPE_CODE_PARA_SET = "ESCAPE_CODE_PARA_SET";    //not defined for MODULE
        protected internal const string A2LC_ESCAPE_CODE_PARA_GET = "ESCAPE_CODE_PARA_GET";    //not defined for MODULE
        protected internal const string A2LC_RNC_RESULT = "RNC_RESULT";
        protected internal const string A2LC_COPY_FRAME = "COPY_FRAME";
        protected internal const string A2LC_COPY_PARA = "COPY_PARA";

        #endregion

        #region KWP2000

        protected internal const string A2LC_SECURITY_ACCESS = "SECURITY_ACCESS";    //not defined for MODULE
        protected internal const string A2LC_DATA_ACCESS = "DATA_ACCESS";    //not defined for MODULE
        protected internal const string A2LC_KLINE = "K_LINE";
        protected internal const string A2LC_STIMULATION5BAUD = "Stimulation_5Baud";
        protected internal const string A2LC_DATA_SERAM = "SERAM";
        protected internal const string A2LC_BAUD_DEF = "BAUD_DEF";
        protected internal const string A2LC_TIME_DEF = "TIME_DEF";
        protected internal const string A2LC_QP_BLOB = "QP_BLOB";    //not defined for PROJECT

        #endregion        
        
        /// <summary>
        /// Transport, DAQ, event and programming keywords, mostly for the content of IF_DATA
        /// blocks.
        /// </summary>
        protected internal const string A2LC_NETWORK_LIMITS = "NETWORK_LIMITS";
        protected internal const string A2LC_START_STOP = "START_STOP";
        protected internal const string A2LC_COMM_MODE_SUPPORTED = "COMMUNICATION_MODE_SUPPORTED";
        protected internal const string A2LC_MAX_BUS_LOAD = "MAX_BUS_LOAD";
        protected internal const string A2LC_MAX_BIT_RATE = "MAX_BIT_RATE";
        protected internal const string A2LC_MEASUREMENT_SPLIT_ALLOWED = "MEASUREMENT_SPLIT_ALLOWED";
        protected internal const string A2LC_IPV6 = "IPV6";
        protected internal const string A2LC_ADDRESS = "ADDRESS";
        protected internal const string A2LC_FIXED = "FIXED";
        protected internal const string A2LC_EVENT = "EVENT";
        protected internal const string A2LC_ODT_ENTRY = "ODT_ENTRY";
        protected internal const string A2LC_FIXED_EVENT_LIST = "FIXED_EVENT_LIST";
        protected internal const string A2LC_VARIABLE = "VARIABLE";
        protected internal const string A2LC_HOST_NAME = "HOST_NAME";
        protected internal const string A2LC_TRANSPORT_LAYER_INSTANCE = "TRANSPORT_LAYER_INSTANCE";       //not defined for PROJECT
        protected internal const string A2LC_PGMMODE_ABS = "PGM_MODE_ABSOLUTE";
        protected internal const string A2LC_PGMMODE_FUNC = "PGM_MODE_FUNCTIONAL";
        protected internal const string A2LC_PGMMODE_ABS_FUNC = "PGM_MODE_ABSOLUTE_AND_FUNCTIONAL";
        protected internal const string A2LC_MTA_BLOCK_SIZE_ALIGN = "MTA_BLOCK_SIZE_ALIGN";
        protected internal const string A2LC_EXTERNAL_FUNCTION = "EXTERNAL_FUNCTION";
        protected internal const string A2LC_SK_EXT_FUNC = "SEED_AND_KEY_EXTERNAL_FUNCTION";
        protected internal const string A2LC_MSB_FIRST = "BYTE_ORDER_MSB_FIRST";
        protected internal const string A2LC_MSB_LAST = "BYTE_ORDER_MSB_LAST";
        protected internal const string A2LC_ADR_GRAN_WORD = "ADDRESS_GRANULARITY_WORD";
        protected internal const string A2LC_ADR_GRAN_DWORD = "ADDRESS_GRANULARITY_DWORD";
        protected internal const string A2LC_ADR_GRAN_BYTE = "ADDRESS_GRANULARITY_BYTE";
        protected internal const string A2LC_OPTIONAL_CMD = "OPTIONAL_CMD";
        protected internal const string A2LC_OPTIONAL_TL_SUBCMD = "OPTIONAL_TL_SUBCMD";
        protected internal const string A2LC_CAN_ID_MASTER = "CAN_ID_MASTER";
        protected internal const string A2LC_CAN_ID_MASTER_INCREMENTAL = "CAN_ID_MASTER_INCREMENTAL";
        protected internal const string A2LC_CAN_ID_SLAVE = "CAN_ID_SLAVE";
        protected internal const string A2LC_CAN_ID_BROADCAST = "CAN_ID_BROADCAST";
        protected internal const string A2LC_CAN_ID_GET_DAQ_CLOCK_MULTICAST = "CAN_ID_GET_DAQ_CLOCK_MULTICAST";
        protected internal const string A2LC_BAUDRATE = "BAUDRATE";
        protected internal const string A2LC_CAN_FD_DATA_TRANSFER_BAUDRATE = "CAN_FD_DATA_TRANSFER_BAUDRATE";
        protected internal const string A2LC_SAMPLE_POINT = "SAMPLE_POINT";
        protected internal const string A2LC_SAMPLE_RATE = "SAMPLE_RATE";
        protected internal const string A2LC_SECONDARY_SAMPLE_POINT = "SECONDARY_SAMPLE_POINT";
        protected internal const string A2LC_MAX_DLC = "MAX_DLC";
        protected internal const string A2LC_BTL_CYCLES = "BTL_CYCLES";
        protected internal const string A2LC_SJW = "SJW";
        protected internal const string A2LC_SYNC_EDGE = "SYNC_EDGE";
        protected internal const string A2LC_MAX_DLC_REQUIRED = "MAX_DLC_REQUIRED";
        protected internal const string A2LC_TRANSCEIVER_DELAY_COMPENSATION = "TRANSCEIVER_DELAY_COMPENSATION";
        protected internal const string A2LC_MAX_DTO_STIM = "MAX_DTO_STIM";
        protected internal const string A2LC_DAQ_ALTERNATING_SUPPORTED = "DAQ_ALTERNATING_SUPPORTED";
        protected internal const string A2LC_PRESCALER_SUPPORTED = "PRESCALER_SUPPORTED";
        protected internal const string A2LC_RESUME_SUPPORTED = "RESUME_SUPPORTED";
        protected internal const string A2LC_STORE_DAQ_SUPPORTED = "STORE_DAQ_SUPPORTED";
        protected internal const string A2LC_DTO_CTR_FIELD_SUPPORTED = "DTO_CTR_FIELD_SUPPORTED";
        protected internal const string A2LC_PID_OFF_SUPPORTED = "PID_OFF_SUPPORTED";
        protected internal const string A2LC_MAX_DAQ_TOTAL = "MAX_DAQ_TOTAL";
        protected internal const string A2LC_MAX_ODT_TOTAL = "MAX_ODT_TOTAL";
        protected internal const string A2LC_MAX_ODT_DAQ_TOTAL = "MAX_ODT_DAQ_TOTAL";
        protected internal const string A2LC_MAX_ODT_STIM_TOTAL = "MAX_ODT_STIM_TOTAL";
        protected internal const string A2LC_MAX_ODT_ENTRIES_TOTAL = "MAX_ODT_ENTRIES_TOTAL";
        protected internal const string A2LC_MAX_ODT_ENTRIES_DAQ_TOTAL = "MAX_ODT_ENTRIES_DAQ_TOTAL";
        protected internal const string A2LC_MAX_ODT_ENTRIES_STIM_TOTAL = "MAX_ODT_ENTRIES_STIM_TOTAL";
        protected internal const string A2LC_CPU_LOAD_MAX_TOTAL = "CPU_LOAD_MAX_TOTAL";
        protected internal const string A2LC_CORE_LOAD_MAX_TOTAL = "CORE_LOAD_MAX_TOTAL";
        protected internal const string A2LC_VAR_SEPARATOR = "VAR_SEPARATOR";
        protected internal const string A2LC_VAR_NAMING = "VAR_NAMING";
        protected internal const string A2LC_ADDRESS_TYPE = "ADDRESS_TYPE";
        protected internal const string A2LC_CONSISTENT_EXCHANGE = "CONSISTENT_EXCHANGE";
        protected internal const string A2LC_ENCODING = "ENCODING";
        protected internal const string A2LC_VAR_MEASUREMENT = "VAR_MEASUREMENT";
        protected internal const string A2LC_VAR_SELECTION_CHARACTERISTIC = "VAR_SELECTION_CHARACTERISTIC";
        protected internal const string A2LC_CONVERSION = "CONVERSION";
        protected internal const string A2LC_LIMITS = "LIMITS";
        protected internal const string A2LC_INPUT_QUANTITY = "INPUT_QUANTITY";
        protected internal const string A2LC_STATIC_RECORD_LAYOUT = "STATIC_RECORD_LAYOUT";
        protected internal const string A2LC_STATIC_ADDRESS_OFFSETS = "STATIC_ADDRESS_OFFSETS";
        protected internal const string A2LC_PGM_VERIFY = "PGM_VERIFY";
        protected internal const string A2LC_MAX_ODT = "MAX_ODT";
        protected internal const string A2LC_MAX_ODT_ENTRIES = "MAX_ODT_ENTRIES";
        protected internal const string A2LC_DAQ_LIST_TYPE = "DAQ_LIST_TYPE";
        protected internal const string A2LC_EVENT_FIXED = "EVENT_FIXED";
        protected internal const string A2LC_FIRST_PID = "FIRST_PID";
        protected internal const string A2LC_PACKED_MODE_SUPPORTED = "DAQ_PACKED_MODE_SUPPORTED";
        protected internal const string A2LC_CAN_ID_VARIABLE = "CAN_ID_VARIABLE";
        protected internal const string A2LC_CAN_ID_FIXED = "CAN_ID_FIXED";
        protected internal const string A2LC_INTERFACE_STRING_DESCRIPTOR = "INTERFACE_STRING_DESCRIPTOR";
        protected internal const string A2LC_ALTERNATE_SETTING_NO = "ALTERNATE_SETTING_NO";
        protected internal const string A2LC_ALT_SAMPLE_COUNT = "ALT_SAMPLE_COUNT";
        protected internal const string A2LC_COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER = "COMPLEMENTARY_BYPASS_EVENT_CHANNEL_NUMBER";
        protected internal const string A2LC_DAQ_MODE = "DAQ_MODE";
        protected internal const string A2LC_CONSISTENCY = "CONSISTENCY";
        protected internal const string A2LC_EVENT_COUNTER_PRESENT = "EVENT_COUNTER_PRESENT";
        protected internal const string A2LC_RELATED_EVENT_CHANNEL_NUMBER = "RELATED_EVENT_CHANNEL_NUMBER";
        protected internal const string A2LC_RELATED_EVENT_CHANNEL_NUMBER_FIXED = "RELATED_EVENT_CHANNEL_NUMBER_FIXED";
        protected internal const string A2LC_DTO_CTR_DAQ_MODE = "DTO_CTR_DAQ_MODE";
        protected internal const string A2LC_DTO_CTR_DAQ_MODE_FIXED = "DTO_CTR_DAQ_MODE_FIXED";
        protected internal const string A2LC_DTO_CTR_STIM_MODE = "DTO_CTR_STIM_MODE";
        protected internal const string A2LC_DTO_CTR_STIM_MODE_FIXED = "DTO_CTR_STIM_MODE_FIXED";
        protected internal const string A2LC_STIM_DTO_CTR_COPY_PRESENT = "STIM_DTO_CTR_COPY_PRESENT";
        protected internal const string A2LC_CPU_LOAD_MAX = "CPU_LOAD_MAX";
        protected internal const string A2LC_DEFAULT_PAGE_NUMBER = "DEFAULT_PAGE_NUMBER";
        protected internal const string A2LC_BIT_STIM_SUPPORTED = "BIT_STIM_SUPPORTED";
        protected internal const string A2LC_MIN_ST_STIM = "MIN_ST_STIM";
        protected internal const string A2LC_DAQ_TIMESTAMPS_RELATE_TO = "DAQ_TIMESTAMPS_RELATE_TO";
        protected internal const string A2LC_RECOMMENDED_HOST_BUFSIZE = "RECOMMENDED_HOST_BUFSIZE";
        protected internal const string A2LC_TIMESTAMP_FIXED = "TIMESTAMP_FIXED";
        protected internal const string A2LC_FREEZE_SUPPORTED = "FREEZE_SUPPORTED";
        protected internal const string A2LC_RASTER = "RASTER";
        protected internal const string A2LC_LENGTH = "LENGTH";
        protected internal const string A2LC_BD_PARA = "BD_PARA";
        /// <summary>
        /// This keyword, A2LC_ASAP1B_KWP2000, A2LC_XCP, A2LC_XCPPLUS and A2LC_CP_ADDRESS_UPDATE are
        /// compared by createNode against the enclosing IF_DATA name. Changing their spelling
        /// changes which subnode classes get created.
        /// </summary>
        protected internal const string A2LC_ASAP1B_CCP = "ASAP1B_CCP";
        protected internal const string A2LC_ASAP1B_KWP2000 = "ASAP1B_KWP2000";
        protected internal const string A2LC_XCP = "XCP";
        protected internal const string A2LC_XCPPLUS = "XCPplus";
        protected internal const string A2LC_AR_PROTOTYPE_OF = "AR_PROTOTYPE_OF";
        protected internal const string A2LC_ASYNCH_FULL_DUPLEX_MODE = "ASYNCH_FULL_DUPLEX_MODE";
        protected internal const string A2LC_PARITY_ = "PARITY_";
        protected internal const string A2LC_SYNCH_FULL_DUPLEX_MODE_ = "SYNCH_FULL_DUPLEX_MODE_";
        protected internal const string A2LC_SYNCH_MASTER_SLAVE_MODE_ = "SYNCH_MASTER_SLAVE_MODE_";
        protected internal const string A2LC_HEADER_LEN_ = "HEADER_LEN_";
        protected internal const string A2LC_CP_EXT = "CANAPE_EXT";
        protected internal const string A2LC_LINK_MAP = "LINK_MAP";
        protected internal const string A2LC_DISPLAY = "DISPLAY";
        protected internal const string A2LC_VIRTUAL_CONVERSION = "VIRTUAL_CONVERSION";
        protected internal const string A2LC_CP_ADDRESS_UPDATE = "CANAPE_ADDRESS_UPDATE";
        protected internal const string A2LC_EPK_ADDRESS = "EPK_ADDRESS";
        /// <summary>
        /// Same text as A2LC_EcuCalOffs.
        /// </summary>
        protected internal const string A2LC_ECU_CAL_OFFSET = "ECU_CALIBRATION_OFFSET";
        protected internal const string A2LC_AUTOSAR_SINGLE_POINTERED = "AUTOSAR_SINGLE_POINTERED";
        protected internal const string A2LC_ORIGINAL_POINTER_TABLE = "ORIGINAL_POINTER_TABLE";

        protected internal const string A2LC_InCircuit2 = "InCircuit2";
        protected internal const string A2LC_FLASH_SECTION = "FLASH_SECTION";
        protected internal const string A2LC_FIRST = "FIRST";
        protected internal const string A2LC_LAST = "LAST";
        protected internal const string A2LC_ADDRESS_MAPPING_XCP = "ADDRESS_MAPPING_XCP";
        #endregion
        #endregion

        #region Write format strings

        /// <summary>
        /// Limits in the text form written to files: byte, word, dword and qword maxima in hex,
        /// plus the word maximum in decimal.
        /// </summary>
        protected const string mStrHexByteMax = "0xFF";
        protected const string mStrHexWordMax = "0xFFFF";
        protected const string mStrWordMax = "65535";
        protected const string mStrHexDWordMax = "0xFFFFFFFF";
        protected const string mStrHexQWordMax = "0xFFFFFFFFFFFFFFFF";
        protected const string mStrHexQWordMin = "0x0000000000000000";
        /// <summary>
        /// Marker appended by addMaxText and getDescriptionAndAnnotation when text is cut.
        /// </summary>
        protected const string mTrimStr = "...";

        #endregion

        /// <summary>
        /// Stays below int.MaxValue. A node whose start line is this value therefore passes the
        /// first branch of isForWriting, like a parsed node, and not the created-instance branch.
        /// </summary>
        public const int mFilterLine = int.MaxValue - 10;
        /// <summary>
        /// Conversion name that getCompuMethod maps to the default compu method, the same as a null
        /// or empty name.
        /// </summary>
        public const string NoCompuMethod = "NO_COMPU_METHOD";
        internal static int[] DefaultIntArray = { -1, -1, -1, -1, -1 };
        /// <summary>
        /// Seven entries. When passed to writeAlignments, entry i is written under the keyword that
        /// method maps to index i, and index 6 is the FLOAT16_IEEE one.
        /// </summary>
        internal static int[] Alignments = { 1, 2, 4, 4, 4, 8, 2 };

        protected internal const string mMappedAlignDesc = "The alignments mapped into indizes: BYTE=0, WORD=1, LONG=2, FLOAT32_IEEE=3, FLOAT64_IEEE=4, INT64=5.";


        #region Virtual/Overridable methods

        /// <summary>
        /// The base node never asks to be filtered and ignores assignments. isForWriting checks
        /// this first, so an override returning true keeps the node and its whole subtree out of
        /// the output, because writeNode only recurses into children that pass.
        /// </summary>
        [Browsable(false), XmlAttribute, DefaultValue(false)]
        public virtual bool FilterFromWrite { get => false; set { } }
        /// <summary>
        /// Parses the parameter list of this node.
        /// </summary>
        /// <param name="parser">The parser object.</param>
        /// <param name="parameterList">The reference to the parameter list.</param>
        /// <param name="startIndex">The index within the parameter list to start from.</param>
        /// <returns><value>true</value> if there was no parsing error, otherwise <value>false</value></returns>
        internal abstract bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex);

        #endregion


        #region Static members

        /// <summary>
        /// Characters that escapeStr prefixes with a backslash: carriage return, line feed, tab,
        /// double quote, backslash and backtick.
        /// </summary>
        private static bool isEscSymbol(char c)
        {
            return c == '\r' || c == '\n' || c == '\t' || c == '\"' || c == '\\' || c == '`';
        }

        /// <summary>
        /// Returns the input itself when no escape character occurs, so the common case builds no
        /// new string. A null input also comes back as null, because the lifted comparison i &lt;
        /// null is false. At the first escape character it switches to a StringBuilder and then
        /// alternates one escaped character with the following clean run. Example: a, double quote,
        /// b, line feed becomes a, backslash, double quote, b, backslash, n.
        /// </summary>
        protected internal static string escapeStr(string input)
        {
            for (int i = 0; i < input?.Length; i++)
            {
                char c = input[i];
                if (isEscSymbol(c))
                {
                    StringBuilder sb = new StringBuilder();

                    // Copies the clean prefix before the first escape character unchanged.
                    sb.Append(input, 0, i);

                    do
                    {
                        sb.Append('\\');
                        // Only carriage return, line feed and tab are replaced by letters. Double
                        // quote, backslash and backtick keep their own character after the added
                        // backslash.
                        switch (c)
                        {
                            case '\n':
                                c = 'n';
                                break;
                            case '\r':
                                c = 'r';
                                break;
                            case '\t':
                                c = 't';
                                break;
                        }

                        sb.Append(c);

                        // Steps past the character just escaped. The inner loop then scans up to
                        // the next escape character or the end, and the following Append copies
                        // that clean run in one call.
                        i++;

                        int start = i;
                        for (; i < input.Length; i++)
                        {
                            c = input[i];

                            if (isEscSymbol(c))
                                break;
                        }
                        sb.Append(input, start, i - start);

                    } while (i < input.Length);

                    return sb.ToString();
                }
            }
            return input;
        }

        /// <summary>
        /// Writes one line: indent, tag, a space and the value, wrapped in double quotes when
        /// quotes is set. A null tag writes only the indented value. A null value becomes an empty
        /// string when quotes is set, so a quoted tag still appears as tag with two quotes. An
        /// unquoted null value writes nothing. The value is written as given, without escapeStr.
        /// </summary>
        protected internal static void write(StreamWriter wr, string indent, bool quotes, string tag, string value)
        {
            value = quotes && value == null ? string.Empty : value;
            if (tag != null && value != null)
            {
                wr.WriteLine("{0}{1} {2}{3}{2}", indent, tag, quotes ? "\"" : string.Empty, value);
            }
            else if(value != null)
            {
                wr.WriteLine("{0}{1}{2}{1}", indent, quotes ? "\"" : string.Empty, value);
            }
        }
        /// <summary>
        /// Same layout as write without quotes, built by concatenation. A null value writes
        /// nothing, and a null tag writes only the indented value.
        /// </summary>
        protected internal static void writeValue(StreamWriter wr, string indent, string tag, string value)
        {
            if (tag != null && value != null)
            {
                wr.WriteLine(indent + tag + " " + value);
            }
            else if(value != null)
            {
                wr.WriteLine(indent + value);
            }
        }

        /// <summary>
        /// Writes reference names on one or more lines, skipping names in filteredNodes, which must
        /// be non-null whenever any reference is present. After every WriterColumns kept names, a
        /// line break plus indent starts a new line. Example with WriterColumns 3 and names A, B,
        /// C, D: indent A B C, then a new line with indent D. A null list returns at once.
        /// </summary>
        protected static void writeReferences(StreamWriter wr, string indent, IList<string> references, HashSet<string> filteredNodes)
        {
            if (references == null)
                return;

            StringBuilder line = new StringBuilder(indent);
            bool wrap = false;
            int j = 1;
            foreach (string c in references)
            {
                if (filteredNodes.Contains(c))
                    continue;

                // j counts only kept names, so filtered names do not shift where lines wrap.
                wrap = (j++ % Settings.Default.WriterColumns == 0);

                if (wrap)
                {
                    // A null name in the list is written as an empty string at a wrap point.
                    line.AppendLine(c ?? "");
                    line.Append(indent);
                }
                else
                {
                    line.Append(c + " ");
                }
            }

            // j still at 1 means the list was empty or every name was filtered, so not even an
            // empty line is written.
            if (j == 1)
                return;

            if (line.Length > 0)
            {
                // Trims what the last append added. After a wrap that is the line break plus the
                // indent; otherwise it is the trailing space.
                if (wrap)
                {
                    int i = Environment.NewLine.Length + indent.Length;
                    line.Remove(line.Length - i, i);
                }
                else
                    line.Remove(line.Length - 1, 1);
            }

            wr.WriteLine(line);
        }
        /// <summary>
        /// Writes MATRIX_DIM with the dimensions separated by spaces. When major is below 2 and
        /// minor below 70, fewer than three dimensions are padded with 1: {4, 2} becomes 4 2 1 and
        /// {4} becomes 4 1 1. Otherwise the array is written as is, so {4, 2} stays 4 2. Three or
        /// more dimensions never get padding.
        /// </summary>
        protected static void writeMatrixDim(StreamWriter wr, int major, int minor, string indent, int[] MatrixDim)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < MatrixDim.Length; i++)
            {
                sb.Append(MatrixDim[i].ToString());
                sb.Append(' ');
            }
            if (major < 2 && minor < 70)
            {
                for(int i = 0;  i < 3 - MatrixDim.Length; i++)
                {
                    sb.Append(1.ToString());
                    sb.Append(' ');
                }
            }
            // Drops the space after the last number.
            sb.Remove(sb.Length - 1, 1);

            write(wr, indent, false, A2LC_MatrixDim, sb.ToString());
        }

        /// <summary>
        /// A node is written only if FilterFromWrite is false and one of two cases holds. In the
        /// first, its start line is below int.MaxValue and it is not instanced; this includes
        /// parsed nodes and nodes built with start line -1. In the second, its start line is
        /// exactly int.MaxValue and the WriteCreatedInstances setting is on.
        /// </summary>
        internal virtual bool isForWriting()
        {
            return !FilterFromWrite && 
                ((StartLine < int.MaxValue && !IsInstanced) 
                || (StartLine == int.MaxValue && Settings.Default.WriteCreatedInstances));
        }

        /// <summary>
        /// Writes /begin and the type keyword at the node's depth indent without ending the line,
        /// so the node's parameters can follow on the same line.
        /// </summary>
        internal virtual void beginWrite(StreamWriter wr)
        {
            wr.Write(string.Format("{0}{1} {2}", getContextIndent(this, false), "/begin", Type));
        }
        /// <summary>
        /// Closes the block with /end and the type at the same indent as beginWrite and ends the
        /// line.
        /// </summary>
        internal virtual void endWrite(StreamWriter wr)
        {
            wr.WriteLine(string.Format("{0}{1} {2}", getContextIndent(this, false), "/end", Type));
        }
        
        /// <summary>
        /// Uppercase hex with a 0x prefix and no padding: 255 gives 0xFF and 0 gives 0x0.
        /// </summary>
        protected internal static string toHex(ulong value)
        {
            return string.Format("0x{0:X}", value);
        }
        /// <summary>
        /// Uses the invariant culture so the decimal separator is always a dot whatever the machine
        /// locale: 1.5 is written as 1.5, never 1,5.
        /// </summary>
        protected internal static string toDec(double value)
        {
            return value.ToString(CultureInfo.InvariantCulture);
        }
        /// <summary>
        /// Float overload with the same culture rule. The text comes from the float value, so it
        /// shows float precision.
        /// </summary>
        protected internal static string toDec(float value)
        {
            return value.ToString(CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Base writer. It emits each writable child, framed by the child's beginWrite and a
        /// recursive writeNode, and finally calls this node's endWrite. The caller writes this
        /// node's opening, so the order is begin by the caller, then children, then end here. A
        /// child's own children are written by its writeNode before its end tag.
        /// </summary>
        internal virtual void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            if (Childs != null)
            {
                foreach (A2LNODE node in Childs)
                {
                    if (node.isForWriting())
                    {
                        // Switches on the child's Parent, which is this node when the child was
                        // attached through addChild. A blank line goes before every written child
                        // of PROJECT, MODULE, MOD_PAR, PREDEFINED and ECU_STATES nodes.
                        switch(node.Parent.Type)
                        {
                            case A2LType.PROJECT:
                            case A2LType.MODULE:
                            case A2LType.MOD_PAR:
                            case A2LType.PREDEFINED:
                            case A2LType.ECU_STATES:
                                wr.WriteLine();
                                break;
                        }

                        node.beginWrite(wr);
                        node.writeNode(wr, major, minor, filteredNodes);
                    }
                }
            }
            endWrite(wr);
        }

        /// <summary>
        /// Writes name, then every element preceded by a space, as one indented line. A null or
        /// empty array writes nothing. Example: name X with {10, 255} gives X 0xA 0xFF with asHex
        /// and X 10 255 without it.
        /// </summary>
        protected internal static void writeArray<T>(StreamWriter wr, string indent, string name, T[] data, bool asHex) where T : struct
        {
            if (data == null || data.Length == 0)
                return;

            StringBuilder line = new StringBuilder(name);
            string format = asHex ? " 0x{0:X}" : " {0}";
            foreach (T u in data)
                line.AppendFormat(format, u);

            writeValue(wr, indent, null, line.ToString());
        }

        /// <summary>
        /// Writes one ALIGNMENT_ line per index, with the count set by the minor version only: all
        /// entries from 71, one fewer from 60 to 70, two fewer below 60. A seven-entry array
        /// therefore gives 7, 6 or 5 lines. FLOAT16_IEEE at index 6 appears only from minor 71, and
        /// INT64 at index 5 only from minor 60.
        /// </summary>
        protected internal static void writeAlignments(StreamWriter wr, int major, int minor, string indent, int[] alignments)
        {
            for (int i = 0, count = minor >= 71 ? alignments.Length : 
                minor >= 60 ? alignments.Length - 1 : alignments.Length - 2; i < count; i++)
                wr.WriteLine(string.Format("{0}ALIGNMENT_{1} {2}", indent, (i) switch
                {
                    0 => "BYTE",
                    1 => "WORD",
                    2 => "LONG",
                    3 => "FLOAT32_IEEE",
                    4 => "FLOAT64_IEEE",
                    5 => "INT64",
                    _ => "FLOAT16_IEEE",
                }, alignments[i]));
        }

        #endregion

        /// <summary>
        /// Parameterless constructor for nodes not read from a file. Start and end line are -1, so
        /// findNode(int) never matches such a node.
        /// </summary>
        protected internal A2LNODE()
        {
            mStartLine = -1;
            mEndLine = -1;
        }

        /// <summary>
        /// Creates a new instance of A2LNODE by given node.
        /// </summary>
        /// <param name="node"><param_ref name="A2LNODE"/> to clone.</param>
        /// <param name="parent">If null, child's are created new, otherwise child's are simply added and not created again.</param>
        protected internal A2LNODE(A2LNODE node, A2LNODE parent)
        {
            // The copy gets no file position, so findNode(int) skips it, and isForWriting judges
            // it by the first branch.
            mStartLine = -1;
            mEndLine = -1;
            Type = node.Type;
            // Without a new parent the copy points at the source's parent, but it is not added to
            // that parent's Childs here.
            Parent = parent ?? node.Parent;

            if (node.Childs == null)
                return;

            // Just add childs if instance parent has values;
            // see >> A2LINSTANCE.setInstanceValues();
            // >> also in case of A2LMODULE
            if (parent != null)
                Childs = node.Childs;
            else
            {
                // Deep path. Each child is rebuilt by reflection through its own constructor
                // taking a node and a parent, with this copy as the parent. When the call fails,
                // for example because a child type has no such constructor, the exception is
                // swallowed and that child is left out.
                Childs = new List<A2LNODE>();
                foreach (var c in node.Childs)
                {
                    try
                    {
                        A2LNODE child = Activator.CreateInstance(c.GetType(), new object[] { c, this }) as A2LNODE;
                        if (c != null)
                            Childs.Add(child);
                    }
                    catch { }
                }
            }
        }
        /// <summary>
        /// Parser constructor. It records the first line; the end line keeps its initial -1 until
        /// it is set after parsing.
        /// </summary>
        protected A2LNODE(int startLine)
        { 
            mStartLine = startLine;
        }

        #region INSTANCE PROPERTIES       

        [Description("The type of the ASAP2 node."), XmlAttribute, ReadOnly(true)]
        [Category("Data")]
        public A2LType Type { get => mType; set => mType = value; }

        [Description("The first line in the original file."), DisplayName("First line"), Category("Navigation"), XmlIgnore]
        public int StartLine => mStartLine;
        [Description("The last line in the original file."), DisplayName("Last line"), Category("Navigation"), XmlIgnore, ReadOnly(true)]
        public int EndLine { get => mEndLine; protected internal set => mEndLine = value; }
        [XmlIgnore, ReadOnly(true), Category("Data")]
        public virtual string Name { get => Type.ToString(); set { } }

        [Description("This property may be used to bind any user reference to this instance."), Category("Navigation"), XmlIgnore]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public object Tag { get => mTag; set => mTag = value; }
        [Description("Indicates if the node is created or changed in the object model."), Category("Navigation"), XmlIgnore]
        [DefaultValue(A2LChangedType.None), ReadOnly(false)]
        public virtual A2LChangedType ChangedType 
        { 
            get => mChangeType; 
            // Every assignment, whatever the value, reports Changed to the enclosing project. A
            // node without an A2LPROJECT ancestor only stores the value.
            set 
            {
                mChangeType = value;
                getParent<A2LPROJECT>()?.checkModelChanged(A2LChangedType.Changed, this);
            } 
        }

        [Description("The direct parent node within the ASAP2 hierarchy."), Category("Navigation"), XmlIgnore]
        public A2LNODE Parent { get => mParentNode; protected internal set => mParentNode = value; }
        [Description("The list of direct child node's within the ASAP2 hierarchy."), Category("Navigation"), DefaultValue(null)]
        public List<A2LNODE> Childs { get => mChilds; set => mChilds = value; }
        
        [Category("Navigation"), XmlIgnore]
        public virtual bool IsInstanced => false;

        #endregion

        /// <summary>
        /// Creates the list on first use, appends the child and sets its Parent to this node. It
        /// does not remove the child from a former parent's list. With setState, the child's
        /// ChangedType becomes Added, whose setter already reports Changed, and then Added is
        /// reported too, so the project sees two notifications. createNode passes false to attach
        /// parsed nodes silently.
        /// </summary>
        public void addChild(A2LNODE childNode, bool setState = true)
        {
            Childs ??= new List<A2LNODE>();

            Childs.Add(childNode);
            childNode.Parent = this;

            if (!setState)
                return;

            childNode.ChangedType = A2LChangedType.Added;
            getParent<A2LPROJECT>()?.checkModelChanged(A2LChangedType.Added, childNode);
        }

        /// <summary>
        /// Builds a placeholder for a tag that has no node class. Inside an unsupported parent it
        /// returns without logging, so only the outermost unknown block produces an info message.
        /// </summary>
        private static A2LNODE createUnsupportedNode(A2LParser parser, A2LNODE parent, int startLine, string subNodeTag)
        {
            A2LUNSUPPORTEDNODE unsupportedNode = new A2LUNSUPPORTEDNODE(startLine, subNodeTag);

            if (parent != null && parent.Type == A2LType.UNSUPPORTED) // more than one unsupported level does not make sense
                return unsupportedNode;

            // The message names the parent's slash-separated context, or root when there is no
            // parent, and is only raised when the parser's LogUnsupportedNodes is set.
            if (parser.LogUnsupportedNodes)
                parser.onParserMessage(
                    new ParserEventArgs(unsupportedNode, MessageType.Info, 
                    string.Format(Resources.strCreateUnsupportedNode, parent?.getContext('/') ?? "root")));

            return unsupportedNode;
        }

        /// <summary>
        /// Parser factory. It turns the tag into an A2LType and picks the node class. For IF_DATA
        /// subnodes the class depends on the enclosing IF_DATA name, so the same type, such as
        /// CHECKSUM, maps to an XCP, CCP or KWP2000 class. A tag without a matching case becomes an
        /// unsupported node. The node is attached without change state, so a freshly parsed model
        /// starts unchanged.
        /// </summary>
        internal static A2LNODE createNode(A2LParser parser, A2LNODE parent, string subNodeTag, int startLine, bool isSubNode)
        {
            A2LNODE child = null;

            A2LType childType = subNodeTag.parseEnum<A2LType>(parser, null, false);

            if (isSubNode)
            {
                // Subnodes need an IF_DATA node, either the parent itself or an ancestor. On this
                // path the parent and that IF_DATA node must both exist.
                A2LIF_DATA ifData = parent is A2LIF_DATA ? (A2LIF_DATA)parent : parent.getParent<A2LIF_DATA>();

                if (ifData.Name == A2LC_XCP || ifData.Name == A2LC_XCPPLUS)
                {
                    switch (childType)
                    {
                        case A2LType.ODT:
                            child = new A2LXCP_ODT(startLine);
                            break;
                        case A2LType.SEGMENT:
                            child = new A2LXCP_SEGMENT(startLine);
                            break;
                        case A2LType.CHECKSUM:
                            child = new A2LXCP_CHECKSUM(startLine);
                            break;
                        case A2LType.PAGE:
                            child = new A2LXCP_PAGE(startLine);
                            break;
                        case A2LType.ADDRESS_MAPPING:
                            child = new A2LXCP_ADDRESS_MAPPING(startLine);
                            break;
                        case A2LType.PAG:
                            child = new A2LXCP_PAG(startLine);
                            break;
                        case A2LType.DAQ:
                            child = new A2LXCP_DAQ(startLine);
                            break;
                        case A2LType.DAQ_LIST:
                            child = new A2LXCP_DAQ_LIST(startLine);
                            break;
                        case A2LType.EVENT:
                            child = new A2LXCP_EVENT(startLine);
                            break;
                        case A2LType.DAQ_EVENT:
                            child = new A2LXCP_DAQ_EVENT(startLine);
                            break;
                        case A2LType.AVAILABLE_EVENT_LIST:
                        case A2LType.DEFAULT_EVENT_LIST:
                        case A2LType.CONSISTENCY_EVENT_LIST:
                            // Three list types share one class; the Type assignment after the
                            // switch keeps them apart.
                            child = new A2LXCP_EVENT_LIST(startLine);
                            break;
                        case A2LType.STIM:
                            child = new A2LXCP_STIM(startLine);
                            break;
                        case A2LType.XCP_ON_TCP_IP:
                            child = new A2LXCP_ON_TCP_IP(startLine);
                            break;
                        case A2LType.XCP_ON_UDP_IP:
                            child = new A2LXCP_ON_UDP_IP(startLine);
                            break;
                        case A2LType.XCP_ON_CAN:
                            child = new A2LXCP_ON_CAN(startLine);
                            break;
                        case A2LType.DAQ_LIST_CAN_ID:
                            child = new A2LXCP_DAQ_LIST_CAN_ID(startLine);
                            break;
                        case A2LType.PROTOCOL_LAYER:
                            child = new A2LXCP_PROTOCOL_LAYER(startLine);
                            break;
                        case A2LType.TIMESTAMP_SUPPORTED:
                            child = new A2LXCP_TIMESTAMP_SUPPORTED(startLine);
                            break;
                        case A2LType.PGM:
                            child = new A2LXCP_PGM(startLine);
                            break;
                        case A2LType.SECTOR:
                            child = new A2LXCP_SECTOR(startLine);
                            break;
                        case A2LType.EVENT_CAN_ID_LIST:
                            child = new A2LXCP_EVENT_CAN_ID_LIST(startLine);
                            break;
                        case A2LType.CAN_FD:
                            child = new A2LXCP_CAN_FD(startLine);
                            break;
                        case A2LType.TIME_CORRELATION:
                            child = new A2LXCP_TIME_CORRELATION(startLine);
                            break;
                        case A2LType.CLOCK:
                            child = new A2LXCP_CLOCK(startLine);
                            break;
                        case A2LType.TIMESTAMP_CHARACTERIZATION:
                            child = new A2LXCP_TIMESTAMP_CHARACTERIZATION(startLine);
                            break;

                        case A2LType.PREDEFINED:
                        case A2LType.ECU_STATES:
                            // PREDEFINED and ECU_STATES also share one class and are told apart by
                            // the Type set below, as are the other paired cases in this switch.
                            child = new A2LXCP_NODE(startLine);
                            break;
                        case A2LType.STATE:
                            child = new A2LXCP_ECU_STATES_STATE(startLine);
                            break;
                        case A2LType.MEMORY_ACCESS:
                            child = new A2LXCP_ECU_STATES_MEMORY_ACCESS(startLine);
                            break;

                        case A2LType.ODT_ENTRY_SIZE_FACTOR_TABLE:
                            child = new A2LXCP_EVENT_ODT_ENTRY_SIZE_FACTOR_TABLE(startLine);
                            break;
                        case A2LType.MIN_CYCLE_TIME:
                        case A2LType.CORE_LOAD_MAX:
                            child = new A2LXCP_EVENT_MIN_CYCLE_TIME(startLine);
                            break;
                        case A2LType.BUFFER_RESERVE:
                        case A2LType.BUFFER_RESERVE_EVENT:
                            child = new A2LXCP_BUFFER_RESERVE(startLine);
                            break;
                        case A2LType.DAQ_MEMORY_CONSUMPTION:
                            child = new A2LXCP_DAQ_MEMORY_CONSUMPTION(startLine);
                            break;
                        case A2LType.DAQ_PACKED_MODE:
                            child = new A2LXCP_EVENT_DAQ_PACKED_MODE(startLine);
                            break;
                        case A2LType.CPU_LOAD_CONSUMPTION_DAQ:
                        case A2LType.CPU_LOAD_CONSUMPTION_STIM:
                            child = new A2LXCP_EVENT_CPU_LOAD_CONSUMPTION(startLine);
                            break;
                        case A2LType.CPU_LOAD_CONSUMPTION_QUEUE:
                        case A2LType.CPU_LOAD_CONSUMPTION_QUEUE_STIM:
                            child = new A2LXCP_EVENT_CPU_LOAD_CONSUMPTION_QUEUE(startLine);
                            break;
                        case A2LType.CORE_LOAD_EP:
                            child = new A2LXCP_CORE_LOAD(startLine);
                            break;
                        case A2LType.XCP_ON_USB:
                            child = new A2LXCP_ON_USB(startLine);
                            break;
                        case A2LType.DAQ_LIST_USB_ENDPOINT:
                            child = new A2LXCP_DAQ_LIST_USB_ENDPOINT(startLine);
                            break;
                        case A2LType.OUT_EP_CMD_STIM:
                            child = new A2LXCP_OUT_EP_CMD_STIM(startLine);
                            break;
                        case A2LType.OUT_EP_ONLY_STIM:
                            child = new A2LXCP_OUT_EP_ONLY_STIM(startLine);
                            break;
                        case A2LType.IN_EP_ONLY_DAQ:
                            child = new A2LXCP_IN_EP_ONLY_DAQ(startLine);
                            break;
                        case A2LType.IN_EP_ONLY_EVSERV:
                            child = new A2LXCP_IN_EP_ONLY_EVSERV(startLine);
                            break;
                        case A2LType.IN_EP_RESERR_DAQ_EVSERV:
                            child = new A2LXCP_IN_EP_RESERR_DAQ_EVSERV(startLine);
                            break;
                        case A2LType.XCP_ON_SxI:
                            child = new A2LXCP_ON_SxI(startLine);
                            break;
                        case A2LType.FRAMING:
                            child = new A2LXCP_FRAMING(startLine);
                            break;
                        default:
                            break;
                    }
                }
                else if (ifData.Name == A2LC_ASAP1B_CCP)
                {
                    // CCP classes, chosen when the IF_DATA name is ASAP1B_CCP.
                    switch (childType)
                    {
                        case A2LType.TP_BLOB:
                            child = new A2LCCP_TP_BLOB(startLine);
                            break;
                        case A2LType.DEFINED_PAGES:
                            child = new A2LCCP_DEFINED_PAGES(startLine);
                            break;
                        case A2LType.CAN_PARAM:
                            child = new A2LCCP_CAN_PARAM(startLine);
                            break;
                        case A2LType.CHECKSUM:
                            child = new A2LCCP_CHECKSUM(startLine);
                            break;
                        case A2LType.CHECKSUM_PARAM:
                            child = new A2LCCP_CHECKSUM_PARAM(startLine);
                            break;
                        case A2LType.SEED_KEY:
                            child = new A2LCCP_SEED_KEY(startLine);
                            break;
                        case A2LType.SOURCE:
                            child = new A2LCCP_SOURCE(startLine);
                            break;
                        case A2LType.RASTER:
                            child = new A2LCCP_RASTER(startLine);
                            break;
                        case A2LType.EVENT_GROUP:
                            child = new A2LCCP_EVENT_GROUP(startLine);
                            break;
                        case A2LType.QP_BLOB:
                            child = new A2LCCP_QP_BLOB(startLine);
                            break;
                        default:
                            break;
                    }
                }
                else if (ifData.Name == A2LC_ASAP1B_KWP2000)
                {
                    // KWP2000 classes, chosen when the IF_DATA name is ASAP1B_KWP2000.
                    switch (childType)
                    {
                        case A2LType.ROUTINE_PARA:
                            child = new A2LKWP_ROUTINE_PARA(startLine);
                            break;
                        case A2LType.PAGE_SWITCH:
                            child = new A2LKWP_PAGE_SWITCH(startLine);
                            break;
                        case A2LType.DIAG_BAUD:
                            child = new A2LKWP_DIAG_BAUD(startLine);
                            break;
                        case A2LType.CHECKSUM:
                            child = new A2LKWP_CHECKSUM(startLine);
                            break;
                        case A2LType.FLASH_COPY:
                            child = new A2LKWP_FLASH_COPY(startLine);
                            break;
                        case A2LType.FLASH:
                            child = new A2LKWP_FLASH(startLine);
                            break;
                        case A2LType.COPY:
                            child = new A2LKWP_COPY(startLine);
                            break;
                        case A2LType.TIME_DEF:
                            child = new A2LKWP_TIME_DEF(startLine);
                            break;
                        case A2LType.ADDRESS:
                            child = new A2LKWP_ADDRESS(startLine);
                            break;
                        case A2LType.CAN:
                            child = new A2LKWP_CAN(startLine);
                            break;
                        case A2LType.K_LINE:
                            child = new A2LKWP_K_LINE(startLine);
                            break;
                        case A2LType.SOURCE:
                            child = new A2LKWP_SOURCE(startLine);
                            break;
                        case A2LType.TP_BLOB:
                            child = new A2LKWP_TP_BLOB(startLine);
                            break;
                        default:
                            break;
                    }
                }
                else if (ifData.Name == A2LC_CP_ADDRESS_UPDATE)
                {
                    // CANAPE_ADDRESS_UPDATE blocks map only these three types to nested classes;
                    // every other type becomes an unsupported node.
                    switch (childType)
                    {
                        case A2LType.MEMORY_SEGMENT:
                            child = new A2LCANAPE_ADDRESS_UPDATE.MEMORY_SEGMENT(startLine);
                            break;
                        case A2LType.CALIBRATION_METHOD:
                            child = new A2LCANAPE_ADDRESS_UPDATE.CALIBRATION_METHOD(startLine);
                            break;
                        case A2LType.MAP_SYMBOL:
                            child = new A2LCANAPE_ADDRESS_UPDATE.MAP_SYMBOL(startLine);
                            break;
                        default:
                            break;
                    }
                }

                // Reached for an unknown type, or for a type that has no case under this IF_DATA
                // name. Any other IF_DATA name always ends here.
                if (child == null)
                    child = createUnsupportedNode(parser, parent, startLine, subNodeTag);

                // Overwrites the type set by the constructor with the parsed one. This separates
                // classes shared by several types and records the real type on unsupported nodes.
                child.Type = childType;
                parent.addChild(child, false);

                return child;
            }
            else
            {
                // Ordinary blocks are chosen by type alone. A null parent is allowed here and
                // yields an unattached node, such as a root PROJECT.
                switch (childType)
                {
                    case A2LType.MEASUREMENT:
                        child = new A2LMEASUREMENT(startLine);
                        break;
                    case A2LType.CHARACTERISTIC:
                        child = new A2LCHARACTERISTIC(startLine);
                        break;
                    case A2LType.ANNOTATION:
                        child = new A2LANNOTATION(startLine);
                        break;
                    case A2LType.ANNOTATION_TEXT:
                        child = new A2LANNOTATION_TEXT(startLine);
                        break;
                    case A2LType.AXIS_PTS:
                        child = new A2LAXIS_PTS(startLine);
                        break;
                    case A2LType.AXIS_DESCR:
                        child = new A2LAXIS_DESCR(startLine);
                        break;
                    case A2LType.RECORD_LAYOUT:
                        child = new A2LRECORD_LAYOUT(startLine);
                        break;
                    case A2LType.FUNCTION:
                        child = new A2LFUNCTION(startLine);
                        break;
                    case A2LType.UNIT:
                        child = new A2LUNIT(startLine);
                        break;
                    case A2LType.DEF_CHARACTERISTIC:
                        child = new A2LDEF_CHARACTERISTIC(startLine);
                        break;
                    case A2LType.REF_CHARACTERISTIC:
                        child = new A2LREF_CHARACTERISTIC(startLine);
                        break;
                    case A2LType.REF_MEASUREMENT:
                        child = new A2LREF_MEASUREMENT(startLine);
                        break;
                    case A2LType.REF_GROUP:
                        child = new A2LREF_GROUP(startLine);
                        break;
                    case A2LType.IN_MEASUREMENT:
                        child = new A2LIN_MEASUREMENT(startLine);
                        break;
                    case A2LType.OUT_MEASUREMENT:
                        child = new A2LOUT_MEASUREMENT(startLine);
                        break;
                    case A2LType.LOC_MEASUREMENT:
                        child = new A2LLOC_MEASUREMENT(startLine);
                        break;
                    case A2LType.SUB_FUNCTION:
                        child = new A2LSUB_FUNCTION(startLine);
                        break;
                    case A2LType.COMPU_METHOD:
                        child = new A2LCOMPU_METHOD(startLine);
                        break;
                    case A2LType.COMPU_VTAB:
                        child = new A2LCOMPU_VTAB(startLine);
                        break;
                    case A2LType.COMPU_VTAB_RANGE:
                        child = new A2LCOMPU_VTAB_RANGE(startLine);
                        break;
                    case A2LType.COMPU_TAB:
                        child = new A2LCOMPU_TAB(startLine);
                        break;
                    case A2LType.MEMORY_LAYOUT:
                        child = new A2LMEMORY_LAYOUT(startLine);
                        break;
                    case A2LType.CALIBRATION_METHOD:
                        child = new A2LCALIBRATION_METHOD(startLine);
                        break;
                    case A2LType.CALIBRATION_HANDLE:
                        child = new A2LCALIBRATION_HANDLE(startLine);
                        break;
                    case A2LType.MEMORY_SEGMENT:
                        child = new A2LMEMORY_SEGMENT(startLine);
                        break;
                    case A2LType.PROJECT:
                        child = new A2LPROJECT(startLine);
                        break;
                    case A2LType.HEADER:
                        child = new A2LHEADER(startLine);
                        break;
                    case A2LType.MODULE:
                        child = new A2LMODULE(startLine);
                        break;
                    case A2LType.A2ML:
                        child = new A2LA2ML(startLine);
                        break;
                    case A2LType.MOD_PAR:
                        child = new A2LMOD_PAR(startLine);
                        break;
                    case A2LType.MOD_COMMON:
                        child = new A2LMOD_COMMON(startLine);
                        break;
                    case A2LType.DEPENDENT_CHARACTERISTIC:
                        child = new A2LDEPENDENT_CHARACTERISTIC(startLine);
                        break;
                    case A2LType.VIRTUAL_CHARACTERISTIC:
                        child = new A2LVIRTUAL_CHARACTERISTIC(startLine);
                        break;
                    case A2LType.VIRTUAL:
                        child = new A2LVIRTUAL(startLine);
                        break;
                    case A2LType.VAR_CRITERION:
                        child = new A2LVAR_CRITERION(startLine);
                        break;
                    case A2LType.VAR_CHARACTERISTIC:
                        child = new A2LVAR_CHARACTERISTIC(startLine);
                        break;
                    case A2LType.VAR_ADDRESS:
                        child = new A2LVAR_ADDRESS(startLine);
                        break;
                    case A2LType.VAR_FORBIDDEN_COMB:
                        child = new A2LVAR_FORBIDDEN_COMB(startLine);
                        break;
                    case A2LType.USER_RIGHTS:
                        child = new A2LUSER_RIGHTS(startLine);
                        break;
                    case A2LType.GROUP:
                        child = new A2LGROUP(startLine);
                        break;
                    case A2LType.SUB_GROUP:
                        child = new A2LSUB_GROUP(startLine);
                        break;
                    case A2LType.FUNCTION_LIST:
                        child = new A2LFUNCTION_LIST(startLine);
                        break;
                    case A2LType.FORMULA:
                        child = new A2LFORMULA(startLine);
                        break;
                    case A2LType.FIX_AXIS_PAR_LIST:
                        child = new A2LFIX_AXIS_PAR_LIST(startLine);
                        break;
                    case A2LType.FRAME:
                        child = new A2LFRAME(startLine);
                        break;
                    case A2LType.BIT_OPERATION:
                        child = new A2LBIT_OPERATION(startLine);
                        break;
                    case A2LType.VARIANT_CODING:
                        child = new A2LVARIANT_CODING(startLine);
                        break;
                    case A2LType.IF_DATA:
                        child = new A2LIF_DATA(startLine);
                        break;
                    case A2LType.TYPEDEF_STRUCTURE:
                        child = new A2LTYPEDEF_STRUCTURE(startLine);
                        break;
                    case A2LType.STRUCTURE_COMPONENT:
                        child = new A2LSTRUCTURE_COMPONENT(startLine);
                        break;
                    case A2LType.TYPEDEF_BLOB:
                        child = new A2LTYPEDEF_BLOB(startLine);
                        break;
                    case A2LType.TYPEDEF_MEASUREMENT:
                        child = new A2LTYPEDEF_MEASUREMENT(startLine);
                        break;
                    case A2LType.TYPEDEF_AXIS:
                        child = new A2LTYPEDEF_AXIS(startLine);
                        break;
                    case A2LType.TYPEDEF_CHARACTERISTIC:
                        child = new A2LTYPEDEF_CHARACTERISTIC(startLine);
                        break;
                    case A2LType.BLOB:
                        child = new A2LBLOB(startLine);
                        break;
                    case A2LType.INSTANCE:
                        child = new A2LINSTANCE(startLine);
                        break;
                    case A2LType.OVERWRITE:
                        child = new A2LOVERWRITE(startLine);
                        break;
                    case A2LType.TRANSFORMER:
                        child = new A2LTRANSFORMER(startLine);
                        break;
                    case A2LType.TRANSFORMER_IN_OBJECTS:
                        child = new A2LTRANSFORMER_IN_OBJECTS(startLine);
                        break;
                    case A2LType.TRANSFORMER_OUT_OBJECTS:
                        child = new A2LTRANSFORMER_OUT_OBJECTS(startLine);
                        break;
                    case A2LType.AR_COMPONENT:
                        child = new A2LAR_COMPONENT(startLine);
                        break;
                    default:
                        break;
                }

                if (child == null)
                    child = createUnsupportedNode(parser, parent, startLine, subNodeTag);

                child.Type = childType;

                if (parent != null)
                    parent.addChild(child, false);

                return child;
            }
        }

        #region Filters

        /// <summary>
        /// Find the specified node by its name.
        /// </summary>
        /// <typeparam name="T">Node type to find.</typeparam>
        /// <param name="name">Name to find.</param>
        /// <returns>Node object (<value>null</value> for not found).</returns>
        public T findNode<T>(string name) where T : A2LNODE
        {
            // Defaults to ordinal, case-sensitive comparison.
            return findNode<T>(name, StringComparison.Ordinal);
        }

        /// <summary>
        /// Find the specified node by its beginning line in original file.
        /// </summary>
        /// <param name="line">File line numer.</param>
        /// <returns>Node object (<value>null</value> for not found).</returns>
        public A2LNODE findNode(int line)
        {
            // Only nodes with a file position qualify. A start line below 0 rejects every line,
            // and so does an end line still at -1, since every line at or after a non-negative
            // start is greater than -1.
            if (StartLine < 0 || line < StartLine || line > EndLine)
                return null;
            // A2LINSTANCE may has childs to adapt ASAP2 syntax, ignore them ...
            if (Childs == null)
                return this;

            // A container returns a matching descendant. A line inside this node but outside
            // every child, such as its own header line, gives this node, and so does an empty
            // non-null Childs list.
            foreach (A2LNODE node in Childs)
            {
                // Children are tried in list order and the first hit wins, so overlapping line
                // ranges resolve to the earlier child.
                A2LNODE a = node.findNode(line);

                if (a != null)
                    return a;
            }

            return this;
        }

        /// <summary>
        /// Find the specified node by its name.
        /// </summary>
        /// <typeparam name="T">Node type to find.</typeparam>
        /// <param name="name">Name to find.</param>
        /// <param name="comparison">String comparison.</param>
        /// <returns>Node object (<value>null</value> for not found).</returns>
        public T findNode<T>(string name, StringComparison comparison) where T : A2LNODE
        {
            // This node is checked before its descendants, which enumChildNodes visits depth first
            // in child order. The first name match is returned, so duplicate names yield the
            // earliest one in that order.
            if (this is T && Name.Equals(name, comparison))
                return this as T;

            foreach (T node in enumChildNodes<T>())
                if (node.Name.Equals(name, comparison))
                    return node;

            return null;
        }

        #endregion

        #region GetNodes

        /// <summary>
        /// Gets the first childnode of this node by type.
        /// </summary>
        /// <typeparam name="T">Type of node to find.</typeparam>
        /// <param name="recursive">Indicates if the search is to be done recursively.</param>
        /// <returns>The node found if any meets the given <typeparamref name="T"/>, otherwise <value>null</value>.</returns>
        public T getNode<T>(bool recursive = false) where T : A2LNODE
        {
            // Depth-first. Each child is tested and, when recursive, searched completely before
            // its next sibling, so a deeper match under an earlier child beats a direct match
            // under a later one. Without recursion only direct children are checked, and this node
            // itself is never a candidate.
            if (Childs == null)
                return null;

            for (int i = 0; i < Childs.Count; i++)
            {
                A2LNODE node = Childs[i];
                if (node is T)
                    return (T)node;

                if (recursive)
                {
                    T n = node.getNode<T>(recursive);
                    if (n != null)
                        return n;
                }
            }

            return null;
        }

        /// <summary>
        /// Gets the childnodes of this node of the given <typeparamref name="T"/>.
        /// </summary>
        /// <typeparam name="T">Type of node to get.</typeparam>
        /// <param name="recursive">Indicates if the getting is to be done recursively.</param>
        /// <returns>A <see cref="list"/> of childnodes found.</returns>
        public List<T> getNodeList<T>(bool recursive = false) where T : A2LNODE
        {
            // Always returns a list, empty when there are no children.
            List<T> nodeLists = new List<T>();

            if (Childs == null)
                return nodeLists;

            for (int i = 0; i < Childs.Count; i++)
            {
                A2LNODE node = Childs[i];
                // Pre-order: a matching child is added before the matches found inside it.
                if (node is T)
                    nodeLists.Add((T)node);

                if (recursive)
                    nodeLists.AddRange(node.getNodeList<T>(recursive));
            }

            return nodeLists;
        }

        /// <summary>
        /// Lazily yields every descendant of type T in pre-order, this node excluded. It always
        /// recurses, including into nodes that are not T, so a full enumeration walks the whole
        /// subtree. Changing a Childs list while the enumeration is still running makes the List
        /// enumerator throw.
        /// </summary>
        public IEnumerable<T> enumChildNodes<T>() where T : A2LNODE
        {
            if (Childs != null)
            {
                foreach (A2LNODE node in Childs)
                {
                    // Iterate childs within A2LINSTANCE as well
                    if (node is T n)
                        yield return n;

                    foreach (T child in node.enumChildNodes<T>())
                    {
                        yield return child;
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Gets the first parent node of the given type specified in <typeparamref name="T"/> 
        /// else <value>null</value> if not available.
        /// </summary>
        /// <typeparam name="T">Node type.</typeparam>
        /// <returns>
        /// The first node of type <typeparamref name="T"/> else <value>null</value> if not available.
        /// </returns>
        public T getParent<T>() where T : A2LNODE
        {
            // Starts at Parent, so this node itself is never returned even when it is a T. The
            // result is null when no ancestor matches.
            A2LNODE pa = Parent;
            while (pa != null && !(pa is T))
                pa = pa.Parent;

            return pa as T;
        }

        #region SORTING
        /// <summary>
        /// Returns the depth of this node within element hierarchy of this model
        /// </summary>
        /// <returns>Zero based depth</returns>
        public int getNodeDepth()
        {
            // Counts ancestors: a root has depth 0 and its child 1. getContextIndent turns this
            // into the write indentation.
            A2LNODE pn = Parent;
            int depth = 0;
            while(pn != null)
            {
                pn = pn.Parent;
                depth++;
            }
            return depth;
        }

        /// <summary>
        /// Sorts A2LNODE by address.
        /// </summary>
        public static int sortByAddress(A2LNODE x, A2LNODE y)
        {
            // Only A2LCONVERSION_REF nodes supply an address. All others get UInt32.MaxValue, so
            // they sort after every addressed node and tie with each other and with any node whose
            // address is UInt32.MaxValue.
            if (x == y)
                return 0;

            UInt32 xa = UInt32.MaxValue;
            UInt32 ya = UInt32.MaxValue;
            // Follow ASAP 1.7 Specification and use ECU_ADDRESS in sorting manner
            if (x is A2LCONVERSION_REF)
                xa = ((A2LCONVERSION_REF)x).Address;
            if (y is A2LCONVERSION_REF)
                ya = ((A2LCONVERSION_REF)y).Address;

            return xa.CompareTo(ya);
        }

        /// <summary>
        /// Sorts A2LNODE by name.
        /// </summary>
        public static int sortByName(A2LNODE x, A2LNODE y)
        {
            // An AXIS_DESCR compares equal to every node, so the name does not decide its
            // position. Other names compare case-insensitively with the current culture.
            if (x == y || x.Type == A2LType.AXIS_DESCR || y.Type == A2LType.AXIS_DESCR) return 0;

            return String.Compare(x.Name, y.Name, true);
        }

        /// <summary>
        /// Sorts A2LNODE by type and next name (subsorting).
        /// </summary>
        public static int sortByTypeAndName(A2LNODE x, A2LNODE y)
        {
            if (x == y || x.Type == A2LType.AXIS_DESCR || y.Type == A2LType.AXIS_DESCR) return 0;

            // Primary key is the numeric order of the A2LType values; nodes of different types
            // never reach the name comparison.
            int result = x.Type.CompareTo(y.Type);
            if (result != 0) return result;
      
            if (x.Type == A2LType.CHARACTERISTIC && x.Type == A2LType.CHARACTERISTIC)
            {
                A2LCHARACTERISTIC a = (A2LCHARACTERISTIC)x;
                A2LCHARACTERISTIC b = (A2LCHARACTERISTIC)y;

                result = a.CharType.CompareTo(b.CharType);
                if (result != 0) return result;
            }

            return sortByName(x, y);
        }

        /// <summary>
        /// Sorts A2LNODE by address and name (subsorting).
        /// </summary>
        public static int sortByAddressAndName(A2LNODE x, A2LNODE y)
        {
            // Address first through sortByAddress, then name; AXIS_DESCR again compares equal to
            // everything.
            if (x == y || x.Type == A2LType.AXIS_DESCR || y.Type == A2LType.AXIS_DESCR) return 0;

            int result = sortByAddress(x, y);
            if (result != 0)
                return result;
            return sortByName(x, y);
        }
        #endregion

        #region HELPER METHODS
        /// <summary>
        /// Resolves a conversion name. A null or empty name, or NO_COMPU_METHOD, gives the default
        /// compu method. A name missing from the dictionary gives A2LCOMPU_METHOD.NotFound in place
        /// of the null left by the failed lookup.
        /// </summary>
        protected static void getCompuMethod(IDictionary<string, A2LCOMPU_METHOD> compuMethodDict, string conversionName, out A2LCOMPU_METHOD compuMethod)
        {
            if (String.IsNullOrEmpty(conversionName) || conversionName == NoCompuMethod)
                compuMethod = A2LCOMPU_METHOD.mDefaultCompuMethod;
            else
            {
                compuMethodDict.TryGetValue(conversionName, out compuMethod);

                if (compuMethod == null)
                    compuMethod = A2LCOMPU_METHOD.NotFound;
            }
        }

        /// <summary>
        /// Appends at most 1024 characters of text, then the trim marker when the text was longer.
        /// A 1500-character text adds its first 1024 characters plus three dots; null or empty text
        /// adds nothing.
        /// </summary>
        protected static void addMaxText(StringBuilder sb, string text)
        {
            if (!string.IsNullOrEmpty(text))
            {
                string txt = text;
                sb.Append(text.Substring(0, Math.Min(txt.Length, 1024)));

                if (txt.Length > 1024)
                    sb.Append(mTrimStr);
            }
        }

        /// <summary>
        /// Gets the extended description of this node by reference search. 
        /// NonAPI corespondence: used for display at other gui ectasap elements.
        /// </summary>
        /// <param name="description">Description string (which is appended at the beginning at the result string, could be <value>null</value>.</param>
        /// <param name="addUserObjects">Indicates if the <see member="Tag">Tag object</see>  userobject is to be traversed or not.</param>
        /// <param name="maxLines">The maximum lines of the final string.</param>
        /// <returns>string</returns>
        protected string getDescriptionAndAnnotation(string description, bool addUserObjects, int maxLines)
        {
            // Sections are appended in a fixed order, each opened by line feeds: the description,
            // the project's additional info for this node, the annotation label and text, the
            // containing memory segment, and the user tag. Any exception is swallowed and the text
            // built so far is returned without the line limit.
            StringBuilder sb = new StringBuilder();

            try
            {
                string val = string.IsNullOrEmpty(description) ? string.Empty : description.Trim();
                if (!string.IsNullOrEmpty(val))
                {
                    sb.Append("\n" + val);
                }

                // get an overview of all referenced nodes
                A2LPROJECT p = getParent<A2LPROJECT>();
                if (p != null)
                {
                    // Requires an A2LPROJECT ancestor; a detached node skips this section.
                    string content = p.getAdditionalInfo(this);
                    if (!string.IsNullOrEmpty(content))
                    {
                        sb.Append("\n\n" + content);
                    }
                }

                // Only the first direct ANNOTATION child and its first direct ANNOTATION_TEXT
                // child are used.
                A2LANNOTATION a = getNode<A2LANNOTATION>(false);
                if (a != null)
                {
                    if (!string.IsNullOrEmpty(a.Label))
                    {
                        string val2 = a.Label;
                        sb.Append("\n\n" + Resources.strAnnotationLabel + "\n");
                        addMaxText(sb, val2);
                    }

                    A2LANNOTATION_TEXT at = a.getNode<A2LANNOTATION_TEXT>(false);
                    if (at != null)
                    {
                        // Annotation text is first shortened by getTrimmedText with 80 and then
                        // capped again by addMaxText.
                        string val2 = at.Text.getTrimmedText(80);
                        if (!string.IsNullOrEmpty(val2))
                        {
                            sb.Append("\n\n" + Resources.strAnnotationText + "\n");
                            addMaxText(sb, val2);
                        }
                    }
                }

                A2LRECORD_LAYOUT_REF rrl = this as A2LRECORD_LAYOUT_REF;
                if (rrl != null)
                {
                    // Only nodes that are A2LRECORD_LAYOUT_REF get the memory segment section, and
                    // only when getMemorySegment finds one.
                    IA2LMemory ms = rrl.getMemorySegment();
                    if (ms != null)
                    {
                        sb.Append("\n\nContained in:\n" + ms.toUserDescriptrion());
                    }
                }

                if (addUserObjects && Tag != null)
                {
                    // The tag is shown through its ToString; a null or empty result prints a
                    // not-available note.
                    val = Tag.ToString();
                    if (string.IsNullOrEmpty(val))
                        sb.Append("\n\nUserdata: not available");
                    else
                    {
                        sb.Append("\n\nUserdata:\n");
                        addMaxText(sb, val);
                    }
                }

                string txt = sb.ToString();
                int index = -1;
                int count;

                // Looks for the position of the maxLines-th line feed. If that many exist, the
                // text is cut right after it and the marker appended. Example: maxLines 2 and text
                // line feed, A, line feed, line feed, B. The second line feed is at index 2, so
                // the result is line feed, A, line feed, then three dots. With maxLines 0 only the
                // marker remains.
                for (count = 0; count < maxLines; count++)
                {
                    int i = txt.IndexOf('\n', index + 1);

                    if (i == -1)
                        break;

                    index = i;
                }

                // The cut happens as soon as maxLines line feeds exist, so even a last line
                // without a trailing line feed is replaced by the marker.
                if (count >= maxLines)
                {
                    sb.Length = index + 1;
                    sb.Append(mTrimStr);
                }
            }
            catch
            {
            }

            return sb.ToString();
        }

        #endregion


        #region IASAP2

        /// <summary>
        /// Base nodes reference nothing; each call returns a new empty array.
        /// </summary>
        public virtual IEnumerable<A2LNODE> getRefNodes()
        {
            return new A2LNODE[0];
        }

        /// <summary>
        /// Same empty default for referenced functions.
        /// </summary>
        public virtual IEnumerable<A2LREFBASE> getRefFunctions()
        {
            return new A2LREFBASE[0];
        }

        /// <summary>
        /// Gets the unique context for any ASAP2 object within ASAP2 hierarchy.
        /// </summary>
        /// <returns>Returns a string seperated by the given delimiter.</returns>
        public string getContext(char delimiter)
        {
            // Walks from this node up to the root, prepending each Name followed by the delimiter,
            // then drops the trailing delimiter. Nodes named P, M and X with a slash give P/M/X.
            // Nodes that keep the base Name contribute their type keyword.
            StringBuilder sb = new StringBuilder();

            // Create path for current object
            for (A2LNODE pn = this; pn != null; pn = pn.Parent)
                sb.Insert(0, pn.Name + delimiter);

            if (sb.Length > 0)
                sb.Remove(sb.Length - 1, 1);

            return sb.ToString();
        }

        /// <summary>
        /// Distinct runtime types of all descendants; this node's own type is only included if a
        /// descendant shares it. The order follows the HashSet and is not defined.
        /// </summary>
        internal Type[] UsedTypes()
        {
            HashSet<Type> types = new HashSet<Type>();
            foreach (A2LNODE child in enumChildNodes<A2LNODE>())
            {
                types.Add(child.GetType());
            }
            Type[] array = new Type[types.Count];
            types.CopyTo(array, 0);
            return array;
        }

        /// <summary>
        /// One indent unit per ancestor, plus one more when addTabs is set. The unit is two spaces
        /// for the Space setting and a tab otherwise. Depth 2 with Space gives four spaces, or six
        /// with addTabs; a root gets none.
        /// </summary>
        internal static string getContextIndent(A2LNODE node, bool addTabs)
        {
            StringBuilder sb = new StringBuilder();
            string tabString = Settings.Default.WriterIndent switch { WriterIndent.Space => "  ", _ => "\t" };
            if (addTabs)
                sb.Append(tabString);

            for (int i = node.getNodeDepth() - 1; i >= 0; i--)
                sb.Append(tabString);

            return sb.ToString();
        }

        /// <summary>
        /// Removes the node from its parent's Childs and reports Removed to the project only if
        /// that removal happened. Cleanup of project dictionaries and cross references follows only
        /// for named nodes whose parent is an A2LMODULE. The removal does not clear Parent, so it
        /// still points at the module. The return value reflects only the removal, not the cleanup.
        /// </summary>
        public static bool deleteFromModel(A2LNODE node)
        {
            bool removed = node?.Parent?.Childs?.Remove(node) == true;
            if (removed)
                node.getParent<A2LPROJECT>()?.checkModelChanged(A2LChangedType.Removed, node);

            A2LNAMEDNODE namedNode = node as A2LNAMEDNODE;
            A2LMODULE parent = node?.Parent as A2LMODULE;

            if (namedNode == null || parent == null)
                return removed;

            A2LPROJECT p = parent.getParent<A2LPROJECT>();

            switch (namedNode.Type)
            {
                // Drops every DefFunctionDict entry whose value is this function. ToList copies
                // the matches first because a dictionary cannot change while it is being
                // enumerated.
                case A2LType.FUNCTION:
                    //REMOVE asociated CHARACTERISTICS of this function
                    foreach (var ch in p.DefFunctionDict.Where(x => x.Value == (A2LFUNCTION)node).ToList())
                        p.DefFunctionDict?.Remove(ch.Key);

                    break;

                case A2LType.MEASUREMENT:
                    // After the name entry is removed, input quantities that resolve to this
                    // measurement are cleared on direct AXIS_DESCR children of characteristics and
                    // on AXIS_PTS nodes.
                    p.MeasDict.Remove(namedNode.Name);

                    foreach (A2LRECORD_LAYOUT_REF n in p.CharDict.Values)
                    {
                        A2LCHARACTERISTIC c = n as A2LCHARACTERISTIC;
                        A2LAXIS_PTS a;

                        if (c != null)
                        {
                            List<A2LAXIS_DESCR> axisDescrList = c.getNodeList<A2LAXIS_DESCR>(false);
                            foreach (A2LAXIS_DESCR axDescr in axisDescrList)
                                if (axDescr.RefMeasurement == node)
                                    axDescr.InputQuantity = null;
                        }
                        else if ((a = n as A2LAXIS_PTS) != null)
                        {
                            if (a.RefMeasurement == node)
                                a.InputQuantity = null;
                        }
                    }
                    {//remove old IN/LOC/OUT_MEASUREMENT from all function
                        // Walks every reference below each function and group and asks it to drop
                        // this node, covering the IN, LOC and OUT measurement lists.
                        Action remove = () =>
                        {
                            foreach (var x in p.FuncDict.Values)
                                foreach (A2LREFERENCE r in x.enumChildNodes<A2LREFERENCE>())
                                    r.deleteNode(namedNode);

                            foreach (var x in p.GroupDict.Values)
                                foreach (A2LREFERENCE r in x.enumChildNodes<A2LREFERENCE>())
                                    r.deleteNode(namedNode);
                        };
                        remove();
                    }
                    break;

                case A2LType.AXIS_PTS:
                    // Removes the lookup entries, then deletes every characteristic holding an
                    // AXIS_DESCR whose AxisPtsRef names this axis. ToList takes a snapshot first
                    // because each recursive deleteFromModel can remove entries from CharDict.
                    p.CharDict.Remove(namedNode.Name);
                    p.DefFunctionDict?.Remove((A2LRECORD_LAYOUT_REF)node);

                    //REMOVE assoziated AXIS_DESCRs of this AXIS_PTS
                    //ATTENTION AXIS_DESCR can not exist without AXIS_PTS and therefore ONE AXIS_DESCR will remain -> node becomes currupted
                    foreach (var ch in p.CharDict.Values.Where(x => x is A2LRECORD_LAYOUT_REF && x.enumChildNodes<A2LAXIS_DESCR>().Any(ax => ax.AxisPtsRef == node.Name)).ToList())
                        deleteFromModel(ch);

                    {//remove old NamedReferenceNode and IN/LOC/OUT_MEASUREMENT from all function 
                        Action remove = () =>
                        {
                            foreach (var x in p.FuncDict.Values)
                                foreach (A2LREFERENCE r in x.enumChildNodes<A2LREFERENCE>())
                                    r.deleteNode(namedNode);

                            foreach (var x in p.GroupDict.Values)
                                foreach (A2LREFERENCE r in x.enumChildNodes<A2LREFERENCE>())
                                    r.deleteNode(namedNode);
                        };
                        remove();
                    }
                    break;
                case A2LType.CHARACTERISTIC:
                    // Removes the lookup entries first. Only for a CURVE characteristic are other
                    // characteristics scanned for direct AXIS_DESCR children whose CurveAxisRef
                    // resolves to it, and that link is cleared. References in functions and groups
                    // are removed for every characteristic.
                    p.CharDict.Remove(namedNode.Name);
                    p.DefFunctionDict?.Remove((A2LRECORD_LAYOUT_REF)node);

                    //find assoziated AXIS_DESCRs of this CHARACTERISTIC and delete reference
                    if (((A2LCHARACTERISTIC)node).CharType == CHAR_TYPE.CURVE)
                    {
                        foreach (A2LRECORD_LAYOUT_REF n in p.CharDict.Values)
                        {
                            A2LCHARACTERISTIC c = n as A2LCHARACTERISTIC;

                            if (c != null)
                            {
                                List<A2LAXIS_DESCR> axisDescrList = c.getNodeList<A2LAXIS_DESCR>(false);
                                foreach (A2LAXIS_DESCR axDescr in axisDescrList)
                                    if (axDescr.RefCurveAxisRef == node)
                                        axDescr.CurveAxisRef = null;
                            }
                        }
                    }
                    {//remove old NamedReferenceNode and IN/LOC/OUT_MEASUREMENT from all function
                        Action remove = () =>
                        {
                            foreach (var x in p.FuncDict.Values)
                                foreach (A2LREFERENCE r in x.enumChildNodes<A2LREFERENCE>())
                                    r.deleteNode(namedNode);

                            foreach (var x in p.GroupDict.Values)
                                foreach (A2LREFERENCE r in x.enumChildNodes<A2LREFERENCE>())
                                    r.deleteNode(namedNode);
                        };
                        remove();
                    }
                    break;
            }

            return removed;
        }

        #endregion
    }

}
