/*
 * Holds a CCP QP_BLOB: a DAQ list number followed by optional keyword and value pairs for length,
 * raster, CAN identifier and first PID. parseParameterList reads the number by position, then
 * walks the keyword pairs in whatever order they appear. writeNode emits the values in a fixed
 * order with the context indent and then hands off to the base writer. DAQListType records which
 * of the two CAN identifier keywords was seen, so the writer can choose that keyword again.
 */
using bravelia.ASAP2.XCP;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP
{
    /// <summary>
    /// Contains a CCP QP_BLOB definition.
    /// </summary>
    public sealed class A2LCCP_QP_BLOB : A2LCCP_NODE
    {
        ushort _DAQNo;
        ushort _length;
        byte _firstPid;
        byte _raster;
        uint _canId;
        /// <summary>
        /// Backs DAQListType, which decides which CAN id keyword, if any, is written.
        /// </summary>
        XCP_DAQ_LIST_CAN_TYPE _longIdent;

        public A2LCCP_QP_BLOB()
        {
            Type = A2LType.QP_BLOB;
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
                // Starts a new line before the indented values.
                wr.WriteLine();
                writeValue(wr, prefix, null, DAQNo.ToString());
                writeValue(wr, prefix, A2LC_LENGTH, Length.ToString());
                writeValue(wr, prefix, A2LC_RASTER, Raster.ToString());
                // Only VARIABLE and FIXED write a CAN id; with any other list type CANId is left
                // out of the output even if it is set.
                switch (DAQListType)
                {
                    case XCP_DAQ_LIST_CAN_TYPE.VARIABLE:
                        writeValue(wr, prefix, A2LC_CAN_ID_VARIABLE, toHex(CANId));
                        break;
                    case XCP_DAQ_LIST_CAN_TYPE.FIXED:
                        writeValue(wr, prefix, A2LC_CAN_ID_FIXED, toHex(CANId));
                        break;
                }
                // A zero FirstPID, which is also its declared default, is not written, so a block
                // parsed without FIRST_PID is written back without it.
                if (FirstPID > 0)
                {
                    writeValue(wr, prefix, A2LC_FIRST_PID, toHex(FirstPID));
                }
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // Placed in finally, so the base writer runs even while an exception from the
                // lines above is being rethrown.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LCCP_QP_BLOB"/> class.
        /// </summary>
        internal A2LCCP_QP_BLOB(int startLine) : base(startLine)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LCCP_QP_BLOB"/> class with deep copy.
        /// </summary>
        public A2LCCP_QP_BLOB(A2LCCP_QP_BLOB node, A2LNODE parent) : base((A2LCCP_NODE)node, parent)
        {
            // Copies each value field that this class parses and writes.
            DAQNo = node.DAQNo;
            Length = node.Length;
            FirstPID = node.FirstPID;
            Raster = node.Raster;
            CANId = node.CANId;
            DAQListType = node.DAQListType;
        }
         
        [Category("Data")]
        [XmlAttribute]
        public ushort DAQNo
        {
            get { return _DAQNo; }
            set { _DAQNo = value; }
        }
        
        [Category("Data")]
        [XmlAttribute]
        public ushort Length
        {
            get { return _length; }
            set { _length = value; }
        }
        
        [Category("Data")]
        [DefaultValue((byte)0)]
        [XmlAttribute]
        public byte FirstPID
        {
            get { return _firstPid; }
            set { _firstPid = value; }
        }
        
        [Category("Data")]
        [XmlAttribute]
        public byte Raster
        {
            get { return _raster; }
            set { _raster = value; }
        }

        [Category("Data")]
        [TypeConverter(typeof(TCHexType))]
        [XmlAttribute]
        public uint CANId
        {
            get { return _canId; }
            set { _canId = value; }
        }
        
        [Category("Data")]
        [XmlAttribute]
        public XCP_DAQ_LIST_CAN_TYPE DAQListType
        {
            get { return _longIdent; }
            set { _longIdent = value; }
        }
        
        /// <summary>
        /// Parses the specified parser.
        /// </summary>
        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // The first token is always the DAQ number; everything after it is read as keyword and
            // value pairs.
            DAQNo = (ushort)parameterList[i++].parse2IntVal();
            while (i < parameterList.Count)
            {
                // Tokens that match no keyword are skipped one at a time, and a later repeat of a
                // keyword overwrites the earlier value.
                switch (parameterList[i++])
                {
                    case A2LC_LENGTH:
                        Length = (ushort)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_RASTER:
                        Raster = Math.Min(
                            (byte)parameterList[i++].parse2IntVal(), (byte)255);
                        break;
                    case A2LC_CAN_ID_VARIABLE:
                        // Whichever CAN id keyword comes last sets both the list type and the id.
                        DAQListType = XCP_DAQ_LIST_CAN_TYPE.VARIABLE;
                        CANId = (uint)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_CAN_ID_FIXED:
                        DAQListType = XCP_DAQ_LIST_CAN_TYPE.FIXED;
                        CANId = (uint)parameterList[i++].parse2IntVal();
                        break;
                    case A2LC_FIRST_PID:
                        FirstPID = Math.Min((byte)parameterList[i++].parse2IntVal(), (byte)255);
                        break;
                }
            }
            return true;
        }
    }
}
