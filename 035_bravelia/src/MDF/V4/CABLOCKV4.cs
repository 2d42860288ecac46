/*
 * Parses the fixed part of a block after its shared header, reading in this order: two single-byte
 * enum codes, a 16-bit dimension count, 32-bit flags, two 32-bit base values and a 64-bit size.
 * Each value is kept behind a settable property that is marked read-only for display in a property
 * grid.
 */
using System.IO;
using System.ComponentModel;

namespace bravelia.MDF.V4
{
    public sealed class CABLOCKV4 : BLOCKBASEV4
    {
        private CAType type;
        private CATemplate templateType;
        private ushort nDim;
        private CAFlags flags;
        private uint byteOffsetBase;
        private uint invalBitPosBase;
        private ulong dimSize;
        private double[] axisValue;
        private ulong[] cycleCount;

        internal CABLOCKV4(BinaryReader br)
        {
            readHeader(br);

            // Casting a byte to an enum does not validate it, so a code with no named member is
            // kept as its raw number.
            Type = (CAType)br.ReadByte();
            TemplateType = (CATemplate)br.ReadByte();
            NDim = br.ReadUInt16();
            Flags = (CAFlags)br.ReadUInt32();
            ByteOffsetBase = br.ReadUInt32();
            InvalBitPosBase = br.ReadUInt32();
            DimSize = br.ReadUInt64();
        }

        /// <summary>
        /// ReadOnly(true) only changes how a property grid shows the value; code can still assign
        /// through the setters.
        /// </summary>
        [Category("Data"), ReadOnly(true)]
        public CAType Type { get => type; set => type = value; }

        [Category("Data"), ReadOnly(true)]
        public CATemplate TemplateType { get => templateType; set => templateType = value; }

        [Category("Data"), ReadOnly(true)]
        public ushort NDim { get => nDim; set => nDim = value; }

        [Category("Data"), ReadOnly(true)]
        public CAFlags Flags { get => flags; set => flags = value; }

        [Category("Data"), ReadOnly(true)]
        public uint ByteOffsetBase { get => byteOffsetBase; set => byteOffsetBase = value; }

        [Category("Data"), ReadOnly(true)]
        public uint InvalBitPosBase { get => invalBitPosBase; set => invalBitPosBase = value; }

        [Category("Data"), ReadOnly(true)]
        public ulong DimSize { get => dimSize; set => dimSize = value; }

        [Category("Data"), ReadOnly(true)]
        public double[] AxisValue { get => axisValue; set => axisValue = value; }

        [Category("Data"), ReadOnly(true)]
        public ulong[] CycleCount { get => cycleCount; set => cycleCount = value; }
    }
}
