/*
 * Reads and writes CAN database text in the DBC keyword format and decodes received CAN frames
 * with it. open reads line by line, dispatches on each line's leading keyword and builds a DBCFile
 * of devices, their messages and signals, environment variables, value tables, attribute
 * definitions and values, and signal groups. It then converts big-endian start bits into the
 * numbering used for decoding. save walks the same graph in a fixed section order, and each object
 * renders its own line through the IDBC interfaces. onCANReceived routes a frame by ID to its
 * message, whose stored frames the signals decode, and one static lock guards this shared state.
 */
using bravelia.ASAP2.Properties;
using bravelia.Comm.CAN;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;


namespace bravelia.DBC
{
    /// <summary>
    /// Provides functionality to parse/serialize CAN dbc files.
    /// </summary>
    public sealed partial class DBCFile
    {
        /// <summary>
        /// Parsed from the keyword after an attribute name with the case-sensitive Enum.TryParse,
        /// so member names must match the file spelling exactly. An unknown type leaves STRING, the
        /// zero value. toFileString writes the name back unchanged.
        /// </summary>
        public enum AttribDefValueType { STRING, INT, FLOAT, HEX, ENUM }
        /// <summary>
        /// Set from SIG_VALTYPE_ lines. The FloatType setter forces a 32- or 64-bit length and the
        /// Signed flag for the two IEEE members, and DataType gives them priority over the
        /// length-based integer types.
        /// </summary>
        public enum SignalFloatType : int { Integer, IEEEFloat32, IEEEFloat64 }
        /// <summary>
        /// Bits kept in SignalType._flags. BigEndian is set when the file's byte-order digit is 0
        /// and Signed when the sign character is '-'; the Is* properties of SignalType read and set
        /// single bits.
        /// </summary>
        [Flags]
        public enum SignalFlagsType : byte { BigEndian = 0x1, Signed = 0x2, MultiplexSignal = 0x4, Multiplexed = 0x8 }
        /// <summary>
        /// The numeric values are written after DUMMY_NODE_VECTOR in EV_ lines and matched back as
        /// text when parsing, so changing them changes the file format; 8001 maps to Read.
        /// </summary>
        public enum EnvAccessType { Unrestricted = 0, Write = 2, ReadWrite = 3, Read = 8001 }
        /// <summary>
        /// Written as its integer value in EV_ lines; Integer makes toFileString truncate the
        /// limits and start value to whole numbers.
        /// </summary>
        public enum EnvType { Integer = 0, Float = 1 }
        /// <summary>
        /// Member order is significant: AttribDefType compares ObjectType against BU_BO_REL_, so
        /// the five members from Network to EV_ are written with BA_DEF_ and the three relation
        /// members with BA_DEF_REL_. Network is the zero value, which both a definition with no
        /// object prefix and a failed Enum.TryParse produce. Member names are parsed from and
        /// written to the file verbatim.
        /// </summary>
        public enum AttribDefObjectType
        {
            /// <summary>
            /// The Description texts are display labels only; parsing and writing go through the
            /// member names.
            /// </summary>
            [DescriptionAttribute("Network")]
            Network,
            [DescriptionAttribute("Node")]
            BU_, // node
            [DescriptionAttribute("Message")]
            BO_, // message
            [DescriptionAttribute("Signal")]
            SG_, // signal
            [DescriptionAttribute("Environment value")]
            EV_, // Environment value
            [DescriptionAttribute("Node - TxMessage")]
            BU_BO_REL_, // Node -TxMessage relation
            [DescriptionAttribute("Node - Mapped RxSignal")]
            BU_SG_REL_, // Node -[Mapped]RxSignal relation
            [DescriptionAttribute("Device - Environment value")]
            BU_EV_REL_, // Device -Environment value relation
        };

        /// <summary>
        /// Common surface of writable objects. Several collection classes implement it too, so save
        /// can cast a whole collection and call toFileString; their Name getters throw
        /// NotSupportedException, and SourceType's toFileString throws as well.
        /// </summary>
        public interface IDBCBase
        { string Name { get; set; } object Tag { get; set; } string toFileString(); }
        /// <summary>
        /// Adds the BA_DEF_DEF_ default-value line. It is implemented both by AttribDefType and by
        /// AttribDefDict, which concatenates its members' lines.
        /// </summary>
        public interface IDBCAttribute : IDBCBase
        { string toFileDefaultString(); }
        /// <summary>
        /// toFileComment returns a complete CM_ line, or null when there is no comment, and save
        /// uses that to skip the object. toToolTipString builds newline-separated display text.
        /// </summary>
        public interface IDBCComment : IDBCBase
        { string toFileComment(); string toToolTipString(); }
        /// <summary>
        /// Adds the VAL_ line for a signal's value descriptions; an empty string means the signal
        /// has none.
        /// </summary>
        public interface IDBCSignal : IDBCComment
        { string toValString(); }

        /// <summary>
        /// Static, so it is shared by every DBCFile instance. It guards the _receivers cache and
        /// every MsgType's frame lookup, and SignalType.getRawValue takes it too.
        /// MsgType.onCANReceived calls getRawValue while holding it, which works because Monitor
        /// locks are reentrant on the same thread.
        /// </summary>
        private static readonly object _lockObject = new object();
        /// <summary>
        /// Patterns are compiled once from resource strings. open checks Groups.Count on several of
        /// them; that count is fixed by the pattern's number of groups, not by the matched text, so
        /// these checks tie the group indexes used in code to the pattern.
        /// </summary>
        private static readonly Regex rxBO = new Regex(Resources.strDBC_BORegex);
        private static readonly Regex rxSG = new Regex(Resources.strDBC_SGRegex, RegexOptions.IgnoreCase);
        private static readonly Regex rxValTable = new Regex(Resources.strDBC_ValTableRegex, RegexOptions.IgnoreCase);
        private static readonly Regex rxEV = new Regex(Resources.strDBC_EVRegex, RegexOptions.IgnoreCase);
        private static readonly Regex rxEVComment = new Regex(Resources.strDBC_CMEVRegex);
        private static readonly Regex rxAttribValue = new Regex(Resources.strDBC_BARegex);
        /// <summary>
        /// Used by the BA_ branch to pick out the object reference that follows the attribute name:
        /// a device name, a message ID, a message ID plus a signal name, or an environment name.
        /// Relation object types have no entry, and the BA_ switch never indexes the map for them.
        /// </summary>
        private static readonly Dictionary<AttribDefObjectType, Regex> _dictAttribRegex = new Dictionary<AttribDefObjectType, Regex>
        {
            { AttribDefObjectType.BU_, new Regex(Resources.strDBC_BABURegex) },
            { AttribDefObjectType.BO_, new Regex(Resources.strDBC_BABORegex) },
            { AttribDefObjectType.SG_, new Regex(Resources.strDBC_BASGRegex) },
            { AttribDefObjectType.EV_, new Regex(Resources.strDBC_BAEVRegex) }
        };
        /// <summary>
        /// rxAttribDef serves both BA_DEF_ and BA_DEF_REL_, and rxAttribDefDef serves both
        /// default-value keywords.
        /// </summary>
        private static readonly Regex rxAttribDef = new Regex(Resources.strDBC_BADEFRegex);
        private static readonly Regex rxAttribDefDef = new Regex(Resources.strDBC_BADEFDEFRegex);
        private static readonly Regex rxSigGroup = new Regex(Resources.strDBC_SigGroupRegex, RegexOptions.IgnoreCase);

        private static readonly Regex rxCommentBO = new Regex(Resources.strDBC_CMBORegex);
        private static readonly Regex rxCommentBU = new Regex(Resources.strDBC_CMBURegex);
        private static readonly Regex rxComment = new Regex(Resources.strDBC_CMRegex);
        private static readonly Regex rxCommentSG = new Regex(Resources.strDBC_CMSGRegex);
        /// <summary>
        /// rxVal locates the message ID and signal name of a VAL_ line; the value pairs after its
        /// match are then read with rxValTable.
        /// </summary>
        private static readonly Regex rxVal = new Regex(Resources.strDBC_VALRegex);
        /// <summary>
        /// Groups 1 to 3 are the message ID, the signal name and the type digit; open requires
        /// exactly four groups including the whole match.
        /// </summary>
        private static readonly Regex rxSigValType = new Regex(Resources.strDBC_SIGVALTYPERegex);

        /// <summary>
        /// Holds space, tab and colon but no semicolon. It strips keywords and line ends, so a
        /// trailing ':' disappears while a trailing ';' stays, and the continuation loops in open
        /// rely on that surviving ';'.
        /// </summary>
        private static readonly char[] SPACE_SEMICOLON_DELIMITER = new char[] { ' ', '\t', ':' };
        /// <summary>
        /// Separates receiver lists and ends a value-table name at its first comma, space or tab.
        /// </summary>
        private static readonly char[] TAB_SPACE_COMMA_DELIMITER = new char[] { ',', ' ', '\t' };
        /// <summary>
        /// Splits signal-group member names; the ';' entry drops the statement terminator.
        /// </summary>
        private static readonly char[] SPACE_TAB_SEMICOLON_DELIMITER = new char[] { ' ', '\t', ';' };
        /// <summary>
        /// Trimmed off attribute values and comments, removing the surrounding quotes and the
        /// terminator: "abc"; becomes abc.
        /// </summary>
        private static readonly char[] QUOTE_SEMICOLON_DELIMITER = new char[] { '"', ';' };
        /// <summary>
        /// Accepts an optional leading sign, a decimal point and an exponent, but no whitespace and
        /// no thousands separators. It is also passed to long and int parsing, where a fraction
        /// other than zeros fails: 3.0 parses, 3.5 does not.
        /// </summary>
        private static readonly NumberStyles _doubleParseFlags = NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint | NumberStyles.AllowExponent;

        /// <summary>
        /// Containing DBC KEYWORDS
        /// </summary>
        private enum Keyword
        {
            /// <summary>
            /// The members sit just below int.MaxValue, so the value 0 that Enum.TryParse leaves on
            /// an unknown word matches no case in open's switch and such lines are ignored. The
            /// member names double as output text through ToString in save and the other writers.
            /// </summary>
            Unknown = 2147483647,
            VERSION = 2147483646,
            NS_ = 2147483645,
            BS_ = 2147483644,
            BU_ = 2147483643,
            BO_ = 2147483642,
            SG_ = 2147483641,
            EV_ = 2147483640,
            CM_ = 2147483638,
            BA_ = 2147483637,
            BA_DEF_ = 2147483636,
            BA_DEF_REL_ = 2147483635,
            BA_DEF_DEF_ = 2147483634,
            BA_DEF_DEF_REL_ = 2147483633,
            VAL_ = 2147483632,
            VAL_TABLE_ = 2147483631,
            SIG_GROUP_ = 2147483630,
            SIG_VALTYPE_ = 2147483629
        }

        /// <summary>
        /// Lazy map from CAN ID to message, built on the first onCANReceived call and dropped by
        /// resetReceiverCache. Nothing rebuilds it on its own, so callers must reset it after
        /// adding, removing or re-identifying messages. Guarded by _lockObject.
        /// </summary>
        private Dictionary<uint, MsgType> _receivers;
        /// <summary>
        /// Occurs when a DBC file object was changed.
        /// </summary>
        public event EventHandler NameChanged;

