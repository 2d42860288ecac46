/*
 * Models one measurement entry of an ASAP2 (A2L) description: the measured value's data type,
 * resolution, accuracy, masks, layout and array dimensions, on top of the conversion-reference
 * data kept by the base class. Nodes come from the parser (the startLine constructor followed by
 * parseParameterList), from copying, or from expanding a typedef for an instance, which also
 * registers the node in the project's MeasDict. writeNode turns the node back into A2L text,
 * writing optional keywords only when they differ from their defaults. The helper methods work out
 * element count, byte offsets and memory size from DataType and MatrixDim, and find
 * characteristics and axis points that refer to this measurement. They also read and add preset
 * XCP/CCP DAQ events, which are stored as child nodes; buildDAQMeasurements expands these into one
 * DAQMeasurement per array element.
 */
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.XCP;
using bravelia.ASAP2.CCP;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Text;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public sealed class A2LMEASUREMENT : A2LCONVERSION_REF
    {
        DATA_TYPE mDataType;
        INDEX_MODE mLayout;
        int mResolution;
        double mAccuracy;
        /// <summary>
        /// A BitMask of all ones means no mask and an ErrorMask of 0 means none; writeNode and
        /// getDescriptionAndAnnotation test for exactly these values to decide whether to output
        /// them.
        /// </summary>
        ulong mBitMask, mErrorMask;
        bool mDiscrete, mReadWrite;
        /// <summary>
        /// Null means a scalar: getArraySize then returns 1, getAddressOffset returns 0, and no
        /// MATRIX_DIM is written.
        /// </summary>
        int[] mMatrixDim;
        ADDR_TYPE mAddrType;

        #region Constructor/destructor

        public A2LMEASUREMENT() : base()
        {
            mResolution = 1;
            // Every constructor seeds these two defaults so that a node with no RESOLUTION or
            // BIT_MASK data matches the values writeNode treats as unset.
            mBitMask = ulong.MaxValue;
            Type = A2LType.MEASUREMENT;
        }

        public A2LMEASUREMENT(A2LMEASUREMENT node, A2LNODE parent) : base(node, parent)
        {
            mResolution = 1;
            mBitMask = ulong.MaxValue;

            DataType = node.DataType;
            Layout = node.Layout;
            Resolution = node.Resolution;
            Accuracy = node.Accuracy;
            BitMask = node.BitMask;
            ErrorMask = node.ErrorMask;
            Discrete = node.Discrete;
            AddrType = node.AddrType;
            CalibAccess = node.CalibAccess;
            ReadWrite = node.ReadWrite;
            // The array is cloned so the copy and the source never share one dimension array that
            // either could change.
            if (node.MatrixDim != null)
                MatrixDim = (int[])node.MatrixDim.Clone();
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                // The positional values are written in the order parseParameterList reads them,
                // after the two entries it skips: description, data type, conversion, then
                // resolution and accuracy on one line. Changing this order breaks a round trip
                // through the parser.
                string offset = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, offset, true, null, escapeStr(Description));
                writeValue(wr, offset, null, DataType.ToString());
                writeValue(wr, offset, null, mConversion);
                writeValue(wr, offset, null, $"{Resolution} {toDec(Accuracy)}");
                writeBaseValues(wr, offset);

                if (Layout != INDEX_MODE.NotSet)
                    write(wr, offset, false, A2LC_Layout, Layout.ToString());
                // uint.MaxValue serves as the marker for an unset address, so no ECU_ADDRESS
                // keyword is written in that case.
                if (Address != uint.MaxValue)
                    write(wr, offset, false, A2LC_EcuAdr, toHex(Address));
                if (BitMask != ulong.MaxValue)
                    write(wr, offset, false, A2LC_BitMask, toHex(BitMask));
                if (ErrorMask != 0)
                    write(wr, offset, false, A2LC_ErrorMask, toHex(ErrorMask));
                if (Discrete)
                    write(wr, offset, false, null, A2LC_Discrete);
                if (ReadWrite)
                    write(wr, offset, false, null, A2LC_ReadWrite);
                if (MatrixDim != null)
                    writeMatrixDim(wr, major, minor, offset, MatrixDim);
                if (AddrType != ADDR_TYPE.DIRECT)
                    write(wr, offset, false, A2LC_ADDRESS_TYPE, AddrType.ToString());
            }
            catch (Exception ex)
            {
                // Any failure is wrapped with this node attached. The finally block still runs
                // base.writeNode, whether or not the writes above threw.
                throw new WriterException(this, string.Empty, ex);
            }
            finally { base.writeNode(wr, major, minor, filteredNodes); }
        }

        #endregion

        #region Create from A2lParser

        internal A2LMEASUREMENT(int startLine) : base(startLine)
        {
            mResolution = 1;
            mBitMask = ulong.MaxValue;
        }

        internal A2LMEASUREMENT(A2LMODULE module, A2LINSTANCE instance, A2LTYPEDEF_MEASUREMENT tdMeasurement) : base(module, instance, tdMeasurement)
        {
            mResolution = 1;
            mBitMask = ulong.MaxValue;

            DataType = tdMeasurement.DataType;
            Layout = tdMeasurement.Layout;
            Resolution = tdMeasurement.Resolution;
            Accuracy = tdMeasurement.Accuracy;
            BitMask = tdMeasurement.BitMask;
            ErrorMask = tdMeasurement.ErrorMask;
            Discrete = tdMeasurement.Discrete;
            AddrType = tdMeasurement.AddrType;
            if (tdMeasurement.MatrixDim != null)
                MatrixDim = (int[])tdMeasurement.MatrixDim.Clone();
            addFromInstance(module, A2LType.MEASUREMENT, tdMeasurement);
            // The indexer assignment replaces any entry already registered under the same Name, so
            // the most recent expansion wins.
            module.getParent<A2LPROJECT>().MeasDict[Name] = this;
        }

        #endregion

        #region Properties

        [Category("Data"), XmlAttribute]
        [ReadOnly(true)]
        public DATA_TYPE DataType
        {
            get { return mDataType; }
            set { mDataType = value; }
        }

        [Category("Data"), XmlAttribute]
        [DefaultValue(INDEX_MODE.NotSet)]
        public INDEX_MODE Layout
        {
            get { return mLayout; }
            set { mLayout = value; }
        }

        [Category("Data"), XmlAttribute]
        [DefaultValue(1)]
        public int Resolution
        {
            get { return mResolution; }
            set { mResolution = value; }
        }

        [Category("Data"), XmlAttribute, DefaultValue(0.0)]
        public double Accuracy
        {
            get { return mAccuracy; }
            set { mAccuracy = value; }
        }

        [Category("Data"), XmlAttribute, DefaultValue(typeof(ulong), "0xFFFFFFFFFFFFFFFF"), TypeConverter(typeof(TCHexType))]
        public ulong BitMask
        {
            get { return mBitMask; }
            set { mBitMask = value; }
        }

        [Category("Data"), XmlAttribute, DefaultValue(typeof(ulong), "0x0000000000000000"), TypeConverter(typeof(TCHexType))]
        public ulong ErrorMask
        {
            get { return mErrorMask; }
            set { mErrorMask = value; }
        }

        [Category("Data"), XmlAttribute, DefaultValue(false)]
        public bool Discrete
        {
            get { return mDiscrete; }
            set { mDiscrete = value; }
        }

        [Category("Data"), XmlAttribute, DefaultValue(false)]
        public bool ReadWrite
        {
            get { return mReadWrite; }
            set { mReadWrite = value; }
        }

        [Category("Data")]
        public int[] MatrixDim
        {
            get { return mMatrixDim; }
            set { mMatrixDim = value; }
        }
        [Category("Data"), XmlAttribute, DefaultValue(ADDR_TYPE.DIRECT)]
        public ADDR_TYPE AddrType
        {
            get { return mAddrType; }
            set { mAddrType = value; }
        }

        #endregion

        #region Methods

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);

            // The two entries after startIndex are skipped here, and the fixed positional fields
            // follow in a set order.
            int i = startIndex + 2;  //Define member

            DataType = parameterList[i++].parseEnum<DATA_TYPE>(parser, this);
            mConversion = parameterList[i++];
            Resolution = (int)parameterList[i++].parse2IntVal();
            Accuracy = parameterList[i++].parse2DoubleVal();
            double min = parameterList[i++].parse2DoubleVal();
            double max = parameterList[i++].parse2DoubleVal();
            // The limits are ordered whatever order the file gives them in. For example, min 100
            // and max -5 give LowerLimit -5 and UpperLimit 100.
            LowerLimit = Math.Min(min, max);
            UpperLimit = Math.Max(min, max);
            
            int arraySize = 0;
            // Each case advances i past its keyword and then past each argument it reads. A token
            // that matches no case advances i by one only.
            while (i < parameterList.Count)
            {
                switch (parameterList[i++])
                {
                    case A2LC_Format: mFormat = parameterList[i++]; break;
                    case A2LC_PhysUnit: mPhysUnit = parameterList[i++]; break;
                    case A2LC_ByteOrder: mByteOrder = parameterList[i++].parseEnum<BYTEORDER_TYPE>(parser, this, true); break;
                    case A2LC_Layout: Layout = parameterList[i++].parseEnum<INDEX_MODE>(parser, this); break;
                    case A2LC_MaxRefresh: 
                        MaxRefreshUnit = (ScalingUnits)parameterList[i++].parse2IntVal(); 
                        MaxRefreshRate = (int)parameterList[i++].parse2IntVal(); 
                        break;
                    case A2LC_SymbolLink: 
                        SymbolLink = parameterList[i++]; 
                        SymbolOffset = (int)parameterList[i++].parse2IntVal(); 
                        break;
                    case A2LC_ModelLink: ModelLink = parameterList[i++]; break;
                    case A2LC_EcuAdr: Address = (uint)parameterList[i++].parse2IntVal(); break;
                    case A2LC_EcuAdrExt: AddressExtension = (int)parameterList[i++].parse2IntVal(); break;
                    case A2LC_BitMask: BitMask = (ulong)parameterList[i++].parse2IntVal(); break;
                    case A2LC_ErrorMask: ErrorMask = (ulong)parameterList[i++].parse2IntVal(); break;
                    case A2LC_CalAccess: CalibAccess = parameterList[i++].parseEnum<CALIBRATION_ACCESS>(parser, this); break;
                    // DISCRETE and READ_WRITE are flags with no argument, so their cases consume
                    // only the keyword itself.
                    case A2LC_Discrete: Discrete = true; break;
                    case A2LC_ReadWrite: ReadWrite = true; break;
                    case A2LC_DisplayId: mDisplayName = parameterList[i++]; break;
                    case A2LC_RefMemSeg: mMemorySegmentRef = parameterList[i++]; break;
                    case "ARRAY_SIZE": arraySize = (int)parameterList[i++].parse2IntVal(); break;
                    case A2LC_MatrixDim: MatrixDim = A2LParser.parseIntArray(ref i, ref parameterList); break;
                    case A2LC_ADDRESS_TYPE: AddrType = parameterList[i++].parseEnum<ADDR_TYPE>(parser, this); break;
                }
            }
            // ARRAY_SIZE is applied after the loop, so MATRIX_DIM takes precedence wherever it
            // appears in the list. For example, ARRAY_SIZE 8 with no MATRIX_DIM gives {8, 1, 1},
            // while ARRAY_SIZE 1 leaves the measurement scalar.
            if(arraySize > 1 && MatrixDim == null)
            {
                MatrixDim = new int[] { arraySize, 1, 1 };
            }
            return true;
        }

        /// <summary>
        /// Returns the product of all dimensions, or 1 for a scalar. For example, {4, 3, 1} gives
        /// 12, and any dimension of 0 gives 0.
        /// </summary>
        public int getArraySize()
        {
            int arraySize = 1;
            if (MatrixDim != null)
            {
                foreach (int dim in MatrixDim)
                    arraySize *= dim;
            }
            return arraySize;
        }

        /// <summary>
        /// Computes a row-major byte offset that uses the first dimension as the row length. For
        /// example, with an element size of 2, MatrixDim {4, 3}, x = 1 and y = 2, the result is 2 *
        /// (2 * 4 + 1) = 18. A scalar returns 0 for any x and y.
        /// </summary>
        public uint getAddressOffset(int x, int y)
        {
            if (MatrixDim == null)
                return 0;

            int refSize = MatrixDim[0];
            return (uint)(DataType.getSizeInByte() * (y * refSize + x));
        }

        /// <summary>
        /// Scans every entry of the project's CharDict and matches by reference: axis points whose
        /// RefMeasurement is this node, and characteristics that use this node either as their
        /// comparison quantity or in any of their axis descriptions.
        /// </summary>
        public override IEnumerable<A2LNODE> getRefNodes()
        {
            var p = getParent<A2LPROJECT>();
            var charList = new List<A2LNODE>();

            foreach (var ch in p.CharDict.Values)
            {
                if (ch is A2LAXIS_PTS ap)
                {
                    if (ap.RefMeasurement != this)
                        continue;
                    charList.Add(ap);
                }
                else if (ch is A2LCHARACTERISTIC c)
                {
                    if (c.RefComparisonQuantity == this)
                    {
                        charList.Add(c);
                    }
                    else
                    {
                        var axisDescrList = c.getNodeList<A2LAXIS_DESCR>();
                        foreach (var axisDescr in axisDescrList)
                        {
                            if (axisDescr.RefMeasurement != this)
                                continue;
                            charList.Add(ch);
                            // The break stops the search after the first matching axis
                            // description, so a characteristic with several axes referring to this
                            // measurement is added only once.
                            break;
                        }
                    }
                }
            }
            return charList;
        }

        public string toStringValue(double value, ValueObjectFormat format)
        {
            return toStringValue(value, format, DataType, true);
        }

        /// <summary>
        /// Element size times element count. For example, with a 4-byte type and MatrixDim {4, 3,
        /// 1}, the result is 48 bytes.
        /// </summary>
        public override int getMemorySize()
        {
            return DataType.getSizeInByte() * getArraySize();
        }

        /// <summary>
        /// Preset events are looked up once per measurement and the same array is passed to each of
        /// its elements. For example, MatrixDim {4, 3, 1} yields 12 entries with indices 0 to 11.
        /// With the default None type, getPresetDAQEvents returns null.
        /// </summary>
        public static IList<DAQMeasurement> buildDAQMeasurements(IEnumerable<A2LMEASUREMENT> measurements, DAQEventType eventType = DAQEventType.None)
        {
            var list = new List<DAQMeasurement>();
            foreach (var meas in measurements)
            {
                var arraySize = meas.getArraySize();
                var events = meas.getPresetDAQEvents(eventType);
                for (int i = 0; i < arraySize; i++)
                {
                    list.Add(new DAQMeasurement(meas, i, events));
                }
            }
            return list;
        }

        /// <summary>
        /// Returns the first preset event, or ushort.MaxValue as the "none" value, which
        /// getDescriptionAndAnnotation tests against.
        /// </summary>
        public ushort getPresetDAQEvent(DAQEventType eventType)
        {
            var allEvents = getPresetDAQEvents(eventType);
            return allEvents == null || (allEvents != null && allEvents.Length < 1) ? ushort.MaxValue : allEvents[0];
        }

        /// <summary>
        /// An empty event or raster array is reported as null, so callers only need to check for
        /// null. Event types other than XCP and CCP always give null.
        /// </summary>
        public ushort[] getPresetDAQEvents(DAQEventType eventType)
        {
            switch(eventType)
            {
                case DAQEventType.XCP:
                    var evt = getNode<A2LXCP_DAQ_EVENT>(true);
                    if (evt != null && evt.Events?.Length > 0)
                        return evt.Events;
                    break;
                case DAQEventType.CCP:
                    var blob = getNode<A2LCCP_KP_BLOB>(false);
                    if (blob != null && blob.Rasters?.Length > 0)
                        return blob.Rasters;
                    break;
            }
            return null;
        }

        /// <summary>
        /// Event arrays are never edited in place. The current values are copied into a list, the
        /// new event is inserted, and the whole array is replaced. For example, with {1, 2} and
        /// index 1 the result is {1, evt, 2}; an index of -1, or one that is at or beyond the
        /// count, appends the event.
        /// </summary>
        public void addPresetDAQEvent(DAQEventType eventType, ushort evt, int index = -1)
        {
            List<ushort> events;
            switch (eventType)
            {
                case DAQEventType.XCP:
                    var xcpEvent = getNode<A2LXCP_DAQ_EVENT>(true);
                    // If the event list is missing, it is created under an IF_DATA named XCP. An
                    // existing IF_DATA with that name is reused, and one is added to this node
                    // only if none exists.
                    if (xcpEvent == null)
                    {
                        xcpEvent = new A2LXCP_DAQ_EVENT() { Name = A2LC_FIXED_EVENT_LIST };
                        var ifData = getNodeList<A2LIF_DATA>(false).Find(d => d.Name == A2LC_XCP);
                        if (ifData == null)
                        {
                            ifData = new A2LIF_DATA() { Name = A2LC_XCP };
                            addChild(ifData, true);
                        }
                        ifData.addChild(xcpEvent, true);
                    }
                    events = xcpEvent.Events != null ? new List<ushort>(xcpEvent.Events) : new List<ushort>();
                    if (index > -1 && events.Count > index)
                        events.Insert(index, evt);
                    else
                        events.Add(evt);
                    xcpEvent.Events = events.ToArray();
                    break;
                case DAQEventType.CCP:
                    var kpBlob = getNode<A2LCCP_KP_BLOB>(false);
                    if (kpBlob == null)
                    {
                        // The new blob takes the address, extension and memory size as they are at
                        // this moment. Later changes to Address or MatrixDim do not update an
                        // existing blob.
                        kpBlob = new A2LCCP_KP_BLOB(this, -1, -1, A2LType.KP_BLOB)
                        {
                            AddressExt = (ushort)AddressExtension,
                            Address = Address,
                            Size = (uint)getMemorySize(),
                        };
                        addChild(kpBlob, true);
                    }
                    events = kpBlob.Rasters != null ? new List<ushort>(kpBlob.Rasters) : new List<ushort>();
                    if (index > -1 && events.Count > index)
                        events.Insert(index, evt);
                    else
                        events.Add(evt);
                    kpBlob.Rasters = events.ToArray();
                    break;
                default:
                    // Only XCP and CCP can hold preset events; every other type throws.
                    throw new NotSupportedException(eventType.ToString());
            }
        }

        public override string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            var txt = new StringBuilder();
            try
            {
                addMaxText(txt, Description);

                // Builds tab-aligned lines: the address in hex always, the bitmask and error mask
                // only when they differ from their defaults, and the limits followed by the unit,
                // or by nothing if the unit is null.
                var unit = string.IsNullOrEmpty(Unit) ? string.Empty : Unit;
                txt.Append($"\n\nAddress:\t\t0x{Address:X}\n");
                txt.Append($"Data type:\t{DataType}\n");
                if (BitMask != ulong.MaxValue)
                {
                    txt.Append($"Bitmask:\t\t0x{BitMask:X}\n");
                }
                if (ErrorMask > 0)
                    txt.Append($"Errormask:\t{ErrorMask:X}\n");

                txt.Append($"Limits:\t\t{LowerLimit}..{UpperLimit} {unit}\n");
                if (A2LCOMPU_METHOD.mDefaultCompuMethod != RefCompuMethod && A2LCOMPU_METHOD.mDefaultCompuMethod != RefCompuMethod)
                    txt.Append($"Conversion:\t{mConversion}\n");

                // The dimension text is built as, for example, "4x3x"; the trailing x is then
                // replaced by a newline, giving "4x3\n".
                if (MatrixDim != null)
                {
                    txt.Append($"Dimensions:\t");
                    foreach (int dim in MatrixDim)
                        txt.Append($"{dim}x");
                    txt.Replace('x', '\n', txt.Length - 1, 1);
                }
                var evtXCP = getPresetDAQEvent(DAQEventType.XCP);
                if (evtXCP < ushort.MaxValue)
                    txt.Append($"XCP Preset Event:\t{evtXCP}");
                // The CCP line gets a leading newline only when an XCP line was written before it,
                // so the two lines never run together.
                var evtCCP = getPresetDAQEvent(DAQEventType.CCP);
                if (evtCCP < ushort.MaxValue)
                    txt.Append($"{(evtXCP < ushort.MaxValue ? "\n" : string.Empty)}CCP Preset Event:\t{evtCCP}");
            }
            catch
            {
            }
            // If an exception is thrown while the text is built, whatever text exists so far is
            // still passed to the base method.
            return base.getDescriptionAndAnnotation(txt.ToString(), addUserObjects, maxLines);
        }

        #endregion
    }
}
