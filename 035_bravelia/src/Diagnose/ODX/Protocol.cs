/*
 * Derives one protocol's CAN identifiers, filler settings and P2/P3 timings. initialize registers
 * the protocol in dictProtocols, and buildRefs then resolves its spec and protocol-stack
 * references. The resolve method applies the spec's COMPARAMS through evaluateComParams, then the
 * COMPARAM refs in Parameters, and then normalises everything in adjustProperties. resolve reads
 * COMParamSpecRef, so if buildRefs has not run first, the spec defaults are silently skipped.
 */
using bravelia.Comm;
using bravelia.Comm.CAN;
using bravelia.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using System.Globalization;
using System;
using System.Linq;

namespace bravelia.Diagnose.ODX
{
    /// <summary>
    /// Communication settings for one protocol, filled from its spec defaults and then its
    /// COMPARAM refs in Parameters, which override them. uint.MaxValue in an identifier means it
    /// was never set.
    /// </summary>
    public sealed class Protocol : EcuSharedData, ODXInterfaces.IODXRefBuilder, Internal.IOdxResolvable
    {
        [XmlAttribute, ReadOnly(true)]
        public string TYPE { get; set; }

        //Parameters
        private CANBaudrate _baudrate = CANBaudrate.Unknown;

        /// <summary>
        /// Stays CANBaudrate.Unknown unless a spec default or a ref parses with Enum.TryParse,
        /// which accepts either a member name or a number.
        /// </summary>
        [XmlIgnore, DefaultValue(default(CANBaudrate))]
        public CANBaudrate Baudrate
        {
            get { return this._baudrate; }
            internal set { this._baudrate = value; }
        }

        private uint _funcReqCANID = uint.MaxValue;

        [XmlIgnore, TypeConverter(typeof(TCHexType))]
        public uint FuncReqCANId
        {
            get { return this._funcReqCANID; }
            internal set { this._funcReqCANID = value; }
        }

        /// <summary>
        /// Raw XML references that buildRefs turns into COMParamSpecRef and ProtStackRef.
        /// </summary>
        [XmlElement("COMPARAM-SPEC-REF")]
        public IdRef COMPARAM_SPEC_REF;

        [XmlElement("PROT-STACK-SNREF")]
        public SnRef PROT_STACK_SNREF;

        [XmlIgnore, TypeConverter(typeof(TCHexType))]
        public uint PhysReqCANId
        {
            get { return this._physReqCANID; }
            set { this._physReqCANID = value; }
        }

        [XmlIgnore, TypeConverter(typeof(TCHexType))]
        public uint PhysRespCANId
        {
            get { return this._physRespCANId; }
            set { this._physRespCANId = value; }
        }

        [XmlIgnore, TypeConverter(typeof(TCHexType))]
        public byte CANFillerByte
        {
            get { return this._canFiller; }
            internal set { this._canFiller = value; }
        }

        /// <summary>
        /// Stays 0xFF until CP_CanFillerByte or a fillerbyte ref replaces it.
        /// </summary>
        private byte _canFiller = 0xFF;

        [XmlIgnore, DefaultValue(false)]
        public bool CANFillerByteHandling
        {
            get { return _canFillerHandling; }
            internal set { this._canFillerHandling = value; }
        }

        private bool _canFillerHandling;

        /// <summary>
        /// Before adjustProperties runs, this may hold a value in microseconds.
        /// </summary>
        private uint _p2client = 50;

        [DefaultValue(50)]
        [XmlIgnore]
        public uint P2Client
        {
            get { return this._p2client; }
            set { this._p2client = value; }
        }

        private uint _p3Tester = 50;

        [XmlIgnore]
        [DefaultValue(50)]
        public uint P3Client
        {
            get { return this._p3Tester; }
            set { this._p3Tester = value; }
        }

        //parameters
        [XmlIgnore]
        public readonly List<COMParamRef> Parameters = new List<COMParamRef>();

        [XmlIgnore]
        public ComParamSpec COMParamSpecRef { get; private set; }

        [XmlIgnore]
        public ProtStack ProtStackRef { get; private set; }

        private uint _physReqCANID = uint.MaxValue;
        private uint _physRespCANId = uint.MaxValue;

        /// <summary>
        /// Repeats the field-initializer defaults: the ids unset at uint.MaxValue, the filler byte
        /// 0xFF and both timings 50.
        /// </summary>
        public Protocol()
        {
            // resolve uses only those entries whose Protocol is this instance.
            this.Parameters = new List<COMParamRef>();
            this._funcReqCANID = this._physReqCANID = this._physRespCANId = uint.MaxValue;
            this._canFiller = 0xFF;
            this._p2client = 50;
            this._p3Tester = 50;
        }

        public override void initialize(ODXRoot odx)
        {
            base.initialize(odx);
            // A later protocol with the same SHORT_NAME replaces this one in dictProtocols.
            odx.dictProtocols[SHORT_NAME] = this;
        }

