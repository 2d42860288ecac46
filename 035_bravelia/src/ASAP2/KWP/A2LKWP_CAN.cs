/*
 * Holds the CAN bus parameters of a KWP node and moves them between the A2L token list and the A2L
 * text writer. parseParameterList reads six numbers by position from startIndex, then scans the
 * remaining tokens for the NETWORK_LIMITS and START_STOP keywords. writeNode writes the same six
 * values, then an ADDRESS child if one is attached, then the optional limits and the start/stop
 * routine number, and finally hands over to the base class writer.
 */
using System.ComponentModel;

namespace bravelia.ASAP2.KWP
{
	using System;

	using System.Collections.Generic;
	using System.IO;
	using System.Xml.Serialization;
	using bravelia.Helpers;
	using bravelia.ASAP2.Helpers;

	public sealed class A2LKWP_CAN : A2LKWP_NODE
    {
        #region Properties

        #region Baudrate

        private uint baudrate;
		[Category("Data"),
		XmlAttribute()]
		public UInt32 Baudrate
		{
			get { return this.baudrate; }
			set { this.baudrate = value; }
		}
        #endregion

        #region SamplePoints

        private byte samplePoints;
		[Category("Data"),
		XmlAttribute()]
		public byte SamplePoints
		{
			get { return this.samplePoints; }
			set { this.samplePoints = value; }
		}
        #endregion

        #region SampleCount

        private byte sampleCount;
		[Category("Data"),
		XmlAttribute()]
		public byte SampleCount
		{
			get { return this.sampleCount; }
			set { this.sampleCount = value; }
		}
        #endregion

        #region BTLCycles

        private byte bTLCycles;
		[Category("Data"),
		XmlAttribute()]
		public byte BTLCycles
		{
			get { return this.bTLCycles; }
			set { this.bTLCycles = value; }
		}
        #endregion

        #region SJWLength

        private byte sJWLenth;
		[Category("Data"),
		XmlAttribute()]
		public byte SJWLength
		{
			get { return this.sJWLenth; }
			set { this.sJWLenth = value; }
		}
        #endregion

        #region SyncEdge

        private byte sync_edge;
		[Category("Data"),
		XmlAttribute()]
		public byte SyncEdge
		{
			get { return this.sync_edge; }
			set { this.sync_edge = value; }
		}
        #endregion

        #region NetworkLimits

        /// <summary>
        /// Null until a NETWORK_LIMITS keyword is parsed or a value is assigned; writeNode skips
        /// the whole limits block while it is null.
        /// </summary>
        private NETWORK_LIMITS net_limits;
		[Category("Data")]
		public NETWORK_LIMITS NetworkLimits
		{
			get { return this.net_limits; }
			set { this.net_limits = value; }
		}
        #endregion

        #region StartStopRoutineNo

        /// <summary>
        /// Zero unless START_STOP is parsed or a value is assigned; writeNode writes it in every
        /// case, so an unset value comes out as 0.
        /// </summary>
        private ushort start_stop_routine_no;
		[Category("Data"),
		XmlAttribute()]
		public ushort StartStopRoutineNo
		{
			get { return this.start_stop_routine_no; }
			set { this.start_stop_routine_no = value; }
        }
        #endregion

        #region FilterFromWrite

        /// <summary>
        /// FilterFromWrite
        /// </summary>
        public override bool FilterFromWrite => true;
        #endregion

        #endregion

        #region Constructors

		/// <summary>
		/// Only this constructor sets Type to A2LType.CAN; the startLine constructor does not set
		/// Type itself.
		/// </summary>
		public A2LKWP_CAN() : base()
		{
			this.Type = A2LType.CAN;
		}

        internal A2LKWP_CAN(int startLine)
            : base(startLine)
        { }
        #endregion

        #region Methods

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                System.String prefix = getContextIndent(this, true);
                wr.WriteLine();
                // The six values are written in the same order parseParameterList reads them by
                // position, so reading back what was written depends on this order.
                writeValue(wr, prefix, null, this.Baudrate.ToString());
                writeValue(wr, prefix, null, this.SamplePoints.ToString());
                writeValue(wr, prefix, null, this.SampleCount.ToString());
                writeValue(wr, prefix, null, this.BTLCycles.ToString());
                writeValue(wr, prefix, null, this.SJWLength.ToString());
                writeValue(wr, prefix, null, this.SyncEdge.ToString());

