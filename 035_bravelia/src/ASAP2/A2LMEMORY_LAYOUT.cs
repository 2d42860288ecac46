/*
 * Describes a memory segment by program type, start address, size and an integer offset array. It
 * is filled either by the parsing constructor, which advances the caller's offset, or by
 * parseParameterList. writeNode writes all fields on one line. getRefNodes and IA2LMemory.contains
 * use the same test for membership: address at or above Address and less than Size past it. The
 * segment counts as read-only unless its type is PRG_DATA.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using System.ComponentModel;
using System.IO;

using bravelia.ASAP2.Helpers;
using bravelia.Helpers;


namespace bravelia.ASAP2
{
    public sealed class A2LMEMORY_LAYOUT : A2LNODE, IA2LMemory
    {
        public A2LMEMORY_LAYOUT()
        {
            // Cloning gives each instance its own array, so writing into Offsets never changes the
            // shared DefaultIntArray.
            Offsets = (int[])A2LNODE.DefaultIntArray.Clone();
            Type = A2LType.MEMORY_LAYOUT;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                StringBuilder sb = new StringBuilder();
                // Address and Size are written in hex and the offsets in decimal, each followed by
                // one space.
                sb.Append($"{PrgType} {toHex(Address)} {toHex(Size)} ");
                for (int i = 0; i < Offsets.Length; i++)
                {
                    sb.Append($"{Offsets[i]} ");
                }
                // Removes the trailing space left after the last value.
                sb.Remove(sb.Length - 1, 1);
                writeValue(wr, indent, null, sb.ToString());
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal A2LMEMORY_LAYOUT(int startLine) : base(startLine) { Offsets = (int[])DefaultIntArray.Clone(); }

        /// <summary>
        /// Reads eight tokens from the caller's list: type, address, size and five offsets. Because
        /// offset is passed by ref, the caller continues right after the layout. DefaultIntArray
        /// must have at least five entries.
        /// </summary>
        internal A2LMEMORY_LAYOUT(A2LParser parser, int startLine, List<string> parameterList, ref int offset) : base(startLine)
        {
            Offsets = (int[])DefaultIntArray.Clone();
            EndLine = startLine;
            Type = A2LType.MEMORY_LAYOUT;
            PrgType = parameterList[offset++].parseEnum<PRG_TYPE>(parser, null, false);
            Address = (uint)parameterList[offset++].parse2IntVal();
            Size = (uint)parameterList[offset++].parse2IntVal();
            for (int i = 0; i < 5; i++)
            {
                Offsets[i] = (int)parameterList[offset++].parse2IntVal();
            }
        }

        /// <summary>
        /// Attribute describing the memory section type. Use the keyword data instead of data_page.
        /// </summary>
        [Category(Constants.CATData)]
        [XmlAttribute]
        public PRG_TYPE PrgType { get; set; }
        /// <summary>
        /// Attribute describing the address of the memory segment (start address).
        /// </summary>
        [Category(Constants.CATData)]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        public uint Address { get; set; }
        /// <summary>
        /// Attribute describing the size of the memory segment .
        /// </summary>
        [Category(Constants.CATData)]
        [XmlAttribute]
        [TypeConverter(typeof(TCHexType))]
        public uint Size { get; set; }
        /// <summary>
        /// Offsets of the memory layout.
        /// </summary>
        [Category(Constants.CATData), DefaultValue(null)]
        public int[] Offsets { get; set; }


        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int offset = startIndex;
            PrgType = parameterList[offset++].parseEnum<PRG_TYPE>(parser, null, false);
            Address = (uint)parameterList[offset++].parse2IntVal();
            Size = (uint)parameterList[offset++].parse2IntVal();
            // The number of offsets read here is Offsets.Length, whereas the parsing constructor
            // always reads five.
            for (int i = 0; i < Offsets.Length; i++)
            {
                Offsets[i] = (int)parameterList[offset++].parse2IntVal();
            }
            return true;
        }

        public override System.Collections.Generic.IEnumerable<A2LNODE> getRefNodes()
        {
            var parentProject = this.getParent<A2LPROJECT>();
            // Returns the parent project's characteristics whose address lies inside the segment.
            // Where is evaluated lazily, on enumeration.
            return parentProject.CharDict.Values.Where(x => x.Address >= this.Address && x.Address - this.Address < this.Size);
        }

        #region IMemory
        string IA2LMemory.toUserDescriptrion() => String.Format("Memory layout\n\tType\t{0}\n\tAddress\t0x{1:X8}\n\tSize\t0x{2:X8}", this.PrgType, this.Address, this.Size);
        /// <summary>
        /// Subtracting instead of comparing with Address + Size keeps the uint sum from wrapping.
        /// With Address 0x1000 and Size 0x100, 0x10FF is inside and 0x1100 is not.
        /// </summary>
        bool IA2LMemory.contains(uint address) { return address >= this.Address && address - this.Address < this.Size; }
        /// <summary>
        /// Any PrgType other than PRG_DATA makes the segment read-only.
        /// </summary>
        bool IA2LMemory.IsReadOnly => this.PrgType != PRG_TYPE.PRG_DATA;
        #endregion
    }
}
