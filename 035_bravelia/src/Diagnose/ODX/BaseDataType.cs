/*
 * Description attributes give each data type its display text. A_INT8 is 0 and the default.
 */
using System.ComponentModel;

namespace bravelia.Diagnose.ODX
{
	public enum BaseDataType
	{
		[Description("8 Bit, signed")]
		A_INT8,
		[Description("8 Bit, unsigned")]
		A_UINT8,
		[Description("16 Bit, signed")]
		A_INT16,
		[Description("16 Bit, unsigned")]
		A_UINT16,
		[Description("32 Bit, signed")]
		A_INT32,
		[Description("32 Bit, unsigned")]
		A_UINT32,
		[Description("32 Bit, float")]
		A_FLOAT32,
		[Description("64 Bit, float")]
		A_FLOAT64,
		/// <summary>
		/// From A_ASCIISTRING onward, the descriptions name text or byte types with no fixed bit
		/// width.
		/// </summary>
		[Description("ASCII")]
		A_ASCIISTRING,
		[Description("Unicode")]
		A_UNICODE2STRING,
		[Description("UTF8")]
		A_UTF8STRING,
		[Description("BYTEFIELD")]
		A_BYTEFIELD
	}
}
