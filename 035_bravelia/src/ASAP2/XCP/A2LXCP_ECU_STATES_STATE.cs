/*
 * Describes one ECU state: a byte state number, a name and four XCP_RESOURCE_STATE values,
 * CAL_PAG, DAQ, STIM and PGM. parseParameterList takes six positional tokens: the number, the
 * name, then the four resources in that order. writeNode emits them in the identical order, so the
 * two methods have to be changed together. The name is kept as the raw token and only passed
 * through escapeStr when it is written out.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.XCP
{
    public sealed class A2LXCP_ECU_STATES_STATE : A2LXCP_NODE
    {
        // base members
        public A2LXCP_ECU_STATES_STATE()
            : base()
        {
            Type = A2LType.STATE;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            string tab = getContextIndent(this, true);
            wr.WriteLine();
            writeValue(wr, tab, null, StateNumber.ToString());
            // Unlike the other values, the name goes through escapeStr and the write helper rather
            // than writeValue.
            write(wr, tab, true, null, escapeStr(StateName));
            writeValue(wr, tab, null, CAL_PAG.ToString());
            writeValue(wr, tab, null, DAQ.ToString());
            writeValue(wr, tab, null, STIM.ToString());
            writeValue(wr, tab, null, PGM.ToString());
            base.writeNode(wr, major, minor, filteredNodes);
        }

        // node attributes
        private byte _StateNumber;
        private string _StateName;
        private XCP_RESOURCE_STATE _CAL_PAG;
        private XCP_RESOURCE_STATE _DAQ;
        private XCP_RESOURCE_STATE _STIM;
        private XCP_RESOURCE_STATE _PGM;

        internal A2LXCP_ECU_STATES_STATE(int startLine) : base(startLine) { }

        [XmlAttribute]
        public byte StateNumber
        {
            get { return _StateNumber; }
            set { _StateNumber = value; }
        }

        [XmlAttribute]
        public string StateName
        {
            get { return _StateName; }
            set { _StateName = value; }
        }

        /// <summary>
        /// NOT_ACTIVE is the declared default for each of the four resources, so XmlSerializer
        /// omits these attributes while they hold it.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(XCP_RESOURCE_STATE.NOT_ACTIVE)]
        public XCP_RESOURCE_STATE CAL_PAG
        {
            get { return _CAL_PAG; }
            set { _CAL_PAG = value; }
        }

        [XmlAttribute]
        [DefaultValue(XCP_RESOURCE_STATE.NOT_ACTIVE)]
        public XCP_RESOURCE_STATE DAQ
        {
            get { return _DAQ; }
            set { _DAQ = value; }
        }

        [XmlAttribute]
        [DefaultValue(XCP_RESOURCE_STATE.NOT_ACTIVE)]
        public XCP_RESOURCE_STATE STIM
        {
            get { return _STIM; }
            set { _STIM = value; }
        }

        [XmlAttribute]
        [DefaultValue(XCP_RESOURCE_STATE.NOT_ACTIVE)]
        public XCP_RESOURCE_STATE PGM
        {
            get { return _PGM; }
            set { _PGM = value; }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int idx = startIndex;
            // State numbers above 255 are capped before the byte cast. Six tokens must follow
            // startIndex, otherwise the List indexer throws.
            StateNumber = (byte)Math.Min(parameterList[idx++].parse2IntVal(), 255);
            // The name is stored exactly as the token arrived, with no unescaping.
            StateName = parameterList[idx++];
            // The four resource tokens are read in the same CAL_PAG, DAQ, STIM, PGM order that
            // writeNode uses.
            CAL_PAG = parameterList[idx++].parseEnum<XCP_RESOURCE_STATE>(parser, this, false);
            DAQ = parameterList[idx++].parseEnum<XCP_RESOURCE_STATE>(parser, this, false);
            STIM = parameterList[idx++].parseEnum<XCP_RESOURCE_STATE>(parser, this, false);
            PGM = parameterList[idx++].parseEnum<XCP_RESOURCE_STATE>(parser, this, false);
            return true;
        }
    }
}
