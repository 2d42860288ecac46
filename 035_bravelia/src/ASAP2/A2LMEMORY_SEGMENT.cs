/*
 * Describes one block of memory by program type, memory type, attribute, start address, byte size
 * and a fixed-length array of offsets, and reads and writes it as a MEMORY_SEGMENT block.
 * parseParameterList fills the fields in file order, and writeNode writes them back in the same
 * order on one value line after the description. Through IA2LMemory it tests whether an address
 * falls inside the block, reports whether the block is read-only and builds a readable summary.
 * getRefNodes finds the project's CharDict entries whose address lies in the block.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

using bravelia.ASAP2.Properties;
using bravelia.Helpers;
using bravelia.ASAP2.Helpers;
using System.Text;

namespace bravelia.ASAP2
{
	/// <summary>
	/// MEMORY_SEGMENT
	/// </summary>
	public sealed class A2LMEMORY_SEGMENT : A2LNAMEDNODE, IA2LMemory, IA2LDescription
	{
		#region NamedVariables

        string _Description;
		MEMORYPRG_TYPE _Type;
		MEMORY_TYPE _MemoryType;
		MEMORY_ATTRIBUTE _MemoryAttribute;
		uint _Address;
		uint _Size;
        /// <summary>
        /// Its length comes from DefaultIntArray and sets how many offsets are parsed and written.
        /// </summary>
        int[] _Offsets;

		#endregion

		#region Constructor

        /// <summary>
        /// Copy constructor
        /// </summary>
        public A2LMEMORY_SEGMENT(A2LMEMORY_SEGMENT node, A2LNODE parent)
            : base(node, parent)
        {
            // Starts from a clone of the default array so this instance doesn't share that array.
            // The source's offsets are cloned only when they differ from the default, and
            // otherwise the fresh clone is kept.
            _Offsets = (int[])DefaultIntArray.Clone();
            Description = node.Description;
            Address = node.Address;
            Size = node.Size;
            PrgType = node.PrgType;
            MemoryType = node.MemoryType;
            MemoryAttribute = node.MemoryAttribute;
            if (!Offsets.SequenceEqual(node.Offsets))
                Offsets = (int[])node.Offsets.Clone();

        }

        /// <summary>
        /// Creates a new instance of the <see cref="A2LMEMORY_SEGMENT"/> class.
        /// </summary>
        public A2LMEMORY_SEGMENT()
            : base()
        {
            _Offsets = (int[])DefaultIntArray.Clone();
            Type = A2LType.MEMORY_SEGMENT;
        }

		#endregion

		#region IA2LWriter

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string line = getContextIndent(this, true);

                // Writes a blank line, then the description as an escaped string, then all
                // remaining fields on a single value line.
                wr.WriteLine();
                write(wr, line, true, null, escapeStr(Description));

                StringBuilder sb = new StringBuilder();
                // Address and size are written in hex. The format string ends in a space, and each
                // offset then adds a number followed by a space.
                sb.AppendFormat("{0} {1} {2} {3} {4} ", PrgType.ToString(),
                    MemoryType.ToString(),
                    MemoryAttribute.ToString(),
                    toHex(Address),
                    toHex(Size)
                    );
                for (int i = 0; i < Offsets.Length; i++)
                    sb.AppendFormat("{0} ", Offsets[i]);

                // Drops the final space. There is always one to drop, since the format above ends
                // with a space even when there are no offsets.
                sb.Remove(sb.Length - 1, 1);
                writeValue(wr, line, null, sb.ToString());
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

		#endregion

		#region IA2LNode

        internal A2LMEMORY_SEGMENT(int startLine)
            : base(startLine)
        {
            _Offsets = (int[])DefaultIntArray.Clone();
        }

		#endregion

		#region Properties

        /// <summary>
        /// MemorySegment description 
        /// </summary>
        [XmlAttribute, Editor(typeof(MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [Category("Data")]
        public string Description { get { return _Description; } set { _Description = value; } }

        /// <summary>
        /// Program or data.
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        public MEMORYPRG_TYPE PrgType
		{
			get { return _Type; }
			set { _Type = value; }
		}

        /// <summary>
        /// Logical group of flags, defined by Specification group
        /// </summary>
        [XmlAttribute]
        [Category("Data")]
        public MEMORY_TYPE MemoryType
		{
			get { return _MemoryType; }
			set { _MemoryType = value; }
		}

        /// <summary>
        /// External:, internal, volatile memory, ...
        /// </summary>
        [Category("Data")]
        [XmlAttribute]
        public MEMORY_ATTRIBUTE MemoryAttribute
		{
			get { return _MemoryAttribute; }
			set { _MemoryAttribute = value; }
		}

        /// <summary>
        /// First address of a contiguous block of data.
        /// </summary>
        [Category("Data")]
        [XmlAttribute, TypeConverter(typeof(TCHexType))]
        public uint Address
		{
			get { return _Address; }
			set { _Address = value; }
		}

        /// <summary>
        /// Defines the length in bytes of the described memory range.
        /// </summary>
        [XmlAttribute, TypeConverter(typeof(TCHexType))]
        [Category("Data")]
        public uint Size
		{
			get { return _Size; }
			set { _Size = value; }
		}

		/// <summary>
		/// Start offsets of indirection levels
		/// </summary>
		[Category("Data"), DefaultValue(null)]
		public int[] Offsets
		{
			get { return _Offsets; }
			set { _Offsets = value; }
		}

		#endregion

		#region IA2LNode

		internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
		{
			int nIndex = startIndex;

			Name = parameterList[nIndex++];
            Description = parameterList[nIndex++].unescapeStr();
            PrgType = parameterList[nIndex++].parseEnum<MEMORYPRG_TYPE>(parser, this, false);
            MemoryType = parameterList[nIndex++].parseEnum<MEMORY_TYPE>(parser, this, false);
            MemoryAttribute = parameterList[nIndex++].parseEnum<MEMORY_ATTRIBUTE>(parser, this, false);
            Address = (uint)parameterList[nIndex++].parse2IntVal();
            Size = (uint)parameterList[nIndex++].parse2IntVal();

            // Reads exactly as many offsets as the array already holds and overwrites its elements
            // in place. With five elements, the five tokens after the size are consumed.
            for (int i = 0; i < Offsets.Length; i++)
                Offsets[i] = (int)parameterList[nIndex++].parse2IntVal();

			return true;
		}

		#endregion

		#region Other

        public override IEnumerable<A2LNODE> getRefNodes()
        {
            // Selects entries whose address runs from Address up to but not including Address +
            // Size, e.g. 0x1000 to 0x10FF for Address 0x1000 and Size 0x100.
            return getParent<A2LPROJECT>().CharDict.Values.Where(x => x.Address >= Address && x.Address - Address < Size);
        }


        #region IA2LMemory

        string IA2LMemory.toUserDescriptrion()
        {
            // Puts the description on its own line only when it is not empty; address and size are
            // shown in hex.
            return string.Format("Memory segment {0}{1}\n\tType\t{2}\n\tAddress\t0x{3:X}\n\tSize\t0x{4:X}",
                Name, string.IsNullOrEmpty(Description) ? string.Empty : $"\n{Description}",
                PrgType.ToString(), Address, Size);
        }

        bool IA2LMemory.contains(uint address)
        {
            // Subtracting instead of comparing with Address + Size keeps the test right near the
            // top of the 32-bit range. For Address 0xFFFFFF00 and Size 0x100 the sum would wrap to
            // 0, yet 0xFFFFFFFF - 0xFFFFFF00 = 0xFF is below 0x100. A Size of 0 contains no
            // address.
            return address >= Address && address - Address < Size;
        }

        bool IA2LMemory.IsReadOnly
        {
            get
            {
                // Only CODE and DATA segments are writable; every other program type counts as
                // read-only.
                switch (PrgType)
                {
                    case MEMORYPRG_TYPE.CODE:
                    case MEMORYPRG_TYPE.DATA:
                        return false;
                    default:
                        return true;
                }
            }
        }

        public string getDescriptionAndAnnotation(bool addUserObjects, int maxLines)
        {
            // Starts from the shared description-and-annotation text built from this node's
            // Description, then appends the three types and the start and length in hex.
            var sb = new StringBuilder(getDescriptionAndAnnotation(Description, addUserObjects, maxLines));
            sb.Append((string.Format("\n\nType:{0}({1}/{2})\nStart:0x{3:X} Length:0x{4:X}",
                PrgType, MemoryType, MemoryAttribute, Address, Size)));
            return sb.ToString();
        }

        #endregion
        #endregion
    }
}
