/*
 * Holds a CCP SOURCE: three positional values giving a long name, a scaling unit and a rate.
 * parseParameterList reads them in that order, and writeNode writes them back in the same order
 * before the base writer runs. It also carries an Active flag that is neither parsed nor written
 * and is excluded from XML serialization, so the flag exists only in memory.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP
{
    /// <summary>
    /// Contains a CCP SOURCE definition.
    /// </summary>
    public sealed class A2LCCP_SOURCE : A2LCCP_NODE
    {
        string _nameLong;
        CCP_SCALING_UNIT _scalingUnit;
        uint _rate;
        /// <summary>
        /// Active starts true in every constructor and is never read from the file, so each parsed
        /// node starts active.
        /// </summary>
        bool _active;

        public A2LCCP_SOURCE()
        {
            _active = true;
            Type = A2LType.SOURCE;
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
                // The name is escaped for output, and the scaling unit is written as its numeric
                // ushort value, the form that parsing reads.
                A2LNODE.write(wr, prefix, true, null, A2LNODE.escapeStr(NameLong));
                writeValue(wr, prefix, null, ((ushort)ScalingUnit).ToString());
                writeValue(wr, prefix, null, Rate.ToString());
            }
            catch (Exception ex)
            {
                // Write errors are wrapped in a WriterException, and the finally block still hands
                // off to the base writer.
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LCCP_SOURCE"/> class with deep copy.
        /// </summary>
        public A2LCCP_SOURCE(A2LCCP_SOURCE node, A2LNODE parent) : base((A2LCCP_NODE)node, parent)
        {
            // The default is set first and then replaced by the source's flag, so a copy keeps an
            // inactive state.
            _active = true;
            NameLong = node.NameLong;
            ScalingUnit = node.ScalingUnit;
            Rate = node.Rate;
            Active = node.Active;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LCCP_SOURCE"/> class.
        /// </summary>
        internal A2LCCP_SOURCE(int startLine) : base(startLine)
        {
            _active = true;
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

        [Category("Data")]
        [Description("Used from the CCPMaster to mark as available for online measuring.")]
        [DefaultValue(true)]
        [XmlIgnore]
        public bool Active
        {
            get { return _active; }
            set { _active = value; }
        }
        
        /// <summary>
        /// Parses the specified parser.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // Expects at least three tokens from startIndex; tokens after the rate are not read
            // here.
            NameLong = parameterList[i++];
            ScalingUnit = (CCP_SCALING_UNIT)(ushort)parameterList[i++].parse2IntVal();
            Rate = (uint)parameterList[i++].parse2IntVal();
            return true;
        }
    }
}
