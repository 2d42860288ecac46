/*
 * Event data carrying the block being written and the BinaryWriter that handlers write its raw
 * data to.
 */
using System;
using System.IO;

namespace bravelia.MDF
{
    public sealed class WriteRawDataEventArgs : EventArgs
    {
        public readonly IMDFBlock Block;
        public readonly BinaryWriter Bw;
        internal WriteRawDataEventArgs(IMDFBlock block, BinaryWriter bw)
        {
            Block = block;
            Bw = bw;
        }
    }
}
