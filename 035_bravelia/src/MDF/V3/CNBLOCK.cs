/*
 * Reads and writes one channel block of an MDF version 3 file: fixed fields giving the channel's
 * byte and bit offset, bit count and data type, plus links to CC, CE, CD and text blocks. The
 * reading constructor parses the fixed part, then seeks to each nonzero link and builds the linked
 * blocks, so it leaves the reader wherever the last linked block ended. The other constructor
 * builds a channel in memory for writing. writeBlock writes the linked blocks after a reserved
 * gap, then goes back and fills in the fixed part with their positions. getReadPosition gives the
 * byte start of a record.
 */
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V3
{
    public sealed class CNBLOCK : BLOCKBASE, ICNBLOCK
    {
        /// <summary>
        /// Values are the implicit ordinals 0 to 16 in declared order, matched against the 16-bit
        /// data type code read from and written to the file, so reordering or inserting members
        /// changes the file format. F_FLOAT, G_FLOAT and D_FLOAT have no mapping in toSignalType,
        /// so reading a block that uses them throws.
        /// </summary>
        private enum DataType
        {
            UINT,
            SINT,
            FLOAT,
            DOUBLE,
            F_FLOAT,
            G_FLOAT,
            D_FLOAT,
            STRING,
            BYTE_ARRAY,
            UINT_BigEndian,
            SINT_BigEndian,
            FLOAT_BigEndian,
            DOUBLE_BigEndian,
            UINT_LittleEndian,
            SINT_LittleEndian,
            FLOAT_LittleEndian,
            DOUBLE_LittleEndian
        }

        /// <summary>
        /// Absolute file positions of linked blocks, with 0 meaning no link. The reader fills them
        /// from the file, and writeBlock replaces them with the positions of the blocks it writes.
        /// </summary>
        private uint ccBlockLink;
        private uint ceBlockLink;
        private uint cdBlockLink;
        private uint commentLink;
        private uint longNameLink;
        private uint displayNameLink;
        /// <summary>
        /// Position of the following sibling channel block, 0 when there is none.
        /// </summary>
        internal uint nextBlockLink;
        private string name;
        private readonly string description;
        private ushort bitOffset;
        private uint noOfBits;
        private readonly ChannelType channelType;
        private readonly SignalType signalType;
        private uint addOffset;
        /// <summary>
        /// NaN until a range is read or set. writeBlock writes the range flag as 1 only when both
        /// limits are numbers.
        /// </summary>
        private double minRaw;
        private double maxRaw;
        private double rate;
        private string comment;
        private string longName;
        private string displayName;
        private readonly ICGBLOCK cgBlock;
        private readonly ICCBLOCK ccBlock;
        private readonly IMDFBlock ceBlock;
        private readonly IMDFBlock cdBlock;
        private readonly IList<ICNBLOCK> cnBlocks;
        private ulong bitmaskCache;

        /// <summary>
        /// Expects br at the block's start. byteOrder only resolves data type codes that carry no
        /// byte order of their own. encoding goes to the CC and text blocks, while name and
        /// description are decoded with MDFReader.encodingFoundInIDBLOCK.
        /// </summary>
        internal CNBLOCK(ICGBLOCK cgBlock, BinaryReader br, BYTEORDER_TYPE byteOrder, System.Text.Encoding encoding)
        {
            this.minRaw = double.NaN;
            this.maxRaw = double.NaN;
            this.comment = string.Empty;
            this.longName = string.Empty;
            this.displayName = string.Empty;
            this.cgBlock = cgBlock;
            // Kept so the bytes consumed can later be compared with BlockSize to tell which
            // optional trailing fields are present.
            long position = br.BaseStream.Position;
            this.readData(br);
            this.nextBlockLink = br.ReadUInt32();
            this.ccBlockLink = br.ReadUInt32();
            this.ceBlockLink = br.ReadUInt32();
            this.cdBlockLink = br.ReadUInt32();
            this.commentLink = br.ReadUInt32();
            ushort num = br.ReadUInt16();
            // Codes other than 0 and 1 match no case and leave channelType at the enum's default
            // value.
            switch (num)
            {
                case 0:
                    this.channelType = ChannelType.Data;
                    break;

                case 1:
                    this.channelType = ChannelType.Master;
                    break;
            }
            // Fixed 32-byte name and 128-byte description fields, the same widths writeBlock pads
            // to.
            byte[] nameBytes = new byte[32];
            br.Read(nameBytes, 0, nameBytes.Length);
            this.Name = Common.getEncodedString(nameBytes, MDFReader.encodingFoundInIDBLOCK);
            byte[] descriptionBytes = new byte[128];
            br.Read(descriptionBytes, 0, descriptionBytes.Length);
            this.description = Common.getEncodedString(descriptionBytes, MDFReader.encodingFoundInIDBLOCK);
            this.BitOffset = br.ReadUInt16();
            this.NoOfBits = (uint)br.ReadUInt16();
            // An unsupported code makes toSignalType throw NotSupportedException, so the whole
            // block fails to load.
            this.signalType = CNBLOCK.toSignalType((DataType)br.ReadUInt16(), byteOrder);
            // A nonzero range flag means the two doubles hold raw limits. Otherwise they are
            // skipped by advancing 16 bytes (two doubles), and MinRaw and MaxRaw stay NaN.
            if (br.ReadUInt16() > 0)
            {
                this.MinRaw = br.ReadDouble();
                this.MaxRaw = br.ReadDouble();
            }
            else
            {
                br.BaseStream.Position += 16L;
            }
            this.Rate = br.ReadDouble();
            // The long name link, display name link and additional byte offset are read only while
            // the bytes consumed since the block start are fewer than BlockSize. A shorter block
            // therefore leaves them at 0.
            if (br.BaseStream.Position - position < BlockSize)
            {
                this.longNameLink = br.ReadUInt32();
            }
            if (br.BaseStream.Position - position < BlockSize)
            {
                this.displayNameLink = br.ReadUInt32();
            }
            if (br.BaseStream.Position - position < BlockSize)
            {
                this.AddOffset = (uint)br.ReadUInt16();
            }
            // Each nonzero link is followed by seeking to that absolute position. The reader is
            // not moved back to this block afterwards.
            if (this.ccBlockLink > 0U)
            {
                br.BaseStream.Position = (long)((ulong)this.ccBlockLink);
                this.ccBlock = new CCBLOCK(br, encoding);
            }
            if (this.ceBlockLink > 0U)
            {
                br.BaseStream.Position = (long)((ulong)this.ceBlockLink);
                this.ceBlock = new CEBLOCK(br);
            }
            if (this.cdBlockLink > 0U)
            {
                br.BaseStream.Position = (long)((ulong)this.cdBlockLink);
                this.cdBlock = new CDBLOCK(br);
            }
            // TXBLOCK receives each link value as it is, zero included, and its Text becomes the
            // property value.
            this.Comment = new TXBLOCK(br, (long)((ulong)this.commentLink), encoding).Text;
            this.LongName = new TXBLOCK(br, (long)((ulong)this.longNameLink), encoding).Text;
            this.DisplayName = new TXBLOCK(br, (long)((ulong)this.displayNameLink), encoding).Text;
        }

        /// <summary>
        /// Builds a channel for writing with block size 228; the fields writeBlock emits after
        /// base.writeBlock total 224 bytes of that. CGBlock and the CE and CD blocks stay null,
        /// MinRaw and MaxRaw stay NaN, and Rate stays 0.
        /// </summary>
        internal CNBLOCK(SignalType signalType, ChannelType channelType, string name, string description, uint bitOffset, uint addOffset, uint noOfBits, ICCBLOCK ccBlock, string comment = "", string longName = "", string displayName = "") : base("CN", 228)
        {
            this.minRaw = double.NaN;
            this.maxRaw = double.NaN;
            this.comment = string.Empty;
            this.longName = string.Empty;
            this.displayName = string.Empty;
            this.signalType = signalType;
            switch (channelType)
            {
                case ChannelType.Data:
                case ChannelType.Master:
                    this.channelType = channelType;
                    this.Name = name;
                    this.description = description;
                    this.NoOfBits = noOfBits;
                    // Whole bytes of bitOffset move into AddOffset and the remaining 0 to 7 bits
                    // stay in BitOffset. For example, bitOffset 19 with addOffset 2 gives
                    // AddOffset 2 + 19 / 8 = 4 and BitOffset 19 % 8 = 3. Both casts to ushort wrap
                    // values above 65535.
                    this.AddOffset = (ushort)(addOffset + bitOffset / 8U);
                    this.BitOffset = (ushort)(bitOffset % 8U);
                    this.ccBlock = ccBlock;
                    this.Comment = comment;
                    this.LongName = longName;
                    this.DisplayName = displayName;
                    return;

                default:
                    // Only Data and Master have a code in this format; any other channel type
                    // throws.
                    throw new NotSupportedException(string.Format("{0} is not supported for MDFv3", channelType));
            }
        }

        [Category("Data")]
        public override string Name
        {
            get
            {
                return this.name;
            }
            protected set
            {
                this.name = value;
            }
        }

        /// <summary>
        /// Empty without a CC block. Otherwise it is read from the concrete CCBLOCK, so any other
        /// ICCBLOCK implementation makes the cast throw InvalidCastException.
        /// </summary>
        [Category("Data")]
        public string Unit
        {
            get
            {
                if (this.CCBlock == null)
                {
                    return string.Empty;
                }
                return ((CCBLOCK)this.CCBlock).Unit;
            }
        }

        [Category("Data")]
        public string Description
        {
            get
            {
                return this.description;
            }
        }

        [Category("Data"), DisplayName("Bit offset")]
        public ushort BitOffset
        {
            get
            {
                return this.bitOffset;
            }
            internal set
            {
                this.bitOffset = value;
            }
        }

        [ReadOnly(true), Category("Data"), DisplayName("Number of Bits")]
        public uint NoOfBits
        {
            get
            {
                return this.noOfBits;
            }
            set
            {
                this.noOfBits = value;
            }
        }

        [Category("Data"), DisplayName("Type")]
        public ChannelType ChannelType
        {
            get
            {
                return this.channelType;
            }
        }

        /// <summary>
        /// Always Time for these channels.
        /// </summary>
        [Browsable(false)]
        public SyncType SyncType
        {
            get
            {
                return SyncType.Time;
            }
        }

        [Category("Data"), DisplayName("Signal type")]
        public SignalType SignalType
        {
            get
            {
                return this.signalType;
            }
        }

        [Category("Data"), DisplayName("Additional byte offset")]
        public uint AddOffset
        {
            get
            {
                return this.addOffset;
            }
            internal set
            {
                this.addOffset = value;
            }
        }

        [ReadOnly(true), DefaultValue(double.NaN), Category("Data.Limit")]
        public double MinRaw
        {
            get
            {
                return this.minRaw;
            }
            set
            {
                this.minRaw = value;
            }
        }

        [ReadOnly(true), DefaultValue(double.NaN), Category("Data.Limit")]
        public double MaxRaw
        {
            get
            {
                return this.maxRaw;
            }
            set
            {
                this.maxRaw = value;
            }
        }

        /// <summary>
        /// NaN without a CC block. This limit comes from the CC block, not from MinRaw.
        /// </summary>
        [ReadOnly(true), DefaultValue(double.NaN), Category("Data.Limit")]
        public double Min
        {
            get
            {
                if (this.CCBlock == null)
                {
                    return double.NaN;
                }
                return ((CCBLOCK)this.CCBlock).Min;
            }
        }

        [ReadOnly(true), DefaultValue(double.NaN), Category("Data.Limit")]
        public double Max
        {
            get
            {
                if (this.CCBlock == null)
                {
                    return double.NaN;
                }
                return ((CCBLOCK)this.CCBlock).Max;
            }
        }

        /// <summary>
        /// Same value as Min; no separate extended limit is kept.
        /// </summary>
        [ReadOnly(true), DefaultValue(double.NaN), Category("Data.Limit")]
        public double MinEx
        {
            get
            {
                return this.Min;
            }
        }

        [ReadOnly(true), DefaultValue(double.NaN), Category("Data.Limit")]
        public double MaxEx
        {
            get
            {
                return this.Max;
            }
        }

        [ReadOnly(true), DefaultValue(0.0), Category("Data")]
        public double Rate
        {
            get
            {
                return this.rate;
            }
            set
            {
                this.rate = value;
            }
        }

        [Category("Data")]
        public string Comment
        {
            get
            {
                return this.comment;
            }
            set
            {
                this.comment = value;
            }
        }

        [Category("Data"), DisplayName("Long name")]
        public string LongName
        {
            get
            {
                return this.longName;
            }
            set
            {
                this.longName = value;
            }
        }

        [Category("Data"), DisplayName("Display name")]
        public string DisplayName
        {
            get
            {
                return this.displayName;
            }
            set
            {
                this.displayName = value;
            }
        }

        [Category("Navigation")]
        public ICGBLOCK CGBlock
        {
            get
            {
                return this.cgBlock;
            }
        }

        [Category("Data.Link")]
        public ICCBLOCK CCBlock
        {
            get
            {
                return this.ccBlock;
            }
        }

        [Category("Data.Link")]
        public IMDFBlock CEBlock
        {
            get
            {
                return this.ceBlock;
            }
        }

        [Category("Data.Link")]
        public IMDFBlock CDBlock
        {
            get
            {
                return this.cdBlock;
            }
        }

        [Category("Data.Link")]
        public IList<ICNBLOCK> CNBlocks
        {
            get
            {
                return this.cnBlocks;
            }
        }

        [Browsable(false)]
        public ulong BitmaskCache
        {
            get
            {
                return this.bitmaskCache;
            }
            set
            {
                this.bitmaskCache = value;
            }
        }

        /// <summary>
        /// Returns the position where this block starts, which the caller stores as the link to it.
        /// The fixed part goes in last: BlockSize bytes are skipped and the text, CC, CE and CD
        /// blocks are written after that gap, with their start positions becoming the links. The
        /// stream then seeks back to fill in the fixed fields, and finally forward to the end of
        /// the linked blocks.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long position = bw.BaseStream.Position;
            bw.BaseStream.Position += BlockSize;
            // Empty or null text writes no text block and leaves its link at 0.
            this.longNameLink = 0;
            this.displayNameLink = 0;
            this.commentLink = 0;
            if (!string.IsNullOrEmpty(this.LongName))
            {
                this.longNameLink = (uint)new TXBLOCK(this.LongName).writeBlock(bw, true);
            }
            if (!string.IsNullOrEmpty(this.DisplayName))
            {
                this.displayNameLink = (uint)new TXBLOCK(this.DisplayName).writeBlock(bw, true);
            }
            if (!string.IsNullOrEmpty(this.Comment))
            {
                this.commentLink = (uint)new TXBLOCK(this.Comment).writeBlock(bw, true);
            }
            // A null block leaves its link untouched. In both constructors a null block goes with
            // a link of 0, so the written link stays 0.
            if (this.CCBlock != null)
            {
                this.ccBlockLink = (uint)((IMDFBlock)this.CCBlock).writeBlock(bw, true);
            }
            if (this.CEBlock != null)
            {
                this.ceBlockLink = (uint)this.CEBlock.writeBlock(bw, true);
            }
            if (this.CDBlock != null)
            {
                this.cdBlockLink = (uint)this.CDBlock.writeBlock(bw, true);
            }
            // The next sibling is expected here, right after this block's linked blocks. When
            // isLast is true, nextBlockLink is 0.
            long offset = bw.BaseStream.Position;
            if (!isLast)
            {
                this.nextBlockLink = (uint)offset;
            }
            else
            {
                this.nextBlockLink = 0;
            }
            // Seeks back to the reserved gap. The fields below follow the order and widths the
            // reading constructor parses.
            bw.BaseStream.Position = position;
            base.writeBlock(bw, true);
            bw.Write(this.nextBlockLink);
            bw.Write(this.ccBlockLink);
            bw.Write(this.ceBlockLink);
            bw.Write(this.cdBlockLink);
            bw.Write(this.commentLink);
            // Any channel type other than Master is written as 0.
            bw.Write(this.ChannelType == ChannelType.Master ? (ushort)1 : (ushort)0);
            byte[] bytes;
            Common.setStringBytes(out bytes, 32, this.Name, true);
            bw.Write(bytes);
            Common.setStringBytes(out bytes, 128, this.Description, true);
            bw.Write(bytes);
            bw.Write(this.BitOffset);
            // NoOfBits and AddOffset are stored as 16-bit values, so these casts drop anything
            // above 65535.
            bw.Write((ushort)this.NoOfBits);
            // Always writes an explicit-endian code, never the generic UINT, SINT, FLOAT or DOUBLE
            // codes.
            bw.Write(CNBLOCK.toDataType(this.SignalType, this.NoOfBits));
            // The two doubles are written even when the flag is 0, and the reader then skips them.
            bw.Write((ushort)((double.IsNaN(this.MinRaw) || double.IsNaN(this.MaxRaw)) ? 0 : 1));
            bw.Write(this.MinRaw);
            bw.Write(this.MaxRaw);
            bw.Write(this.Rate);
            // The optional trailing fields are always written here, whatever BlockSize the block
            // was read with.
            bw.Write(this.longNameLink);
            bw.Write(this.displayNameLink);
            bw.Write((ushort)this.AddOffset);
            // Leaves the stream after the linked blocks, which is where nextBlockLink points when
            // isLast is false.
            bw.BaseStream.Position = offset;
            return position;
        }

        /// <summary>
        /// Offset of record recordIndex: the index times CGBlock's record size, plus one when an
        /// 8-bit record ID precedes each record. For example, record size 10 and index 3 with
        /// Before8Bit gives 3 * 10 + 1 = 31. AddOffset and BitOffset are not added here.
        /// </summary>
        long ICNBLOCK.getReadPosition(long recordIndex)
        {
            long position = recordIndex * this.CGBlock.getRecordSize();
            RecordIDType recordIDType = this.CGBlock.DGBlock.RecordIDType;
            if (recordIDType == RecordIDType.Before8Bit || recordIDType == RecordIDType.BeforeAndAfter8Bit)
            {
                position += 1L;
            }
            return position;
        }

        /// <summary>
        /// Codes with an explicit byte order ignore byteOrder. The generic UINT, SINT, FLOAT and
        /// DOUBLE codes take the file's byteOrder, and anything but BIG_ENDIAN counts as little
        /// endian. FLOAT and DOUBLE both become FLOAT_LE or FLOAT_BE, leaving the width to
        /// NoOfBits.
        /// </summary>
        private static SignalType toSignalType(DataType dataType, BYTEORDER_TYPE byteOrder)
        {
            switch (dataType)
            {
                case DataType.UINT_BigEndian:
                    return SignalType.UINT_BE;

                case DataType.SINT_BigEndian:
                    return SignalType.SINT_BE;

                case DataType.FLOAT_BigEndian:
                case DataType.DOUBLE_BigEndian:
                    return SignalType.FLOAT_BE;

                case DataType.UINT_LittleEndian:
                    return SignalType.UINT_LE;

                case DataType.SINT_LittleEndian:
                    return SignalType.SINT_LE;

                case DataType.FLOAT_LittleEndian:
                case DataType.DOUBLE_LittleEndian:
                    return SignalType.FLOAT_LE;

                case DataType.STRING:
                    return SignalType.STRING;

                case DataType.BYTE_ARRAY:
                    return SignalType.BYTE_ARRAY;

                case DataType.UINT:
                    if (byteOrder != BYTEORDER_TYPE.BIG_ENDIAN)
                    {
                        return SignalType.UINT_LE;
                    }
                    return SignalType.UINT_BE;

                case DataType.SINT:
                    if (byteOrder != BYTEORDER_TYPE.BIG_ENDIAN)
                    {
                        return SignalType.SINT_LE;
                    }
                    return SignalType.SINT_BE;

                case DataType.FLOAT:
                case DataType.DOUBLE:
                    if (byteOrder != BYTEORDER_TYPE.BIG_ENDIAN)
                    {
                        return SignalType.FLOAT_LE;
                    }
                    return SignalType.FLOAT_BE;

                // F_FLOAT, G_FLOAT, D_FLOAT and any code above 16 end up here.
                default:
                    throw new NotSupportedException(dataType.ToString());
            }
        }

        /// <summary>
        /// Inverse mapping used when writing. Float width is chosen by bitCount: 32 gives a FLOAT
        /// code, 64 or more a DOUBLE code. A channel read with the generic UINT code from a
        /// big-endian file is written back as UINT_BigEndian.
        /// </summary>
        private static ushort toDataType(SignalType signalType, uint bitCount)
        {
            DataType value;
            switch (signalType)
            {
                case SignalType.BYTE_ARRAY:
                    value = DataType.BYTE_ARRAY;
                    break;

                case SignalType.STRING:
                    value = DataType.STRING;
                    break;

                case SignalType.UINT_BE:
                    value = DataType.UINT_BigEndian;
                    break;

                case SignalType.UINT_LE:
                    value = DataType.UINT_LittleEndian;
                    break;

                case SignalType.SINT_BE:
                    value = DataType.SINT_BigEndian;
                    break;

                case SignalType.SINT_LE:
                    value = DataType.SINT_LittleEndian;
                    break;

                case SignalType.FLOAT_BE:
                    value = bitCount < 64U ? DataType.FLOAT_BigEndian : DataType.DOUBLE_BigEndian;
                    break;

                case SignalType.FLOAT_LE:
                    value = bitCount < 64U ? DataType.FLOAT_LittleEndian : DataType.DOUBLE_LittleEndian;
                    break;

                // Any other SignalType value throws NotSupportedException, so writeBlock fails.
                default:
                    throw new NotSupportedException(signalType.ToString());
            }
            return (ushort)value;
        }
    }
}