        /// <summary>
        /// Initializes a new instance of the <see cref="DBCFile"/> class with an empty content version string.
        /// </summary>
        public DBCFile()
        {
            // NS is not initialised here; it stays null until open assigns it or a caller sets it.
            Attributes = new Dictionary<string, AttributeType>();
            Sources = new SourceDict();
            ValueTables = new ValueTableDict();
            Environments = new EnvironmentDict();
            AttributeDefinitions = new AttribDefDict();
            SignalGroups = new SignalGroupDict();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DBCFile"/> class with a specific content version string.
        /// </summary>
        /// <param name="version">The content version string.</param>
        public DBCFile(string version) : this()
        {
            Version = version;
        }

        /// <summary>
        /// Gets the file path of the last loaded or saved content.
        /// </summary>
        [Category("Data"), ReadOnly(true), Description("Source file path.")]
        public string SourceFile { get; private set; }

        /// <summary>
        /// Gets or sets the string that specifies the DBC file format version.
        /// </summary>
        [Category("Data"), Description("The content version string.")]
        public string Version { get; set; }

        /// <summary>
        /// Gets or sets a general description of the content.
        /// </summary>
        [Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
        [Category("Data"), Description("The object's description.")]
        public string Comment { get; set; }

        /// <summary>
        /// Gets or sets a collection of keywords supported in the application.
        /// </summary>
        [Description("The collection of supported keywords."), Category("Data")]
        public List<string> NS { get; set; }

        /// <summary>
        /// Gets or sets the collection of network devices.
        /// </summary>
        [Category("Data"), Description("The set of network devices.")]
        public SourceDict Sources { get; set; }

        /// <summary>
        /// Gets or sets the collection of <see cref="ValueTable"/> objects.
        /// </summary>
        [Category("Data")]
        public ValueTableDict ValueTables { get; set; }

        /// <summary>
        /// Gets or sets the collection of <see cref="EnvironmentType"/> objects.
        /// </summary>
        [Category("Data")]
        public EnvironmentDict Environments { get; set; }

        /// <summary>
        /// Gets or sets the collection of attribute definitions.
        /// </summary>
        [Category("Data")]
        public AttribDefDict AttributeDefinitions { get; set; }

        /// <summary>
        /// Gets or sets the collection of signal groups.
        /// </summary>
        [Category("Data")]
        public SignalGroupDict SignalGroups { get; set; }

        /// <summary>
        /// Gets or sets the attribute values applied on network attribute object types.
        /// </summary>
        [Category("Data")]
        public Dictionary<string, AttributeType> Attributes { get; set; }

        #region Static methods

        /// <summary>
        /// Opens the specified DBC file and creates a new instance of the <see cref="DBCFile"/> class from its content.
        /// </summary>
        /// <param name="path">Specifies the location of the file to be opened.</param>
        /// <returns>Created instance of the <see cref="DBCFile"/> class</returns>
        public static DBCFile open(string path)
        {
            // FileShare.Read lets other readers keep the file open. The stream is disposed twice,
            // by the StreamReader in the overload and by this using block, which FileStream
            // tolerates.
            using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                return open(stream, path);
            }
        }

        /// <summary>
        /// Opens the specified DBC file and creates a new instance of the <see cref="DBCFile"/> class from its content.
        /// </summary>
        /// <param name="stream">Specifies the stream containing the file content opened.</param>
        /// <param name="path">Specifies the location of the file to be opened.</param>
        /// <returns>Created instance of the <see cref="DBCFile"/> class</returns>
        public static DBCFile open(Stream stream, string path = null)
        {
            // SourceFile records the given path, which is null for a plain stream; Version stays
            // null unless a VERSION line appears.
            DBCFile file = new DBCFile()
            {
                SourceFile = path,
                Version = null
            };
            int count = 0;
            List<string> ns = new List<string>();
            uint id;
            // msg is the current message: a BO_ line sets it and following SG_ lines attach to it,
            // while the VAL_, SIG_VALTYPE_, BA_ and CM_ branches reuse the same variable as the
            // out target of their lookups. msgs indexes messages by raw ID for those lookups; a
            // later message with the same ID replaces the earlier entry here, though both stay in
            // their devices' lists.
            MsgType msg = null;
            Dictionary<uint, MsgType> msgs = new Dictionary<uint, MsgType>();

            // Uses Encoding.Default with byte-order-mark detection and a buffer of
            // Constants.FILE_CACHE. Disposing the reader also closes the stream passed in, so a
            // caller's stream is unusable afterwards.
            using (StreamReader reader = new StreamReader(stream, Encoding.Default, true, Constants.FILE_CACHE))
            {
                string line;
                // Each line is trimmed before dispatch and blank lines are skipped. Continuation
                // lines read inside the branches bypass this loop and get their own trimming.
                while ((line = reader.ReadLine()?.Trim()) != null)
                {
                    ++count;
                    if (string.IsNullOrEmpty(line))
                        continue;

                    // The keyword is the text up to the first character of Constants.WS_DELIMITER.
                    // With no such character p is -1, keyword is null and remainder is the whole
                    // line, so the parse below fails and the line falls through the switch.
                    int p = line.IndexOfAny(Constants.WS_DELIMITER);
                    string keyword = p > -1 ? line.Substring(0, p).Trim(SPACE_SEMICOLON_DELIMITER) : null;
                    string remainder = line.Substring(p + 1).Trim(SPACE_SEMICOLON_DELIMITER);

                    // Enum.TryParse is case-sensitive here, so a lowercase keyword is ignored.
                    _ = Enum.TryParse(keyword, out Keyword en);
                    string line2;
                    Match m;
                    switch (en)
                    {
                        case Keyword.VERSION:
                            // Only the surrounding quotes are removed: VERSION "1.0" yields 1.0.
                            file.Version = remainder.Trim('"');
                            break;

                        #region NS_

                        // Collects the rest of the NS_ line and every following non-empty line as
                        // supported keywords. The loop stops at the first line starting with BS_
                        // or BU_; that line has already been read here and never reaches the
                        // keyword switch. Continuation lines are trimmed of space, tab and colon
                        // only.
                        case Keyword.NS_:
                            if (!string.IsNullOrEmpty(remainder))
                                ns.Add(remainder);
                            while ((line2 = reader.ReadLine()?.Trim(SPACE_SEMICOLON_DELIMITER)) != null)
                            {
                                if (line2.StartsWith(Keyword.BS_.ToString()) ||
                                    line2.StartsWith(Keyword.BU_.ToString()))
                                    break;
                                if (!string.IsNullOrEmpty(line2))
                                    ns.Add(line2);
                            }
                            break;
                        #endregion

                        #region BU_
                        case Keyword.BU_:
                            // Each name becomes a new, empty SourceType that replaces any device
                            // of the same name. BO_ lines create devices too, so BU_ must come
                            // before the BO_ lines that name those devices, or their messages drop
                            // out of the dictionary.
                            foreach (string dev in remainder.Split(SPACE_SEMICOLON_DELIMITER, StringSplitOptions.RemoveEmptyEntries))
                                file.Sources[dev] = new SourceType(dev, file);
                            break;
                        #endregion

                        #region BO_
                        case Keyword.BO_:
                            m = rxBO.Match(remainder);
                            // Five groups are four captures: ID, name, DLC and transmitter,
                            // consumed in that order by the MsgType constructor. The constructor
                            // also finds or creates the transmitting device, and only this line
                            // adds the message to that device's list.
                            if (m.Success && m.Groups.Count == 5)
                            {
                                msg = new MsgType(m, file);
                                msgs[msg.ID] = msg;
                                msg.Source.Messages.Add(msg);
                            }
                            break;
                        #endregion

                        #region SG_
                        case Keyword.SG_:
                            m = rxSG.Match(remainder);
                            // Signals attach to the most recent message, so an SG_ line before any
                            // BO_ is dropped. addSignal puts a multiplexor signal at index 0,
                            // which getMultiplexSignal relies on.
                            if (msg != null && m.Success && m.Groups.Count == 11)
                                msg.addSignal(new SignalType(remainder, m));
                            break;
                        #endregion

                        #region EV_

                        case Keyword.EV_:
                            // Nine groups are eight captures, read by index 1 to 8 in the
                            // EnvironmentType constructor; a later EV_ with the same name replaces
                            // the earlier variable.
                            m = rxEV.Match(remainder);
                            if (m.Success && m.Groups.Count == 9)
                            {
                                EnvironmentType env = new EnvironmentType(file, remainder, m);
                                file.Environments[env.Name] = env;
                            }
                            break;


                        #endregion

                        #region VAL_
                        case Keyword.VAL_:
                            m = rxVal.Match(remainder);
                            // The message is looked up by ID in msgs, so VAL_ must follow the
                            // message's BO_ line; an unknown ID or signal name skips the line.
                            if (m.Success && uint.TryParse(m.Groups[1].Value, out id) && msgs.TryGetValue(id, out msg))
                            {
                                SignalType sig = msg.getSignal(m.Groups[2].Value);
                                if (sig != null)
                                {
                                    // A new dictionary replaces any earlier VAL_ result for this
                                    // signal. Pairs are read from the text after rxVal's match,
                                    // one rxValTable match each, with group 1 as the numeric key
                                    // and group 2 as the description. A key that fails to parse as
                                    // long is skipped, and a repeated key keeps the last
                                    // description.
                                    sig.Enums = new Dictionary<long, string>();
                                    m = rxValTable.Match(remainder.Substring(m.Index + m.Value.Length).Trim(SPACE_SEMICOLON_DELIMITER));
                                    for (; m.Success; m = m.NextMatch())
                                    {
                                        if (long.TryParse(m.Groups[1].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out long key))
                                            sig.Enums[key] = m.Groups[2].Value;
                                    }
                                }
                            }
                            break;
                        #endregion

                        #region SIG_VALTYPE_
                        case Keyword.SIG_VALTYPE_:
                            m = rxSigValType.Match(remainder);
                            // Only the type digit's first character decides: '1' gives IEEEFloat32
                            // and any other character IEEEFloat64. The FloatType setter then
                            // forces the length to 32 or 64 and sets Signed.
                            if (m.Success && m.Groups.Count == 4 && uint.TryParse(m.Groups[1].Value, out id) && msgs.TryGetValue(id, out msg))
                            {
                                SignalType sig = msg.getSignal(m.Groups[2].Value);
                                if (sig != null)
                                    sig.FloatType = m.Groups[3].Value[0] == '1' ? SignalFloatType.IEEEFloat32 : SignalFloatType.IEEEFloat64;
                            }
                            break;
                        #endregion

                        #region VAL_TABLE_
                        case Keyword.VAL_TABLE_:
                            // The table name runs up to the first comma, space or tab of the
                            // remainder. The loop appends further lines, joined by a space, until
                            // the text ends in ';', so a table may span several lines. Pairs are
                            // then matched from p2 onward, after the name.
                            int p2 = remainder.IndexOfAny(TAB_SPACE_COMMA_DELIMITER);
                            ValueTable table = new ValueTable(remainder.Substring(0, p2));
                            while (remainder[remainder.Length - 1] != ';')
                            {
                                line2 = reader.ReadLine();
                                remainder = remainder + ' ' + line2.Trim(SPACE_SEMICOLON_DELIMITER);
                            }
                            m = rxValTable.Match(remainder.Substring(p2));
                            for (; m.Success; m = m.NextMatch())
                            {
                                if (long.TryParse(m.Groups[1].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out long key))
                                    table.Enum[key] = m.Groups[2].Value;
                            }
                            // Keyed by name, so a repeated table name replaces the earlier table.
                            file.ValueTables[table.Name] = table;
                            break;
                        #endregion

                        #region BA_DEF_
                        case Keyword.BA_DEF_:
                        // Both keywords take the same path. The AttribDefType constructor reads
                        // the object type from the text before the match, so that prefix decides
                        // whether the definition is network-wide, per object or a relation.
                        case Keyword.BA_DEF_REL_:
                            m = rxAttribDef.Match(remainder);
                            if (m.Success)
                            {
                                string attribName = m.Groups[1].Value;
                                // A redefinition with the same name replaces the earlier
                                // definition; values already attached keep their reference to the
                                // old object.
                                file.AttributeDefinitions[attribName] = new AttribDefType(file, remainder, m);
                            }
                            break;

                        // BS_ carries nothing this model keeps.
                        case Keyword.BS_:
                            break;
                        #endregion

                        #region BA_DEF_DEF_
                        case Keyword.BA_DEF_DEF_:
                        case Keyword.BA_DEF_DEF_REL_:
                            m = rxAttribDefDef.Match(remainder);
                            if (m.Success)
                            {
                                // Defaults apply only to definitions already read, so BA_DEF_DEF_
                                // must follow its BA_DEF_. fromString returns a string for STRING
                                // and ENUM and a double for the numeric types, and throws
                                // FormatException on numeric text it cannot parse, which aborts
                                // open.
                                if (file.AttributeDefinitions.TryGetValue(m.Groups[1].Value, out AttribDefType attribute))
                                    attribute.Value = AttribDefType.fromString(attribute.DataType, m.Groups[2].Value);
                            }
                            break;
                        #endregion

                        #region BA_

                        case Keyword.BA_:
                            // Continuation lines are appended with Environment.NewLine until the
                            // text ends in ';', so a multi-line value keeps its line breaks; each
                            // added line is trimmed of space, tab and colon.
                            while (remainder[remainder.Length - 1] != ';')
                                remainder = remainder + Environment.NewLine + reader.ReadLine().Trim(SPACE_SEMICOLON_DELIMITER);
                            m = rxAttribValue.Match(remainder);
                            if (m.Success)
                            {
                                string attribName = m.Groups[1].Value;
                                // An attribute whose definition has not been read yet is skipped,
                                // so BA_DEF_ lines must come first. line2 is the text after the
                                // attribute name and holds the object reference and the value.
                                if (file.AttributeDefinitions.TryGetValue(attribName, out AttribDefType attrDef))
                                {
                                    line2 = remainder.Substring(m.Index + m.Length);
                                    // For each object type the reference is matched in line2, and
                                    // the value is the text after that match. The value is stored
                                    // only if the referenced object already exists; relation
                                    // object types fall to default and are ignored.
                                    switch (attrDef.ObjectType)
                                    {
                                        case AttribDefObjectType.Network:
                                            file.Attributes[attribName] = new AttributeType(attrDef, line2.Trim(QUOTE_SEMICOLON_DELIMITER));
                                            break;
                                        case AttribDefObjectType.BU_:
                                            m = _dictAttribRegex[attrDef.ObjectType].Match(line2);
                                            if (m.Success)
                                            {
                                                line2 = line2.Substring(m.Index + m.Length);
                                                if (file.Sources.TryGetValue(m.Groups[1].Value, out SourceType src))
                                                    src.Attributes[attribName] = new AttributeType(attrDef, line2.Trim(QUOTE_SEMICOLON_DELIMITER));
                                            }
                                            break;
                                        case AttribDefObjectType.BO_:
                                            m = _dictAttribRegex[attrDef.ObjectType].Match(line2);
                                            if (m.Success)
                                            {
                                                line2 = line2.Substring(m.Index + m.Length);
                                                if (uint.TryParse(m.Groups[1].Value, out id) && msgs.TryGetValue(id, out msg))
                                                    msg.Attributes[attribName] = new AttributeType(attrDef, line2.Trim(QUOTE_SEMICOLON_DELIMITER));
                                            }
                                            break;
                                        case AttribDefObjectType.SG_:
                                            m = _dictAttribRegex[attrDef.ObjectType].Match(line2);
                                            if (m.Success)
                                            {
                                                line2 = line2.Substring(m.Index + m.Length);
                                                // Signal values need both the message ID in group 1
                                                // and the signal name in group 2.
                                                if (uint.TryParse(m.Groups[1].Value, out id) && msgs.TryGetValue(id, out msg))
                                                {
                                                    SignalType sig = msg.getSignal(m.Groups[2].Value);
                                                    if (sig != null)
                                                        sig.Attributes[attribName] = new AttributeType(attrDef, line2.Trim(QUOTE_SEMICOLON_DELIMITER));
                                                }
                                            }
                                            break;
                                        case AttribDefObjectType.EV_:
                                            m = _dictAttribRegex[attrDef.ObjectType].Match(line2);
                                            if (m.Success)
                                            {
                                                line2 = line2.Substring(m.Index + m.Length);
                                                if (file.Environments.TryGetValue(m.Groups[1].Value, out EnvironmentType env))
                                                    env.Attributes[attribName] = new AttributeType(attrDef, line2.Trim(QUOTE_SEMICOLON_DELIMITER));
                                            }
                                            break;
                                        default:
                                            break;
                                    }
                                }
                            }
                            break;

                        #endregion

                        #region SIG_GROUP_
                        case Keyword.SIG_GROUP_:
                            // Joined with spaces until the statement ends in ';', as in the
                            // VAL_TABLE_ branch.
                            while (remainder[remainder.Length - 1] != ';')
                            {
                                line2 = reader.ReadLine();
                                remainder = remainder + ' ' + line2.Trim(SPACE_SEMICOLON_DELIMITER);
                            }
                            m = rxSigGroup.Match(remainder);
                            if (m.Success)
                            {
                                SignalGroupType sigGrp = new SignalGroupType(remainder, m);
                                // Keyed by ID, so a later group with the same ID replaces the
                                // earlier one.
                                file.SignalGroups[sigGrp.ID] = sigGrp;
                            }
                            break;
                        #endregion

                        #region CM_

                        case Keyword.CM_:
                            // A comment may span lines. The loop appends them with
                            // Environment.NewLine until the text ends with a quote followed by
                            // ';', and each added line loses its leading and trailing spaces, tabs
                            // and colons.
                            while (!remainder.EndsWith("\";"))
                                remainder = remainder + Environment.NewLine + reader.ReadLine().Trim(SPACE_SEMICOLON_DELIMITER);

                            // References are tried in the order signal, message, environment,
                            // device, and the first success wins. The comment is the text after
                            // the match with quotes and ';' trimmed from both ends, and it is
                            // dropped when the referenced object does not exist yet.
                            if ((m = rxCommentSG.Match(remainder)).Success)
                            {
                                string comment = remainder.Substring(m.Index + m.Length);
                                if (uint.TryParse(m.Groups[1].Value, out id) && msgs.TryGetValue(id, out msg))
                                {
                                    if (msg.getSignal(m.Groups[2].Value) is SignalType signal)
                                        signal.Comment = comment.Trim(QUOTE_SEMICOLON_DELIMITER);
                                }
                            }
                            else if ((m = rxCommentBO.Match(remainder)).Success)
                            {
                                string comment = remainder.Substring(m.Index + m.Length);
                                if (uint.TryParse(m.Groups[1].Value, out id) && msgs.TryGetValue(id, out msg))
                                    msg.Comment = comment.Trim(QUOTE_SEMICOLON_DELIMITER);

                            }
                            else if ((m = rxEVComment.Match(remainder)).Success)
                            {
                                string comment = remainder.Substring(m.Index + m.Length);
                                if (file.Environments.TryGetValue(m.Groups[1].Value, out EnvironmentType env))
                                    env.Comment = comment.Trim(QUOTE_SEMICOLON_DELIMITER);
                            }
                            else if ((m = rxCommentBU.Match(remainder)).Success)
                            {
                                string comment = remainder.Substring(m.Index + m.Length);
                                if (file.Sources.TryGetValue(m.Groups[1].Value, out SourceType src))
                                    src.Comment = comment.Trim(QUOTE_SEMICOLON_DELIMITER);
                            }
                            else
                            {
                                // Nothing matched, so the whole remainder without its surrounding
                                // quotes and ';' becomes the file comment; a second such line
                                // replaces the first.
                                file.Comment = remainder.Trim(QUOTE_SEMICOLON_DELIMITER);
                            }
                            break;
                            #endregion
                    }
                }
            }
            // The collected NS_ entries are assigned only after the loop.
            file.NS = ns;

            // correct the bit positions of the signals
            foreach (SourceType src in file.Sources.Values)
            {
                // Runs once after all lines are read, because updateBItDirection checks
                // little-endian signals against the already converted big-endian signals of the
                // whole message. Calling it again would convert the start bits a second time.
                foreach (MsgType msg2 in src.Messages)
                {
                    msg2.updateBItDirection();
                }
            }

            return file;
        }

        #endregion

        #region Save method

        /// <summary>
        /// Saves content to specified file.
        /// </summary>
        /// <param name="path">File to be saved into</param>
        public void save(string path)
        {
            // CustomStreamWriter creates the file or overwrites an existing one. Sections follow
            // this order: version, NS_, BU_, value tables, messages with their signals,
            // environment variables, comments, attribute definitions and defaults, attribute
            // values, VAL_, SIG_VALTYPE_ and signal groups.
            using (StreamWriter writer = new CustomStreamWriter(path))
            {
                // WriteLine adds a third line break after the two embedded ones, leaving two blank
                // lines.
                writer.WriteLine($"{Keyword.VERSION} \"{Version}\"\r\n\r\n");

                // The NS_ block comes from a fixed resource string.
                writer.WriteLine(Resources.strDbcNs);

                // buildString writes the BU_ line from the sorted device names.
                writer.WriteLine(Sources.buildString());
                writer.WriteLine();

                // An empty collection renders as an empty string, so WriteLine then emits only a
                // blank line.
                writer.WriteLine(((IDBCBase)ValueTables).toFileString());
                // Messages are grouped by transmitting device in device-name order, and each BO_
                // line is followed by its signals' SG_ lines in list order, which keeps a
                // multiplexor first.
                foreach (SourceType source in Sources.Values)
                {
                    foreach (MsgType msg in source.Messages)
                    {
                        writer.WriteLine();
                        writer.WriteLine(((IDBCBase)msg).toFileString());
                        foreach (SignalType sig in msg.Signals)
                            writer.WriteLine(((IDBCBase)sig).toFileString());
                    }
                }
                writer.WriteLine();

                writer.WriteLine(((IDBCBase)Environments).toFileString());

                // The network comment comes first, then environment, device, message and signal
                // comments; objects whose toFileComment returns null or empty are skipped.
                if (!string.IsNullOrEmpty(Comment))
                    writer.WriteLine("CM_ \"" + Comment + "\";");

                foreach (EnvironmentType env in Environments.Values)
                {
                    string envComment = ((IDBCComment)env).toFileComment();
                    if (!string.IsNullOrEmpty(envComment)) writer.WriteLine(envComment);
                }

                foreach (SourceType source in Sources.Values)
                {
                    string comment = ((IDBCComment)source).toFileComment();
                    if (!string.IsNullOrEmpty(comment)) writer.WriteLine(comment);
                    foreach (MsgType msg in source.Messages)
                    {
                        comment = ((IDBCComment)msg).toFileComment();
                        if (!string.IsNullOrEmpty(comment)) writer.WriteLine(comment);
                        foreach (SignalType sig in msg.Signals)
                        {
                            comment = ((IDBCComment)sig).toFileComment();
                            if (!string.IsNullOrEmpty(comment))
                                writer.WriteLine(comment);
                        }
                    }
                }
                writer.WriteLine();

                // Definitions come first and then the BA_DEF_DEF_ defaults, so a reader that
                // resolves defaults and BA_ values against known definitions, as open does, finds
                // them.
                writer.WriteLine(((IDBCBase)AttributeDefinitions).toFileString());
                writer.WriteLine(((IDBCAttribute)AttributeDefinitions).toFileDefaultString());

                // Network values pass null as parent, which makes AttributeType write the form
                // without an object reference.
                foreach (AttributeType attrValue in Attributes.Values)
                    writer.WriteLine(attrValue.toFileString(null));

                foreach (SourceType source in Sources.Values)
                {
                    foreach (AttributeType attrValue in source.Attributes.Values)
                        writer.WriteLine(attrValue.toFileString(source));

                    foreach (MsgType msg in source.Messages)
                    {
                        foreach (AttributeType attrValue in msg.Attributes.Values)
                            writer.WriteLine(attrValue.toFileString(msg));

                        foreach (SignalType signal in msg.Signals)
                        {
                            foreach (AttributeType attrValue in signal.Attributes.Values)
                                writer.WriteLine(attrValue.toFileString(signal));
                        }
                    }
                }

                foreach (EnvironmentType env in Environments.Values)
                {
                    foreach (AttributeType attrValue in env.Attributes.Values)
                        writer.WriteLine(attrValue.toFileString(env));
                }

                // VAL_
                foreach (SourceType source in Sources.Values)
                {
                    // toValString returns an empty string for signals without value descriptions,
                    // and those signals are skipped.
                    foreach (MsgType msg in source.Messages)
                    {
                        foreach (SignalType sig in msg.Signals)
                        {
                            string s = ((IDBCSignal)sig).toValString();
                            if (!string.IsNullOrEmpty(s))
                                writer.WriteLine(s);
                        }
                    }
                }

                // SIG_VALTYPE_
                foreach (SourceType source in Sources.Values)
                {
                    foreach (MsgType msg in source.Messages)
                    {
                        foreach (SignalType sig in msg.Signals)
                        {
                            // Only IEEE float signals get a SIG_VALTYPE_ line, with 1 for 32-bit
                            // and 2 for 64-bit; integer signals are left out, and open then leaves
                            // their FloatType as Integer.
                            switch (sig.DataType)
                            {
                                case DATA_TYPE.FLOAT32_IEEE:
                                case DATA_TYPE.FLOAT64_IEEE:
                                    writer.WriteLine($"SIG_VALTYPE_ {msg.ID} {sig.Name}: {(sig.DataType == DATA_TYPE.FLOAT32_IEEE ? "1" : "2")};");
                                    break;
                                default:
                                    break;
                            }
                        }
                    }
                }
                writer.WriteLine();

                // SIG_GROUP_
                writer.WriteLine(((IDBCBase)SignalGroups).toFileString());
            }
            // SourceFile is updated only after the writer was disposed without an exception.
            SourceFile = path;
        }

        private sealed partial class CustomStreamWriter : StreamWriter
        {
            public CustomStreamWriter(string path) : base(path) { }

            /// <summary>
            /// Makes TextWriter format numbers passed to its own Write overloads and composite
            /// format strings with the invariant culture. Interpolated strings are built before the
            /// call, so they use the current culture.
            /// </summary>
            public override IFormatProvider FormatProvider => CultureInfo.InvariantCulture;
        }
        #endregion

        /// <summary>
        /// Gets the number of sources.
        /// </summary>
        public int getCountSources()
        {
            return Sources.Count;
        }


        /// <summary>
        /// Gets the count of messages in all sources.
        /// </summary>
        public int getCountMessages()
        {
            return Sources.Values.Sum(x => x.Messages.Count);
        }

        /// <summary>
        /// Gets the count of signals in all messages of all sources.
        /// </summary>
        public int getCountSignals()
        {
            // Counts signals reachable through the devices' message lists, the same traversal save
            // uses.
            return Sources.Values.Sum(x => x.Messages.Sum(y => y.Signals.Count));
        }

        /// <summary>
        /// Resets the message receiver cache.
        /// </summary>
        public void resetReceiverCache()
        {
            // Clearing is enough: the next onCANReceived call rebuilds the map under the same
            // lock.
            lock (_lockObject)
            { _receivers = null; }
        }

        /// <summary>
        /// Invokes when a CAN frame was received.
        /// </summary>
        /// <param name="frame">The received frame.</param>
        /// <param name="msg">The message definition matching the frame's CAN ID.</param>
        /// <returns>true if a message definition matches the frame's CAN ID.</returns>
        public bool onCANReceived(CANFrame frame, out MsgType msg)
        {
            lock (_lockObject)
            {
                // Built from the devices' message lists in dictionary order; if two messages share
                // an ID, the one visited last wins.
                if (_receivers == null)
                {
                    _receivers = new Dictionary<uint, MsgType>();
                    foreach (SourceType src in Sources.Values)
                    {
                        foreach (MsgType item in src.Messages)
                        {
                            _receivers[item.ID] = item;
                        }
                    }
                }
                // frame.ID is compared with the raw ID stored in the message, so both must encode
                // flag bits such as the extended-ID bit the same way to match.
                if (!_receivers.TryGetValue(frame.ID, out msg))
                    return false;
                // The message stores the frame while this lock is held; the lock taken inside it
                // is the same static object.
                msg.onCANReceived(frame);
                return true;
            }
        }

        /// <summary>
        /// Checks the content for implausible definitions.
        /// </summary>
        /// <returns>The found issues by object.</returns>
        public Dictionary<IDBCBase, List<string>> doPlausibilityCheck()
        {
            // Collects findings per object: a signal with Min greater than Max, a message with
            // multiplexed signals but no multiplexor, and a message with a multiplexor but no
            // multiplexed signal. Each object gets one list, created on its first finding.
            Dictionary<IDBCBase, List<string>> result = new Dictionary<IDBCBase, List<string>>();
            foreach (SourceType src in Sources.Values)
            {
                foreach (MsgType msg in src.Messages)
                {
                    bool hasMultiplexed = false;
                    foreach (SignalType sig in msg.Signals)
                    {
                        if (sig.IsMultiplexed)
                            hasMultiplexed = true;
                        if (sig.Min > sig.Max)
                        {
                            if (!result.TryGetValue(sig, out List<string> issues))
                                result[sig] = issues = new List<string>();
                            issues.Add("Min > max");
                        }
                    }
                    if (hasMultiplexed)
                    {
                        // getMultiplexSignal inspects only the first signal, so a multiplexor
                        // elsewhere in the list counts as absent.
                        if (msg.getMultiplexSignal() == null)
                        {
                            if (!result.TryGetValue(msg, out List<string> issues))
                                result[msg] = issues = new List<string>();
                            issues.Add("Missing multiplexor signal");
                        }
                    }
                    else
                    {
                        SignalType multiplexSig = msg.getMultiplexSignal();
                        if (multiplexSig != null)
                        {
                            if (!result.TryGetValue(msg, out List<string> issues))
                                result[msg] = issues = new List<string>();
                            issues.Add("Unused multiplexor signal " + multiplexSig.Name);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns false for a null, empty or over-255-character name, and setters then keep the
        /// old name silently. Throws ApplicationException for a name isValidDesignator rejects, or
        /// one already used by a value table, environment variable, attribute definition, source or
        /// message. dbcBase itself is excluded only from the source and message comparisons. Signal
        /// names are not compared at all. Without a file (an environment or attribute definition
        /// made by its public constructor) only the name itself is checked.
        /// </summary>
        public static bool checkIdentifier(DBCFile dbcFile, IDBCBase dbcBase, string identifier)
        {
            if (string.IsNullOrEmpty(identifier)) return false;
            if (identifier.Length > 255) return false;
            if (!identifier.isValidDesignator()) throw new ApplicationException("Name not valid");
            if (dbcFile == null) return true;

            foreach (ValueTable value in dbcFile.ValueTables.Values)
            {
                if (value.Name == identifier)
                    throw new ApplicationException(Resources.strDBC_NameAlreadyUsed);
            }
            foreach (EnvironmentType env in dbcFile.Environments.Values)
            {
                if (env.Name == identifier)
                    throw new ApplicationException(Resources.strDBC_NameAlreadyUsed);
            }
            foreach (AttribDefType attrDef in dbcFile.AttributeDefinitions.Values)
            {
                if (attrDef.Name == identifier)
                    throw new ApplicationException(Resources.strDBC_NameAlreadyUsed);
            }
            // Messages are reached through each device's list, so a message takes part in the
            // check only once it is in some device's Messages.
            foreach (SourceType src in dbcFile.Sources.Values)
            {
                if ((object)dbcBase != src && src.Name == identifier)
                    throw new ApplicationException(Resources.strDBC_NameAlreadyUsed);

                foreach (MsgType msg in src.Messages)
                {
                    if ((object)dbcBase != msg && msg.Name == identifier)
                        throw new ApplicationException(Resources.strDBC_NameAlreadyUsed);
                }
            }
            return true;
        }

        /// <summary>
        /// Represents a CAN network device.
        /// </summary>
        public sealed class SourceType : IDBCComment
        {
            private string _name;

            /// <summary>
            /// Initializes a new instance of the <see cref="SourceType"/> class.
            /// </summary>
            /// <param name="name">The device name.</param>
            /// <param name="parent">Must not be null.</param>
            public SourceType(string name, DBCFile parent)
            {
                // Messages and Attributes start empty; open fills Messages as BO_ lines name this
                // device.
                Messages = new List<MsgType>();
                Attributes = new Dictionary<string, AttributeType>();
                _name = name;
                Parent = parent;
            }


            /// <summary>
            /// Gets the parent DBC content.
            /// </summary>
            [Browsable(false)]
            public DBCFile Parent { get; private set; }

            /// <summary>
            /// Gets or sets the name.
            /// </summary>
            [Category("Data"), Description("The object identifier")]
            public string Name
            {
                get => _name;
                set
                {
                    // A rename rekeys the device in the parent's sorted dictionary, removing the
                    // old key before adding the new one. A false result leaves the name unchanged,
                    // and a clash throws before anything changes. Parent must be set, as the
                    // constructor requires. BO_ lines print the source through ToString, so
                    // messages follow the new name.
                    if (checkIdentifier(Parent, this, value))
                    {
                        Parent.Sources.Remove(_name);
                        _name = value;
                        Parent.Sources[_name] = this;
                        Parent.NameChanged?.Invoke(this, EventArgs.Empty);
                    }
                }
            }

            /// <summary>
            /// Gets or sets a general description of the device.
            /// </summary>
            [Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
            [Category("Data"), Description("The object's description.")]
            public string Comment { get; set; }

            /// <summary>
            /// Gets the collection of messages.
            /// </summary>
            [Category("Data")]
            public List<MsgType> Messages { get; private set; }

            /// <summary>
            /// Gets or sets the attributes of the source.
            /// </summary>
            [Category("Data")]
            public Dictionary<string, AttributeType> Attributes { get; set; }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object.")]
            public object Tag { get; set; }

            /// <summary>
            /// Devices are written only as part of the BU_ line built by SourceDict.buildString, so
            /// this member throws.
            /// </summary>
            string IDBCBase.toFileString()
            {
                throw new NotSupportedException();
            }

            string IDBCComment.toFileComment()
            {
                // Example: a device ECU1 with comment Engine unit gives CM_ BU_ ECU1 "Engine
                // unit";
                return !string.IsNullOrEmpty(Comment) ? "CM_ BU_ " + Name + " \"" + Comment + "\";" : null;
            }

            string IDBCComment.toToolTipString()
            {
                StringBuilder sb = new StringBuilder();
                // Message count first, then the comment on its own line if any, then one line per
                // attribute through AttributeType.ToString, which shows enum literals.
                sb.AppendFormat("Count messages: {0}{1}", Messages.Count, string.IsNullOrEmpty(Comment) ? string.Empty : "\n" + Comment);
                if (Attributes.Count > 0)
                {
                    sb.Append("\n\nAttributes:");
                    foreach (KeyValuePair<string, AttributeType> attr in Attributes)
                    {
                        sb.AppendFormat("\n{0}: {1}", attr.Key, attr.Value);
                    }
                }
                return sb.ToString();
            }

            public override string ToString()
            {
                return _name;
            }

        }

        /// <summary>
        /// Represents a collection of <see cref="SourceType"/> objects.
        /// </summary>
        public sealed class SourceDict : SortedDictionary<string, SourceType>
        {
            /// <summary>
            /// Builds 'BU_: ' followed by each device name and a space in the dictionary's sorted
            /// order, skipping the excluded literal name. Remove then drops the last character:
            /// devices A and B give 'BU_: A B', and with no other names the space after the colon
            /// is removed, giving 'BU_:'.
            /// </summary>
            internal string buildString()
            {
                StringBuilder sb = new StringBuilder();
                sb.Append($"{Keyword.BU_}: ");
                foreach (string key in Keys)
                {
                    if (key.Equals("Vector__XXX"))
                        continue;
                    sb.Append(key);
                    sb.Append(' ');
                }
                sb.Remove(sb.Length - 1, 1);
                return sb.ToString();
            }
        }

        /// <summary>
        /// Represents a collection of <see cref="AttribDefType"/> objects.
        /// </summary>
        public sealed class AttribDefDict : SortedDictionary<string, AttribDefType>, IDBCAttribute
        {
            /// <summary>
            /// The collection has no name of its own: reading Name throws and setting it is
            /// ignored.
            /// </summary>
            string IDBCBase.Name
            {
                get => throw new NotSupportedException();
                set { }
            }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Browsable(false), Description("Gets or sets a reference to a user object.")]
            public object Tag { get; set; }

            /// <summary>
            /// An empty dictionary yields an empty string. Otherwise there is one line per
            /// definition in sorted name order; a definition without a default still adds an empty
            /// line, because its toFileDefaultString returns an empty string and AppendLine adds
            /// the newline anyway.
            /// </summary>
            string IDBCAttribute.toFileDefaultString()
            {
                if (Count == 0)
                    return string.Empty;

                StringBuilder sb = new StringBuilder();
                foreach (AttribDefType def in Values)
                {
                    sb.AppendLine(((IDBCAttribute)def).toFileDefaultString());
                }
                return sb.ToString();
            }

            /// <summary>
            /// One BA_DEF_ or BA_DEF_REL_ line per definition, sorted by name, each ending in a
            /// newline.
            /// </summary>
            string IDBCBase.toFileString()
            {
                if (Count == 0)
                    return string.Empty;

                StringBuilder sb = new StringBuilder();
                foreach (AttribDefType def in Values)
                {
                    sb.AppendLine(((IDBCBase)def).toFileString());
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Represents an attribute definition.
        /// </summary>
        public sealed class AttribDefType : IDBCAttribute
        {
            /// <summary>
            /// Applied to the text after the type keyword: rxMinMax yields the numeric range in
            /// groups 1 and 2, and rxEnum yields one literal per match.
            /// </summary>
            private static readonly Regex rxMinMax = new Regex(Resources.strDBC_BADEFMinMaxRegex);
            private static readonly Regex rxEnum = new Regex(Resources.strDBC_BADEFEnumRegex);

            /// <summary>
            /// Null for definitions made with the public constructor; checkIdentifier then
            /// validates the name alone.
            /// </summary>
            private readonly DBCFile _parent;
            private string _name;
            private AttribDefObjectType _objectType;
            private AttribDefValueType _dataType;
            private double _min;
            private double _max;


            private List<string> _enums;

            /// <summary>
            /// Builds a definition from a BA_DEF_ or BA_DEF_REL_ remainder: group 1 is the name,
            /// group 2 the type keyword, and any text before the match names the object type. A
            /// failed type parse leaves STRING and a failed object-type parse leaves Network, the
            /// zero values.
            /// </summary>
            internal AttribDefType(DBCFile parent, string text, Match m)
            {
                _parent = parent;

                _name = m.Groups[1].Value;
                _ = Enum.TryParse(m.Groups[2].Value, out _dataType);

                // Only the text after the match carries limits or literals.
                string remaining = text.Substring(m.Index + m.Length);

                switch (_dataType)
                {
                    case AttribDefValueType.INT:
                    case AttribDefValueType.FLOAT:
                    case AttribDefValueType.HEX:
                        // Numeric types read Min and Max with the invariant culture; double.Parse
                        // throws on unreadable text, which aborts the whole open. Without a match
                        // both stay 0. HEX limits are parsed as decimal numbers here too.
                        Match m3 = rxMinMax.Match(remaining);
                        if (m3.Success)
                        {
                            Min = double.Parse(m3.Groups[1].Value, CultureInfo.InvariantCulture);
                            Max = double.Parse(m3.Groups[2].Value, CultureInfo.InvariantCulture);
                        }
                        break;
                    case AttribDefValueType.ENUM:
                        // Each rxEnum match adds its group 1 in file order, so an index stored in
                        // an ENUM attribute value refers to this order. With no match Enums stays
                        // null.
                        m3 = rxEnum.Match(remaining);
                        if (m3.Success)
                        {
                            if (Enums == null)
                                Enums = new List<string>();
                            Enums.Add(m3.Groups[1].Value);
                            while ((m3 = m3.NextMatch()).Success)
                            {
                                Enums.Add(m3.Groups[1].Value);
                            }
                        }
                        break;
                    default:
                        break;
                }
                // A match at index 0 means nothing precedes the name, which makes the definition
                // network-wide. Otherwise the prefix, trimmed of space, tab and colon, is parsed
                // as a member name such as BU_ or BU_SG_REL_.
                if (m.Index == 0)
                {
                    _objectType = AttribDefObjectType.Network;
                }
                else
                {
                    string objType = text.Substring(0, m.Index).Trim(SPACE_SEMICOLON_DELIMITER);
                    _ = Enum.TryParse(objType, out _objectType);
                }
            }

            /// <summary>
            /// Initializes a new instance of the <see cref="AttribDefType"/> class.
            /// </summary>
            /// <param name="name">The attribute name.</param>
            public AttribDefType(string name)
            {
                // Only the name is set, so ObjectType is Network, DataType is STRING and there is
                // no parent, and renames check the name alone.
                _name = name;
            }


            /// <summary>
            /// Gets or sets the name.
            /// </summary>
            [Category("Data"), Description("The object identifier")]

            public string Name
            {
                get => _name;
                set
                {
                    // Clashes are checked in the parent file, and an empty or over-long name is
                    // silently ignored. Attribute values hold a reference to this object, so they
                    // write the new name.
                    if (checkIdentifier(_parent, this, value))
                        _name = value;
                }
            }

            /// <summary>
            /// Gets or sets the object type.
            /// </summary>
            [Category("Data"), Description("Gets or sets the object type of the attribute."), ReadOnly(true)]
            public AttribDefObjectType ObjectType
            {
                get => _objectType;
                set => _objectType = value;
            }

            /// <summary>
            /// Gets or sets the value type.
            /// </summary>
            [Category("Data"), Description("Gets or sets the data type of the attribute."), ReadOnly(true)]
            public AttribDefValueType DataType
            {
                get => _dataType;
                set => _dataType = value;
            }

            /// <summary>
            /// Gets or sets the minimum physical value - only used if DataType != Enum and != String
            /// </summary>
            [Category("Data"), Description("Gets or sets the minimum value of the attribute.")]
            public double Min
            {
                get => _min;
                set => _min = value;
            }

            /// <summary>
            /// Gets or sets the maximum physical value - only used if DataType != Enum and != String
            /// </summary>
            [Category("Data"), Description("Gets or sets the maximum value of the attribute.")]
            public double Max
            {
                get => _max;
                set => _max = value;
            }

            /// <summary>
            /// Gets or sets a list of literals - only used and mandatory for Attribute values type Enum.
            /// </summary>
            [Category("Data"), Description("Gets or sets the enumeration values of the attribute.")]
            public List<string> Enums
            {
                get { return _enums; }
                set { _enums = value; }
            }

            /// <summary>
            /// Gets or sets the default value of the attribute.
            /// </summary>
            [Category("Data"), Description("Gets or sets the default value of the attribute.")]
            public Object Value { get; set; }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object."), Browsable(false)]
            public object Tag { get; set; }

            string IDBCAttribute.toFileDefaultString()
            {
                StringBuilder sb = new StringBuilder();
                if (Value != null)
                {
                    // A default exists only when Value was set by a BA_DEF_DEF_ line or a caller;
                    // otherwise the result is empty. Object types before BU_BO_REL_ give
                    // BA_DEF_DEF_, relation types BA_DEF_DEF_REL_. Example: an INT definition
                    // Cycle with default 100.0 renders as BA_DEF_DEF_ "Cycle" 100;
                    sb.Append($"BA_DEF_{(ObjectType < AttribDefObjectType.BU_BO_REL_ ? "DEF_" : "DEF_REL_")} \"{_name}\" ");
                    switch (_dataType)
                    {
                        case AttribDefValueType.STRING:
                        case AttribDefValueType.ENUM:
                            sb.Append($"\"{Value}\"");
                            break;
                        case AttribDefValueType.INT:
                        case AttribDefValueType.HEX:
                            // Convert.ToInt64 rounds a double to the nearest integer, with halves
                            // going to the even neighbour: 2.5 becomes 2 and 3.5 becomes 4.
                            sb.Append(Convert.ToInt64(Value));
                            break;
                        case AttribDefValueType.FLOAT:
                            sb.Append(Convert.ToDouble(Value).ToString(CultureInfo.InvariantCulture));
                            break;
                    }
                    sb.Append(";");
                }
                return sb.ToString();
            }

            string IDBCBase.toFileString()
            {
                StringBuilder sb = new StringBuilder();

                // Example: a BO_ INT definition Cycle from 0 to 1000 renders as BA_DEF_ BO_
                // "Cycle" INT 0 1000; while a network STRING definition renders as BA_DEF_  "Name"
                // STRING ; with two spaces, because objName is empty.
                string objType = ObjectType < AttribDefObjectType.BU_BO_REL_ ? "DEF_" : "DEF_REL_";
                string objName = ObjectType == AttribDefObjectType.Network ? string.Empty : ObjectType.ToString();

                sb.Append($"BA_{objType} {objName} \"{_name}\" {_dataType} ");
                switch (_dataType)
                {
                    case AttribDefValueType.INT:
                    case AttribDefValueType.HEX:
                        sb.Append($"{Convert.ToInt64(Min)} {Convert.ToInt64(Max)}");
                        break;
                    case AttribDefValueType.FLOAT:
                        sb.Append(string.Format(CultureInfo.InvariantCulture, "{0} {1}", Min, Max));
                        break;
                    case AttribDefValueType.ENUM:
                        // Literals are quoted and joined by commas without spaces; the trailing
                        // comma is removed only when at least one literal was written.
                        if (Enums != null)
                        {
                            foreach (string lit in Enums)
                                sb.Append("\"" + lit + "\",");
                            if (Enums.Count > 0)
                                sb.Remove(sb.Length - 1, 1);
                        }
                        break;
                    case AttribDefValueType.STRING:
                    default:
                        break;
                }

                sb.Append(";");
                return sb.ToString();
            }

            /// <summary>
            /// Converts a BA_DEF_DEF_ literal: STRING and ENUM lose their surrounding quotes and
            /// stay strings, while INT, FLOAT and HEX become double, so an INT default of 5 is
            /// stored as 5.0. Text with whitespace, thousands separators or hex digits throws
            /// FormatException.
            /// </summary>
            internal static object fromString(AttribDefValueType type, string value)
            {
                switch (type)
                {
                    case AttribDefValueType.STRING:
                    case AttribDefValueType.ENUM:
                        return value.Trim('"');

                    case AttribDefValueType.INT:
                    case AttribDefValueType.FLOAT:
                    case AttribDefValueType.HEX:
                        return double.Parse(value, _doubleParseFlags, CultureInfo.InvariantCulture);
                    default:
                        throw new NotSupportedException(type.ToString());
                }
            }

            public override string ToString()
            {
                return _name;
            }
        }

        /// <summary>
        /// Represents an attribute value.
        /// </summary>
        public sealed class AttributeType
        {
            /// <summary>
            /// Gets or sets the object attribute definition.
            /// </summary>
            public AttribDefType AttribDef { get; set; }

            /// <summary>
            /// Gets or sets the attribute value literal.
            /// </summary>
            public string Value { get; set; }

            /// <summary>
            /// Initializes a new instance of the <see cref="AttributeType"/> class.
            /// </summary>
            /// <param name="attribDef">The attribute definition.</param>
            /// <param name="value">The attribute value literal.</param>
            public AttributeType(AttribDefType attribDef, string value)
            {
                AttribDef = attribDef;
                Value = value;
            }

            public override string ToString()
            {
                // For ENUM attributes, a value that parses as an int below the literal count is
                // shown as that literal: with Enums No and Yes, the value 1 shows Yes, while a
                // non-numeric value such as Yes is returned unchanged.
                if (AttribDef.DataType == AttribDefValueType.ENUM && int.TryParse(Value, out int idx) && idx < AttribDef.Enums.Count)
                    return AttribDef.Enums[idx];

                return Value;
            }

            /// <summary>
            /// Renders a BA_ line for the given owner. Only STRING values are quoted again; numeric
            /// and ENUM values are written as stored. Example: a STRING value abc on message 256
            /// gives BA_ "Name" BO_ 256 "abc"; and a null owner gives BA_ "Name" "abc";. The
            /// owner's current name or ID is used, so renames carry through.
            /// </summary>
            internal string toFileString(IDBCBase parent)
            {
                string strValue;
                if (AttribDef.DataType == AttribDefValueType.STRING)
                    strValue = "\"" + Value + "\"";
                else
                    strValue = Value;

                StringBuilder sb = new StringBuilder();
                string name = AttribDef.Name;

                switch (parent)
                {
                    case SourceType x:
                        sb.Append("BA_ \"" + name + "\" BU_ " + x.Name + " " + strValue + ";");
                        break;
                    case MsgType x:
                        sb.Append($"BA_ \"{name}\" BO_ {x.ID} {strValue};");
                        break;
                    case SignalType x:
                        // Signals are addressed by their message's ID and their own name, so Msg
                        // must be set.
                        sb.Append($"BA_ \"{name}\" SG_ {x.Msg.ID} {x.Name} {strValue};");
                        break;
                    case EnvironmentType x:
                        sb.Append("BA_ \"" + name + "\" EV_ " + x.Name + " " + strValue + ";");
                        break;
                    default:
                        sb.Append($"BA_ \"" + name + "\" " + strValue + ";");
                        break;
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Represents a collection of <see cref="EnvironmentType"/> objects.
        /// </summary>
        public sealed class EnvironmentDict : SortedDictionary<string, EnvironmentType>, IDBCBase
        {
            /// <summary>
            /// No name of its own; the setter discards the value.
            /// </summary>
            string IDBCBase.Name
            {
                get => throw new NotSupportedException();
                set => _ = value;
            }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object.")]
            public object Tag { get; set; }

            /// <summary>
            /// Sorted by name, one EV_ line per variable, and an empty string when there are none.
            /// </summary>
            string IDBCBase.toFileString()
            {
                if (Count == 0)
                    return string.Empty;

                StringBuilder sb = new StringBuilder();
                foreach (EnvironmentType environmentType in Values)
                {
                    sb.AppendLine(((IDBCBase)environmentType).toFileString());
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Environment variable of various type.
        /// </summary>
        public sealed class EnvironmentType : IDBCComment
        {
            private readonly DBCFile _parent;
            private string _name;
            private EnvType _type;
            private double _min;
            private double _max;
            private string _unit;
            private double _staValue;
            private int _index;
            private EnvAccessType _access;
            private List<string> _receivers;
            private string _comment;
            private Dictionary<string, AttributeType> _dicAttributes;

            /// <summary>
            /// Initializes a new instance of the <see cref="EnvironmentType"/> class.
            /// </summary>
            /// <param name="name">The environment name.</param>
            /// <param name="description">The environment description.</param>
            public EnvironmentType(string name, string description)
            {
                // Access stays Unrestricted, there are no receivers and no parent file, so renames
                // check the name alone.
                _name = name;
                Comment = description;
                _dicAttributes = new Dictionary<string, AttributeType>();
            }

            /// <summary>
            /// Parses an EV_ remainder: groups 1 to 7 are name, type, minimum, maximum, unit, start
            /// value and index, and group 8 is the access code. Failed numeric parses leave 0, and
            /// a failed type parse leaves Integer.
            /// </summary>
            internal EnvironmentType(DBCFile file, string text, Match m)
            {
                _dicAttributes = new Dictionary<string, AttributeType>();
                _parent = file;
                _name = m.Groups[1].Value;
                _ = Enum.TryParse(m.Groups[2].Value, out _type);
                _ = double.TryParse(m.Groups[3].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out _min);
                _ = double.TryParse(m.Groups[4].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out _max);
                _unit = m.Groups[5].Value;
                _ = double.TryParse(m.Groups[6].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out _staValue);
                _ = int.TryParse(m.Groups[7].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out _index);

                // The DUMMY_NODE_VECTOR prefix is removed and the rest compared as text:
                // DUMMY_NODE_VECTOR8001 becomes 8001 and thus Read, and any code not listed, such
                // as 1, falls back to Unrestricted.
                switch (m.Groups[8].Value.Replace("DUMMY_NODE_VECTOR", string.Empty))
                {
                    case "0": _access = EnvAccessType.Unrestricted; break;
                    case "2": _access = EnvAccessType.Write; break;
                    case "3": _access = EnvAccessType.ReadWrite; break;
                    case "8001": _access = EnvAccessType.Read; break;
                    default: _access = EnvAccessType.Unrestricted; break;
                }

                // The text after the match, without space, tab, colon and ';', is the receiver
                // list, split at commas, spaces and tabs; with nothing left Receivers stays null.
                // The substring starts at the match length, so the match is expected at index 0.
                string remainder = text.Substring(m.Value.Length).Trim(SPACE_SEMICOLON_DELIMITER).Trim(';');
                if (!string.IsNullOrEmpty(remainder))
                    _receivers = new List<string>(remainder.Split(TAB_SPACE_COMMA_DELIMITER, StringSplitOptions.RemoveEmptyEntries));
            }

            /// <summary>
            /// Gets or sets the name.
            /// </summary>
            [Category("Data"), Description("The object identifier")]
            public string Name
            {
                get => _name;
                set
                {
                    // Checks clashes against the parent file, or only the name itself for a
                    // variable created by the public constructor.
                    if (checkIdentifier(_parent, this, value))
                        _name = value;
                }
            }

            /// <summary>
            /// Gets or sets the type.
            /// </summary>
            [Category("Data"), Description("Gets or sets the type of the environment.")]
            public EnvType Type
            {
                get => _type;
                set => _type = value;
            }

            [Category("Data"), Description("The physical minimum of the environment.")]
            public double Min
            {
                get => _min;
                set => _min = value;
            }

            [Category("Data"), Description("The physical maximum of the environment.")]
            public double Max
            {
                get => _max;
                set => _max = value;
            }

            [Category("Data"), Description("The environment's unit")]
            public string Unit
            {
                get => _unit;
                set => _unit = value;
            }

            [Category("Data"), Description("The environment's start value")]
            public double StartValue
            {
                get => _staValue;
                set => _staValue = value;
            }

            [Category("Data"), Description("The environment's index value"), ReadOnly(true), Browsable(false)]
            public int Index
            {
                get => _index;
                set => _index = value;
            }

            [Category("Data"), Description("The environment's access type"), DefaultValue(EnvAccessType.Unrestricted)]
            public EnvAccessType Access
            {
                get => _access;
                set => _access = value;
            }

            [Category("Data"), Description("The list of receiving ECU's")]
            public List<string> Receivers
            {
                get { return _receivers; }
                set { _receivers = value; }
            }

            /// <summary>
            /// Gets or sets a general description of the environment.
            /// </summary>
            [Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
            [Category("Data"), Description("The object's description.")]
            public string Comment
            {
                get => _comment;
                set { _comment = value; }
            }

            /// <summary>
            /// Gets or sets the attributes.
            /// </summary>
            [Category("Data")]
            public Dictionary<string, AttributeType> Attributes
            {
                get { return _dicAttributes; }
                set { _dicAttributes = value; }
            }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object."), Browsable(false)]
            public object Tag { get; set; }

            string IDBCBase.toFileString()
            {
                StringBuilder sb = new StringBuilder();
                // Each conditional mixes long and double, so its type is double. For Integer
                // variables the values are truncated toward zero and then formatted as whole
                // doubles, so Min -3.7 is written as -3. Example: EV_ Speed: 0 [0|8000] "rpm" 0 1
                // DUMMY_NODE_VECTOR3 ECU1,ECU2;
                sb.AppendFormat(CultureInfo.InvariantCulture, "EV_ {0}: {1} [{2}|{3}] \"{4}\" {5} {6} {7}",
                    Name, // 0
                    (int)Type,// 1
                    Type == EnvType.Integer ? (long)Min : Min,// 2
                    Type == EnvType.Integer ? (long)Max : Max,// 3
                    Unit,// 4
                    Type == EnvType.Integer ? (long)StartValue : StartValue,// 5
                    Index, // 6
                    $"DUMMY_NODE_VECTOR{(int)Access}"); // 7
                if (_receivers?.Count > 0)
                {
                    sb.Append(' ');
                    foreach (string rx in _receivers)
                        sb.Append(rx + ",");
                    sb.Remove(sb.Length - 1, 1);
                }
                sb.Append(';');
                return sb.ToString();
            }

            string IDBCComment.toFileComment()
            {
                return !string.IsNullOrEmpty(Comment) ? "CM_ EV_ " + Name + " \"" + Comment + "\";" : null;
            }

            string IDBCComment.toToolTipString()
            {
                StringBuilder sb = new StringBuilder();
                // The start value is truncated for Integer variables, as in the file line.
                sb.AppendFormat(CultureInfo.InvariantCulture, "Datatype:\t{0}\nLimits:\t\t{1}..{2} {3}\nStartValue:\t{4} {5} {6}",
                    Type.ToString(),
                    Min,
                    Max,
                    Unit,
                    Type == EnvType.Integer ? ((long)StartValue).ToString(CultureInfo.InvariantCulture) : StartValue.ToString(CultureInfo.InvariantCulture),
                    Unit,
                    Access);
                return sb.ToString();
            }

            public override string ToString()
            {
                return _name;
            }
        }

        /// <summary>
        /// Holds the raw content of a received frame.
        /// </summary>
        internal sealed class ReceivedFrame
        {
            /// <summary>
            /// Immutable snapshot of one frame: the payload as a BigInteger, its byte count and the
            /// local receive time. A message can hold the same instance both in its latest-frame
            /// slot and in a multiplexor slot.
            /// </summary>
            public ReceivedFrame(BigInteger rawValue, int length, DateTime timestamp)
            {
                RawValue = rawValue;
                Length = length;
                Timestamp = timestamp;
            }

            public BigInteger RawValue { get; }
            public int Length { get; }
            public DateTime Timestamp { get; }
        }

        /// <summary>
        /// Represents a CAN message.
        /// </summary>
        public sealed class MsgType : IDBCComment
        {
            private uint _id;
            private string _name;
            private byte _dlc;
            private SourceType _source;
            private string _comment;
            private List<SignalType> _signals;
            private Dictionary<string, AttributeType> _attributes;
            /// <summary>
            /// Holds the latest frames: key ulong.MaxValue holds the most recent frame of any kind,
            /// and each multiplexor raw value holds the most recent frame that carried it. Read and
            /// written under the static lock.
            /// </summary>
            private readonly Dictionary<ulong, ReceivedFrame> _rxLookup;
            private string _busId;

            /// <summary>
            /// Initializes a new instance of the <see cref="MsgType"/> class.
            /// </summary>
            /// <param name="name">The message name.</param>
            /// <param name="description">The message description.</param>
            public MsgType(string name, string description)
            {
                // Defaults are DLC 8 and no source; Name cannot be set until Source is assigned,
                // because the setter reads the source's parent.
                _dlc = 8;
                Signals = new List<SignalType>();
                Attributes = new Dictionary<string, AttributeType>();
                _rxLookup = new Dictionary<ulong, ReceivedFrame>();
                _name = name;
                Comment = description;
            }

            /// <summary>
            /// Reads groups 1 to 4 in order: ID, name, DLC, transmitter. TryParse writes its out
            /// value even on failure, so an unreadable DLC yields 0 rather than the preset 8, and
            /// the value skips the DLC setter's check. A transmitter not yet in the parent is
            /// created and registered there; open then adds this message to its list.
            /// </summary>
            internal MsgType(Match m, DBCFile parent)
            {
                _dlc = 8;
                Signals = new List<SignalType>();
                Attributes = new Dictionary<string, AttributeType>();
                _rxLookup = new Dictionary<ulong, ReceivedFrame>();
                int i = 1;
                _ = uint.TryParse(m.Groups[i++].Value, out _id);
                _name = m.Groups[i++].Value;
                _ = byte.TryParse(m.Groups[i++].Value, out _dlc);
                string name = m.Groups[i++].Value;
                if (!parent.Sources.TryGetValue(name, out _source))
                {
                    _source = new SourceType(name, parent);
                    parent.Sources[name] = _source;
                }
            }

            /// <summary>
            /// Gets or sets the CAN id.
            /// </summary>
            [Category("Data"), Description("The raw CAN ID may contain the extended CAN ID flag (0x80000000)."), TypeConverter(typeof(TCHexType))]
            public uint ID
            {
                get => _id;
                set => _id = value;
            }

            /// <summary>
            /// Gets or sets the name.
            /// </summary>
            [Category("Data"), Description("The object identifier")]
            public string Name
            {
                get => _name;
                set
                {
                    // Raises NameChanged on the owning file after a successful rename; a false
                    // result from checkIdentifier leaves the name unchanged.
                    if (checkIdentifier(_source.Parent, this, value))
                    {
                        _name = value;
                        _source.Parent.NameChanged?.Invoke(this, EventArgs.Empty);
                    }
                }
            }

            /// <summary>
            /// Gets or sets the DLC.
            /// </summary>
            [Category("Data"), DefaultValue((byte)8)]
            public byte DLC
            {
                get => _dlc; set
                {
                    // Accepts 0 to 8 and the larger values 12, 16, 20, 24, 32, 48 and 64; anything
                    // else throws NotSupportedException before the field changes, so 10 throws
                    // while 12 is stored.
                    if (value > 64 || !((value <= 8) ||
                        (value == 12) || (value == 16) || (value == 20) ||
                        (value == 24) || (value == 32) || (value == 48) || (value == 64)))
                        throw new NotSupportedException(string.Format(Resources.strDBCInvalidDLCMsg, value));
                    _dlc = value;
                }
            }

            /// <summary>
            /// Gets or sets the device.
            /// </summary>
            [Category("Data"), ReadOnly(true)]
            public SourceType Source
            {
                get => _source;
                set => _source = value;
            }

            /// <summary>
            /// Gets the CAN id as string.
            /// </summary>
            public string IDString => CANProvider.toCANIDString(_id);

            /// <summary>
            /// Gets or sets a general description of the message.
            /// </summary>
            [Category("Data"), Description("The object's description."), Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
            public string Comment
            {
                get => _comment;
                set => _comment = value;
            }

            /// <summary>
            /// Gets whether the CAN id is valid.
            /// </summary>
            public bool IsValid => CANProvider.IsCANIdValid(_id);


            [Category("Data")]
            public List<SignalType> Signals
            {
                get { return _signals; }
                private set { _signals = value; }
            }

            /// <summary>
            /// Gets or sets the attributes.
            /// </summary>
            [Category("Data")]
            public Dictionary<string, AttributeType> Attributes
            {
                get { return _attributes; }
                set { _attributes = value; }
            }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object.")]
            public object Tag { get; set; }

            /// <summary>
            /// Exposed to SignalType.getRawValue; readers must hold _lockObject.
            /// </summary>
            internal Dictionary<ulong, ReceivedFrame> RxLookup => _rxLookup;

            /// <summary>
            /// Gets the last modified timestamp.
            /// </summary>
            [Category("Value"), ReadOnly(true)]
            public DateTime LastUpdate
            {
                // The ulong.MaxValue entry exists whenever the lookup is non-empty, because
                // onCANReceived writes it first; RawValue and RawValueLen read the same entry.
                get
                {
                    lock (_lockObject)
                    {
                        if (_rxLookup.Count > 0)
                            return _rxLookup[ulong.MaxValue].Timestamp;
                    }
                    return DateTime.MinValue;
                }
            }

            /// <summary>
            /// Gets the last raw value.
            /// </summary>
            [Browsable(false)]
            public BigInteger RawValue
            {
                get
                {
                    lock (_lockObject)
                    {
                        if (_rxLookup.Count > 0)
                            return _rxLookup[ulong.MaxValue].RawValue;
                    }
                    return BigInteger.Zero;
                }
            }

            /// <summary>
            /// Gets the length in bytes of the last raw value (-1 if nothing received).
            /// </summary>
            [Browsable(false)]
            public int RawValueLen
            {
                get
                {
                    lock (_lockObject)
                    {
                        if (_rxLookup.Count > 0)
                            return _rxLookup[ulong.MaxValue].Length;
                    }
                    return -1;
                }
            }

            /// <summary>
            /// Set from the last received frame.
            /// </summary>
            [Category("Value"), ReadOnly(true)]
            public string BusID
            {
                get => _busId;
                internal set
                {
                    _busId = value;
                }
            }

            /// <summary>
            /// Gets the signal with the specified name.
            /// </summary>
            /// <param name="signalName">The signal name.</param>
            /// <returns>The signal or null if not found.</returns>
            public SignalType getSignal(string signalName)
            {
                // Returns the first signal whose name matches exactly, case-sensitively.
                return Signals.FirstOrDefault(x => x.Name == signalName);
            }

            /// <summary>
            /// Gets the multiplexor signal.
            /// </summary>
            /// <returns>The multiplexor signal or null if not defined.</returns>
            public SignalType getMultiplexSignal()
            {
                // Relies on addSignal keeping a multiplexor at index 0, so a multiplexor added
                // straight to Signals is not found.
                if (Signals.Count > 0 && Signals[0].IsMultiplexSignal)
                    return Signals[0];
                return null;
            }

            /// <summary>
            /// Adds a signal to the message.
            /// </summary>
            /// <param name="signal">The signal to add.</param>
            public void addSignal(SignalType signal)
            {
                // Sets the back reference that Name, toFileComment and getRawValue need. A
                // multiplexor goes to the front and every other signal to the end, so a second
                // multiplexor would take index 0 from the first.
                signal.Msg = this;
                if (signal.IsMultiplexSignal)
                    Signals.Insert(0, signal);
                else
                    Signals.Add(signal);
            }

            public override string ToString()
            {
                // Example: name Engine with ID 256 gives Engine(100).
                return $"{_name}({_id:X})";
            }

            string IDBCBase.toFileString()
            {
                // The source is written through its ToString, which is its current name. Example:
                // BO_ 256 Engine: 8 ECU1
                return $"BO_ {_id} {_name}: {_dlc} {_source}";
            }

            string IDBCComment.toFileComment()
            {
                return !string.IsNullOrEmpty(Comment) ? $"CM_ BO_ {_id} \"{Comment}\";" : null;
            }

            string IDBCComment.toToolTipString()
            {
                string j1939 = string.Empty;
                // The J1939 block appears only for IDs with bit 31 set and a VFrameFormat
                // attribute whose displayed value is J1939PG.
                if ((ID & 0x80000000u) > 0 &&
                    Attributes.TryGetValue("VFrameFormat", out AttributeType attrType) &&
                    attrType.ToString() == "J1939PG")
                {
                    // Worked example for ID 0x98FEF100: masking gives 0x18FEF100, so sa is 0x00; t
                    // becomes 0x18FEF1, pf is 0xFEF1 and is shown as the PGN. After the 16-bit
                    // shift t is 0x18, so dp, bit 24 of the ID, is 0, and after shifting out two
                    // more bits p is 0x18 >> 2 & 7 = 6.
                    uint id = ID & ~0xE0000000u; // ignore bit 29 - 31 on extended ID's
                    byte sa = (byte)(id & 0xff);
                    uint t = id >> 8;
                    ushort pf = (ushort)(t & 0xffff);
                    t >>= 16;
                    byte dp = (byte)(t & 1);
                    t >>= 2;
                    byte p = (byte)(t & 7);
                    j1939 = $"\n\nJ1939\nPGN:\t\t0x{pf:X4}({pf})\nPDU Src:\t\t0x{sa:X2}\nDataPage:\t{dp}\nPriority:\t\t{p}";
                }

                StringBuilder sb = new StringBuilder();
                sb.AppendFormat("Count signals:\t{0}\nCAN ID:\t\t{1}{2}{3}", Signals.Count, IDString, j1939, string.IsNullOrEmpty(Comment) ? string.Empty : "\n\n" + Comment);
                if (Attributes.Count > 0)
                {
                    sb.Append("\n\nAttributes:");
                    foreach (KeyValuePair<string, AttributeType> attr in Attributes)
                    {
                        sb.AppendFormat("\n{0}: {1}", attr.Key, attr.Value);
                    }
                }
                return sb.ToString();
            }

            /// <summary>
            /// Creates the raw message data from the specified physical signal values.
            /// </summary>
            /// <param name="signalValues">The physical values by signal name.</param>
            /// <param name="doLimitCheck">true to check the values against the signal's limits.</param>
            /// <returns>The raw message data.</returns>
            public byte[] createRawData(IDictionary<string, double> signalValues, bool doLimitCheck = false)
            {
                // Builds the payload as one little-endian BigInteger. Each signal with a value is
                // converted by toRaw, and its bytes are ORed in at bit offset i*8 + Start, since +
                // binds tighter than <<. Signals without an entry in signalValues contribute
                // nothing and do not extend the length. Start is the corrected start bit that
                // getRawValue also uses.
                BigInteger raw = 0;
                int maxBitLen = 0;
                foreach (SignalType signal in Signals)
                {
                    if (signalValues.TryGetValue(signal.Name, out double phy))
                    {
                        if (doLimitCheck)
                        {
                            // The check uses the signal's physical limits; the exception ends the
                            // method and discards any bits already combined.
                            if (phy < signal.Min || phy > signal.Max)
                                throw new ArgumentException($"{signal.Name}: specified value {phy} not within signal's limits ({signal.Min}..{signal.Max})");
                        }
                        byte[] buffer = signal.toRaw(phy);
                        for (int i = 0; i < buffer.Length; i++)
                            raw |= (BigInteger)buffer[i] << (i * 8) + signal.Start;
                        // maxBitLen is the highest end bit seen, and the payload length is derived
                        // from it, not from DLC.
                        maxBitLen = Math.Max(maxBitLen, signal.Start + signal.Len);
                    }
                }

                // make sure buffer is the size as expected
                int finalBufferLen = maxBitLen.getByteLenFromBitLen();
                // ToByteArray returns two's-complement little-endian bytes, with an extra 0x00
                // when the top bit of the highest byte is set, and [0x00] for zero. The buffer is
                // cut or zero-padded at the high end to the derived length: one 8-bit signal at
                // Start 0 with raw 0x80 gives [0x80, 0x00], and if the derived length is one byte
                // it is cut to [0x80].
                byte[] buf = raw.ToByteArray();
                if (buf.Length != finalBufferLen)
                {
                    List<byte> o = new List<byte>(buf);
                    while (o.Count > finalBufferLen)
                        o.RemoveRange(o.Count - 1, 1);
                    while (o.Count < finalBufferLen)
                        o.Add(0);
                    buf = o.ToArray();
                }
                return buf;
            }

            /// <summary>
            /// Stores the frame as the latest one and, when the message has a multiplexor whose
            /// value can be read from this frame, also under that value, where multiplexed signals
            /// look it up by MultiplexValue. new BigInteger(byte[]) reads the data little-endian
            /// and signed, so a payload whose last byte is 0x80 or more becomes negative;
            /// getRawValue masks it back to 64 unsigned bits.
            /// </summary>
            internal void onCANReceived(CANFrame frame)
            {
                lock (_lockObject)
                {
                    BusID = frame.BusID;
                    ReceivedFrame rxMsg = new ReceivedFrame(new BigInteger(frame.Data), frame.Data.Length, DateTime.Now);
                    // Written before the multiplexor is decoded, because getRawValue of the
                    // multiplexor reads exactly this entry.
                    _rxLookup[ulong.MaxValue] = rxMsg;
                    // retrieve index signal and store it as lookup
                    SignalType multiplexSignal = getMultiplexSignal();
                    if (multiplexSignal != null && multiplexSignal.getRawValue(out ulong key, out _))
                    {
                        _rxLookup[key] = rxMsg;
                    }
                }
            }

            /// <summary>
            /// Converts start bits once after loading: every big-endian signal first, then each
            /// little-endian signal whose Start lies below the end bit, Start + Len, of some
            /// already converted big-endian signal. The order matters because the second pass
            /// compares against converted positions.
            /// </summary>
            internal void updateBItDirection()
            {
                foreach (SignalType beSignal in Signals.Where(x => !x.IsLittleEndian))
                {
                    beSignal.correctBitPos();
                }
                foreach (SignalType leSignal in Signals.Where(x => x.IsLittleEndian))
                {
                    if (Signals.FirstOrDefault(x => !x.IsLittleEndian && x.Start + x.Len > leSignal.Start) != null)
                        leSignal.correctBitPos();
                }
            }
        }

        /// <summary>
        /// Represents a single signal within a message.
        /// </summary>
        public sealed class SignalType : IDBCSignal
        {
            private string _name;
            private MsgType _msg;
            private ushort _start;
            private ushort _len;
            /// <summary>
            /// Multiplex value this signal is valid for, and its frame lookup key when
            /// IsMultiplexed is set.
            /// </summary>
            private uint _index;
            private double _factor;
            private double _offset;
            private double _min;
            private double _max;
            private string _unit;
            private string _comment;
            private List<string> _receivers;
            /// <summary>
            /// Cached bit mask; 0 means not computed yet, and the Len and FloatType setters reset
            /// it.
            /// </summary>
            private ulong _mask;
            private SignalFloatType _floatType;
            /// <summary>
            /// Set once correctBitPos has run, so OriginalStart converts the start back for
            /// writing.
            /// </summary>
            private bool _bitPosCorrected;
            private SignalFlagsType _flags;
            private IDictionary<long, string> _enums;
            private Dictionary<string, AttributeType> _attributes;

            /// <summary>
            /// Initializes a new instance of the <see cref="SignalType"/> class.
            /// </summary>
            /// <param name="name">The signal name.</param>
            /// <param name="description">The signal description.</param>
            public SignalType(string name, string description)
            {
                // Creates a little-endian unsigned signal with factor 1, offset 0 and no Msg; Name
                // cannot be set until addSignal has assigned the message.
                _factor = 1d;
                _attributes = new Dictionary<string, AttributeType>();
                _name = name;
                Comment = description;
            }

            /// <summary>
            /// Parses an SG_ remainder. When the match starts after index 0, group 1 holds the
            /// multiplex role: a leading M marks the multiplexor, and m followed by digits marks a
            /// multiplexed signal with that value (m3 gives 3). The name is then the text before
            /// group 1, trimmed; otherwise group 1 is the name. Groups 2 to 10 follow: start,
            /// length, byte order, sign, factor, offset, minimum, maximum, unit.
            /// </summary>
            internal SignalType(string text, Match m)
            {
                _factor = 1d;
                _attributes = new Dictionary<string, AttributeType>();

                int i = 1;
                var g = m.Groups[i++];
                string g1 = g.Value;
                if (m.Index > 0)
                {
                    switch (g1[0])
                    {
                        case 'M': _flags |= SignalFlagsType.MultiplexSignal; break;
                        case 'm':
                            _ = uint.TryParse(g1.Substring(1), out _index);
                            _flags |= SignalFlagsType.Multiplexed;
                            break;
                    }
                    _name = text.Substring(0, g.Index).Trim();
                }
                else
                {
                    _name = g1;
                }

                _ = ushort.TryParse(m.Groups[i++].Value, out _start);
                _ = ushort.TryParse(m.Groups[i++].Value, out _len);
                // Byte-order digit 0 sets BigEndian and anything else means little-endian; a sign
                // of - sets Signed.
                if (m.Groups[i++].Value == "0")
                    _flags |= SignalFlagsType.BigEndian;
                if (m.Groups[i++].Value == "-")
                    _flags |= SignalFlagsType.Signed;

                // TryParse overwrites the preset factor of 1 with 0 when the text cannot be read.
                _ = double.TryParse(m.Groups[i++].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out _factor);
                _ = double.TryParse(m.Groups[i++].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out _offset);
                _ = double.TryParse(m.Groups[i++].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out _min);
                _ = double.TryParse(m.Groups[i++].Value, _doubleParseFlags, CultureInfo.InvariantCulture, out _max);
                _unit = m.Groups[i++].Value;

                // Receivers are the text after the match, split at commas, spaces and tabs; the
                // list stays null when nothing follows.
                string remainder = text.Substring(m.Index + m.Value.Length).Trim(SPACE_SEMICOLON_DELIMITER);
                if (!string.IsNullOrEmpty(remainder))
                    _receivers = new List<string>(remainder.Split(TAB_SPACE_COMMA_DELIMITER, StringSplitOptions.RemoveEmptyEntries));
            }

            [Category("Data"), ReadOnly(true)]
            public MsgType Msg
            {
                get => _msg;
                set => _msg = value;
            }

            /// <summary>
            /// Gets or sets the object's identifier.
            /// </summary>
            [Category("Data"), Description("The object identifier")]
            public string Name
            {
                get => _name;
                set
                {
                    // Requires Msg with a Source set, since the parent file is reached through
                    // them, and raises NameChanged after a rename.
                    if (checkIdentifier(_msg.Source.Parent, this, value))
                    {
                        _name = value;
                        _msg.Source.Parent.NameChanged?.Invoke(this, EventArgs.Empty);
                    }
                }
            }

            /// <summary>
            /// Gets or sets the multiplex index value.
            /// </summary>
            [Category("Data"), Description("Only valid if the signal is a multiplexed signal (see IsMultiplexed)."), DefaultValue((byte)0)]
            public uint MultiplexValue
            {
                get => _index;
                set => _index = value;
            }

            /// <summary>
            /// Gets or sets the raw start position in bits.
            /// </summary>
            [Category("Data"), Description("The start bit within the message of the signal (zero-based)")]
            public ushort Start
            {
                get => _start;
                set => _start = value;
            }

            /// <summary>
            /// Gets the original raw start position in bits.
            /// </summary>
            [Category("Data"), Description("The original start bit of the signal (zero-based)")]
            public ushort OriginalStart
            {
                get
                {
                    // Before correctBitPos runs, the stored start is already in file numbering.
                    if (!_bitPosCorrected)
                        return _start;
                    return getFileStart(_start);
                }
            }

            /// <summary>
            /// Gets or sets the raw bit length.
            /// </summary>
            [Category("Data"), Description("The length of the signal in bits.")]
            public ushort Len
            {
                get => _len;
                set
                {
                    // Changing the length drops the cached mask so that it is rebuilt for the new
                    // width.
                    _len = value;
                    _mask = 0;
                }
            }

            /// <summary>
            /// Gets or sets the raw integer value that required to multiply with to get the physical value.
            /// </summary>
            [Category("Data"), DefaultValue(1d), Description("The factor to multiply the raw value with")]
            public double Factor
            {
                get => _factor;
                set => _factor = value;
            }

            /// <summary>
            /// Gets or sets the raw integer value that required to substract to get the physical value.
            /// </summary>
            [Category("Data"), DefaultValue(0d), Description("The physical offset to add to the raw value.")]
            public double Offset
            {
                get => _offset;
                set => _offset = value;
            }

            /// <summary>
            /// Gets or sets the minimum physical value.
            /// </summary>
            [Category("Value"), Description("The physical minimum of the signal.")]
            public double Min
            {
                get => _min;
                set => _min = value;
            }

            /// <summary>
            /// Gets or sets the maximum physical value.
            /// </summary>
            [Category("Value"), Description("The physical maximum of the signal.")]
            public double Max
            {
                get => _max;
                set => _max = value;
            }

            /// <summary>
            /// Gets or sets the unit value.
            /// </summary>
            [Category("Value"), Description("The signal's unit")]
            public string Unit
            {
                get => _unit;
                set => _unit = value;
            }

            /// <summary>
            /// Gets or sets the flags of the signal - information given by DBC file.
            /// </summary>
            [Category("Data"), ReadOnly(true)]
            public SignalFlagsType Flags
            {
                get => _flags;
                set => _flags = value;
            }

            /// <summary>
            /// Gets or sets a general description of the signal.
            /// </summary>
            [Category("Data"), Description("The object's description."), Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
            public string Comment
            {
                get => _comment;
                set => _comment = value;
            }

            [Category("Data"), Description("The list of receiving ECU's")]
            public List<string> Receivers
            {
                get { return _receivers; }
                set { _receivers = value; }
            }

            [Category("Data"), DefaultValue(true)]
            public bool IsLittleEndian
            {
                get => (_flags & SignalFlagsType.BigEndian) == 0;
                set
                {
                    if (value)
                    {
                        _flags &= ~SignalFlagsType.BigEndian;
                    }
                    else
                    {
                        _flags |= SignalFlagsType.BigEndian;
                    }
                }
            }

            [Category("Data"), DefaultValue(false)]
            public bool IsMultiplexSignal
            {
                // Setting this on a signal already in a message does not move it to index 0; only
                // addSignal does that.
                get => (_flags & SignalFlagsType.MultiplexSignal) > 0;
                set
                {
                    if (value)
                    {
                        _flags |= SignalFlagsType.MultiplexSignal;
                    }
                    else
                    {
                        _flags &= ~SignalFlagsType.MultiplexSignal;
                    }
                }
            }

            [Category("Data"), DefaultValue(false)]
            public bool IsMultiplexed
            {
                get => (_flags & SignalFlagsType.Multiplexed) > 0;
                set
                {
                    if (value)
                    {
                        _flags |= SignalFlagsType.Multiplexed;
                    }
                    else
                    {
                        _flags &= ~SignalFlagsType.Multiplexed;
                    }
                }
            }

            [Category("Data"), DefaultValue(false)]
            public bool IsSigned
            {
                get => (_flags & SignalFlagsType.Signed) > 0;
                set
                {
                    if (value)
                    {
                        _flags |= SignalFlagsType.Signed;
                    }
                    else
                    {
                        _flags &= ~SignalFlagsType.Signed;
                    }
                }
            }

            [Category("Value"), ReadOnly(true)]
            public DATA_TYPE DataType
            {
                get
                {
                    // An IEEE float type wins over the length. Otherwise lengths 8, 16, 32 and 64
                    // map to byte, word, long and 64-bit integers, signed or not, and every other
                    // length, such as 12, is BITFIELD.
                    switch (_floatType)
                    {
                        case SignalFloatType.IEEEFloat32: return DATA_TYPE.FLOAT32_IEEE;
                        case SignalFloatType.IEEEFloat64: return DATA_TYPE.FLOAT64_IEEE;
                        default:
                            break;
                    }
                    switch (_len)
                    {
                        case 8:
                            return IsSigned ? DATA_TYPE.SBYTE : DATA_TYPE.UBYTE;
                        case 16:
                            return IsSigned ? DATA_TYPE.SWORD : DATA_TYPE.UWORD;
                        case 32:
                            return IsSigned ? DATA_TYPE.SLONG : DATA_TYPE.ULONG;
                        case 64:
                            return IsSigned ? DATA_TYPE.A_INT64 : DATA_TYPE.A_UINT64;
                        default:
                            return DATA_TYPE.BITFIELD;
                    }
                }
            }

            /// <summary>
            /// Gets or sets the floating point datatype of the signal (only valid with 32 or 64 bit length)
            /// </summary>
            [Category("Value"), DefaultValue(SignalFloatType.Integer), Description("Gets or sets the floating-point type of the value.")]
            public SignalFloatType FloatType
            {
                get => _floatType;
                set
                {
                    // IEEE types force the width and the Signed flag; setting Integer again keeps
                    // both, so the signal stays 32 or 64 bits wide and signed.
                    _floatType = value;
                    switch (_floatType)
                    {
                        case SignalFloatType.IEEEFloat32:
                            _len = 32;
                            _flags |= SignalFlagsType.Signed;
                            break;
                        case SignalFloatType.IEEEFloat64:
                            _len = 64;
                            _flags |= SignalFlagsType.Signed;
                            break;
                        default: break;
                    }
                    _mask = 0;
                }
            }

            [Category("Value"), ReadOnly(true)]
            public DateTime LastUpdate
            {
                get
                {
                    // Reports the timestamp of the frame this signal would decode, which is the
                    // multiplex slot for multiplexed signals, or MinValue when there is none.
                    if (getRawValue(out _, out DateTime ts))
                        return ts;
                    return DateTime.MinValue;
                }
            }

            /// <summary>
            /// Gets the signal's mask used resolving raw value.
            /// </summary>
            [Category("Value"), ReadOnly(true), TypeConverter(typeof(TCHexType))]
            public ulong Mask
            {
                get
                {
                    // Computed on first use and cached. For BITFIELD the loop builds _len
                    // one-bits, so length 3 gives 0b111 and length 12 gives 0xFFF. A length of 0
                    // leaves 0, so that mask is recomputed on every read.
                    if (_mask == 0)
                    {
                        switch (DataType)
                        {
                            case DATA_TYPE.SBYTE:
                            case DATA_TYPE.UBYTE:
                                _mask = byte.MaxValue;
                                break;
                            case DATA_TYPE.SWORD:
                            case DATA_TYPE.UWORD:
                                _mask = ushort.MaxValue;
                                break;
                            case DATA_TYPE.SLONG:
                            case DATA_TYPE.ULONG:
                            case DATA_TYPE.FLOAT32_IEEE:
                                _mask = uint.MaxValue;
                                break;
                            case DATA_TYPE.A_INT64:
                            case DATA_TYPE.A_UINT64:
                            case DATA_TYPE.FLOAT64_IEEE:
                                _mask = ulong.MaxValue;
                                break;
                            case DATA_TYPE.BITFIELD:
                                _mask = 0;
                                for (int bitLen = _len - 1; bitLen >= 0; bitLen--)
                                {
                                    _mask |= 1;
                                    if (bitLen > 0)
                                        _mask <<= 1;
                                }
                                break;
                            default:
                                throw new NotSupportedException(DataType.ToString());
                        }
                    }
                    return _mask;
                }
            }

            /// <summary>
            /// Gets the pre-defined index to value mapping.
            /// </summary>
            [Category("Value"), ReadOnly(true), Description("Predefined value mapping.")]
            public IDictionary<long, string> Enums
            {
                get => _enums;
                set => _enums = value;
            }

            /// <summary>
            /// Gets or sets the attributes.
            /// </summary>
            [Category("Data")]
            public Dictionary<string, AttributeType> Attributes
            {
                get { return _attributes; }
                set { _attributes = value; }
            }
            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object.")]
            public object Tag { get; set; }

            /// <summary>
            /// Maps a big-endian start bit as written in the file to the bit position that
            /// getRawValue shifts by; OriginalStart maps it back for saving. If
            /// the signal fits in the bits from newStart down to bit 0 of its byte, the result is
            /// newStart - _len + 1: start 15 with length 4 gives 12, and start 7 with length 8
            /// gives 0. Otherwise the bit index is mirrored inside its byte, and 65528 (0xFFF8)
            /// keeps the byte base: start 7 with length 16 gives 0.
            /// </summary>
            private ushort getOriginaStart(ushort newStart)
            {
                return (ushort)(7 - (newStart % 8) + (_len - 1) < 8 ?
                    newStart - _len + 1 : // new start fits into the same byte 
                    (~newStart & 7) + (newStart & 65528)); // new start overlaps byte
            }

            /// <summary>
            /// Inverse of getOriginaStart: maps a corrected start bit back to file numbering.
            /// </summary>
            private ushort getFileStart(ushort start)
            {
                // Examples: start 12 with length 4 gives 12 % 8 + 4 = 8, which fits the byte, so
                // the result is 15; start 0 with length 16 crosses the byte, so the bit index is
                // mirrored to 7.
                return (ushort)((start % 8) + _len <= 8 ?
                    start + _len - 1 :
                    (~start & 7) + (start & 65528));
            }

            internal void correctBitPos()
            {
                // A second call converts the already converted value again: start 12 with length 4
                // would become 9.
                _bitPosCorrected = true;
                _start = getOriginaStart(_start);
            }

            /// <summary>
            /// Gets the raw integer value and corresponding last modified timestamp.
            /// For signed values you need to perform bitwise and with mask an the resulting raw value to get the correct signed raw value.
            /// </summary>
            /// <param name="ui64">The raw value.</param>
            /// <param name="received">The timestamp of the last reception.</param>
            /// <returns>true if a value is available.</returns>
            public bool getRawValue(out ulong ui64, out DateTime received)
            {
                ui64 = 0;
                received = DateTime.MinValue;
                // A zero-length signal never has a value.
                if (_len == 0) return false;
                ReceivedFrame rxMsg;
                lock (_lockObject)
                {
                    // Multiplexed signals read the frame stored under their MultiplexValue, all
                    // others the latest frame. The lock covers only the lookup, because the frame
                    // itself is immutable.
                    if (!_msg.RxLookup.TryGetValue(IsMultiplexed ? _index : ulong.MaxValue, out rxMsg))
                        return false;
                }
                // The timestamp is set even when the range check below fails, but the method still
                // returns false.
                received = rxMsg.Timestamp;
                // The signal must lie within the received bytes: start 60 with length 8 needs 68
                // bits, more than the 64 of an 8-byte frame.
                if (_start + _len > (rxMsg.Length * 8))
                    return false;

                BigInteger iq = rxMsg.RawValue;

                // The shift moves the signal's lowest bit to bit 0. Masking with ulong.MaxValue
                // then keeps 64 bits and turns a negative BigInteger into its unsigned low bits,
                // so the cast below cannot overflow.
                if (_start > 0)
                    // shift start bits to right
                    iq >>= _start;

                // only keep the necessary bytes
                iq &= ulong.MaxValue;
                // Mask cuts the value to the signal's width.
                ui64 = (ulong)iq & Mask;

                // Bytes are swapped only when the signal's byte order differs from the host's, so
                // on a little-endian host only big-endian signals are affected; UBYTE and SBYTE
                // need no swap. A BITFIELD is swapped at the next wider width and shifted down by
                // the unused bits: a 12-bit 0x0ABC becomes 0xBC0A as a word and 0x0BC0 after >> 4.
                // Widths up to 8 are left alone.
                if (BitConverter.IsLittleEndian != IsLittleEndian)
                {
                    switch (DataType)
                    {
                        case DATA_TYPE.BITFIELD:
                            if (_len > 32)
                                ui64 = Extensions.changeEndianess(ui64) >> 64 - _len;
                            else if (_len > 16)
                                ui64 = Extensions.changeEndianess((uint)ui64) >> 32 - _len;
                            else if (_len > 8)
                                ui64 = (ulong)(Extensions.changeEndianess((ushort)ui64) >> 16 - _len);
                            break;
                        case DATA_TYPE.SWORD:
                        case DATA_TYPE.UWORD:
                            ui64 = Extensions.changeEndianess((ushort)ui64);
                            break;
                        case DATA_TYPE.SLONG:
                        case DATA_TYPE.ULONG:
                            ui64 = Extensions.changeEndianess((uint)ui64);
                            break;
                        case DATA_TYPE.A_INT64:
                        case DATA_TYPE.A_UINT64:
                            ui64 = Extensions.changeEndianess(ui64);
                            break;
                        // The float cases pass the first 4 or 8 bytes of BitConverter's image of
                        // the value to changeEndianess and read the result back as an integer,
                        // leaving the bit pattern for toPhyical to interpret.
                        case DATA_TYPE.FLOAT32_IEEE:
                            byte[] buf = Extensions.changeEndianess(BitConverter.GetBytes(ui64), 0, 4);
                            ui64 = BitConverter.ToUInt32(buf, 0);
                            break;
                        case DATA_TYPE.FLOAT64_IEEE:
                            buf = Extensions.changeEndianess(BitConverter.GetBytes(ui64), 0, 8);
                            ui64 = BitConverter.ToUInt64(buf, 0);
                            break;
                    }
                }
                return true;
            }

            /// <summary>
            /// Converts phyical value to integer raw value.
            /// </summary>
            /// <param name="value">The physical value.</param>
            /// <returns>The raw value buffer.</returns>
            public byte[] toRaw(double value)
            {
                // Inverts the physical formula: with factor 0.5 and offset -40, the value 100
                // becomes (100 + 40) / 0.5 = 280. The encoding, including any rounding, is left to
                // getSingleRawValueBuffer with the signal's data type, byte order and length. A
                // factor of 0 yields infinity or NaN.
                value = (value - _offset) / _factor;
                return Extensions.getSingleRawValueBuffer(value, DataType, IsLittleEndian ? BYTEORDER_TYPE.LITTLE_ENDIAN : BYTEORDER_TYPE.BIG_ENDIAN, _len, 1);
            }

            /// <summary>
            /// Converts the raw value to physical value according to factor and offset.
            /// </summary>
            /// <param name="rawValue">The raw value.</param>
            /// <returns>The physical value.</returns>
            public double toPhyical(ulong rawValue)
            {
                // IEEE types reinterpret the bit pattern through BitConverter in host byte order.
                // Signed integer types reinterpret the low 8, 16, 32 or 64 bits, so SWORD raw
                // 0xFFFE is -2, which factor 0.1 turns into -0.2. UBYTE, the unsigned types and
                // BITFIELD use the raw value as it is, even when IsSigned is set on a bitfield.
                double val;
                switch (DataType)
                {
                    case DATA_TYPE.FLOAT32_IEEE:
                        val = BitConverter.ToSingle(BitConverter.GetBytes(rawValue), 0);
                        break;
                    case DATA_TYPE.FLOAT64_IEEE:
                        val = BitConverter.ToDouble(BitConverter.GetBytes(rawValue), 0);
                        break;
                    case DATA_TYPE.SBYTE: val = (sbyte)rawValue; break;
                    case DATA_TYPE.SWORD: val = (short)rawValue; break;
                    case DATA_TYPE.SLONG: val = (int)rawValue; break;
                    case DATA_TYPE.A_INT64: val = (long)rawValue; break;
                    case DATA_TYPE.UBYTE:
                    case DATA_TYPE.BITFIELD:
                    default:
                        val = rawValue;
                        break;
                }
                return (val * _factor) + _offset;
            }

            /// <summary>
            /// Converts the received raw bytes into a physical value according to factor and offset.
            /// </summary>
            /// <returns>The physical value or NaN if nothing received.</returns>
            public double toPhyical()
            {
                // NaN means no matching frame was stored or the signal does not fit in it.
                if (!getRawValue(out ulong val, out _))
                    return double.NaN;
                return toPhyical(val);
            }

            /// <summary>
            /// Converts the received raw value into a string of the specified format.
            /// </summary>
            /// <param name="format">The output format.</param>
            /// <param name="decimalCount">The number of decimals for physical values.</param>
            /// <returns>The formatted value or an empty string if nothing received.</returns>
            public string toStringValue(ValueObjectFormat format = ValueObjectFormat.Physical, int decimalCount = 3)
            {
                if (!getRawValue(out ulong val, out _))
                    return string.Empty;

                return toStringValue(val, format, decimalCount);
            }


            /// <summary>
            /// Converts the specified raw value into a string of the specified format.
            /// </summary>
            /// <param name="rawValue">The raw value.</param>
            /// <param name="format">The output format.</param>
            /// <param name="decimalCount">The number of decimals for physical values.</param>
            /// <returns>The formatted value.</returns>
            public string toStringValue(ulong rawValue, ValueObjectFormat format, int decimalCount = 3)
            {
                // Physical without value descriptions formats the physical value with decimalCount
                // decimals in invariant culture, so 12.5 with 3 gives 12.500. With descriptions,
                // the raw value and not the physical one is the key, and an unknown key gives
                // default value (n); Convert.ToInt64 throws OverflowException above long.MaxValue.
                switch (format)
                {
                    case ValueObjectFormat.Physical:
                        if (Enums == null)
                        {
                            double v = toPhyical(rawValue);
                            return v.ToString("f" + decimalCount, CultureInfo.InvariantCulture);
                        }
                        else
                        {
                            return Enums.TryGetValue(Convert.ToInt64(rawValue), out string sigEnum) ? sigEnum : "default value (" + rawValue.ToString() + ")";
                        }
                    case ValueObjectFormat.Raw:
                        return toDecimalString(rawValue, DataType);
                    case ValueObjectFormat.RawHex:
                        return toHexString(rawValue, DataType);
                    case ValueObjectFormat.RawBin:
                        return toBinaryString(rawValue, DataType);
                    default:
                        throw new NotSupportedException(format.ToString());
                }
            }

            /// <summary>
            /// Bitfields are printed as unsigned 64-bit numbers.
            /// </summary>
            private static string toDecimalString(ulong e, DATA_TYPE f)
            {
                return Extensions.toDecimalString(e, f == DATA_TYPE.BITFIELD ? DATA_TYPE.A_UINT64 : f);
            }

            private string toHexString(ulong e, DATA_TYPE f)
            {
                if (f == DATA_TYPE.BITFIELD)
                {
                    // maxBit is _len / 8 + 1 and picks the formatting width: 7 bits give 1
                    // (UBYTE), 12 give 2 (UWORD), 17 to 31 give 3 or 4 (ULONG), 33 to 63 give 5 to
                    // 8 (A_UINT64), and a bitfield of 65 bits or more gives 9 or more and throws.
                    int maxBit = _len / 8 + 1;
                    string hex;
                    switch (maxBit)
                    {
                        case 1:
                            hex = Extensions.toHexString(e, DATA_TYPE.UBYTE, true);
                            break;
                        case 2:
                            hex = Extensions.toHexString(e, DATA_TYPE.UWORD, true);
                            break;
                        case 3:
                        case 4:
                            hex = Extensions.toHexString(e, DATA_TYPE.ULONG, true);
                            break;
                        case 5:
                        case 6:
                        case 7:
                        case 8:
                            hex = Extensions.toHexString(e, DATA_TYPE.A_UINT64, true);
                            break;
                        default:
                            throw new NotSupportedException(maxBit.ToString());
                    }
                    return hex;
                }
                else
                {
                    return Extensions.toHexString(e, f, false);
                }
            }

            private string toBinaryString(ulong e, DATA_TYPE f)
            {
                if (f == DATA_TYPE.BITFIELD)
                {
                    // Uses the same width selection as toHexString.
                    int maxBit = _len / 8 + 1;
                    string bin;
                    switch (maxBit)
                    {
                        case 1:
                            bin = Extensions.toBinaryString(e, DATA_TYPE.UBYTE, true);
                            break;
                        case 2:
                            bin = Extensions.toBinaryString(e, DATA_TYPE.UWORD, true);
                            break;
                        case 3:
                        case 4:
                            bin = Extensions.toBinaryString(e, DATA_TYPE.ULONG, true);
                            break;
                        case 5:
                        case 6:
                        case 7:
                        case 8:
                            bin = Extensions.toBinaryString(e, DATA_TYPE.A_UINT64, true);
                            break;
                        default:
                            throw new NotSupportedException(maxBit.ToString());
                    }
                    return bin;
                }
                else
                {
                    return Extensions.toBinaryString(e, f, true);
                }
            }

            public override string ToString()
            {
                return _name;
            }

            string IDBCComment.toToolTipString()
            {
                // The text lists the multiplex role, then byte order, type (bitfields with their
                // length), limits and unit, and factor and offset only when they differ from 1 and
                // 0, followed by the comment and the attributes.
                StringBuilder sb = new StringBuilder();

                if (IsMultiplexSignal)
                    sb.AppendLine("Multiplexor signal");

                if (IsMultiplexed)
                {
                    SignalType multiplexSig = Msg.getMultiplexSignal();
                    sb.AppendLine($"Data valid if multiplexor signal {multiplexSig?.Name ?? "[not defined!]"} equals {_index}");
                }

                sb.AppendFormat("Endianess:\t{0}\nDatatype:\t{1}\nLimits:\t\t{2}..{3} {4}\n",
                    IsLittleEndian ? "Little endian" : "Big endian",
                    DataType == DATA_TYPE.BITFIELD ? $"{DataType}({_len})" : DataType.ToString(),
                    _min,
                    _max,
                    _unit);
                if (_factor != 1d)
                    sb.AppendFormat("Factor:\t\t{0}\n", _factor);
                if (_offset != 0)
                    sb.AppendFormat("Offset:\t\t{0}\n", _offset);

                if (!string.IsNullOrEmpty(Comment))
                    sb.Append($"\n{Comment}");

                if (Attributes.Count > 0)
                {
                    sb.Append("\n\nAttributes:");
                    foreach (KeyValuePair<string, AttributeType> attr in Attributes)
                    {
                        sb.AppendFormat("\n{0}: {1}", attr.Key, attr.Value);
                    }
                }
                return sb.ToString();
            }

            string IDBCBase.toFileString()
            {
                StringBuilder sb = new StringBuilder();

                // Writes the SG_ line indented by one space and without a terminating ';', in
                // invariant culture. OriginalStart puts converted big-endian starts back into file
                // numbering. Example: SG_ Speed : 0|16@1+ (0.1,0) [0|250] "km/h" ECU1,ECU2, or SG_
                // Mode M : ... for a multiplexor and SG_ Val m3 : ... for multiplex value 3.
                sb.AppendFormat(CultureInfo.InvariantCulture, " SG_ {0}{1} : {2}|{3}@{4}{5} ({6},{7}) [{8}|{9}] \"{10}\"",
                    Name,
                    (_flags & SignalFlagsType.MultiplexSignal) > 0 ? " M" :
                        ((_flags & SignalFlagsType.Multiplexed) > 0 ? $" m{_index}" : string.Empty),
                    OriginalStart,
                    _len,
                    (_flags & SignalFlagsType.BigEndian) > 0 ? '0' : '1',
                    (_flags & SignalFlagsType.Signed) > 0 ? '-' : '+',
                    _factor,
                    _offset,
                    _min,
                    _max,
                    _unit);

                if (_receivers?.Count > 0)
                {
                    sb.Append(' ');
                    foreach (string rx in _receivers)
                        sb.Append(rx + ",");
                    sb.Remove(sb.Length - 1, 1);
                }
                return sb.ToString();
            }

            string IDBCComment.toFileComment()
            {
                // Addresses the signal by message ID and name, so Msg must be set. Example: CM_
                // SG_ 256 Speed "Vehicle speed";
                return !string.IsNullOrEmpty(_comment) ? $"CM_ SG_ {_msg.ID} {_name} \"{_comment}\";" : null;
            }

            string IDBCSignal.toValString()
            {
                // Nothing is written for a null or empty table. Pairs follow the dictionary's
                // enumeration order, each followed by a space, so the line ends with a space
                // before ';': VAL_ 256 Gear 0 "P" 1 "R" ;
                if (Enums == null || Enums.Count == 0)
                    return string.Empty;

                StringBuilder sb = new StringBuilder();
                sb.Append($"VAL_ {_msg.ID} {_name} ");
                foreach (var valTable in Enums)
                {
                    sb.Append($"{valTable.Key} \"{valTable.Value}\" ");
                }

                sb.Append(';');
                return sb.ToString();
            }
        }

        /// <summary>
        /// Represents a collection of <see cref="ValueTable"/> objects.
        /// </summary>
        public sealed class ValueTableDict : Dictionary<string, ValueTable>, IDBCBase
        {
            /// <summary>
            /// No name of its own; setting it is ignored.
            /// </summary>
            string IDBCBase.Name
            {
                get => throw new NotSupportedException();
                set { }
            }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object.")]
            public object Tag { get; set; }

            /// <summary>
            /// A plain Dictionary, so tables are written in its enumeration order; an empty
            /// collection yields an empty string.
            /// </summary>
            string IDBCBase.toFileString()
            {
                if (Count == 0)
                    return string.Empty;

                StringBuilder sb = new StringBuilder();
                foreach (ValueTable value in Values)
                {
                    sb.AppendLine(((IDBCBase)value).toFileString());
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// Simple name to value mapping used.
        /// </summary>
        public sealed class ValueTable : IDBCBase
        {
            private string _name;
            private Dictionary<long, string> _dicNameValue;

            /// <summary>
            /// Initializes a new instance of the <see cref="ValueTable"/> class.
            /// </summary>
            /// <param name="name">The value table name.</param>
            public ValueTable(string name)
            {
                _dicNameValue = new Dictionary<long, string>();
                // Goes through the Name setter, which does no identifier check, unlike the other
                // named objects.
                Name = name;
            }

            /// <summary>
            /// Gets or sets the object's name.
            /// </summary>
            [Category("Data"), Description("The object identifier")]
            public string Name
            {
                get => _name;
                set => _name = value;
            }

            /// <summary>
            /// Gets or sets the name to value mapping.
            /// </summary>
            [Category("Data")]
            public Dictionary<long, string> Enum
            {
                get { return _dicNameValue; }
                set { _dicNameValue = value; }
            }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object.")]
            public object Tag { get; set; }

            string IDBCBase.toFileString()
            {
                StringBuilder sb = new StringBuilder();
                // Example: VAL_TABLE_ Gears 0 "P" 1 "R"; with the space after the last pair
                // removed; an empty table gives VAL_TABLE_ Gears ;
                sb.Append($"{Keyword.VAL_TABLE_} {Name} ");
                foreach (var valTable in Enum)
                {
                    sb.Append($"{valTable.Key} \"{valTable.Value}\" ");
                }
                if (Enum.Count > 0)
                    sb.Remove(sb.Length - 1, 1);
                sb.Append(';');
                return sb.ToString();
            }

            public override string ToString()
            {
                return this.Name;
            }
        }

        /// <summary>
        /// Represents a collection of <see cref="SignalGroupType"/> objects.
        /// </summary>
        public sealed class SignalGroupDict : Dictionary<uint, SignalGroupType>, IDBCBase
        {
            string IDBCBase.Name
            {
                get => throw new NotSupportedException();
                set { }
            }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object.")]
            public object Tag { get; set; }

            /// <summary>
            /// One SIG_GROUP_ line per group in dictionary order, and an empty string when there
            /// are none.
            /// </summary>
            string IDBCBase.toFileString()
            {
                if (Count == 0)
                    return string.Empty;

                StringBuilder sb = new StringBuilder();
                foreach (SignalGroupType sigGroup in Values)
                {
                    sb.AppendLine(((IDBCBase)sigGroup).toFileString());
                }
                return sb.ToString();
            }
        }

        /// <summary>
        /// The SIG_GROUP_ defines a signal group of signals used to save and restore signal subsets in a transmitting ECU. 
        /// The keyword does not indicate a static relation between message and signal, 
        /// it defines the desire of the system integrator to send a defined subset of signals at different operating conditions.
        /// </summary>
        public sealed class SignalGroupType : IDBCBase
        {
            uint _id;
            string _name;
            int _number;
            HashSet<string> _refSignalNames;
            object _tag;

            /// <summary>
            /// Groups 1 to 3 are parsed strictly: uint.Parse and int.Parse throw FormatException on
            /// bad text, which aborts open. Member names are the text after the match, split at
            /// spaces, tabs and ';', and the HashSet drops duplicates. The substring starts at the
            /// match length, so the match is expected at index 0.
            /// </summary>
            internal SignalGroupType(string text, Match m)
            {
                int i = 1;
                ID = uint.Parse(m.Groups[i++].Value);
                Name = m.Groups[i++].Value;
                Number = int.Parse(m.Groups[i++].Value);
                string remainder = text.Substring(m.Value.Length);
                SignalRefs = new HashSet<string>();
                if (!string.IsNullOrEmpty(remainder))
                {
                    foreach (string sigRef in remainder.Split(SPACE_TAB_SEMICOLON_DELIMITER, StringSplitOptions.RemoveEmptyEntries))
                        SignalRefs.Add(sigRef);
                }
            }

            [Category("Data"), ReadOnly(true)]
            public uint ID
            {
                get => _id;
                set => _id = value;
            }

            /// <summary>
            /// Gets or sets the object's identifier.
            /// </summary>
            [Category("Data"), Description("The object identifier")]
            public string Name
            {
                get => _name;
                set => _name = value;
            }

            [Category("Data"), DefaultValue(0)]
            public int Number
            {
                get => _number;
                set => _number = value;
            }

            [Category("Data")]
            public HashSet<string> SignalRefs
            {
                get { return _refSignalNames; }
                set { _refSignalNames = value; }
            }

            /// <summary>
            /// Gets or sets a reference to a user object.
            /// </summary>
            [Category("Data"), Description("Gets or sets a reference to a user object.")]
            public object Tag
            {
                get => _tag;
                set => _tag = value;
            }

            string IDBCBase.toFileString()
            {
                StringBuilder sb = new StringBuilder();

                // Example: SIG_GROUP_ 256 Grp 1: A B; where member order follows HashSet
                // enumeration, which need not match the order read. The trailing space is removed
                // only when there are members.
                sb.Append($"{Keyword.SIG_GROUP_} {ID} {Name} {Number}: ");
                foreach (string sigRef in SignalRefs)
                    sb.Append(sigRef + " ");
                if (SignalRefs.Count > 0)
                    sb.Remove(sb.Length - 1, 1);
                sb.Append(';');

                return sb.ToString();
            }
        }
    }
}
