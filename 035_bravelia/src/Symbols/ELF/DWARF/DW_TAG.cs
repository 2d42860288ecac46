/*
 * Uint-backed DWARF tag codes that name the kind of each debugging information entry. The default
 * 0 has no member, and unlisted codes such as 0x06 cast to unnamed values.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Symbols.ELF.DWARF
{
	/// <summary>
	/// 7.5.3 Entry Codes and Types
	/// </summary>
	public enum DW_TAG : uint
	{
		array_type = 0x01,
		class_type = 0x02,
		entry_point = 0x03,
		enumeration_type = 0x04,
		formal_parameter = 0x05,
		imported_declaration = 0x08,
		label = 0x0a,
		lexical_block = 0x0b,
		member = 0x0d,
		pointer_type = 0x0f,
		reference_type = 0x10,
		/// <summary>
		/// compile_unit is the root entry of each compilation unit's entry tree.
		/// </summary>
		compile_unit = 0x11,
		string_type = 0x12,
		structure_type = 0x13,
		subroutine_type = 0x15,
		typedef = 0x16,
		union_type = 0x17,
		unspecified_parameters = 0x18,
		variant = 0x19,
		common_block = 0x1a,
		common_inclusion = 0x1b,
		inheritance = 0x1c,
		inlined_subroutine = 0x1d,
		module = 0x1e,
		ptr_to_member_type = 0x1f,
		set_type = 0x20,
		subrange_type = 0x21,
		with_stmt = 0x22,
		access_declaration = 0x23,
		base_type = 0x24,
		catch_block = 0x25,
		const_type = 0x26,
		constant = 0x27,
		enumerator = 0x28,
		friend = 0x2a,
		namelist = 0x2b,
		namelist_item = 0x2c,
		packed_type = 0x2d,
		subprogram = 0x2e,
		template_type_parameter = 0x2f,
		template_value_parameter = 0x30,
		thrown_type = 0x31,
		try_block = 0x32,
		variant_part = 0x33,
		variable = 0x34,
		volatile_type = 0x35,
		dwarf_procedure = 0x36,
		restrict_type = 0x37,
		interface_type = 0x38,
		namespace_ = 0x39,
		imported_module = 0x3a,
		unspecified_type = 0x3b,
		partial_unit = 0x3c,
		imported_unit = 0x3d,
		condition = 0x3f,
		shared_type = 0x40,
		/// <summary>
		/// type_unit is the root of a unit that begins with a TypeUnitHeader, which carries the
		/// type signature and the offset of the type entry.
		/// </summary>
		type_unit = 0x41,
		rvalue_reference_type = 0x42,
		template_alias = 0x43,
		/// <summary>
		/// lo_user and hi_user bound the vendor range 0x4080–0xffff. A tag such as 0x4100 falls
		/// inside it but has no member.
		/// </summary>
		lo_user = 0x4080,
		hi_user = 0xffff,
	}
}
