using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

namespace bravelia.MDF.V4
{
    /// <summary>
    /// Represents the <b>Sample Reduction Block</b> (<b>Wrapper class</b>)_
    /// </summary>
    /// <remarks>
    /// SRBLOCKV4 objects are accessible via the <see cref="CGBLOCKV4.SRBlocks"/> property.
    /// All data blocks can also be found via the <see cref="BLOCKBASEV4.Blocks"/> property.
    /// </remarks>
    public sealed partial class SRBLOCKV4 : DataContainerV4, ISRBLOCK, IMDFBlock
    {
        private EventHandler<WriteRawDataEventArgs> writeRawData;
        private readonly ulong nrOfRedSamples;
        private readonly double lenOfTimeInt;
        private readonly SRFlags flags;


        /// <summary>
        /// The fixed fields follow the links: 8-byte reduced sample count, 8-byte interval length,
        /// 1-byte flags.
        /// </summary>
        internal SRBLOCKV4(BinaryReader br)
        {
            readDataContainer(br, 1);
            long saveValsLink = links[1];
            nrOfRedSamples = br.ReadUInt64();
            lenOfTimeInt = br.ReadDouble();
            flags = (SRFlags)br.ReadByte();
        }

        /// <summary>
        /// Event which is invoked, when it is required to write raw data via a BinaryWriter.
        /// </summary>
        public event EventHandler<WriteRawDataEventArgs> OnWriteRawData
        {
            // Compare-and-swap loop. It retries until no other thread has replaced the delegate
            // between the read and the swap, so concurrent subscriptions are not lost.
            add
            {
                EventHandler<WriteRawDataEventArgs> handler = writeRawData;
                EventHandler<WriteRawDataEventArgs> assumed;
                do
                {
                    assumed = handler;
                    EventHandler<WriteRawDataEventArgs> newhandler = (EventHandler<WriteRawDataEventArgs>)Delegate.
                        Combine(assumed, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref writeRawData, newhandler, assumed);
                } while (handler != assumed);
            }
            // Same retry loop as add, so concurrent removals are not lost.
            remove
            {
                EventHandler<WriteRawDataEventArgs> handler = writeRawData;
                EventHandler<WriteRawDataEventArgs> assumed;
                do
                {
                    assumed = handler;
                    EventHandler<WriteRawDataEventArgs> newhandler = (EventHandler<WriteRawDataEventArgs>)Delegate.
                        Remove(assumed, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref writeRawData, newhandler, assumed);
                } while (handler != assumed);
            }
        }


        /// <summary>
		/// Number of reduced samples
		/// </summary>
		[Category("Data"), DisplayName("Number of reduced samples")]
        public ulong NrOfRedSamples { get { return nrOfRedSamples; } }

        /// <summary>
        /// Length of time interval[s]
        /// </summary>
        [Category("Data"), DisplayName("Length of time interval[s]")]
        public double LenOfTimeInt { get { return lenOfTimeInt; } }

        /// <summary>
        /// SR-block flags
        /// </summary>
        [Category("Data")]
        public SRFlags Flags { get { return flags; } }


        /// <summary>
        /// The header space is skipped and the data goes right after it. saveValsStart records
        /// where that data begins.
        /// </summary>
        public override long writeBlock(BinaryWriter bw, bool isLast = true)
        {
            long startPos = bw.BaseStream.Position,
                endPos = startPos,
                saveValsStart = startPos;

            // Write data
            bw.BaseStream.Position += BlockSize;
            saveValsStart = bw.BaseStream.Position;
            // With a handler, the handler writes the raw data, and the stream position it leaves
            // marks the block's end.
            if (writeRawData != null)
            {
                writeRawData(this, new WriteRawDataEventArgs(this, bw));
                endPos = bw.BaseStream.Position;
                if (!isLast)
                    NextLink = endPos;
            }
            else
            {
                // Without a handler nothing is written here. A non-last block uses its stored
                // NextLink as its end. The last one adds the BlockSize of each entry in Blocks, so
                // a start of 1000 with sizes 24 and 40 gives 1064.
                if (!isLast) // write last block's endposition
                    endPos = NextLink;
                else
                {// overwrite endPos
                    endPos = saveValsStart;
                    foreach (BLOCKBASEV4 block in Blocks)
                        endPos += block.BlockSize;
                }
            }

            // write header and SRBLOCK part
            bw.BaseStream.Position = startPos;
            base.writeBlock(bw);
            // this.links are written only when the block has none loaded.
            if (links == null)
            {
                bw.Write(NextLink);
                bw.Write(saveValsStart);
            }
            bw.Write(NrOfRedSamples);
            bw.Write(LenOfTimeInt);
            bw.Write((byte)Flags);
            bw.BaseStream.Position = endPos;
            return startPos;
        }
    }
}
