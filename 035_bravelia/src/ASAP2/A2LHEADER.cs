/*
 * Models the HEADER and MOD_COMMON nodes of an ASAP2 description. Each node reads its values from
 * a tokenized parameter list that A2LParser passes in, and writes them back as keyword lines
 * through the shared writeNode path. Parsing takes the first token as the free-text comment and
 * then walks keyword/value pairs, stepping back one token on any unknown keyword. MOD_COMMON also
 * holds the module-wide byte order, deposit mode, data size and per-type alignments. Changing its
 * byte order through the property clears byte order state on conversion and axis nodes of the
 * enclosing A2LMODULE.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.IO;
using System.Xml.Serialization;
namespace bravelia.ASAP2
{
    /// <summary>
    /// HEADER element definition
    /// </summary>
    public sealed class A2LHEADER : A2LNODE
    {
        #region Members

        private string comment;
        private string version;
        private string projectNo;

        #endregion
        #region Constructor

        public A2LHEADER()
        {
            Type = A2LType.HEADER;
        }

        /// <summary>
        /// Copy constructor. Can be used for deep copy
        /// </summary>
        /// <param name="node"></param>
        public A2LHEADER(A2LHEADER node, A2LNODE parent) : base(node, parent)
        {
        }

        /// <summary>
        /// Writes a blank line and the escaped comment, then VERSION and PROJECT_NO only when they
        /// are non-empty. Any failure is wrapped in a WriterException naming this node.
        /// base.writeNode sits in finally, so it still runs before that exception leaves the
        /// method.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                var lineIndent = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, lineIndent, true, null, escapeStr(Comment));
                if (!string.IsNullOrEmpty(VERSION))
                {
                    write(wr, lineIndent, true, A2LC_Version, VERSION);
                }
                if (!string.IsNullOrEmpty(PROJECT_NO))
                {
                    write(wr, lineIndent, false, A2LC_ProjectNo, PROJECT_NO);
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

        internal A2LHEADER(int startLine) : base(startLine)
        {
        }

        #endregion
        #region Properties

        [XmlAttribute]
        [Category("Data")]
		[Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string Comment
        {
            get { return comment; }
            set { comment = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        [Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        public string VERSION
        {
            get { return version; }
            set { version = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        public string PROJECT_NO
        {
            get { return projectNo; }
            set { projectNo = value; }
        }

        #endregion Properties
        #region HelperMethods

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var index = startIndex;
            Comment = parameterList[index++];
            // The loop runs only while at least two tokens remain, so a trailing lone token is
            // ignored. Each pass consumes a keyword and a value. For an unknown keyword the
            // default branch steps back one, so only the keyword is skipped and its would-be value
            // is retried as a keyword. Example: tokens [c, X, VERSION, v1] store c, read X and
            // VERSION, step back, then read VERSION and v1.
            while (index < parameterList.Count - 1)
            {
                var param = parameterList[index++];
                var val = parameterList[index++];
                switch (param)
                {
                    case A2LC_Version:
                        VERSION = val;
                        break;

                    case A2LC_ProjectNo:
                        PROJECT_NO = val;
                        break;

                    default:
                        index--;
                        break;
                }
            }
            // Parsing never reports failure; unknown keywords are skipped without a message.
            return true;
        }

        #endregion
    }

    // Specification for the MOD_COMMON keyword
    public sealed class A2LMOD_COMMON : A2LNODE
    {
        #region Members

        private BYTEORDER_TYPE byteOrder;
        private string comment;
        private DEPOSIT_TYPE deposit;
        private int dataSize;
        /// <summary>
        /// Indexed by data type as listed on Alignments; parseParameterList also writes index 6 for
        /// the FLOAT16 alignment keyword.
        /// </summary>
        private int[] alignments;

        #endregion
        #region Constructor

        public A2LMOD_COMMON()
        {
            byteOrder = BYTEORDER_TYPE.NotSet;
            deposit = DEPOSIT_TYPE.ABSOLUTE;
            // Cloned so that parsed alignment values change only this instance's array and not the
            // shared defaults in A2LNODE.Alignments.
            alignments = (int[])A2LNODE.Alignments.Clone();
            Type = A2LType.MOD_COMMON;
        }

        /// <summary>
        /// Copy constructor. Can be used for deep copy
        /// </summary>
        /// <param name="node"></param>
        public A2LMOD_COMMON(A2LMOD_COMMON node, A2LNODE parent) : base(node, parent)
        {
            byteOrder = BYTEORDER_TYPE.NotSet;
            deposit = DEPOSIT_TYPE.ABSOLUTE;
            alignments = (int[])A2LNODE.Alignments.Clone();
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                var lineIndent = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, lineIndent, true, null, Comment);
                // The byte order line is written unconditionally. DEPOSIT and DATA_SIZE are
                // written only when they differ from their defaults, ABSOLUTE and 0.
                write(wr, lineIndent, false, A2LC_ByteOrder, byteOrder.ToString());
                if (DEPOSIT != DEPOSIT_TYPE.ABSOLUTE)
                    write(wr, lineIndent, false, A2LC_Deposit, DEPOSIT.ToString());
                if (DATA_SIZE > 0)
                    write(wr, lineIndent, false, A2LC_DataSize, DATA_SIZE.ToString());
                writeAlignments(wr, major, minor, lineIndent, Alignments);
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

        internal A2LMOD_COMMON(int startLine) : base(startLine)
        {
            byteOrder = BYTEORDER_TYPE.NotSet;
            deposit = DEPOSIT_TYPE.ABSOLUTE;
            alignments = (int[])A2LNODE.Alignments.Clone();
        }

        #endregion
        #region Properties

        [Editor(typeof(MultilineStringEditor), typeof(UITypeEditor))]
        [Category("Data")]
        [XmlAttribute]
        public string Comment
        {
            get { return comment; }
            set { comment = value; }
        }

        [DefaultValue(BYTEORDER_TYPE.NotSet)]
        [TypeConverter(typeof(TCByteOrder))]
        [Category("Data")]
        public BYTEORDER_TYPE BYTE_ORDER
        {
            get { return byteOrder; }
            set 
            { 
                // Assigning the current value returns early, so dependents are reset only on an
                // actual change.
                if (byteOrder == value)
                    return;
                byteOrder = value; 
                // Without an enclosing A2LMODULE only the field changes. Otherwise every
                // A2LCONVERSION_REF listed by the module has its byte order override reset, and
                // every A2LAXIS_DESCR drops its byte order reference.
                var parent = getParent<A2LMODULE>(); 
                if (parent == null) return;
                foreach (var c in parent.getNodeList<A2LCONVERSION_REF>(false))
                {
                    c.resetByteOrderOverride();
                }
                foreach (var c in parent.getNodeList<A2LAXIS_DESCR>(false))
                {
                    c.UnRefByteOrder();
                }
            }
        }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(DEPOSIT_TYPE.ABSOLUTE)]
        public DEPOSIT_TYPE DEPOSIT
        {
            get { return deposit; }
            set { deposit = value; }
        }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(0)]
        public int DATA_SIZE
        {
            get { return dataSize; }
            set { dataSize = value; }
        }

        /// <summary>
        /// The alignments mapped into indizes: BYTE=0, WORD=1, LONG=2, 
        /// FLOAT32_IEEE=3, FLOAT64_IEEE=4, INT64=5.
        /// </summary>
        [Description("The alignments mapped into indizes: BYTE=0, WORD=1, LONG=2, FLOAT32_IEEE=3, FLOAT64_IEEE=4, INT64=5.")]
        [DefaultValue(null)]
        [Category("Data")]
        public int[] Alignments
        {
            get { return alignments; }
            set { alignments = value; }
        }

        #endregion
        #region HelperMethods

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var index = startIndex;
            Comment = parameterList[index++];
            while (index < parameterList.Count - 1)
            {
                var param = parameterList[index++];
                var val = parameterList[index++];
                switch (param)
                {
                    case A2LC_ByteOrder:
                        // Assigns the field directly instead of going through BYTE_ORDER, so
                        // parsing does not trigger the reset of conversion and axis nodes that the
                        // property setter performs.
                        byteOrder = Helpers.Extensions.parseEnum<BYTEORDER_TYPE>(val, 
                            parser, this, true);
                        break;

                    case A2LC_Deposit:
                        DEPOSIT = Helpers.Extensions.parseEnum<DEPOSIT_TYPE>(val, 
                            parser, this, false);
                        break;

                    case A2LC_DataSize:
                        DATA_SIZE = (int)val.parse2IntVal();
                        break;

                    // Numeric values go through parse2IntVal and are cast to int. Each alignment
                    // keyword writes into the array slot for its data type.
                    case A2LC_AlByte:
                        Alignments[0] = (int)val.parse2IntVal();
                        break;

                    case A2LC_AlWord:
                        Alignments[1] = (int)val.parse2IntVal();
                        break;

                    case A2LC_AlLong:
                        Alignments[2] = (int)val.parse2IntVal();
                        break;

                    case A2LC_AlFloat32:
                        Alignments[3] = (int)val.parse2IntVal();
                        break;

                    case A2LC_AlFloat64:
                        Alignments[4] = (int)val.parse2IntVal();
                        break;

                    case A2LC_AlInt64:
                        Alignments[5] = (int)val.parse2IntVal();
                        break;

                    case A2LC_AlFloat16:
                        Alignments[6] = (int)val.parse2IntVal();
                        break;

                    // As in A2LHEADER, an unknown keyword consumes only itself.
                    default:
                        index--;
                        break;
                }
            }
            return true;
        }

        /// <summary>
        /// Builds the MOD_COMMON used when a module has none. It gets start line int.MaxValue and
        /// the given byte order, set on the field and so bypassing the setter's resets. Its comment
        /// is a resource string formatted with the type names and the parser version.
        /// </summary>
        public static A2LMOD_COMMON createDefault(BYTEORDER_TYPE byteOrder)
        {
            return new A2LMOD_COMMON(int.MaxValue)
            {
                Type = A2LType.MOD_COMMON, 
                byteOrder = byteOrder, 
                Comment = string.Format(Properties.Resources.strDefaultInstanceCreated, 
                    typeof(A2LMOD_COMMON).Name, typeof(A2LParser).Name, A2LParser.Version)
            };
        }

        #endregion
    }
}
