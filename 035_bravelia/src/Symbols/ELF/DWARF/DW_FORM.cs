/*
 * Byte-backed DWARF form codes that say how each attribute value is encoded. Values 2 and 26–31
 * have no member.
 */
using System.Runtime.CompilerServices;
namespace bravelia.Symbols.ELF.DWARF
{
	/// <summary>
	/// 7.5.6 Form Encodings
	/// </summary>
	public enum DW_FORM : byte
	{
		addr = 1,
		block2 = 3,
		block4 = 4,
		data2 = 5,
		data4 = 6,
		data8 = 7,
		strng = 8,
		block = 9,
		block1 = 10,
		data1 = 11,
		flag = 12,
		sdata = 13,
		strp = 14,
		udata = 15,
		ref_addr = 16,
		ref1 = 17,
		ref2 = 18,
		ref4 = 19,
		ref8 = 20,
		ref_udata = 21,
		/// <summary>
		/// indirect means the real form code follows in the data as an unsigned LEB128 value.
		/// </summary>
		indirect = 22,
		sec_offset = 23,
		exprloc = 24,
		flag_present = 25,
		ref_sig8 = 32,
	}
}
