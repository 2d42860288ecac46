/*
 * Builds an MDF measurement file in version 3 or 4 layout: callers allocate channel groups,
 * describe their channels and conversions, feed timestamped records, then call save. Each group is
 * a DG block holding one CG block whose first channel is an 8-byte time master. Records go into
 * MDFZipWriter temp files kept per DG in mDataBlockLookup, and these can be compressed and split
 * into chunks. Timestamps are stored relative to one writer-wide base, and annotations go to a
 * text group created on first use. Once a group has records, no more channels can be added to it;
 * save then writes the ID and header blocks, whose DG blocks call back into DGBlock_OnWriteData to
 * copy the buffered data.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using bravelia.ASAP2;
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.Properties;
using bravelia.Helpers;
using bravelia.MDF.V4;

namespace bravelia.MDF
{
    /// <summary>
	/// Class to write MDF data blocks.
    /// </summary>
	public sealed class MDFWriter : IDisposable
	{
		#region public members

		/// <summary>
		/// Type of the MDF file (V3, V4).
		/// </summary>
		public MDFType Type { get { return mType; } }

        /// <summary>
        /// Get compress state. Requires MDF V4.1.
        /// </summary>
        public bool Compress { get { return mCompress; } }

		/// <summary>
		/// Indicates whether any data entry was received.
		/// </summary>
		public bool DataReceived { get { return mDataReceived; } private set { mDataReceived = value; } }

		#endregion public members


		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="author">Author of measurement.</param>
		/// <param name="organization">Organization.</param>
		/// <param name="project">Project name.</param>
		/// <param name="subject">Subject.</param>
		/// <param name="headerComment">Title of measurement.</param>
		/// <param name="type">MDF format type (<see cref="MDFType"/>).</param>
		/// <param name="compress">Indicates whether the data blocks (DT) should be compressed (DZ).</param>
        /// <param name="encoding">Optional encoding for MDF V3 strings only. If null <see cref="Encoding.UTF8"/> is used.</param>
		public MDFWriter(string author = "", string organization = "", string project = "", string subject = "",
			string headerComment = "", MDFType type = MDFType.V4, bool compress = false, Encoding encoding = null)
		{
			// Keys are handles as stored, which means non-negative handles appear here one higher
			// than callers pass them (see the indexer).
			mChannelGroups = new Dictionary<int/*handle*/, ChannelGroup>();
			mDataBlockLookup = new Dictionary<IDGBLOCK, List<MDFZipWriter>>();
            // Starting at int.MinValue makes the first automatic handle int.MinValue + 1, so
            // int.MinValue itself stays free as the annotation group's key.
            mLastHandle = int.MinValue;
            // NaN marks that no time base exists yet; getTimestampDiff takes the first timestamp
            // it sees as the base.
            mLastTimestamp = double.NaN;
            // Compression needs the V4 data block types, so a V3 writer with compress set is
            // rejected before any block is built.
            if (type < MDFType.V4 && compress)
                throw new ArgumentException(Resources.strMDFCompressFails, "compress");
			mType = type;
			mCompress = compress;

            // The last entry of Common.exclude is passed to the ID block as the creating tool
            // name.
            string tool = Common.exclude.Last();

			switch (Type)
			{
				case MDFType.V3:
					// V3 strings use the given code page, which is also written into the ID block;
					// UTF-8 is used when none is given.
					if (encoding == null)
						encoding = Encoding.UTF8;
                    mIDBlock = new V3.IDBLOCK(tool, (ushort)encoding.CodePage, 330, V3.FPFormatType.IEEE_754); 
					mHDBlock = new V3.HDBLOCK(DateTime.Now, TimeQualityType.LocalPC, 
						author, organization, project, subject, headerComment, "");
					break;

				case MDFType.V4:
                    // The V4 path stores no code page, so the encoding argument has no effect
                    // here.
                    mIDBlock = new IDBLOCKV4(tool, 410);
                    mHDBlock = new HDBLOCKV4(DateTime.Now, TimeQualityType.LocalPC,
						author, organization, project, subject, headerComment);
					break;

				default: throw new NotSupportedException(Type.ToString());
			}
		}

		#region private helper methods

		/// <summary>
		/// Maps A2L byte order and data type to an MDF signal type: MSB_FIRST gives big-endian and
		/// MSB_LAST little-endian variants, while the width is not part of the result because
		/// channels carry their bit count separately. Any other byte order or data type throws
		/// NotSupportedException.
		/// </summary>
		private static SignalType getSignalType(BYTEORDER_TYPE byeOrder, DATA_TYPE dataType)
		{
			switch (byeOrder)
			{
				case BYTEORDER_TYPE.MSB_FIRST:
					// <-0
					switch (dataType)
					{
						case DATA_TYPE.UBYTE:
						case DATA_TYPE.UWORD:
						case DATA_TYPE.ULONG:
						case DATA_TYPE.A_UINT64:
							return SignalType.UINT_BE;

						case DATA_TYPE.SBYTE:
						case DATA_TYPE.SWORD:
						case DATA_TYPE.SLONG:
						case DATA_TYPE.A_INT64:
							return SignalType.SINT_BE;

						case DATA_TYPE.FLOAT32_IEEE:
						case DATA_TYPE.FLOAT64_IEEE:
						case DATA_TYPE.FLOAT16_IEEE:
							return SignalType.FLOAT_BE;
					}
					throw new NotSupportedException(dataType.ToString());

				case BYTEORDER_TYPE.MSB_LAST:
					// ->0    
					switch (dataType)
					{
						case DATA_TYPE.UBYTE:
						case DATA_TYPE.UWORD:
						case DATA_TYPE.ULONG:
						case DATA_TYPE.A_UINT64:
							return SignalType.UINT_LE;

						case DATA_TYPE.SBYTE:
						case DATA_TYPE.SWORD:
						case DATA_TYPE.SLONG:
						case DATA_TYPE.A_INT64:
							return SignalType.SINT_LE;

						case DATA_TYPE.FLOAT32_IEEE:
						case DATA_TYPE.FLOAT64_IEEE:
						case DATA_TYPE.FLOAT16_IEEE:
							return SignalType.FLOAT_LE;
					}
					throw new NotSupportedException(dataType.ToString());
			}
			throw new NotSupportedException(byeOrder.ToString());
		}

		/// <summary>
		/// Without a mask, or with the all-ones default, the full type width is returned and offset
		/// is 0. With a mask, trailing zero bits are counted and turned into whole bytes by integer
		/// division, then the run of ones above them gives the bit count. Example: mask 0xFF00
		/// gives offset 1 and 8 bits, while 0x0FF0 gives offset 0 (4 / 8) and 8 bits.
		/// </summary>
		private static uint getBitsPerValue(DATA_TYPE type, out uint offset, ulong mask = ulong.MaxValue)
		{
			offset = 0;
			if (mask == ulong.MaxValue) 
                return (uint)type.getSizeInBit();
            ulong tmp = mask;
			while ((tmp & 0x1) == 0x0)
			{                
				tmp = tmp >> 1;
				offset++;
			}
			offset = offset / 8;
            uint bits = 0;
			while ((tmp & 0x1) == 0x1)
			{                
				tmp = tmp >> 1;
				bits++;
			}
            return bits;
		}

		/// <summary>
		/// Measurements take their width and byte offset from their bit mask; every other reference
		/// is treated as a record layout and stored as a byte array as wide as the layout, at
		/// offset 0.
		/// </summary>
		private static SignalType getSignalType(A2LCONVERSION_REF convRef, out uint offset, out uint bits)
		{
			if (convRef is A2LMEASUREMENT)
			{
				A2LMEASUREMENT ev = (A2LMEASUREMENT)convRef;

				// bit_mask --> bit_count and byte_offset
				bits = getBitsPerValue(ev.DataType, out offset, ev.BitMask);

				return getSignalType(ev.ByteOrder, ev.DataType);
			}

			bits = (uint)((A2LRECORD_LAYOUT_REF)convRef).getSize() * 8;
			offset = 0;
			return SignalType.BYTE_ARRAY;
		}

		/// <summary>
		/// Returns a new master (time) channel.
		/// </summary>
		/// <param name="type">MDF type.</param>
		private static ICNBLOCK getMasterChannel(MDFType type)
		{
			// The time master is a 64-bit float in the byte order of the machine running the
			// writer, with unit s and no conversion; Min and Max of its conversion block are later
			// set from the stored timestamps.
			SignalType sigType = BitConverter.IsLittleEndian ? SignalType.FLOAT_LE : SignalType.FLOAT_BE;
            ICCBLOCK ccBlock = type != MDFType.V4 
                ? (ICCBLOCK) new V3.CCBLOCK(ConversionType.None, "s", double.NaN, double.NaN) 
                : (ICCBLOCK) new V4.CCBLOCKV4(ConversionType.None, "s", double.NaN, double.NaN);
            return type != MDFType.V4
				? (ICNBLOCK) new V3.CNBLOCK(sigType, ChannelType.Master, 
                "time", "timestamp channel",  0, 0, 64, ccBlock, "", "", "")
				: new V4.CNBLOCKV4(sigType, ChannelType.Master, 
                "time", "timestamp channel", 0, 0, 64, ccBlock, SyncType.Time, ChannelFlags.None, 0, 0);
		}

		/// <summary>
		/// Builds a conversion block for the writer's format version. For ParametricLinear and
		/// Rational a missing parameter array falls back to the identity coefficients and
		/// recalcCoeffs runs on the assigned set; every other conversion type gets no parameters
		/// here.
		/// </summary>
		private ICCBLOCK createCCBlock(string unit, 
		double lowerLimit, double upperLimit, ConversionType ccType = ConversionType.None, double[] para = null)
		{
			ICCBLOCK ccBlock = Type != MDFType.V4 
                ? (ICCBLOCK) new V3.CCBLOCK(ccType, unit, lowerLimit, upperLimit)
                : (ICCBLOCK) new V4.CCBLOCKV4(ccType, unit, lowerLimit, upperLimit);
			switch (ccType)
			{
				case ConversionType.ParametricLinear:
					ccBlock.Params = para ?? RationalCoeffs.IdentityCoeffs;
					ccBlock.recalcCoeffs();
					
					break;                   
				
                case ConversionType.Rational:
					ccBlock.Params = para ?? RationalCoeffs.IdentityCoeffs;
					ccBlock.recalcCoeffs();

					// A non-identity rational set is rearranged on a clone: entries 1 and 5 are
					// swapped and entries 2 and 4 negated, so [a,b,c,d,e,f] becomes
					// [a,f,-c,d,-e,b]. tmp still holds the previous array, so entry 1 can be read
					// after the clone's entry 1 was overwritten.
					if (!ccBlock.Params.SequenceEqual(RationalCoeffs.IdentityCoeffs))
					{
						// invert P3 and P6
						double[] tmp = ccBlock.Params;
						ccBlock.Params = (double[]) ccBlock.Params.Clone();
						ccBlock.Params[1] = tmp[5];
						ccBlock.Params[5] = tmp[1];
						ccBlock.Params[2] *= -1;
						ccBlock.Params[4] *= -1;
					}
					break;
			}
			return ccBlock;
		}

		private ICCBLOCK createCCTextFormulaBlock(
			string unit, double lowerLimit, double upperLimit, string formula)
		{
			ICCBLOCK ccBlock = Type != MDFType.V4 
                ? (ICCBLOCK) new V3.CCBLOCK(ConversionType.TextFormula, unit, lowerLimit, upperLimit) 
                : (ICCBLOCK) new V4.CCBLOCKV4(ConversionType.TextFormula, unit, lowerLimit, upperLimit);
			ccBlock.Formula = formula;
			return ccBlock;
		}

		private ICCBLOCK createCCTextTableBlock(string unit,
		  double lowerLimit, double upperLimit, IDictionary<double, string> textTable)
		{
			ICCBLOCK ccBlock = Type != MDFType.V4
                ? (ICCBLOCK) new V3.CCBLOCK(ConversionType.TextTable, unit, lowerLimit, upperLimit)
                : (ICCBLOCK) new V4.CCBLOCKV4(ConversionType.TextTable, unit, lowerLimit, upperLimit);
			// Entries are copied by key into the block's own table, one text per raw value.
			foreach (var item in textTable)
				ccBlock.KeyValuePairs[item.Key] = item.Value;

			return ccBlock;
		}

		private ICCBLOCK createCCMinMaxTableBlock(string unit,
		   double lowerLimit, double upperLimit, IDictionary<double, sRange> rangeTable, string defaultText)
		{
			ICCBLOCK ccBlock = Type != MDFType.V4
                ? (ICCBLOCK)new V3.CCBLOCK(ConversionType.TabRange, unit, lowerLimit, upperLimit)
                : (ICCBLOCK)new V4.CCBLOCKV4(ConversionType.TabRange, unit, lowerLimit, upperLimit);

			ccBlock.DefaultText = defaultText;
			foreach (var item in rangeTable)
				ccBlock.KeyValuePairs[item.Key] = item.Value;

			return ccBlock;
		}

		private ICCBLOCK createCCVerbalTableBlock(string unit,
		   double lowerLimit, double upperLimit, IDictionary<string, sRange> vtabRangeTable, string defaultText)
		{
			ICCBLOCK ccBlock = Type != MDFType.V4
                ? (ICCBLOCK)new V3.CCBLOCK(ConversionType.TextRange, unit, lowerLimit, upperLimit)
                : (ICCBLOCK)new V4.CCBLOCKV4(ConversionType.TextRange, unit, lowerLimit, upperLimit);

			// setLastValues never calls this; createCCBlock(meas) passes an empty table here and
			// fills the block's table from the verbal ranges afterwards.
			foreach (var item in vtabRangeTable)
				ccBlock.KeyValuePairs[item.Key] = item.Value;

			return ccBlock;
		}

		/// <summary>
		/// Value table mapping. The input value is searched to be within the lower and upper values. 
		/// If a match is found the corresponding physical value is returned. In case of not finding a match, 
		/// linear interpolation or no interpolation might be applied in order to compute the physical value.
		/// </summary>
		/// <param name="unit">Physical unit.</param>
		/// <param name="lowerLimit">Physical lower input range limit (min_phys).</param>
		/// <param name="upperLimit">Physical upper input range limit (max_phys).</param>
        /// <param name="ccType">Conversion type (with or without interpolation).</param>
		/// <param name="keyValuePairs">Lookup key-value table.</param>
		private ICCBLOCK createCCUniversalTableBlock(string unit,
			double lowerLimit, double upperLimit, ConversionType ccType, IDictionary<double, double> keyValuePairs)
		{
            ICCBLOCK ccBlock = Type != MDFType.V4
                ? (ICCBLOCK) new V3.CCBLOCK(ccType, unit, lowerLimit, upperLimit)
                : (ICCBLOCK) new V4.CCBLOCKV4(ccType, unit, lowerLimit, upperLimit);

			// Each raw key maps to one physical value; whether lookups interpolate between keys is
			// decided by ccType alone.
			foreach (KeyValuePair<double, double> item in keyValuePairs)
				ccBlock.KeyValuePairs[item.Key] = item.Value;

			return ccBlock;
		}

		/// <summary>
		/// Raw-data callback for V4 DG blocks. A DG listed in mDataBlockLookup with no writer gets
		/// an empty DT block. With writers, each finished temp file becomes one DT or DZ block, and
		/// when there are several, an HL and DL pair listing them is placed ahead of the data. A DG
		/// missing from the lookup is the annotation group, whose records are written from
		/// mAnnotations once.
		/// </summary>
		private void OnWriteDataV4(WriteRawDataEventArgs e)
		{
            List<MDFZipWriter> zippedData;
            V4.DGBLOCKV4 dg = (V4.DGBLOCKV4)e.Block;
            if (mDataBlockLookup.TryGetValue(dg, out zippedData))
            {
                if (zippedData == null)
                {
                    // no data was received
                    new V4.DTBLOCKV4(0).writeBlock(e.Bw, true);
                    return;
                }
				List<long> links = new List<long>();
				long blockSize = 0;
				DLBLOCKV4 dl = null;
				HLBLOCKV4 hl = null;
				long fPos = e.Bw.BaseStream.Position;

				foreach (MDFZipWriter zd in zippedData) {
					// Finish(false) closes the last chunk; earlier chunks were already finished
					// with true when addDataEntry split them. The loop then polls every 10 ms
					// until the writer reports Done, blocking the saving thread meanwhile.
					zd.Finish(false);
					while (!zd.Done)
						Thread.Sleep(10);
					// This runs only on the first pass and only with several chunks: the stream
					// skips ahead by the DL and HL sizes so both can later be written at fPos
					// without moving the data. blockSize is the first chunk's uncompressed size,
					// recorded as the shared length of all chunks.
					if (dl == null && zippedData.Count > 1) {
						// reserve space for the list blocks, actual values are written later
						dl = new DLBLOCKV4(DataBlockFlags.EqualLength, zippedData.Count);
						hl = new HLBLOCKV4(zd.ZipType, DataBlockFlags.EqualLength);
						e.Bw.BaseStream.Position += dl.BlockSize + hl.BlockSize;
						blockSize = zd.UncompressedSize;
					}

					using (FileStream fs = new FileStream(zd.TempFileName, FileMode.Open, FileAccess.Read,
						FileShare.None, Constants.FILE_CACHE, FileOptions.SequentialScan)) 
					{
						// write data block and copy zipped content afterwards
						// to save one file operation
						BLOCKBASEV4 db;
						// Compressed chunks get a DZ header carrying both the zipped length, which
						// is the temp file size, and the uncompressed size, tagged as DT content;
						// uncompressed chunks get a plain DT header.
						if (zd.ZipType != ZipType.None) {
							db = new DZBLOCKV4((ulong) fs.Length, zd.UncompressedSize, zd.ZipType, zd.ZipParameter, "DT");
						}
						else db = new DTBLOCKV4(zd.UncompressedSize);

						// The block's start position is kept as the link the DL block will point
						// to.
						long start = db.writeBlock(e.Bw, true);
						links.Add(start);
						fs.CopyTo(e.Bw.BaseStream, 1024 * 1024);
					}
					// The writer is disposed only after its temp file content has been copied into
					// the output.
					zd.Dispose();
					// align to 8 bytes
					while (e.Bw.BaseStream.Position % 8 != 0)
						e.Bw.BaseStream.Position++;
				}

				// Seeks back to the reserved gap, writes HL and then DL into it, and returns to
				// the end so later blocks follow the data.
				if (zippedData.Count > 1) {
					// DL must be written before modifying the HL startpos
					long[] linkArray = links.ToArray();
					dl.writeDataInfo((ulong)blockSize, ref linkArray);
					long fPos2 = e.Bw.BaseStream.Position;
					e.Bw.BaseStream.Position = fPos;
					hl.writeBlock(e.Bw, true);
					dl.writeBlock(e.Bw, true);
					e.Bw.BaseStream.Position = fPos2;
				}
			}
			else if (mAnnotations != null) {
				// Each annotation record is an 8-byte timestamp plus a text field sized to the
				// longest annotation, e.g. 3 annotations with MaxLength 20 give 3 * 28 = 84 bytes.
				// Clearing mAnnotations afterwards keeps the texts from being written a second
				// time.
				new DTBLOCKV4(mAnnotations.Count * (mAnnotations.MaxLength + 8)).writeBlock(e.Bw, true);
				mAnnotations.Write(e.Bw);
				mAnnotations = null;
				while (e.Bw.BaseStream.Position % 8 != 0) e.Bw.BaseStream.Position++;
			}
		}

		/// <summary>
		/// V3 data is never compressed because the constructor forbids it, so addDataEntry never
		/// splits and the list holds exactly one writer, whose temp file is copied with no block
		/// header. A DG without records writes nothing; a DG missing from the lookup is the
		/// annotation group.
		/// </summary>
		private void OnWriteDataV3(WriteRawDataEventArgs e)
		{
			V3.DGBLOCK dg = (V3.DGBLOCK) e.Block;
            List<MDFZipWriter> zippedData;
			if (mDataBlockLookup.TryGetValue(dg, out zippedData))
			{
                if (zippedData == null) return;
                MDFZipWriter lastZip = zippedData[zippedData.Count - 1];
                lastZip.Finish(false);
                using (FileStream fsw = new FileStream(lastZip.TempFileName, FileMode.Open, FileAccess.Read,
                    FileShare.None, Constants.FILE_CACHE, FileOptions.SequentialScan))
                    fsw.CopyTo(e.Bw.BaseStream, 1048576/*1024 * 1024*/);
                lastZip.Dispose();
				return;
			}
			if (mAnnotations != null) mAnnotations.Write(e.Bw);
		}

		/// <summary>
		/// Every DG created by this writer subscribes this handler, so raw data is written in the
		/// layout of the writer's format version.
		/// </summary>
		private void DGBlock_OnWriteData(object sender, WriteRawDataEventArgs e)
		{
			switch (Type)
			{
				case MDFType.V3: OnWriteDataV3(e); break;
				case MDFType.V4: OnWriteDataV4(e); break;
				default: throw new NotSupportedException(Type.ToString());
			}
		}

		/// <summary>
		/// <para>
		/// Returns diff of timestamp depending on last timestamp.
		/// </para>
		/// <para>
		/// Is used to handle a negative timestamp shift during measurement.
		/// </para>
		/// </summary>
		/// <param name="timestamp">Absolute timestamp.</param>
		/// <param name="lastTimestamp">Last relative timestamp of the group.</param>
		/// <param name="isAnnotation">Indicates whether this is an annotation, which is not checked for negative shift.</param>
		private double getTimestampDiff(double timestamp, double lastTimestamp, bool isAnnotation = false)
		{
			// The first timestamp from any group, annotations included, becomes the shared base.
			if (double.IsNaN(mLastTimestamp))
				mLastTimestamp = timestamp;

			double diff = timestamp - mLastTimestamp;
			bool invalid = false;
			// check for negative timshift
			if (!isAnnotation && !double.IsNaN(lastTimestamp) && diff < lastTimestamp)
			{
				// A group going backwards moves the time base so the entry lands at that group's
				// last relative time. Example: base 100, group last at 5, new timestamp 50 gives
				// -50. That is below 5, so the base becomes 45 and 5 is stored.
				mLastTimestamp = timestamp - lastTimestamp;
				diff = timestamp - mLastTimestamp;
				invalid = true;
			}
            // addAnnotation passes isAnnotation = true, so the annotation recorded here cannot
            // trigger another shift.
            if (invalid)
                addAnnotation(timestamp, Resources.strMDFInvalidTSDesc);
			return diff;
		}

		/// <summary>
		/// This method will allocate a new MDF channel group.
		/// </summary>
		/// <param name="handle">Handle to use for the group. 
		/// If handle is &lt; 0 a new handle is created.</param>
		/// <param name="cgComment">Comment of group.</param>
		/// <returns>Handle to group.</returns>
		private int allocateHandle(int handle, string cgComment)
		{
			// check increasing handle count
			if (handle >= 0 && mChannelGroups.ContainsKey(handle))
				throw new ArgumentException(string.Format("Handle {0} already exists.", handle));

			// Each group gets its own DG holding one CG; the handler subscription is what lets
			// save copy this group's buffered records while the DG block is written.
			IDGBLOCK dg = Type != MDFType.V4 ? (IDGBLOCK)new V3.DGBLOCK() : new DGBLOCKV4();
			dg.OnWriteRawData += new EventHandler<WriteRawDataEventArgs>(DGBlock_OnWriteData);

			ICGBLOCK cg = Type != MDFType.V4 ? (ICGBLOCK)new V3.CGBLOCK(dg, cgComment) : new CGBLOCKV4(dg, cgComment);

			dg.CGBlocks.Add(cg);
            mHDBlock.DGBlocks.Add(dg);

            // add master channel
            cg.CNBlocks.Add(getMasterChannel(Type));
            // RecordSize now counts the 8-byte master timestamp, so channels added later start at
            // byte 8.
            cg.RecordSize += 8;

			int hnd;
            // A negative handle draws the next automatic value, starting at int.MinValue + 1;
            // explicit handles are stored as given, and callers pass them already shifted by one.
            if (handle < 0)
                hnd = ++mLastHandle;
            else hnd = handle;

            mChannelGroups[hnd] = new ChannelGroup(cg);
            // A null entry marks a group with no records yet: OnWriteDataV4 writes an empty DT for
            // it, and setLastValues still allows adding channels.
            mDataBlockLookup[dg] = null;
            return hnd;
		}

		/// <summary>
		/// Appends one data channel to an existing group that has no records yet, looking the
		/// handle up with the same +1 shift as the indexer. The width comes from the data type, the
		/// conversion from para, textTable or rangeTable, and the channel goes either at the
		/// current end of the record or at bitOffset counted after the timestamp. Does nothing once
		/// receiving is disabled.
		/// </summary>
		private void setLastValues(int handle, string name, string unit, double lowerLimit, double upperLimit,
			DATA_TYPE dataType, BYTEORDER_TYPE byteOrder, string description, double[] para, int bitOffset,
			IDictionary<double, string> textTable, IDictionary<double, sRange> rangeTable, string defaultText)
		{
			if (mReceivingDisabled) return;

            ChannelGroup cGrp;
            if (!mChannelGroups.TryGetValue(handle >= 0 ? handle + 1 : handle, out cGrp))
				throw new ArgumentException(string.Format(Resources.strMDFHandleNotAllocated, handle));

			ICGBLOCK cg = this[handle];
			IDGBLOCK dg = cg.DGBlock;
			List<MDFZipWriter> zippedData;
			// A non-null writer list means records were already written with the old layout, so
			// the record can no longer grow.
			if (mDataBlockLookup.TryGetValue(dg, out zippedData) && zippedData != null)
				throw new ArgumentException(string.Format(Resources.strMDFHandleRunning, handle), "handle");

            long recSize = cg.getRecordSize();

			uint offsetByte;
			// bit count
			uint bits = getBitsPerValue(dataType, out offsetByte);

			// signal type
			SignalType signalType = getSignalType(byteOrder, dataType);

			// MDF V3 has a record size limit
			if (recSize > 65535 && Type == MDFType.V3)
				throw new ArgumentException(string.Format(Resources.strMDFRecordSizeExeeded, Type, 65534));
		
			ICCBLOCK ccBlock;
			// para takes priority, then textTable, then rangeTable, and otherwise no conversion is
			// used. Two parameters make a parametric linear block and six a rational one; any
			// other length throws.
			if (para == null)
            {
                if (textTable != null) 
					ccBlock = createCCTextTableBlock(unit, lowerLimit, upperLimit, textTable);
				else if (rangeTable != null) ccBlock = createCCMinMaxTableBlock(unit, lowerLimit, upperLimit, rangeTable, defaultText);
				else ccBlock = createCCBlock(unit, lowerLimit, upperLimit, ConversionType.None);
            }
			else switch (para.Length)
			{
				case 2 : ccBlock = createCCBlock(unit, lowerLimit, upperLimit,
					ConversionType.ParametricLinear, para); break;
				case 6 : ccBlock = createCCBlock(unit, lowerLimit, upperLimit, 
					ConversionType.Rational, para); break;
				default: throw new ArgumentException(Resources.strMDFComputationMismatch, "para");
			}

			// With bitOffset 0 the channel goes at the current end, e.g. bit 64 in a group holding
			// only the master. Otherwise bitOffset counts from the data and 64 skips the
			// timestamp, so bitOffset 16 gives bit 80.
			uint bitsInRec = (uint) (bitOffset == 0 ? recSize * 8 : bitOffset + 64);

			ICNBLOCK cn = Type != MDFType.V4
                ? (ICNBLOCK) new V3.CNBLOCK(signalType, ChannelType.Data, 
                name, description, bitsInRec, offsetByte, bits, ccBlock, "", "", "")
                : (ICNBLOCK) new V4.CNBLOCKV4(signalType, ChannelType.Data, 
                name, description, bitsInRec, offsetByte, bits, ccBlock, SyncType.None, ChannelFlags.None, 0, 0);

            cg.CNBlocks.Add(cn);
			uint byteSize = Math.Max(1, (bits / 8));
			// Appending grows the record by the channel's byte size, at least 1 byte. A placed
			// channel grows it only if it reaches past the current end, e.g. bitOffset 16 with 32
			// bits needs 2 + 4 + 8 = 14 bytes.
			recSize = bitOffset == 0 ? Math.Max(recSize + byteSize, recSize) : Math.Max(bitOffset / 8 + byteSize + 8, recSize);
            cg.RecordSize = (uint)recSize;

			// MDF V3 has a record size limit
			if (Type == MDFType.V3 && recSize > 65535)
				throw new ArgumentException(string.Format(Resources.strMDFRecordSizeExeeded, Type, 65534));
        }

		/// <summary>
		/// Decodes the physical value of each data channel from one record's payload into values,
		/// clearing the list first unless clear is false. Channel offsets count the timestamp,
		/// which bytes does not hold, so each master channel moves start back by its byte size: -8
		/// for the 64-bit time. Integer and float channels of either byte order go through
		/// MDFReader.convertAsDouble, and every other signal type yields NaN.
		/// </summary>
		private static void setReadBackValues(ICGBLOCK cg, byte[] bytes, List<double> values, bool clear = true) 
        {
			if (clear) values.Clear();
            int start = 0;
            foreach (ICNBLOCK cn in cg.CNBlocks)
            {
                if (cn.ChannelType == ChannelType.Master)
                {
                    start -= (int)(cn.NoOfBits / 8);
                    continue;
                }
                switch (cn.SignalType)
                {
                    case SignalType.UINT_BE:
                    case SignalType.SINT_BE:
                    case SignalType.FLOAT_BE:
						values.Add(MDFReader.convertAsDouble(
							cn, ValueObjectFormat.Physical, null, bytes, start, true));
						break;
                    case SignalType.UINT_LE:
                    case SignalType.SINT_LE:
                    case SignalType.FLOAT_LE:
						values.Add(MDFReader.convertAsDouble(
								cn, ValueObjectFormat.Physical, null, bytes, start, true));
						break;
                    default:
                        values.Add(double.NaN);
                        break;
                }
            }
        }

		/// <summary>
		/// Creates the conversion block for the computation method of a measurement.
		/// </summary>
		/// <param name="meas">Measurement.</param>
		private ICCBLOCK createCCBlock(A2LMEASUREMENT meas)
		{
			// Translates the measurement's A2L computation method into a conversion block;
			// conversion types not handled below throw NotSupportedException.
			ICCBLOCK ccBlock = null;
			switch (meas.RefCompuMethod.ConversionType)
			{
				case CONVERSION_TYPE.IDENTICAL:
					ccBlock = createCCBlock(meas.Unit, meas.LowerLimit, meas.UpperLimit, ConversionType.None);
					break;
				case CONVERSION_TYPE.LINEAR:
					// Only coefficient entries 2 and 1 are passed, in that order, as the two
					// linear parameters.
					RationalCoeffs rationalCoeffs = meas.RefCompuMethod.Coeffs;
					ccBlock = createCCBlock(meas.Unit, meas.LowerLimit, meas.UpperLimit,
						ConversionType.ParametricLinear, new double[2] { 
						rationalCoeffs.Coeffs[2], rationalCoeffs.Coeffs[1] });
					break;
				case CONVERSION_TYPE.RAT_FUNC:
					ccBlock = createCCBlock(meas.Unit, meas.LowerLimit, meas.UpperLimit,
						ConversionType.Rational, meas.RefCompuMethod.Coeffs.Coeffs);
					break;
				case CONVERSION_TYPE.FORM:
					// A FORM method without a formula node yields a text formula block with a null
					// formula.
					A2LFORMULA formula = meas.RefCompuMethod.getNode<A2LFORMULA>(false);
					ccBlock = createCCTextFormulaBlock(meas.Unit, meas.LowerLimit, meas.UpperLimit,
						formula == null ? null : formula.Formula);
					break;
				case CONVERSION_TYPE.TAB_VERB:
					// Range-based verbal tables start as an empty table and are filled from their
					// verbs afterwards; any other table is cast to a plain A2LCOMPU_VTAB and its
					// entries are copied first.
					if (meas.RefCompuMethod.RefCompuTab is A2LCOMPU_VTAB_RANGE vtabR)
					{
						var vTableRange = new Dictionary<string, sRange>();
                        ccBlock = createCCVerbalTableBlock(
							meas.Unit, meas.LowerLimit, meas.UpperLimit, vTableRange, meas.RefCompuMethod.RefCompuTab.DefaultValue);
						foreach (var kvp in vtabR.Verbs)
							ccBlock.KeyValuePairs[kvp.Key] = kvp.Value;
					}
					else
					{
                        var vTable = new Dictionary<double, string>();
                        foreach (var kvp in ((A2LCOMPU_VTAB) meas.RefCompuMethod.RefCompuTab).Verbs)
                            vTable[kvp.Key] = kvp.Value;
                        ccBlock = createCCTextTableBlock(meas.Unit, meas.LowerLimit, meas.UpperLimit, vTable);
					}
					break;
				case CONVERSION_TYPE.TAB_INTP:
				case CONVERSION_TYPE.TAB_NOINTP:
					// TAB_INTP selects the interpolating table type and TAB_NOINTP the plain one;
					// the values are copied into a new dictionary before the block is built.
					ConversionType ccType = meas.RefCompuMethod.ConversionType == CONVERSION_TYPE.TAB_INTP
						? ConversionType.TabInt : ConversionType.Tab;
					var table = new Dictionary<double, double>();
                    foreach (var kvp in ((A2LCOMPU_TAB) meas.RefCompuMethod.RefCompuTab).Values)
                        table[kvp.Key] = kvp.Value;
                    ccBlock = createCCUniversalTableBlock(meas.Unit, meas.LowerLimit, meas.UpperLimit,
						ccType, table);
					break;
				default:
					throw new NotSupportedException(meas.RefCompuMethod.ConversionType.ToString());
			}
			return ccBlock;
		}

		#endregion private helper methods

		#region public methods


		/// <summary>
		/// This method will allocate a new MDF channel group.
		/// </summary>
		/// <param name="cgComment">Comment of group.</param>
		/// <returns>Handle to group.</returns>
		public int createChannelGroup(string cgComment = null) { return allocateHandle(-1, cgComment); }


		/// <summary>
		/// Creates a new group with one opaque channel spanning recordSize bytes right after the
		/// timestamp, with no conversion block. Returns the automatically allocated negative
		/// handle, or -1 when receiving is disabled.
		/// </summary>
		public int addRawData(string cgComment, uint recordSize, string name, 
			string description = null, SignalType signalType = SignalType.BYTE_ARRAY) 
		{
            if (mReceivingDisabled) return -1;
            int handle = createChannelGroup(cgComment);
			ICGBLOCK cGrp = this[handle];
            // The new group holds only the master channel, so offset is 64 bits here.
            uint offset = (uint)(cGrp.getRecordSize() * 8);
            uint bits = recordSize * 8;
            ICNBLOCK cn = Type != MDFType.V4
                ? (ICNBLOCK)new V3.CNBLOCK(signalType, ChannelType.Data, name, description, offset, 0, bits, null, "", "", "")
                : (ICNBLOCK)new V4.CNBLOCKV4(signalType, ChannelType.Data, name, description, offset, 0, bits, null, SyncType.None, ChannelFlags.None, 0, 0);
			cGrp.CNBlocks.Add(cn);
			cGrp.RecordSize += recordSize;
			// MDF V3 has a record size limit
			if (Type == MDFType.V3 && recordSize > 65535)
				throw new ArgumentException(string.Format(Resources.strMDFRecordSizeExeeded, Type, 65534));
			return handle;
		}

		/// <summary>
		/// Adds a channel whose raw values are shown through the given value-to-text table.
		/// </summary>
		public void addMeasurement(int handle, string name, string unit,
			double lowerLimit, double upperLimit, DATA_TYPE dt, BYTEORDER_TYPE bo,
			IDictionary<double, string> textTable, string description = null, int bitOffset = 0)
		{
			setLastValues(handle, name, unit, lowerLimit, upperLimit, dt, bo,
				description, null, bitOffset, textTable, null, null);
		}

		/// <summary>
		/// Adds a channel whose raw ranges map to texts, with defaultText passed along for the
		/// range table.
		/// </summary>
		public void addMeasurement(int handle, string name, string unit,
			double lowerLimit, double upperLimit, DATA_TYPE dt, BYTEORDER_TYPE bo,
			IDictionary<double, sRange> rangeTable, string defaultText,
			string description = null, int bitOffset = 0)
		{
			setLastValues(handle, name, unit, lowerLimit, upperLimit, dt, bo,
				description, null, bitOffset, null, rangeTable, defaultText);
		}

		/// <summary>
		/// A para array with 2 entries gives a linear conversion and one with 6 a rational one;
		/// leaving it null stores raw values unconverted.
		/// </summary>
		public void addMeasurement(int handle, string name, string unit,
			double lowerLimit, double upperLimit, DATA_TYPE dt, BYTEORDER_TYPE bo,
			string description = null, double[] para = null, int bitOffset = 0)
		{
			setLastValues(handle, name, unit, lowerLimit, upperLimit, dt, bo,
				description, para, bitOffset, null, null, null);
		}

		/// <summary>
		/// Add list of measurements to data group.
		/// </summary>
        /// <param name="daqListNo">DAQ list number</param>
		/// <param name="convRefs">List of measurements.</param>
		/// <param name="arrayIndexBase">Array index base. 0 or 1 (Matlab)</param>
		/// <param name="cgComment">Comment for DAQ list.</param>
		public int addMeasurements(int daqListNo, IEnumerable<A2LCONVERSION_REF> convRefs, uint arrayIndexBase = 0, string cgComment = null) 
        {
            // Creates the group for one DAQ list and appends one channel per measurement, or per
            // array element, back to back after the timestamp. The group is stored under daqListNo
            // + 1, and daqListNo itself is returned because the indexer and addDataEntry apply
            // that shift; a list number that is already used throws. Returns -1 once receiving is
            // disabled.
            if (mReceivingDisabled) return -1;

			int handle = allocateHandle(daqListNo + 1, cgComment);
			ICGBLOCK cg = this[daqListNo];
			// always mark first 8 byte (0x00 0x00 .. 0x00) 
			// as 'used' even if all bits are set to 0
			long offset = cg.getRecordSize();

			ICCBLOCK ccBlock;
            
            foreach (A2LCONVERSION_REF convRef in convRefs)
            {
				ccBlock = null;
				// Measurements give offsetByte and bits from their bit mask; record layouts give a
				// byte array and no conversion block.
				SignalType sigType = getSignalType(convRef, out uint offsetByte, out uint bits);

				if (convRef is A2LMEASUREMENT meas)
					ccBlock = createCCBlock(meas);

				// Each channel or element reserves its own byte width, at least 1 byte, even when
				// several masked channels could share bytes.
				uint spaceToReserve = Math.Max(1, bits / 8);
                int arraySize = convRef is A2LMEASUREMENT m ? m.getArraySize() : 1;
                string name = convRef.Name;
                // Array elements share one conversion block and description and get consecutive
                // offsets; names get arrayIndexBase added, so base 1 gives x[1], x[2] and so on.
                for (int i = 0; i < arraySize; i++)
                {
                    if (arraySize > 1)
                        name = string.Format("{0}[{1}]", convRef.Name, i + arrayIndexBase);
                    ICNBLOCK cn = Type != MDFType.V4
                        ? (ICNBLOCK)new V3.CNBLOCK(sigType, ChannelType.Data,
                        name, convRef.Description, (uint)(offset * 8), offsetByte, bits, ccBlock, "", "", "")
                        : (ICNBLOCK)new V4.CNBLOCKV4(sigType, ChannelType.Data,
                        name, convRef.Description, (uint)(offset * 8), offsetByte, bits, ccBlock, SyncType.None, ChannelFlags.None, 0, 0);
                    cg.CNBlocks.Add(cn);
                    offset += spaceToReserve;
                    cg.RecordSize += spaceToReserve;
                    // MDF V3 has a record size limit
                    if (Type == MDFType.V3 && offset > 65535)
                        throw new ArgumentException(string.Format(Resources.strMDFRecordSizeExeeded, Type, 65534));
                }
			}
			return daqListNo;
		}

        /// <summary>
        /// Add list of measurements to data group.
        /// </summary>
        /// <param name="daqListNo">DAQ list number</param>
		/// <param name="measurements">List of measurements.</param>
		/// <param name="arrayIndexBase">Array index base. 0 or 1 (Matlab)</param>
		/// <param name="cgComment">Comment for DAQ list.</param>
		public int addMeasurements(int daqListNo, IEnumerable<DAQMeasurement> measurements, uint arrayIndexBase = 0,
			string cgComment = null)
		{
            // Works like the other overload, but each DAQMeasurement selects one element of its
            // measurement, so only that element gets a channel; an index outside the array size
            // throws ArgumentOutOfRangeException.
            if (mReceivingDisabled) return -1;
			int handle = allocateHandle(daqListNo + 1, cgComment);
			ICGBLOCK cg = this[daqListNo];
			// always mark first 8 byte (0x00 0x00 .. 0x00) 
			// as 'used' even if all bits are set to 0
			long offset = cg.getRecordSize();

			foreach (DAQMeasurement measurement in measurements)
			{
				A2LMEASUREMENT meas = measurement.Measurement;
				int arraySize = meas.getArraySize();
				if (measurement.Index < 0 || measurement.Index >= arraySize)
					throw new ArgumentOutOfRangeException($"{meas.Name} index out of range");

				SignalType sigType = getSignalType(meas, out uint offsetByte, out uint bits);
				ICCBLOCK ccBlock = createCCBlock(meas);
				uint spaceToReserve = Math.Max(1, bits / 8);
				string name;
				// Only real arrays get the index suffix, e.g. index 2 with base 1 gives name[3].
				if (arraySize != 1)
					name = string.Format("{0}[{1}]", meas.Name, measurement.Index + arrayIndexBase);
				else name = meas.Name;
                ICNBLOCK cn = Type != MDFType.V4
                    ? (ICNBLOCK)new V3.CNBLOCK(sigType, ChannelType.Data,
                    name, meas.Description, (uint)(offset * 8), offsetByte, bits, ccBlock, "", "", "")
                    : (ICNBLOCK)new V4.CNBLOCKV4(sigType, ChannelType.Data,
                    name, meas.Description, (uint)(offset * 8), offsetByte, bits, ccBlock, SyncType.None, ChannelFlags.None, 0, 0);
                cg.CNBlocks.Add(cn);
				offset += spaceToReserve;
				cg.RecordSize += spaceToReserve;
				// MDF V3 has a record size limit
				if (Type == MDFType.V3 && offset > 65535)
					throw new ArgumentException(string.Format(Resources.strMDFRecordSizeExeeded, Type, 65534));
			}
			return daqListNo;
		}


		/// <summary>
		/// <para>
		/// Add source information. Not supported for MDF 3.
		/// </para>
		/// </summary>
		/// <param name="handle">Channel group handle.</param>
		/// <param name="source">Acquisition source type.</param>
		/// <param name="bus">Bus type.</param>
		/// <param name="name">Source name.</param>
		/// <param name="path">Source path.</param>
		/// <param name="comment">Comment.</param>
		/// <param name="flags">Information flags.</param>
		public void addSourceInformation(int handle, SourceType source, BusType bus = BusType.NONE, 
			string name = null, string path = null, string comment = null, SourceFlags flags = SourceFlags.None)
		{
			if (Type == MDFType.V3)
				throw new ArgumentException(string.Format("Method not supported for {0}", Type));
            
			// Uses the same +1 shift for non-negative handles as the indexer; the acquisition
			// source is attached to the V4 CG block.
			int hnd = handle < 0 ? handle : handle + 1;
			if (!mChannelGroups.TryGetValue(hnd, out ChannelGroup grp))
				throw new ArgumentException(string.Format(Resources.strMDFHandleNotAllocated, handle));

			((V4.CGBLOCKV4) grp.CGBlock).AcquisitionSource = new V4.SIBLOCKV4(source, bus, name, path, comment, flags);
		}

		/// <summary>
		/// Gets the CG block instance associated with the specified handle.
		/// </summary>
		public ICGBLOCK this[int handle] {
			get {
				// Non-negative handles are DAQ-style numbers stored one higher; negative handles,
				// including automatic ones and the annotation key int.MinValue, are used as they
				// are. An unknown handle returns null instead of throwing.
				int hnd = handle >= 0 ? handle + 1 : handle;
                return mChannelGroups.TryGetValue(hnd, out ChannelGroup grp) ? grp.CGBlock : (ICGBLOCK) null;
			}
		}

		/// <summary>
		/// Appends one record whose payload must be RecordSize - 8 bytes, the rest being the
		/// timestamp. Only an exact length returns true: with RecordSize 12, 4 bytes returns true,
		/// 3 bytes writes nothing and returns false, and 6 bytes is written with a length of 4 and
		/// returns false. readBackValues, when given, receives this record's decoded physical
		/// values.
		/// </summary>
		public bool addDataEntry(int handle, double timestamp, byte[] data, List<double> readBackValues = null)
		{
			if (mReceivingDisabled) return false;

            int hnd = handle >= 0 ? handle + 1 : handle;
            if (!mChannelGroups.TryGetValue(hnd, out ChannelGroup grp))
				throw new ArgumentException(string.Format(Resources.strMDFHandleNotAllocated, handle));

			ICGBLOCK cg = grp.CGBlock;
			
			// MDF 3 supports a max #of records per CG, which should be obeyed
			if (Type == MDFType.V3 &&
				cg.RecordCount == uint.MaxValue || cg.RecordCount == ulong.MaxValue)
				return false;

			bool ret = cg.RecordSize - 8 == data.Length;
			if (cg.RecordSize - 8 > data.Length)
				return ret;

			// The first record creates the group's writer list, and from then on no more channels
			// can be added. With compression, the transpose width is the full record size
			// including the timestamp.
			if (cg.RecordCount == 0)
			{
				ZipType zip = Compress ? ZipType.TransposeAndDeflate : ZipType.None;
				uint ts = zip == ZipType.TransposeAndDeflate ? (uint)cg.getRecordSize() : 0;
				mDataBlockLookup[cg.DGBlock] = 
					new List<MDFZipWriter>(new[] { new MDFZipWriter(zip, ts) });
			}

			List<MDFZipWriter> zds = mDataBlockLookup[cg.DGBlock];
			MDFZipWriter zd = zds[zds.Count - 1];
            // The relative timestamp becomes the group's last time and is written together with
            // the payload.
            grp.mLastTimestamp = getTimestampDiff(timestamp, grp.mLastTimestamp);
			zd.Write(grp.mLastTimestamp, data, (int) cg.RecordSize - 8);

			if (readBackValues != null)
				setReadBackValues(cg, data, readBackValues);

            // Min of the master conversion comes from the first record and Max is updated on every
            // record, so together they give the stored time range.
            if (cg.RecordCount == 0)
            {
				// min/max supports V4.1 files only
				cg.CNBlocks[0].CCBlock.Min = grp.mLastTimestamp;
			}
			cg.CNBlocks[0].CCBlock.Max = grp.mLastTimestamp;
            
			// Splits as soon as another full record would no longer fit below
			// MAX_UNCOMPRESSED_ZIP, and builds the next writer from the one just finished.
			if (zd.ZipType != ZipType.None && zd.Position >
			  Constants.MAX_UNCOMPRESSED_ZIP - cg.RecordSize)
			{
				// V4.1 specification allows a maximum of 4 mb for DT blocks,
				// thus split the file into smaller chunks (see db field at DZBLOCK)
				zd.Finish(true);
				zds.Add(new MDFZipWriter(zd));
			}
			// Both counters change only after a record was written, so refused entries leave
			// RecordCount and DataReceived untouched.
			cg.RecordCount++;
            DataReceived = true;
            return ret;
		}

		/// <summary>
		/// Records a text at a timestamp in a separate group under key int.MinValue, created on
		/// first use and inserted as the first DG so it is written before the data groups. Its
		/// records hold an 8-byte time plus a string channel as wide as the longest text so far.
		/// The group has no entry in mDataBlockLookup, which is how both write callbacks recognise
		/// it.
		/// </summary>
		public void addAnnotation(double timestamp, string text)
		{
			if (mReceivingDisabled) return;
			ICGBLOCK grpAnnotation = null;
			if (!mChannelGroups.ContainsKey(int.MinValue))
			{
				mAnnotations = new AnnotationList();

				IDGBLOCK dg = Type != MDFType.V4 ? (IDGBLOCK)new V3.DGBLOCK() : new DGBLOCKV4();
				dg.OnWriteRawData += new EventHandler<WriteRawDataEventArgs>(DGBlock_OnWriteData);

				grpAnnotation = Type != MDFType.V4 ? (ICGBLOCK)new V3.CGBLOCK(dg, "Annotations") : new CGBLOCKV4(dg, "Annotations");

				dg.CGBlocks.Add(grpAnnotation);
                mHDBlock.DGBlocks.Insert(0, dg);

				// add master channel
				grpAnnotation.CNBlocks.Add(getMasterChannel(Type));
				// The text channel starts at bit 64, right after the time master, and has zero
				// width until the first text is added.
				ushort offset = 8 * 8;
                ICNBLOCK cnAnnotation = Type != MDFType.V4
                    ? (ICNBLOCK) new V3.CNBLOCK(SignalType.STRING, ChannelType.Data,
                    "Annotation", string.Empty, (uint) offset, 0, 0, 
                    new V3.CCBLOCK(ConversionType.None, string.Empty, double.NaN, double.NaN), "", "", "")
                    : (ICNBLOCK)new V4.CNBLOCKV4(SignalType.STRING, ChannelType.Data,
                    "Annotation", string.Empty, (uint)offset, 0, 0, null, SyncType.None, ChannelFlags.None, 0, 0);
				grpAnnotation.CNBlocks.Add(cnAnnotation);
                mChannelGroups[int.MinValue] = new ChannelGroup(grpAnnotation);
			}
			else
            {
                ChannelGroup cGrp = mChannelGroups[int.MinValue];
                grpAnnotation = cGrp.CGBlock;
            }
            ChannelGroup grp = mChannelGroups[int.MinValue];

			grp.CGBlock.RecordCount++;
            // Annotations share the writer-wide time base but skip the backward check, so their
            // times may go down.
            grp.mLastTimestamp = getTimestampDiff(timestamp, grp.mLastTimestamp, true);
            mAnnotations.Add(new Annotation(grp.mLastTimestamp, text));

            if (mAnnotations.Count == 1)
				// min/max supports V4.1 files only
				grpAnnotation.CNBlocks[0].CCBlock.Min = grp.mLastTimestamp;
			grpAnnotation.CNBlocks[0].CCBlock.Max = grp.mLastTimestamp;
            
			// Width and record size are recomputed on each call, e.g. MaxLength 20 gives 160 bits
			// and a record size of 28.
			ICNBLOCK cn = grpAnnotation.CNBlocks[1];
			cn.NoOfBits = (uint) mAnnotations.MaxLength * 8;
			grpAnnotation.RecordSize = 8 + cn.NoOfBits / 8;
        }

		/// <summary>
		/// Save MDF file.
		/// </summary>
		/// <param name="path">Path of the file to write.</param>
		/// <returns>false if writing the file failed.</returns>
		public bool save(string path)
		{
			// Returns true without writing when already saved, or when no data record was ever
			// accepted; annotations alone do not set DataReceived.
			if (mSaved || !DataReceived)
				return true;
            // Receiving is switched off before writing so no record or channel is added while the
            // file is produced, and it stays off even if writing fails.
            mReceivingDisabled = true;
            try
            {
                // Random access fits the backward seeks OnWriteDataV4 makes to fill in the HL and
                // DL blocks.
                using (FileStream fs = new FileStream(path, FileMode.Create, FileAccess.Write,
					FileShare.None, Constants.FILE_CACHE, FileOptions.RandomAccess))
				using (BinaryWriter bw = new BinaryWriter(fs))
                {
					mIDBlock.writeBlock(bw, true);
					// The buffered records reach the file through the DG handlers while the header
					// block is written.
					mHDBlock.writeBlock(bw, true);
				}
				mSaved = true;
				return true;
            }
            catch {  /*Ignore */  }
            return false;
		}

		public void Dispose()
        {
            // Marking the writer saved makes later save calls return true without writing, and
            // disabling receiving makes the input methods ignore further calls.
            mReceivingDisabled = mSaved = true;
			// Groups without records hold null lists and are skipped; every other writer is
			// disposed before both tables are cleared.
			foreach (var item in mDataBlockLookup.Values)
				if (item != null)
					foreach (var data in item)
						data.Dispose();
			mDataBlockLookup.Clear();
			mChannelGroups.Clear();
        }

        #endregion public methods

        #region private members

		/// <summary>
		/// Pairs a CG block with that group's last relative timestamp, NaN until its first entry,
		/// which getTimestampDiff uses for the backward check.
		/// </summary>
		private sealed class ChannelGroup
		{
			public readonly ICGBLOCK CGBlock;
			public double mLastTimestamp;

			public ChannelGroup(ICGBLOCK cg) {
				this.CGBlock = cg;
                mLastTimestamp = double.NaN;
			}
		}

        /// <summary>
        /// Holds automatic handles from int.MinValue + 1 upward, DAQ numbers plus one, and
        /// int.MinValue for the annotation group.
        /// </summary>
        private readonly Dictionary<int, ChannelGroup> mChannelGroups;

        /// <summary>
        /// Dictionary of IDGBLOCK versus list of created MDFZipWriter files.
        /// </summary>
        private readonly Dictionary<IDGBLOCK, List<MDFZipWriter>> mDataBlockLookup;

        /// <summary>
        /// Created by the first addAnnotation and set to null by the V4 callback once its records
        /// are written.
        /// </summary>
        private AnnotationList mAnnotations;

		private int mLastHandle;
		/// <summary>
		/// IDENTIFIER
		/// </summary>
		private IIDBLOCK mIDBlock;
		/// <summary>
		/// HEADER
		/// </summary>
		private IHDBLOCK mHDBlock;
		/// <summary>
		/// Both flags are volatile, so a change made by save or Dispose is visible to other threads
		/// calling the input methods.
		/// </summary>
		private volatile bool mSaved = false;
        private volatile bool mReceivingDisabled = false;
        /// <summary>
        /// Writer-wide time base shared by all groups, set and moved only by getTimestampDiff.
        /// </summary>
        private double mLastTimestamp;
        private readonly MDFType mType;
        private readonly bool mCompress;

		private bool mDataReceived = false;
        #endregion private members
    }
}
