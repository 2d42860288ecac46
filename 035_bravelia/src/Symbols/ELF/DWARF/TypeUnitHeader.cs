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

		#endregion
	}
}
