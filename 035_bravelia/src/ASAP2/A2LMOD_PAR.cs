using System.ComponentModel;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.CCP;
using bravelia.ASAP2.XCP;
using bravelia.ASAP2.Properties;

namespace bravelia.ASAP2
{
    /// <summary>
    /// This node appears once per file in the A2L structure. It must be the first keyword in a valid ASAP2
    /// document. "/begin MOD_PAR Description Object Specifications..../end MOD_PAR" The Description is a
    /// descriptive text and must have a length that is greater than zero and is limited to 65535
    /// characters.
    /// <br/>It is the parent node of all <see cref="A2LMEMORY_SEGMENT"/> nodes.
    /// </summary>
    public sealed class A2LMOD_PAR : A2LNODE, IA2LDescription, ParserInterfaces.IA2LRefBuilder
    {
        public A2LMOD_PAR()
        {
            // -1 and uint.MaxValue mark "not set". write omits both keywords while they hold these
            // values, which match the DefaultValue attributes.
            NoOfInterfaces = -1;
            EPKAddress = uint.MaxValue;
            mSysConstDict = new Dictionary<string, string>();
            Type = A2LType.MOD_PAR;
        }
        /// <summary>Copy constructor.</summary>
        public A2LMOD_PAR(A2LMOD_PAR node, A2LNODE parent) : base(node, parent)
        {
            Description = node.Description;
            Version = node.Version;
            Supplier = node.Supplier;
            Customer = node.Customer;
            CustomerNo = node.CustomerNo;
            User = node.User;
            PhoneNo = node.PhoneNo;
            ECU = node.ECU;
            CPU = node.CPU;
            NoOfInterfaces = node.NoOfInterfaces;
            EPK = node.EPK;
            EPKAddress = node.EPKAddress;
            ECUCalibrationOffset = node.ECUCalibrationOffset;
            mSysConstDict = new Dictionary<string, string>(node.mSysConstDict, node.mSysConstDict.Comparer);
        }
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {

            try
            {
                string tabs = getContextIndent(this, true);
                wr.WriteLine();
                // The description is written first and without a keyword, because parse takes it
                // from the first token.
                write(wr, tabs, true, null, escapeStr(Description));
                if (!string.IsNullOrEmpty(Version))
                    write(wr, tabs, true, A2LC_Version, Version);
                if (!string.IsNullOrEmpty(Supplier))
                    write(wr, tabs, true, A2LC_Supplier, Supplier);
                if (!string.IsNullOrEmpty(Customer))
                    write(wr, tabs, true, A2LC_Customer, Customer);
                if (!string.IsNullOrEmpty(CustomerNo))
                    write(wr, tabs, true, A2LC_CustomerNo, CustomerNo);
                if (!string.IsNullOrEmpty(User))
                    write(wr, tabs, true, A2LC_User, User);
                if (!string.IsNullOrEmpty(PhoneNo))
                    write(wr, tabs, true, A2LC_PhoneNo, PhoneNo);
                if (!string.IsNullOrEmpty(ECU))
                    write(wr, tabs, true, A2LC_Ecu, ECU);
                if (!string.IsNullOrEmpty(CPU))
                    write(wr, tabs, true, A2LC_CpuType, CPU);
                if (!string.IsNullOrEmpty(EPK))
                    write(wr, tabs, true, A2LC_Epk, EPK);
                if (EPKAddress != uint.MaxValue)
                    writeValue(wr, tabs, A2LC_AddrEpk, toHex(EPKAddress));
                if (NoOfInterfaces > -1)
                    writeValue(wr, tabs, A2LC_NoOfIFs, NoOfInterfaces.ToString());
                // The offset is only written when above zero, so an explicit offset of 0 in the
                // input is not written back.
                if (ECUCalibrationOffset > 0)
                    writeValue(wr, tabs, "ECU_CALIBRATION_OFFSET", ECUCalibrationOffset.ToString());
                // Each constant is written as two quoted strings, in dictionary enumeration order.
                foreach (KeyValuePair<string, string> sc in SystemConstants)
                    wr.WriteLine(tabs + "SYSTEM_CONSTANT \"" + sc.Key + "\" \"" + sc.Value + "\"");
            }
            catch (System.Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // base.write runs in finally, so it also runs when writing the fields above fails,
                // before the WriterException propagates.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }
        internal A2LMOD_PAR(int startLine) : base(startLine)
        {
            NoOfInterfaces = -1;
            EPKAddress = uint.MaxValue;
            mSysConstDict = new Dictionary<string, string>();
        }
        /// <summary>Gets/sets the descriptive text of the module parameters.</summary>
        [Category("Data"), XmlAttribute, Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Description { get; set; }
        /// <summary>Gets/sets the version number of the software that this MODULE describes. When the 
        /// description is no longer needed. ASAP2 uses this number to determine which version of 
        /// software a particular measurement and calibration project refers to.</summary>
        [Category("Data"), XmlAttribute]
        public string Version { get; set; }
        /// <summary>Gets/sets the name of the supplier of the ECU hardware and/or software.</summary>
        [Category("Data"), XmlAttribute, Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Supplier { get; set; }
        /// <summary>Gets/sets the name of the customer that the supplier makes the ECU hardware and
        /// software for.</summary>
        [Category("Data"), XmlAttribute, Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Customer { get; set; }
        /// <summary>Gets/sets the identification number of the project that the host software is being
        /// made for. This number is generally the same as the part number found in company
        /// specification documents that describe input and output signal specifications for the supplier.</summary>
        [Category("Data"), XmlAttribute]
        public string CustomerNo { get; set; }
        /// <summary>Gets/sets whom the host software/device/module was made for.</summary>
        [Category("Data"), XmlAttribute]
        public string User { get; set; }
        /// <summary>Gets/sets the telephone number of the person responsible for the project.</summary>
        [Category("Data"), XmlAttribute]
        public string PhoneNo { get; set; }
        /// <summary>Gets/sets the name of the ECU that the software/device/module was made for.</summary>
        [Category("Data"), XmlAttribute]
        public string ECU { get; set; }
        /// <summary>Gets/sets the name of the microprocessor that is utilized in the ECU for which the
        /// software/device/module was made for.</summary>
        [Category("Data"), XmlAttribute]
        public string CPU { get; set; }
        /// <summary>Gets/sets the number of serial data interfaces that are supported by the
        /// calibration hardware.</summary>
        [Category("Data"), DefaultValue(-1), XmlAttribute]
        public int NoOfInterfaces { get; set; }
        /// <summary>
        /// Gets/sets the Erasure Protection Keyword. Each calibration segment may have a label associated
        /// with it that is burned into the corresponding reference page during calibration. This
        /// description can be used by ASAP2 to verify that calibration data that it is intended to
        /// be programmed into the ECU is valid for that ECU.
        /// </summary>
        [Category("Data"), XmlAttribute]
        public string EPK { get; set; }
        /// <summary>
        /// Gets/sets the address of the Erasure Protection Keyword for the reference page calibration
        /// segment. Each calibration segment may have a label associated with it that is burned
        /// into the corresponding reference page during calibration. This description can be
        /// used by ASAP2 to verify that calibration data that it is intended to be programmed into
        /// the ECU is valid for that ECU.
        /// <br/>If this keyword is used, then the EPK is assumed to start at the specified address instead of 
        /// before the starting address of the reference calibration segment page (this behavior is the 
        /// default if no EPKAddress keyword is supplied.)
        /// </summary>
        [Category("Data"), TypeConverter(typeof(TCHexType)), DefaultValue(typeof(uint), "0xFFFFFFFF"), XmlAttribute]
        public uint EPKAddress { get; set; }
        /// <summary>Gets/sets the logical address value defining the logical address offset between the defining file and ECU.</summary>
        [Category("Data"), TypeConverter(typeof(TCHexType)), DefaultValue(typeof(uint), "0"), XmlAttribute]
        public uint ECUCalibrationOffset { get; set; }
        Dictionary<string, string> mSysConstDict;
        /// <summary>
        /// Gets the dictionary of user defined label value pairs (system constant).
        /// </summary>
        [Category("Data"), XmlIgnore]
        public Dictionary<string, string> SystemConstants
        {
            get { return mSysConstDict; }
            // The private setter lets parse swap in a dictionary with the comparer chosen for the
            // parsing mode.
            private set { mSysConstDict = value; }
        }
        [Browsable(false)]
        public DictionaryProxy<string, string> SystemConstants_
        {
            get { return new DictionaryProxy<string, string>(SystemConstants); }
            set { value.getDict(SystemConstants); }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // Parsing replaces the dictionary, so any earlier constants are dropped. Outside
            // strict parsing, names that differ only in case share one entry, and the later value
            // wins.
            SystemConstants = new Dictionary<string, string>(parser.StrictParsing ? System.StringComparer.Ordinal : System.StringComparer.OrdinalIgnoreCase);
            int i = startIndex;
            Description = parameterList[i++].unescapeStr();
            // Tags are read as tag/value pairs, so the loop needs at least two tokens left. A
            // single trailing token is never read.
            while (i < parameterList.Count - 1)
            {
                // read tags
                string s = parameterList[i++];
                string value = parameterList[i++];
                switch (s)
                {
                    case A2LC_Version:
                        Version = value;
                        break;
                    case A2LC_Supplier:
                        Supplier = value;
                        break;
                    case A2LC_Customer:
                        Customer = value;
                        break;
                    case A2LC_CustomerNo:
                        CustomerNo = value;
                        break;
                    case A2LC_User:
                        User = value;
                        break;
                    case A2LC_PhoneNo:
                        PhoneNo = value;
                        break;
                    case A2LC_Ecu:
                        ECU = value;
                        break;
                    case A2LC_CpuType:
                        CPU = value;
                        break;
                    case A2LC_NoOfIFs:
                        NoOfInterfaces = (int)value.parse2IntVal();
                        break;
                    case A2LC_Epk:
                        EPK = value;
                        break;
                    case A2LC_AddrEpk:
                        EPKAddress = (uint)value.parse2IntVal();
                        break;
                    case "ECU_CALIBRATION_OFFSET":
                        ECUCalibrationOffset = (uint)value.parse2IntVal();
                        break;
                    case A2LC_SysConst:
                        // i + 1 must exist
                        string sysConstValue = parameterList[i++];
                        // An empty value only raises a warning and is still stored. A repeated
                        // name overwrites the earlier value.
                        if (string.IsNullOrEmpty(sysConstValue))
                            parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, string.Format(Resources.strEmptySystemConstant, value)));
                        SystemConstants[value] = sysConstValue;
                        break;
                    // This tag is only read outside strict parsing. In strict mode only the tag
                    // and the token after it are consumed, and no child is added.
                    case "MEMORY_SEGMENT":
                        // A2L v1.70
                        if (parser.StrictParsing)
                            break;
                        if (Childs == null)
                            Childs = new List<A2LNODE>();
                        i++;
                        A2LMEMORY_LAYOUT memLayout = new A2LMEMORY_LAYOUT(parser, StartLine, parameterList, ref i);
                        Childs.Add(memLayout);
                        i -= 2;
                        break;
                    default:
                        // For an unknown tag, the index steps back so that only the tag itself is
                        // consumed. The token read as its value is then read again as the next
                        // tag.
                        i--;
                        break;
                }
            }
            return true;
        }
        /// <summary>
        /// Maps the given virtual address to a corresponding physical address. This method applies a memory mapping
        /// scheme based on available address mapping nodes and an internal offset model.
        /// </summary>
        /// <param name="address">The virtual address to be mapped.</param>
        /// <param name="useXCP">Specifies whether to use XCP address mappings. If true, XCP mappings are used; otherwise, CCP mappings are used.</param>
        /// <param name="revert">Indicates whether to reverse the mapping direction. If true, the address is reverted back to the original; otherwise, it is mapped forward.</param>
        /// <returns>The mapped physical address corresponding to the input virtual address.</returns>
        public uint mapAddress(uint address, bool useXCP = true, bool revert = false)
        {
            // virt addr: (Data).MOD_PAR.MEMORY_SEGMENT.XCP_ADDRESS_MAPPING
            uint physAddr = address;
            long ofs = 0;
            // uint.MaxValue is the "no address" sentinel and passes through unmapped, so an offset
            // can never turn it into a real address.
            if (physAddr == uint.MaxValue)
                return physAddr;
            foreach (A2LMEMORY_SEGMENT memSeg in enumChildNodes<A2LMEMORY_SEGMENT>())
            {
                if (useXCP)
                {
                    // XCP style
                    List<A2LXCP_ADDRESS_MAPPING> adrMaps = memSeg.getNodeList<A2LXCP_ADDRESS_MAPPING>(true);
                    // When reverting, the address is looked up in the destination range instead of
                    // the source range. Ranges are half-open, so start is included and start +
                    // Length is not. The first matching mapping in the first segment that has one
                    // wins.
                    A2LXCP_ADDRESS_MAPPING map = revert ? adrMaps.FirstOrDefault(x => (physAddr >= x.DstAddress) && (physAddr < (x.DstAddress + x.Length)))
                        : adrMaps.FirstOrDefault(x => (physAddr >= x.SrcAddress) && (physAddr < (x.SrcAddress + x.Length)));
                    if (map == null)
                        continue;
                    ofs = map.DstAddress - map.SrcAddress;
                    break;
                }
                else
                {
                    // CCP style
                    List<A2LCCP_ADDRESS_MAPPING> adrMaps = memSeg.getNodeList<A2LCCP_ADDRESS_MAPPING>(true);                    
                    A2LCCP_ADDRESS_MAPPING map = revert ? 
                        adrMaps.FirstOrDefault(x => (physAddr >= x.MapAddress) && (physAddr < (x.MapAddress + x.Length))) :
                        adrMaps.FirstOrDefault(x => (physAddr >= x.BaseAddress) && (physAddr < (x.BaseAddress + x.Length)));
                    if (map == null)
                        continue;
                    ofs = map.MapAddress - map.BaseAddress;
                    break;
                }
            }
            // The offset is applied in the chosen direction and the result is cast back to 32
            // bits. Example: a mapping with source 0x80000000, destination 0xA0000000 and length
            // 0x1000 turns 0x80000010 into 0xA0000010, and with revert it turns 0xA0000010 back
            // into 0x80000010. If no mapping covers the address, the offset stays 0 and the
            // address comes back unchanged.
            return (uint)(revert ? (physAddr - ofs) : (physAddr + ofs));
        }
        // IA2LDescription
        string IA2LDescription.DisplayName { get { return Type.ToString(); } }
        /// <summary>
        /// Gets the description and annotation of the current A2L element, formatted for display or reporting.
        /// </summary>
        /// <param name="addUserObjects">Specifies whether to include user-defined objects in the output.</param>
        /// <param name="maxLines">The maximum number of lines to include in the output.</param>
        /// <returns>A formatted string containing the description and optional annotation of the A2L element.</returns>
        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            return getDescriptionAndAnnotation(Description, addUserObjects, maxLines);
        }
        void ParserInterfaces.IA2LRefBuilder.buildRefs(A2LParser parser)
        {
            Dictionary<string, string> consts = new Dictionary<string, string>();
            var refs = new List<A2LFORMULA>();
            foreach (A2LCOMPU_METHOD compu in parser.Project.CompDict.Values)
            {
                // Only formula-based conversions contribute. All others are skipped without a
                // message.
                if (compu.ConversionType != CONVERSION_TYPE.FORM)
                    continue;
                A2LFORMULA formula = compu.getNode<A2LFORMULA>(false);
                // A missing FORMULA node or empty formula text is reported as an error, and that
                // conversion is left out.
                if (formula == null)
                {
                    parser.onParserMessage(new ParserEventArgs(compu, MessageType.Error, Resources.strMissingFormula));
                    continue;
                }
                if (string.IsNullOrEmpty(formula.Formula))
                {
                    parser.onParserMessage(new ParserEventArgs(compu, MessageType.Error, string.Format(Resources.strUndefinedFormula, compu.Name)));
                    continue;
                }
                // A constant is picked when its name occurs anywhere in the formula text as a
                // plain substring, so a name that is part of a longer identifier is picked as
                // well. consts is keyed by name, so each constant is collected once.
                refs.Add(formula);
                // add referenced sys consts
                foreach (KeyValuePair<string, string> c in SystemConstants.Where(x => formula.Formula.Contains(x.Key)))
                    consts[c.Key] = c.Value;
            }
            // With no usable formula, nothing is registered and no assembly is built.
            if (refs.Count == 0)
                return;
            // The referenced constants are registered before the formulas. buildAssembly still
            // receives the whole SystemConstants dictionary, not only the referenced ones.
            foreach (KeyValuePair<string, string> c in consts)
                parser.Project.FormulaDict.add(parser, c.Key, c.Value);
            foreach (A2LFORMULA formula in refs)
                parser.Project.FormulaDict.add(parser, formula);
            parser.Project.FormulaDict.buildAssembly(parser, SystemConstants);
        }        
    }
}
