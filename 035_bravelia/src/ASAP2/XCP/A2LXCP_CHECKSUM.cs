/*
 * Describes how a checksum is computed: the method, an optional block size limit, an optional
 * external function name and an optional alignment for MTA and block size. Parsing walks the
 * parameter tokens and picks the field by each token's first three characters. For every field but
 * the method, it takes the next token as the value. Writing emits only fields that differ from
 * their unset state, so optional entries equal to that state are dropped on output.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_CHECKSUM : A2LXCP_NODE
    {
        private ChecksumType checkSum;

        /// <summary>
        /// uint.MaxValue marks "not given", and both constructors set it again. writeNode skips
        /// MAX_BLOCK_SIZE while the field holds this value.
        /// </summary>
        private uint maxBlockSize = uint.MaxValue;

        private string externalFunction;

        private ushort mtaBlockSizeAlign;

        [Category("Data")]
        [XmlAttribute]
        [Description("The checksum computation method defined to compute checksums.")]
        public ChecksumType CheckSum
        {
            get
            {
                return checkSum;
            }
            set
            {
                checkSum = value;
            }
        }

        [TypeConverter(typeof(TCHexType))]
        [DefaultValue(typeof(uint), "0xFFFFFFFF")]
        [Category("Data")]
        [XmlAttribute]
        [Description("Maximum block size for checksum calculation (optional).")]
        public uint MaxBlockSize
        {
            get
            {
                return maxBlockSize;
            }
            set
            {
                maxBlockSize = value;
            }
        }

        [XmlAttribute]
        [Description("Name of the Checksum function including file extension without path (optional).")]
        [Category("Data")]
        public string ExternalFunction
        {
            get
            {
                return externalFunction;
            }
            set
            {
                externalFunction = value;
            }
        }

        [DefaultValue(typeof(ushort), "0")]
        [Category("Data.XCPpLus")]
        [Description("Required alignment of MTA and block size.")]
        [XmlAttribute]
        public ushort MTABlockSizeAlign
        {
            get
            {
                return mtaBlockSizeAlign;
            }
            set
            {
                mtaBlockSizeAlign = value;
            }
        }

        public A2LXCP_CHECKSUM()
        {
            Startup.Initializer.Initialize();
            maxBlockSize = uint.MaxValue;
            Type = A2LType.CHECKSUM;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            // A zero CheckSum counts as unset and writes no method line. Any other value goes out
            // with an "XCP_" prefix, which parseParameterList cuts off again.
            if (CheckSum != 0)
            {
                writeValue(wr, indent, null, "XCP_" + CheckSum);
            }
            // A real limit of 0xFFFFFFFF cannot be written, because that value doubles as "not
            // given".
            if (MaxBlockSize < uint.MaxValue)
            {
                writeValue(wr, indent, "MAX_BLOCK_SIZE", toHex(MaxBlockSize));
            }
            // Both null and the empty string count as no external function.
            if (!string.IsNullOrEmpty(ExternalFunction))
            {
                write(wr, indent, true, A2LC_EXTERNAL_FUNCTION, ExternalFunction);
            }
            // Zero means no alignment requirement and is not written.
            if (MTABlockSizeAlign > 0)
            {
                write(wr, indent, true, A2LC_MTA_BLOCK_SIZE_ALIGN, MTABlockSizeAlign.ToString());
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_CHECKSUM(int startLine) : base(startLine)
        {
            Startup.Initializer.Initialize();
            maxBlockSize = uint.MaxValue;
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Each pass consumes the keyword token, and value-taking cases consume one more.
            // Unrecognised tokens are skipped one at a time, so entries may appear in any order,
            // and a repeated entry leaves the last value.
            while (index < parameterList.Count)
            {
                switch (parameterList[index++].Substring(0, 3))
                {
                    case A2LC_XCP:
                    {
                        // The method token carries its prefix in the same token, so the first four
                        // characters are removed before the enum lookup. For example, "XCP_"
                        // followed by a method name leaves just the name for parseEnum.
                        CheckSum = parameterList[index - 1].Substring(4, parameterList[index - 1].Length - 4).parseEnum<ChecksumType>(parser, this, false);
                        break;
                    }
                    // The block size is the token after the MAX keyword, so that token is consumed
                    // here.
                    case "MAX":
                        MaxBlockSize = Math.Min((uint)parameterList[index++].parse2IntVal(), uint.MaxValue);
                        break;
                    case "EXT":
                    // Two different keyword prefixes set the same field; the value is the next
                    // token, taken as is.
                    case "DLL":
                        ExternalFunction = parameterList[index++];
                        break;
                    case "MTA":
                        MTABlockSizeAlign = Math.Min((ushort)parameterList[index++].parse2IntVal(), (ushort)65535);
                        break;
                }
            }
            return true;
        }
    }
}
