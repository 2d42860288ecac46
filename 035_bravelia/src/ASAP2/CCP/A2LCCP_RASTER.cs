/*
 * Holds a CCP RASTER: five positional values giving a long name, a short name, an event channel
 * number, a scaling unit and a rate. parseParameterList reads them in that fixed order from
 * startIndex. writeNode writes them back in the same order with the prefix from getContextIndent,
 * then calls the base writer, so the two methods must be changed together.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP
{
    /// <summary>
    /// Contains a CCP RASTER definition.
    /// </summary>
    public sealed class A2LCCP_RASTER : A2LCCP_NODE
    {
        string _nameLong;
        string _nameShort;
        byte _evtChnNo;
        CCP_SCALING_UNIT _scalingUnit;
        uint _rate;

        public A2LCCP_RASTER()
        {
            Type = A2LType.RASTER;
        }

        /// <summary>
        /// Writes the node details.
        /// </summary>
        internal override void writeNode(System.IO.StreamWriter wr, int major, int minor,
            HashSet<string> filteredNodes)
        {
            try
            {
                var prefix = getContextIndent(this, true);
                wr.WriteLine();
                // Names go through escapeStr before writing, while parsing stores each token as
                // given.
                A2LNODE.write(wr, prefix, true, null, A2LNODE.escapeStr(NameLong));
                A2LNODE.write(wr, prefix, true, null, A2LNODE.escapeStr(NameShort));
                // The event channel number is written with toHex; the scaling unit and rate are
                // written as decimal numbers.
                writeValue(wr, prefix, null, toHex(EvtChnNo));
                // The enum is written as its numeric value, cast through ushort to match how
                // parsing reads it back.
                writeValue(wr, prefix, null, ((ushort)ScalingUnit).ToString());
                writeValue(wr, prefix, null, Rate.ToString());
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // base.writeNode sits in finally, so it runs even if a value above fails and the
                // error is rethrown wrapped.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LCCP_RASTER"/> class.
        /// </summary>
        internal A2LCCP_RASTER(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LCCP_RASTER"/> class with deep copy.
        /// </summary>
        public A2LCCP_RASTER(A2LCCP_RASTER node, A2LNODE parent) : base((A2LCCP_NODE)node, parent)
        {
            NameLong = node.NameLong;
            NameShort = node.NameShort;
            EvtChnNo = node.EvtChnNo;
            ScalingUnit = node.ScalingUnit;
            Rate = node.Rate;
        }
        
        [Category("Data")]
        [XmlAttribute]
        public string NameLong
        {
            get { return _nameLong; }
            set { _nameLong = value; }
        }
        
        [Category("Data")]
        [XmlAttribute]
        public string NameShort
        {
            get { return _nameShort; }
            set { _nameShort = value; }
        }
        
        [Category("Data")]
        [XmlAttribute]
        public byte EvtChnNo
        {
            get { return _evtChnNo; }
            set { _evtChnNo = value; }
        }
        
        [Category("Data")]
        [XmlAttribute]
        public CCP_SCALING_UNIT ScalingUnit
        {
            get { return _scalingUnit; }
            set { _scalingUnit = value; }
        }
        
        [Category("Data")]
        [XmlAttribute]
        public uint Rate
        {
            get { return _rate; }
            set { _rate = value; }
        }
        
        /// <summary>
        /// Parses the specified parser.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            NameLong = parameterList[i++];
            NameShort = parameterList[i++];
            // Values above 255 are clamped before the byte cast: 300 becomes 255 instead of
            // wrapping to 44.
            EvtChnNo = (byte)Math.Min(parameterList[i++].parse2IntVal(), 255);
            // Any number that fits a ushort becomes an enum value, whether or not it is a named
            // member, and is written back unchanged.
            ScalingUnit = (CCP_SCALING_UNIT)(ushort)parameterList[i++].parse2IntVal();
            Rate = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