                // An ADDRESS child, when the node holds one, goes between SyncEdge and the network
                // limits, with beginWrite called before its writeNode.
                var address = this.getNode<A2LKWP_ADDRESS>();
                if (address != null)
                {
                    address.beginWrite(wr);
                    address.writeNode(wr, major, minor, filteredNodes);
                }
                    
                if (this.NetworkLimits != null)
                {
                    // The keyword comes first, then WFT_MAX in decimal and XDL_MAX through toHex.
                    writeValue(wr, prefix, null, A2LC_NETWORK_LIMITS);
                    writeValue(wr, prefix, null, this.NetworkLimits.WFT_MAX.ToString());
                    writeValue(wr, prefix, null, toHex(this.NetworkLimits.XDL_MAX));
                }
                // Keyword and routine number are joined by a tab into one value; routine 3 gives
                // the keyword, a tab, then 3.
                writeValue(wr, prefix, null, String.Format("{0}\t{1}", A2LC_START_STOP, this.StartStopRoutineNo));


            }
            catch (Exception e)
            {
                throw new WriterException(this, System.String.Empty, e);
            }
            finally
            {
                // Runs after success or failure, so the base output always follows this node's
                // values, and on failure it runs before the WriterException leaves the method.
                base.writeNode(wr, major, minor, filteredNodes);
            }
            return;
        }

        internal override bool parseParameterList(A2LParser parser, ref List<System.String> parameterList, int startIndex)
        {
            int pos = startIndex;
            // Positions startIndex to startIndex+5 must hold the six numbers; a shorter list
            // throws from the List indexer. In an unchecked context the casts keep only the low
            // bits, so 300 read for a byte field stores 44.
            Baudrate = (uint)parameterList[pos++].parse2IntVal();
            SamplePoints = (byte)parameterList[pos++].parse2IntVal();
            SampleCount = (byte)parameterList[pos++].parse2IntVal();
            BTLCycles = (byte)parameterList[pos++].parse2IntVal();
            SJWLength = (byte)parameterList[pos++].parse2IntVal();
            SyncEdge = (byte)parameterList[pos++].parse2IntVal();
            // Each pass consumes one token; tokens that match neither keyword are skipped one at a
            // time. For "NETWORK_LIMITS 8 0xFF START_STOP 2" this sets WFT_MAX 8, XDL_MAX 255 if
            // parse2IntVal reads the hex, and routine 2.
            while (pos < parameterList.Count)
            {
                switch (parameterList[pos++])
                {
                    case A2LC_NETWORK_LIMITS:
                        {
                            // A repeated NETWORK_LIMITS keyword replaces the earlier limits object
                            // instead of merging into it.
                            NetworkLimits = new NETWORK_LIMITS();
                            NetworkLimits.WFT_MAX = (byte)parameterList[pos++].parse2IntVal();
                            NetworkLimits.XDL_MAX = (ushort)parameterList[pos++].parse2IntVal();
                        }
                        break;
                    case A2LC_START_STOP:
                        {
                            StartStopRoutineNo = (ushort)parameterList[pos++].parse2IntVal();
                        }
                        break;
                }
            }
            return true;
        }
        #endregion

        /// <summary>
        /// ExpandableObjectConverter lets a property grid open the two limits beneath the
        /// NetworkLimits entry.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class NETWORK_LIMITS
        {
            private byte wFT_MAX;
            [XmlAttribute()]
            public byte WFT_MAX
            {
                set { this.wFT_MAX = value; }
                get { return this.wFT_MAX; }
            }

            private ushort xDL_MAX;
            /// <summary>
            /// TCHexType matches the hex text writeNode produces for this value.
            /// </summary>
            [XmlAttribute()]
            [TypeConverter(typeof(TCHexType))]
            public ushort XDL_MAX
            {
                set { this.xDL_MAX = value; }
                get { return this.xDL_MAX; }
            }
        }
    }
}
