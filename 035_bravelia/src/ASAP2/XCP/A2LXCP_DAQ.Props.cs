/*
 * Declares the DAQ block's values as properties that show in a property grid, through Category,
 * Description and TypeConverter, and that serialize as XML attributes. Several properties use
 * 65535 or 0 to mean the keyword was absent, and writeNode leaves those out. DAQAndEvtMap holds
 * the results of buildRefs and is kept out of both the grid and XML.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using System.ComponentModel;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed partial class A2LXCP_DAQ
    {
        #region Properties
        /// <summary>
        /// isDAQDynamic tests this value as a flag, while buildRefs requires an exact DYNAMIC match
        /// before it generates lists.
        /// </summary>
        [Category("Data"), Description("Indicates whether the DAQ lists that are not PREDEFINED shall be configured statically or dynamically."), XmlAttribute()]
        public XCP_DAQ_MODE Mode { get; set; }

        /// <summary>
        /// Clamped to 65535 on parse and written in hex. buildRefs uses it as the numbering limit
        /// only when the mode is not dynamic.
        /// </summary>
        [Category("Data"), Description("The maximum number of DAQ Lists (static and configurable ones."), XmlAttribute()]
        public ushort MaxDAQ { get; set; }

        [Category("Data"), Description("The maximum number of available event channels."), XmlAttribute()]
        public ushort MaxEvtChn { get; set; }

        /// <summary>
        /// Parsed values above 255 are clamped to 255.
        /// </summary>
        [Category("Data"), Description("The first configurable DAQ List number."), XmlAttribute()]
        public byte MinDAQ { get; set; }

        /// <summary>
        /// Holds only the part after "OPTIMISATION_TYPE_", and writeNode adds that prefix back.
        /// </summary>
        [Category("Data"), TypeConverter(typeof(EnumConverter)), XmlAttribute()]
        public XCP_OPTIMISATION_TYPE OptType { get; set; }

        [Category("Data"), TypeConverter(typeof(EnumConverter)), XmlAttribute()]
        public XCP_ADDRESS_EXT AdrExt { get; set; }

        /// <summary>
        /// getIDFieldSize maps this value to a byte count, and writeNode picks the ABSOLUTE or
        /// RELATIVE_ token form from it.
        /// </summary>
        [Category("Data"), TypeConverter(typeof(EnumConverter)), XmlAttribute()]
        public XCP_ID_FIELD_TYPE IDField { get; set; }

        [Category("Data"), TypeConverter(typeof(EnumConverter)), DefaultValue(XCP_ODT_ENTRY_SIZE.BYTE), XmlAttribute()]
        public XCP_ODT_ENTRY_SIZE ODTEntrySize { get; set; } = XCP_ODT_ENTRY_SIZE.BYTE;

        /// <summary>
        /// Clamped to 255 on parse. The converter shows it in hex, matching the hex value writeNode
        /// emits.
        /// </summary>
        [Category("Data"), TypeConverter(typeof(TCHexType)), Description("The maxmimum size in bytes of a single ODT entry."), XmlAttribute()]
        public byte MaxODTEntrySize { get; set; }

        [Category("Data"), TypeConverter(typeof(EnumConverter)), DefaultValue(XCP_OVERLOAD_IND.NotSet), XmlAttribute()]
        public XCP_OVERLOAD_IND OverloadInd { get; set; }

        /// <summary>
        /// 65535 stands for an absent keyword, and writeNode emits the keyword only for other
        /// values.
        /// </summary>
        [Category("Data"), Description("Display Event Channel Number."), DefaultValue(typeof(ushort), "65535"), XmlAttribute()]
        public ushort DAQAlternatingSupported { get; set; } = ushort.MaxValue;

        [Category("Data"), DefaultValue(false), XmlAttribute()]
        public bool PrescalerSupported { get; set; }

        [Category("Data"), DefaultValue(false), XmlAttribute()]
        public bool ResumeSupported { get; set; }

        [Category("Data"), DefaultValue(false), XmlAttribute()]
        public bool StoreDAQSupported { get; set; }

        [Category("Data"), DefaultValue(false), XmlAttribute()]
        public bool DtoCtrFieldSupported { get; set; }

        [Category("Data"), DefaultValue(false), XmlAttribute()]
        public bool PIDOffSupported { get; set; }

        #region XCPPlus
        /// <summary>
        /// Every total in this region defaults to 65535 and is written only when below it.
        /// </summary>
        [Category("Data.XCPpLus"), DefaultValue(typeof(ushort), "65535"), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public ushort MaxDAQTotal { get; set; } = ushort.MaxValue;

        [Category("Data.XCPpLus"), DefaultValue(typeof(ushort), "65535"), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public ushort MaxODTTotal { get; set; } = ushort.MaxValue;

        [Category("Data.XCPpLus"), DefaultValue(typeof(ushort), "65535"), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public ushort MaxODTDAQTotal { get; set; } = ushort.MaxValue;

        [Category("Data.XCPpLus"), DefaultValue(typeof(ushort), "65535"), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public ushort MaxODTSTIMTotal { get; set; } = ushort.MaxValue;

        [Category("Data.XCPpLus"), DefaultValue(typeof(ushort), "65535"), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public ushort MaxODTEntriesTotal { get; set; } = ushort.MaxValue;

        [Category("Data.XCPpLus"), DefaultValue(typeof(ushort), "65535"), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public ushort MaxODTEntriesDAQTotal { get; set; } = ushort.MaxValue;

        [Category("Data.XCPpLus"), DefaultValue(typeof(ushort), "65535"), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public ushort MaxODTEntriesSTIMTotal { get; set; } = ushort.MaxValue;

        /// <summary>
        /// Written only when greater than 0, so 0 and negatives are not output.
        /// </summary>
        [Category("Data.XCPpLus"), DefaultValue(0F), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public float CpuLoadMaxTotal { get; set; }

        [Category("Data.XCPpLus"), DefaultValue(0F), Description("Requires IF_DATA defined as XCPplus"), XmlAttribute()]
        public float CoreLoadMaxTotal { get; set; }
        #endregion //XCPPlus
        #endregion //Properties

        /// <summary>
        /// Keyed and sorted by DAQ number. buildRefs writes to it without clearing it first.
        /// </summary>
        [Browsable(false), XmlIgnore()]
        public SortedDictionary<ushort, DAQAndEvt> DAQAndEvtMap { get; private set; } = new SortedDictionary<ushort, DAQAndEvt>();
    }
}
