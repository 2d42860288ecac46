/*
 * Holds a KWP SOURCE entry: a name, a CSE unit, a rate and an optional QP_BLOB of acquisition
 * parameters. parseParameterList reads the first three values by position and, when the next token
 * is the QP_BLOB keyword, fills a QP_BLOB in one of two layouts. The layout depends on whether the
 * token after the keyword parses to a physical layer above zero. writeNode writes the same fields
 * back, picks the layout by the same test, and then hands over to the base writer. QP_BLOB holds
 * the fields of both layouts, so a blob filled by either one leaves the other layout's own fields
 * at zero.
 */
namespace bravelia.ASAP2.KWP
{
	using System;

	using System.Collections.Generic;
	using System.IO;
	using System.ComponentModel;
	using System.Xml.Serialization;
	using bravelia.Helpers;
	using bravelia.ASAP2.Helpers;

	public sealed class A2LKWP_SOURCE : A2LKWP_NODE
	{
        #region Properties

        #region NameLong

        /// <summary>
        /// writeNode passes this through escapeStr and wraps the result in double quotes.
        /// </summary>
        private string name_long;
		[Category("Data"),
		XmlAttribute()]
		public string NameLong
		{
			get { return this.name_long; }
			set { this.name_long = value; }
		}
        #endregion

        #region CSEUnit

        private short cSE;
		[Category("Data"),
		XmlAttribute()]
		public short CSEUnit
		{
			get { return this.cSE; }
			set { this.cSE = value; }
		}
        #endregion

        #region Rate

        /// <summary>
        /// Starts at -1, so a node built with the public constructor writes -1 until a rate is
        /// parsed or assigned.
        /// </summary>
        private Int32 rate = -1;
		[Category("Data"),
		XmlAttribute()]
		public Int32 Rate
		{
			get { return this.rate; }
			set { this.rate = value; }
		}
        #endregion

        #region QPBlob

        /// <summary>
        /// Null unless a QP_BLOB keyword is parsed or a value is assigned; writeNode writes the
        /// blob only when it is present.
        /// </summary>
        private QP_BLOB qp_blob;
		[Category("Data")]
		public QP_BLOB QPBlob
		{
			get { return this.qp_blob; }
			set { this.qp_blob = value; }
        }
        #endregion

        #endregion

        #region Constructors

		/// <summary>
		/// Only this constructor sets Type to A2LType.SOURCE.
		/// </summary>
		public A2LKWP_SOURCE() : base()
		{
			this.Type = A2LType.SOURCE;
		}

