/*
 * Byte-backed KWP request service identifiers, grouped by service family rather than sorted by
 * value. In the protocol, a positive reply carries the SID plus 0x40, so StartDiagnosticSession
 * 0x10 is answered with 0x50. A negative reply starts with 0x7F, then the SID, then a NegRespCode.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.KWP
{
	// ISO 14230-3
	// 8.2.1 Service identifiers in request messages
	public enum SID : byte
	{
		// Session Service Definitions (see 9.2)
		StartCommunication = 0x81,
		StopCommunication = 0x82,
		AccessTimingParameters = 0x83,

		// Session Service Definitions (see 9.3)
		TesterPresent = 0x3E,
		/// <summary>
		/// 0x10 and 0x3E have the same meaning in UDS.SID.
		/// </summary>
		StartDiagnosticSession = 0x10,
		StopDiagnosticSession = 0x20,

		// Vehicle Manufacturer Specific Services (see 9.4)
		SecurityAccess = 0x27,
		EcuReset = 0x11,
		ReadEcuIdentification = 0x1A,
		ReadDataByLocalIdentifier = 0x21,
		ReadDataByCommonIdentifier = 0x22,
		ReadMemoryByAddress = 0x23,
		DynamicallyDefineLocalIdentifier = 0x2C,
		WriteDataByLocalIdentifier = 0x3B,
		WriteDataByCommonIdentifier = 0x2E,
		WriteMemoryByAddress = 0x3D,
		SetDataRates = 0x26,
		StopRepeatedDataTransmission = 0x25,
		ReadDiagnosticTroubleCodes = 0x13,
		ReadDiagnosticTroubleCodesByStatus = 0x18,
		ReadStatusOfDiagnosticTroubleCodes = 0x17,
		ReadFreezeFrameData = 0x12,
		ClearDiagnosticInformation = 0x14,
		InputOutputControlByLocalIdentifier = 0x30,
		InputOutputControlByCommonIdentifier = 0x2F,
		/// <summary>
		/// 0x31 is also the UDS RoutineControl code, so a raw SID byte only has a meaning once the
		/// protocol is known.
		/// </summary>
		StartRoutineByLocalIdentifier = 0x31,
		StartRoutineByAddress = 0x38,
		StopRoutineByLocalIdentifier = 0x32,
		StopRoutineByAddress = 0x39,
		RequestRoutineResultsByLocalIdentifier = 0x33,
		RequestRoutineResultsByAddress = 0x3A,
		RequestDownload = 0x34,
	}
}
