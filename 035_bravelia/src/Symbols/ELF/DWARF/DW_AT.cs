/*
 * Int-backed DWARF attribute codes. Each names an attribute in an abbreviation declaration, where
 * it is paired with a DW_FORM that gives its encoding. Codes that fall in the gaps, such as
 * 0x0004–0x0008, cast to unnamed values that Enum.IsDefined rejects.
 */
using System;
using System.Runtime.CompilerServices;

namespace bravelia.Symbols.ELF.DWARF
{
	/// <summary>
	/// 7.5.4 Attribute Encodings
	/// </summary>
	public enum DW_AT : int
	{
		/// <summary>
		/// A zero attribute code, paired with a zero form, ends an abbreviation's attribute list.
		/// </summary>
		none = 0x0,
		sibling = 0x0001,
		location = 0x0002,
		name = 0x0003,
		ordering = 0x0009,
		subscr_data = 0x000a,
		byte_size = 0x000b,
		bit_offset = 0x000c,
		bit_size = 0x000d,
		element_list = 0x000f,
		stmt_list = 0x0010,
		/// <summary>
		/// low_pc and high_pc bound an entry's code. From DWARF 4 on, a constant-class high_pc is
		/// an offset from low_pc, so low_pc 0x1000 with high_pc 0x40 ends at 0x1040.
		/// </summary>
		low_pc = 0x0011,
		high_pc = 0x0012,
		language = 0x0013,
		member = 0x0014,
		discr = 0x0015,
		discr_value = 0x0016,
		visibility = 0x0017,
		import = 0x0018,
		string_length = 0x0019,
		common_reference = 0x001a,
		comp_dir = 0x001b,
		const_value = 0x001c,
		containing_type = 0x001d,
		default_value = 0x001e,
		inline = 0x0020,
		is_optional = 0x0021,
		lower_bound = 0x0022,
		producer = 0x0025,
		prototyped = 0x0027,
		return_addr = 0x002a,
		start_scope = 0x002c,
		bit_stride = 0x002e,
		upper_bound = 0x002f,
		abstract_origin = 0x0031,
		accessibility = 0x0032,
		address_class = 0x0033,
		artificial = 0x0034,
		base_types = 0x0035,
		calling_convention = 0x0036,
		count = 0x0037,
		data_member_location = 0x0038,
		decl_column = 0x0039,
		decl_file = 0x003a,
		decl_line = 0x003b,
		declaration = 0x003c,
		discr_list = 0x003d,
		encoding = 0x003e,
		external = 0x003f,
		frame_base = 0x0040,
		friend = 0x0041,
		identifier_case = 0x0042,
		macro_info = 0x0043,
		namelist_item = 0x0044,
		priority = 0x0045,
		segment = 0x0046,
		specification = 0x0047,
		static_link = 0x0048,
		/// <summary>
		/// type refers, through a reference form, to another entry that describes the type.
		/// </summary>
		type = 0x0049,
		use_location = 0x004a,
		variable_parameter = 0x004b,
		virtuality = 0x004c,
		vtable_elem_location = 0x004d,
		allocated = 0x004e,
		associated = 0x004f,
		data_location = 0x0050,
		byte_stride = 0x0051,
		entry_pc = 0x0052,
		use_UTF8 = 0x0053,
		@extension = 0x0054,
		ranges = 0x0055,
		trampoline = 0x0056,
		call_column = 0x0057,
		call_file = 0x0058,
		call_line = 0x0059,
		description = 0x005a,
		binary_scale = 0x005b,
		decimal_scale = 0x005c,
		small = 0x005d,
		decimal_sign = 0x005e,
		digit_count = 0x005f,
		picture_string = 0x0060,
		mutable = 0x0061,
		threads_scaled = 0x0062,
		explicite = 0x0063,
		object_pointer = 0x0064,
		endianity = 0x0065,
		elemental = 0x0066,
		pure = 0x0067,
		recursive = 0x0068,
		signature = 0x0069,
		main_subprogram = 0x006a,
		data_bit_offset = 0x006b,
		const_expr = 0x006c,
		enum_class = 0x006d,
		linkage_name = 0x006e,
		/// <summary>
		/// lo_user and hi_user bound the vendor range 0x2000–0x3fff. A code such as 0x2001 falls
		/// inside that range but has no member.
		/// </summary>
		lo_user = 0x2000,
		hi_user = 0x3fff,
	}
}