        public void buildRefs(ODXRoot odx)
        {
            this.COMParamSpecRef = odx.GetRef<ComParamSpec>(this.COMPARAM_SPEC_REF);
            // PROT_STACK_SNREF is looked up by short name in dictProtStacks, so that dictionary
            // must be filled first.
            this.ProtStackRef = odx.GetRef<ProtStack>(odx.dictProtStacks, this.PROT_STACK_SNREF, throwError: true);
        }

        /// <summary>
        /// With b true, the text is read as hex only. Otherwise decimal is tried first and hex is
        /// the fallback. For example, "2016" gives 2016 with b false but 0x2016 = 8214 with b true,
        /// and "7E0" fails as decimal and gives 0x7E0 = 2016. If both parses fail, including on
        /// null, the result is 0.
        /// </summary>
        internal static uint ConvertStringToHexOrDecimal(string s, bool b)
        {
            if (b || !uint.TryParse(s, out uint result))
            {
                uint.TryParse(s, System.Globalization.NumberStyles.HexNumber, System.Globalization.CultureInfo.InvariantCulture, out result);
            }
            return result;
        }

        /// <summary>
        /// Matches spec defaults by exact, case-sensitive SHORT_NAME and skips any other name.
        /// Later entries overwrite earlier ones, so when both CP_P2Min and CP_P2Max are present,
        /// whichever comes last sets P2Client.
        /// </summary>
        internal void evaluateComParams(ComParam[] values)
        {
            if (values != null && values.Count() > 0)
            {
                foreach (ComParam cp in values)
                {
                    switch (cp.SHORT_NAME)
                    {
                        case "CP_Baudrate":
                            if (!Enum.TryParse(cp.PHYSICAL_DEFAULT_VALUE, out CANBaudrate b))
                            {
                                // An unparsable baudrate leaves the current value in place.
                                continue;
                            }

                            this.Baudrate = b;
                            continue;
                        case "CP_CanFillerByte":
                            // The cast keeps only the low byte: "1FF" fails as decimal, reads as
                            // hex 511, and ends up as 0xFF.
                            this.CANFillerByte = (byte)ConvertStringToHexOrDecimal(cp.PHYSICAL_DEFAULT_VALUE, false);
                            continue;
                        case "CP_CanFuncReqId":
                            this.FuncReqCANId = ConvertStringToHexOrDecimal(cp.PHYSICAL_DEFAULT_VALUE, false);
                            continue;
                        case "CP_CanFillerByteHandling":
                            // Only "Enabled", in any letter case, turns handling on; any other
                            // text turns it off.
                            this.CANFillerByteHandling = cp.PHYSICAL_DEFAULT_VALUE.Equals("Enabled", StringComparison.OrdinalIgnoreCase);
                            continue;
                        case "CP_P3Phys":
                            this.P3Client = ConvertStringToHexOrDecimal(cp.PHYSICAL_DEFAULT_VALUE, false);
                            continue;
                        case "CP_P2Min":
                            // Floors P2 at 50, so a spec value of 20 becomes 50. P3 has no such
                            // floor.
                            this.P2Client = Math.Max(50u, ConvertStringToHexOrDecimal(cp.PHYSICAL_DEFAULT_VALUE, false));
                            continue;
                        case "CP_P2Max":
                            this.P2Client = Math.Max(50u, ConvertStringToHexOrDecimal(cp.PHYSICAL_DEFAULT_VALUE, false));
                            continue;
                        case "CP_CanPhysReqId": 
                            this.PhysReqCANId = ConvertStringToHexOrDecimal(cp.PHYSICAL_DEFAULT_VALUE, false);
                            continue;
                        case "CP_CanRespUSDTId": 
                            this.PhysRespCANId = ConvertStringToHexOrDecimal(cp.PHYSICAL_DEFAULT_VALUE, false);
                            continue;
                    }
                }
            }
        }

