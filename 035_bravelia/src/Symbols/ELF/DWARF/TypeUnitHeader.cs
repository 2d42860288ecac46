using System;
using System.Runtime.CompilerServices;

namespace bravelia.Symbols.ELF.DWARF
{
	/// <summary>
	/// 7.5.1.3 Type Unit Header
	/// </summary>
	public sealed class TypeUnitHeader : CompilationUnitHeader
	{
		#region Properties

		/// <summary>
		/// An 8-byte signature identifying the type held in this unit.
		/// </summary>
		internal readonly ulong TypeSignature;

		/// <summary>
		/// Offset of the type entry, counted from the start of this unit's header.
		/// </summary>
		internal readonly ulong TypeOffset;

		/// <summary>
		/// A type unit header: the compilation unit fields, then the 8-byte type signature and the
		/// offset of the type entry (4 or 8 bytes).
		/// </summary>
		internal TypeUnitHeader(System.IO.BinaryReader br, bool changeEndianess, ref int bytesDone) : base(br, changeEndianess, ref bytesDone)
		{
			TypeSignature = (ulong)DWARFInfo.readValue(br, 8, changeEndianess);
			TypeOffset = (ulong)DWARFInfo.readValue(br, Is64Bit ? 8 : 4, changeEndianess);
			bytesDone += Is64Bit ? 16 : 12;
		}

		#endregion
	}
}