        internal A2LKWP_SOURCE(int startLine)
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
				writeValue(wr, prefix, null , "\"" + escapeStr(this.NameLong) + "\"");
                writeValue(wr, prefix, null, this.CSEUnit.ToString());
                writeValue(wr, prefix, null, this.Rate.ToString());
				if (this.QPBlob != null)
				{
                    writeValue(wr, prefix, null, A2LC_QP_BLOB);
					// As in parseParameterList, a physical layer above zero writes the seven values
					// starting with PhysicalLayer; otherwise the five starting with NoOfSamplings.
					switch (this.QPBlob.PhysicalLayer > 0 ? KWP_VERSION.VDA_1996 : KWP_VERSION.NotSet)
					{
                        // Five values: MaxSamplingRate appears only in this layout, and
                        // BlockModeID is written through toHex in both layouts.
                        case KWP_VERSION.NotSet:
                            {
                                writeValue(wr, prefix, null, this.QPBlob.NoOfSamplings.ToString());
                                writeValue(wr, prefix, null, this.QPBlob.MeasuremntMode.ToString());
                                writeValue(wr, prefix, null, toHex(this.QPBlob.BlockModeID));
                                writeValue(wr, prefix, null, this.QPBlob.MaxSamplingRate.ToString());
                                writeValue(wr, prefix, null, this.QPBlob.MaxNoOfSignals.ToString());
                            }
                            break;
                        // Seven values led by PhysicalLayer: MaxNoOfBytes, CANId and Discriminator
                        // appear only in this layout.
                        case KWP_VERSION.VDA_1996:
                            {
                                writeValue(wr, prefix, null, this.QPBlob.PhysicalLayer.ToString());
                                writeValue(wr, prefix, null, this.QPBlob.MeasuremntMode.ToString());
                                writeValue(wr, prefix, null, toHex(this.QPBlob.BlockModeID));
                                writeValue(wr, prefix, null, this.QPBlob.MaxNoOfSignals.ToString());
                                writeValue(wr, prefix, null, this.QPBlob.MaxNoOfBytes.ToString());
                                writeValue(wr, prefix, null, this.QPBlob.CANId.ToString());
                                writeValue(wr, prefix, null, this.QPBlob.Discriminator.ToString());
                            }
                            break;
                    }
				}
			}
			catch (Exception e)
			{
				// Any failure is rethrown as a WriterException carrying this node.
				throw new WriterException(this, System.String.Empty, e);
			}
			finally
			{
				// The base writer runs after success or failure, following whatever part of the
				// entry was written.
				base.writeNode(wr, major, minor, filteredNodes);
			}
			return ;
		}

        internal override bool parseParameterList(A2LParser parser, ref List<System.String> parameterList, int startIndex)
		{
            int pos = startIndex;
            // Three tokens must follow startIndex; the name is stored exactly as the token
            // arrives.
            this.NameLong = parameterList[pos++];
            this.CSEUnit = (Int16)parameterList[pos++].parse2IntVal();
            this.Rate = (Int32)parameterList[pos++].parse2IntVal();
            // The token after Rate is consumed whether or not it is QP_BLOB; any other token, and
            // any token after the blob values, is ignored.
            if (pos < parameterList.Count)
            {
                String value;
                value = parameterList[pos++];
                if (A2LC_QP_BLOB == value)
                {
                    this.QPBlob = new QP_BLOB();
                    value = parameterList[pos++];
                    // '+' is turned into '_' before the enum lookup, so a token written as "X+Y"
                    // is looked up as "X_Y".
                    string v_layer = value.Replace('+', '_');
                    this.QPBlob.PhysicalLayer = v_layer.parseEnum<KWP_PHYSICAL_LAYER>(parser, this);
                    // A layer above zero selects the seven-value layout, with six further values
                    // read after the layer token.
                    if (this.QPBlob.PhysicalLayer > 0)
                    {
                        this.QPBlob.MeasuremntMode = parameterList[pos++].parseEnum<KWP_MEASUREMENT_MODE>(parser, this);
                        this.QPBlob.BlockModeID = (ushort)parameterList[pos++].parse2IntVal();
                        this.QPBlob.MaxNoOfSignals = (ushort)parameterList[pos++].parse2IntVal();
                        this.QPBlob.MaxNoOfBytes = (ushort)parameterList[pos++].parse2IntVal();
                        this.QPBlob.CANId = (uint)parameterList[pos++].parse2IntVal();
                        this.QPBlob.Discriminator = (ushort)parameterList[pos++].parse2IntVal();
                    }
                    else
                    {     
                        // The same token that failed to give a layer above zero is read again as
                        // NoOfSamplings, so this layout takes five tokens in all.
                        this.QPBlob.NoOfSamplings = (ushort)value.parse2IntVal();
                        this.QPBlob.MeasuremntMode = parameterList[pos++].parseEnum<KWP_MEASUREMENT_MODE>(parser, this);
                        this.QPBlob.BlockModeID = (ushort)parameterList[pos++].parse2IntVal();
                        this.QPBlob.MaxSamplingRate = (ushort)parameterList[pos++].parse2IntVal();
                        this.QPBlob.MaxNoOfSignals = (ushort)parameterList[pos++].parse2IntVal();
                    }
                }
            }
            // Returns true on every path that does not throw.
            return true;                
		}
        #endregion

        /// <summary>
        /// ExpandableObjectConverter lets a property grid open the blob's fields beneath QPBlob.
        /// </summary>
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public sealed class QP_BLOB
        {
            #region Properties

            #region PhysicalLayer
            private KWP_PHYSICAL_LAYER physical_layer;
            [XmlAttribute()]
            public KWP_PHYSICAL_LAYER PhysicalLayer
            {
                set { this.physical_layer = value; }
                get { return this.physical_layer; }
            }
            #endregion

            #region NoOfSampls
            private UInt16 no_of_sampl;
            [XmlAttribute()]
            public UInt16 NoOfSamplings
            {
                set { this.no_of_sampl = value; }
                get { return this.no_of_sampl; }
            }
            #endregion

            #region MeasuremntMode
            private KWP_MEASUREMENT_MODE measurment_mode;
            [XmlAttribute()]
            public KWP_MEASUREMENT_MODE MeasuremntMode
            {
                set { this.measurment_mode = value; }
                get { return this.measurment_mode; }
            }
            #endregion

            #region BlockModeID
            private UInt16 block_modeid;
            [XmlAttribute()]
            [TypeConverter(typeof(TCHexType))]
            public UInt16 BlockModeID
            {
                set { this.block_modeid = value; }
                get { return this.block_modeid; }
            }
            #endregion

            #region MaxSamplingRate
            private UInt16 m_samp_rate;
            [XmlAttribute()]
            public UInt16 MaxSamplingRate
            {
                set { this.m_samp_rate = value; }
                get { return this.m_samp_rate; }
            }
            #endregion

            #region MaxNoOfSignals
            private UInt16 m_sig_no;
            [XmlAttribute()]
            public UInt16 MaxNoOfSignals
            {
                set { this.m_sig_no = value; }
                get { return this.m_sig_no; }
            }
            #endregion

            #region MaxNoOfBytes
            private UInt16 m_no_of_b;
            /// <summary>
            /// MaxNoOfBytes
            /// </summary>
            [XmlAttribute()]
            public UInt16 MaxNoOfBytes
            {
                set { this.m_no_of_b = value; }
                get { return this.m_no_of_b; }
            }
            #endregion

            #region CANID
            /// <summary>
            /// TCHexType shows CANId in hex in converters that use it.
            /// </summary>
            private UInt32 canID;
            [XmlAttribute()]
            [TypeConverter(typeof(TCHexType))]
            public UInt32 CANId
            {
                set { this.canID = value; }
                get { return this.canID; }
            }
            #endregion

            #region Discriminator
            private UInt16 discrim;
            [XmlAttribute()]
            public UInt16 Discriminator
            {
                set { this.discrim = value; }
                get { return this.discrim; }
            }
            #endregion

            #endregion
        }    
	}
}