        void Internal.IOdxResolvable.resolve(ODXRoot odx)
        {
            // Runs before the refs below, so a ref value replaces the spec default.
            this.evaluateComParams(COMParamSpecRef?.COMPARAMS);
            // The first ref that yields a valid baudrate wins and later baudrate refs are ignored;
            // for every other setting the last matching ref wins.
            bool baudrateFromRef = false;
            foreach (COMParamRef cp in this.Parameters)
            {
                // Compares by reference, so refs owned by another protocol instance with the same
                // name are still skipped.
                if (ReferenceEquals(cp.Protocol, this))
                {
                    // Each ref is recognised by a case-insensitive suffix of its ToString text and
                    // sets at most one setting, taken from the first branch that matches.
                    string cpname = cp.ToString();
                    // SIMPLE_VALUE takes precedence over VALUE when both are present.
                    string simr = cp.SIMPLE_VALUE != null ? cp.SIMPLE_VALUE : cp.VALUE;

                    if (cpname.EndsWith("physicalrequestcanid", StringComparison.OrdinalIgnoreCase))
                    {
                        // The long suffix forms are read as hex only, while the short forms such
                        // as canphysreqid try decimal first.
                        this.PhysReqCANId = ConvertStringToHexOrDecimal(simr, true);
                    }
                    else if (cpname.EndsWith("canphysreqid", StringComparison.OrdinalIgnoreCase))
                    {
                        this.PhysReqCANId = ConvertStringToHexOrDecimal(simr, false);
                    }
                    else if (cpname.EndsWith("functionalrequestcanid", StringComparison.OrdinalIgnoreCase))
                    {
                        this.FuncReqCANId = ConvertStringToHexOrDecimal(simr, true);
                    }
                    else if (cpname.EndsWith("canfuncreqid", StringComparison.OrdinalIgnoreCase))
                    {
                        this.FuncReqCANId = ConvertStringToHexOrDecimal(simr, false);
                    }
                    else if (cpname.EndsWith("physicalresponsecanid", StringComparison.OrdinalIgnoreCase))
                    {
                        this.PhysRespCANId = ConvertStringToHexOrDecimal(simr, true);
                    }
                    else if (cpname.EndsWith("canphysrespid", StringComparison.OrdinalIgnoreCase) || cpname.EndsWith("canrespusdtid", StringComparison.OrdinalIgnoreCase))
                    {
                        this.PhysRespCANId = ConvertStringToHexOrDecimal(simr, false);
                    }
                    else if (!baudrateFromRef && cpname.EndsWith("baudrate", StringComparison.OrdinalIgnoreCase) && Enum.TryParse(simr, out CANBaudrate e2))
                    {
                        this.Baudrate = e2;
                        baudrateFromRef = true;
                    }
                    else if (cpname.EndsWith("fillerbyte", StringComparison.OrdinalIgnoreCase) && byte.TryParse(simr, System.Globalization.NumberStyles.HexNumber, CultureInfo.InvariantCulture, out byte b))
                    {
                        // Filler byte refs are always hex; a value that fails to parse leaves the
                        // byte unchanged.
                        this.CANFillerByte = b;
                    }
                    else if (cpname.EndsWith("fillerbytehandling", StringComparison.OrdinalIgnoreCase))
                    {
                        // Handling is on for any text except "Disabled" or "false" (any case) or
                        // "0", so "Enabled", "1" and "true" all enable it.
                        this.CANFillerByteHandling = !simr.Equals("Disabled", StringComparison.OrdinalIgnoreCase) && !simr.Equals("false", StringComparison.OrdinalIgnoreCase) && !simr.Equals("0");
                    }
                    else if (cpname.EndsWith("P2Max", StringComparison.OrdinalIgnoreCase))
                    {
                        // Decimal only: uint.Parse throws on non-numeric text instead of falling
                        // back to hex as the id parsers do. The result is floored at 50.
                        this.P2Client = Math.Max(50u, uint.Parse(simr));
                    }
                    else if (cpname.EndsWith("P3Min", StringComparison.OrdinalIgnoreCase))
                    {
                        // P3 comes from a P3Min ref; it is also decimal only and has no floor.
                        this.P3Client = uint.Parse(simr);
                    }
                }
            }
            // Runs last so that values from both the spec and the refs are normalised.
            adjustProperties();
        }

        internal void adjustProperties()
        {
            // Catches a timing that was read as uint.MaxValue, for example "FFFFFFFF" through the
            // hex fallback.
            if (this.P2Client == uint.MaxValue)
            {
                this.P2Client = 50;
            }

            if (this.P3Client == uint.MaxValue)
            {
                // P2 has already been corrected above, so P3 never inherits uint.MaxValue.
                this.P3Client = this.P2Client;
            }

            // Ids above 0x7FF, the largest 11-bit id, get bit 31 set, so 0x18DA10F1 becomes
            // 0x98DA10F1. Unset ids at uint.MaxValue already have that bit and stay unchanged.
            if (this.PhysReqCANId > 0x07FF)
            {
                //Extended flag needs to adjust
                this.PhysReqCANId |= 0x80000000U;
            }

            if (this.PhysRespCANId > 0x07FF)
            {
                //Extended flag needs to adjust
                this.PhysRespCANId |= 0x80000000U;
            }

            if (this.FuncReqCANId > 0x07FF)
            {
                //Extended flag needs to adjust
                this.FuncReqCANId |= 0x80000000U;
            }

            //We need ms
            if (this.P2Client > 5000)
            {
                // Values above 5000 are taken as microseconds, so 50000 becomes 50. Values of 5000
                // or less are kept as they are.
                this.P2Client /= 1000U;
            }

            if (this.P3Client > 5000)
            {
                this.P3Client /= 1000U;
            }
        }
    }
}
