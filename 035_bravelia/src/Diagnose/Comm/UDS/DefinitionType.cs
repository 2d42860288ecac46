/*
 * Byte-backed sub-function values 1–3. The default 0 matches no member.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// C.1 subFunction parameter definition
	public enum DefinitionType : byte
	{
		DefineByIdentifier = 0x01,
		DefineByMemoryAddress = 0x02,
		ClearDynamicallyDefinedDataIdentifier = 0x03
	}
}
