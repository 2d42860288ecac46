/*
 * Describes one data acquisition list: its number, type, ODT limits, an optional fixed event, an
 * optional first PID and a packed-mode flag. It also carries runtime flags that are not
 * serialised: Generated, Active and CYCLIC. Parsing reads the list number by position and then
 * keyword-value pairs in any order. Writing emits the number first and then only those optional
 * entries that differ from their unset values. After parsing, CYCLIC is derived from EventFixed,
 * so a list with no fixed event is marked cyclic.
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
    public sealed class A2LXCP_DAQ_LIST : A2LXCP_NODE
    {
        private ushort daqNo;

        private XCP_DAQ_LIST_TYPE daqListType;

        private byte maxODT;

        private byte maxODTEntries;

        /// <summary>
        /// ushort.MaxValue means no fixed event, and both constructors set it again. This value
        /// governs whether EVENT_FIXED is written and what CYCLIC becomes after parsing.
        /// </summary>
        private ushort eventFixed = ushort.MaxValue;

        private byte firstPid;

        private bool packedModeSupported;

        /// <summary>
        /// Starts true and is set again by both constructors, so every new or parsed list begins
        /// active.
        /// </summary>
        private bool active = true;

        /// <summary>
        /// Only parseParameterList sets this, so a list built through the public constructor keeps
        /// false until CYCLIC is assigned.
        /// </summary>
        private bool isCyclic;

        [Category("Data")]
        [XmlAttribute]
        public ushort DAQNo
        {
            get
            {
                return daqNo;
            }
            set
            {
                daqNo = value;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        public XCP_DAQ_LIST_TYPE DAQListType
        {
            get
            {
                return daqListType;
            }
            set
            {
                daqListType = value;
            }
        }

        [XmlAttribute]
        [Category("Data")]
        public byte MaxODT
        {
            get
            {
                return maxODT;
            }
            set
            {
                maxODT = value;
            }
        }

        [Category("Data")]
        [XmlAttribute]
        public byte MaxODTEntries
        {
            get
            {
                return maxODTEntries;
            }
            set
            {
                maxODTEntries = value;
            }
        }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(typeof(ushort), "0xFFFF")]
        [TypeConverter(typeof(TCHexType))]
        [Description("Always fixed to this A2LXCP_EVENT")]
        public ushort EventFixed
        {
            get
            {
                return eventFixed;
            }
            set
            {
                eventFixed = value;
            }
        }

        [DefaultValue(typeof(byte), "0")]
        [Category("Data")]
        [XmlAttribute]
        public byte FirstPID
        {
            get
            {
                return firstPid;
            }
            set
            {
                firstPid = value;
            }
        }

        [XmlAttribute]
        [Category("Data")]
        [DefaultValue(false)]
        public bool PackedModeSupported
        {
            get
            {
                return packedModeSupported;
            }
            set
            {
                packedModeSupported = value;
            }
        }

        /// <summary>
        /// Set for the lists the DAQ node creates for dynamic DAQ, which the file does not hold.
        /// </summary>
        [XmlIgnore, Browsable(false)]
        public bool Generated { get; set; }

        [XmlIgnore]
        [DefaultValue(true)]
        [Description("Used from the XCPMaster to mark as available for online measuring.")]
        [Category("Data")]
        public bool Active
        {
            get
            {
                return active;
            }
            set
            {
                active = value;
            }
        }

        [XmlIgnore]
        [Browsable(false)]
        internal bool CYCLIC
        {
            get
            {
                return isCyclic;
            }
            set
            {
                isCyclic = value;
            }
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string indent = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, indent, null, DAQNo.ToString());
            // A type of 0 counts as unset and is not written, so parsing that output leaves
            // DAQListType at 0 again.
            if (DAQListType != 0)
            {
                writeValue(wr, indent, A2LC_DAQ_LIST_TYPE, DAQListType.ToString());
            }
            // Both ODT limits are always written, even when zero.
            writeValue(wr, indent, A2LC_MAX_ODT, MaxODT.ToString());
            writeValue(wr, indent, A2LC_MAX_ODT_ENTRIES, MaxODTEntries.ToString());
            if (EventFixed != ushort.MaxValue)
            {
                writeValue(wr, indent, A2LC_EVENT_FIXED, EventFixed.ToString());
            }
            if (FirstPID > 0)
            {
                // The first PID is written in hex, while the other numbers here use decimal
                // ToString.
                writeValue(wr, indent, A2LC_FIRST_PID, toHex(FirstPID));
            }
            if (PackedModeSupported)
            {
                // The packed-mode keyword stands alone with no value. This matches the parser
                // case, which sets the flag without consuming another token.
                writeValue(wr, indent, null, A2LC_PACKED_MODE_SUPPORTED);
            }
            base.writeNode(wr, major, minor, filteredNodes);
        }

        public A2LXCP_DAQ_LIST()
        {
            Startup.Initializer.Initialize();
            eventFixed = ushort.MaxValue;
            active = true;
            Type = A2LType.DAQ_LIST;
        }

        internal A2LXCP_DAQ_LIST(int startLine) : base(startLine)
        {
            Startup.Initializer.Initialize();
            eventFixed = ushort.MaxValue;
            active = true;
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int index = startIndex;
            // The list number is the only positional token. Everything after it is matched as
            // keywords, and unknown tokens are skipped one at a time.
            DAQNo = (ushort)parameterList[index++].parse2IntVal();
            while (index < parameterList.Count)
            {
                switch (parameterList[index++])
                {
                    case A2LC_DAQ_LIST_TYPE:
                        DAQListType = parameterList[index++].parseEnum<XCP_DAQ_LIST_TYPE>(parser, this, false);
                        break;
                    case A2LC_MAX_ODT:
                        // Values above 255 are clamped before the byte cast, so 300 becomes 255.
                        // FirstPID below is handled the same way.
                        MaxODT = (byte)Math.Min(parameterList[index++].parse2IntVal(), 255);
                        break;
                    case A2LC_MAX_ODT_ENTRIES:
                        MaxODTEntries = (byte)Math.Min(parameterList[index++].parse2IntVal(), 255);
                        break;
                    case A2LC_EVENT_FIXED:
                        // Cast to ushort without clamping, unlike the byte fields.
                        EventFixed = (ushort)parameterList[index++].parse2IntVal();
                        break;
                    case A2LC_FIRST_PID:
                        FirstPID = (byte)Math.Min(parameterList[index++].parse2IntVal(), 255);
                        break;
                    case A2LC_PACKED_MODE_SUPPORTED:
                        PackedModeSupported = true;
                        break;
                }
            }
            // Set after the loop so that it reflects EVENT_FIXED wherever that keyword appeared.
            // With no EVENT_FIXED, EventFixed keeps ushort.MaxValue and CYCLIC becomes true; with
            // EVENT_FIXED 3 it becomes false.
            isCyclic = EventFixed == ushort.MaxValue;
            return true;
        }
    }
}
