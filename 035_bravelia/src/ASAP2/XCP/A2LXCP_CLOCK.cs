/*
 * Holds one clock description: an identifier of bytes followed by mode, readability,
 * synchronisation feature, sampling quality, the largest timestamp before wraparound and the
 * epoch. Both parsing and writing treat these as positional values in exactly that order, so a
 * change to the order in one method must be mirrored in the other. The identifier array starts
 * with eight entries. parseParameterList fills it in place, reading as many tokens as the array
 * currently has entries.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_CLOCK : A2LXCP_NODE
    {
        /// <summary>
        /// Eight entries by default. Replacing the array through UUID changes how many tokens
        /// parseParameterList reads and how many hex values writeNode emits.
        /// </summary>
        private byte[] uuid = new byte[8];

        private XCP_CLOCK_MODE mode;

        private XCP_CLOCK_READABILITY readability;

        private XCP_CLOCK_SYNC_FEATURE syncFeature;

        private byte samplingQuality;

        private ulong maxTimestmampValueBeforeWraparound;

        private XCP_CLOCK_EPOCH epoch;

        [Category("Data")]
        public byte[] UUID
        {
            get
            {
                return uuid;
            }
            set
            {
                uuid = value;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        public XCP_CLOCK_MODE Mode
        {
            get
            {
                return mode;
            }
            set
            {
                mode = value;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        public XCP_CLOCK_READABILITY Readability
        {
            get
            {
                return readability;
            }
            set
            {
                readability = value;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        public XCP_CLOCK_SYNC_FEATURE Feature
        {
            get
            {
                return syncFeature;
            }
            set
            {
                syncFeature = value;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        public byte Quality
        {
            get
            {
                return samplingQuality;
            }
            set
            {
                samplingQuality = value;
            }
        }

        [XmlAttribute]
        [Category("Data")]
        public ulong MaxTimestmampValueBeforeWraparound
        {
            get
            {
                return maxTimestmampValueBeforeWraparound;
            }
            set
            {
                maxTimestmampValueBeforeWraparound = value;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        public XCP_CLOCK_EPOCH Epoch
        {
            get
            {
                return epoch;
            }
            set
            {
                epoch = value;
            }
        }

        public A2LXCP_CLOCK()
        {
            Startup.Initializer.Initialize();
            Type = A2LType.CLOCK;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            StringBuilder stringBuilder = new StringBuilder();
            // Each byte becomes "0x", two upper-case hex digits and a space, so {0x01, 0xAB} gives
            // "0x01 0xAB ".
            foreach (byte b in UUID)
            {
                stringBuilder.Append(string.Format("0x{0:X02} ", b));
            }
            // Drops the space left after the last byte, giving "0x01 0xAB" for the example above.
            stringBuilder.Remove(stringBuilder.Length - 1, 1);
            writeValue(wr, indent, null, stringBuilder.ToString());
            // The enums are written by their ToString names, and parseParameterList passes these
            // same tokens back to parseEnum.
            writeValue(wr, indent, null, Mode.ToString());
            writeValue(wr, indent, null, Readability.ToString());
            writeValue(wr, indent, null, Feature.ToString());
            // Quality and the wraparound limit are written as decimal numbers, unlike the hex
            // identifier bytes.
            writeValue(wr, indent, null, Quality.ToString());
            writeValue(wr, indent, null, MaxTimestmampValueBeforeWraparound.ToString());
            writeValue(wr, indent, null, Epoch.ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }

        internal A2LXCP_CLOCK(int startLine) : base(startLine)
        {
            Startup.Initializer.Initialize();
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // Writes into the existing array rather than allocating a new one, so the array's
            // length decides how many leading tokens belong to the identifier.
            for (int i = 0; i < UUID.Length; i++)
            {
                UUID[i] = Math.Min((byte)parameterList[index++].parse2IntVal(), (byte)255);
            }
            Mode = parameterList[index++].parseEnum<XCP_CLOCK_MODE>(parser, this, false);
            Readability = parameterList[index++].parseEnum<XCP_CLOCK_READABILITY>(parser, this, false);
            Feature = parameterList[index++].parseEnum<XCP_CLOCK_SYNC_FEATURE>(parser, this, false);
            Quality = Math.Min((byte)parameterList[index++].parse2IntVal(), (byte)255);
            // The parsed value is cast straight to ulong.
            MaxTimestmampValueBeforeWraparound = (ulong)parameterList[index++].parse2IntVal();
            Epoch = parameterList[index++].parseEnum<XCP_CLOCK_EPOCH>(parser, this, false);
            return true;
        }
    }
}
