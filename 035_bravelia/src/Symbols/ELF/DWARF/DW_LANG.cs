/*
 * Int-backed DWARF language codes, as carried by a unit's language attribute. Only some members
 * have Description text.
 */
using System.ComponentModel;

namespace bravelia.Symbols.ELF.DWARF
{
	/// <summary>
	/// 7.12 Language Names
	/// </summary>
	public enum DW_LANG : int
	{
		/// <summary>
		/// Unknown is 0, so default(DW_LANG) reads as Unknown.
		/// </summary>
		Unknown = 0x0000,
		[Description("ISO C:1989")]
		C89 = 0x0001,
		[Description("Non-standardized C, such as K&R")]
		C = 0x0002,
		[Description("ISO Ada:1983")]
		Ada83 = 0x0003,
		[Description("ISO C++:1998")]
		C_plus_plus = 0x0004,
		Cobol74 = 0x0005,
		Cobol85 = 0x0006,
		Fortran77 = 0x0007,
		Fortran90 = 0x0008,
		Pascal83 = 0x0009,
		Modula2 = 0x000a,
		Java = 0x000b,
		[Description("ISO C:1999")]
		C99 = 0x000c,
		[Description("ISO Ada:1995")]
		Ada95 = 0x000d,
		Fortran95 = 0x000e,
		PLI = 0x000f,
		[Description("Objective C")]
		ObjC = 0x0010,
		[Description("Objective C++")]
		ObjC_plus_plus = 0x0011,
		UPC = 0x0012,
		D = 0x0013,
		Python = 0x0014,
		Go = 0x0016,
		C_plus_plus_11 = 0x001a,
		C11 = 0x001d,
		C_plus_plus_14 = 0x0021,
		Fortran03 = 0x0022,
		Fortran08 = 0x0023,
		/// <summary>
		/// lo_user and hi_user bound the vendor range 0x8000–0xFFFF. The vendor members declared
		/// after hi_user lie inside that range. Their declaration order has no effect, because
		/// Enum.GetValues returns members sorted by value.
		/// </summary>
		lo_user = 0x8000,
		hi_user = 0xFFFF,
		Mips_Assembler = 0x8001,
		Upc = 0x8765,
		HP_Bliss = 0x8003,
		HP_Basic91 = 0x8004,
		HP_Pascal91 = 0x8005,
		HP_IMacro = 0x8006,
		HP_Assembler = 0x8007,
	}
}
