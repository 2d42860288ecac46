/*
 * Byte-backed UDS request service identifiers, listed by service group rather than by value. A
 * positive reply carries the SID plus 0x40: ECUReset 0x11 is answered with 0x51, and
 * ControlDTCSetting 0x85 with 0xC5. 0x7F, which opens a negative reply, has no member.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 7.2.1 Service identifiers in request messages
	public enum SID : byte
	{
		DiagnosticSessionControl = 0x10,
		ECUReset = 0x11,
		SecurityAccess = 0x27,
		CommunicationControl = 0x28,
		TesterPresent = 0x3E,
		AccessTimingParameter = 0x83,
		SecuredDataTransmission = 0x84,
		ControlDTCSetting = 0x85,
		ResponseOnEvent = 0x86,
		LinkControl = 0x87,
		ReadDataByIdentifier = 0x22,
		ReadMemoryByAddress = 0x23,
		ReadScalingDataByIdentifier = 0x24,
		ReadDataByPeriodicIdentifier = 0x2A,
		DynamicallyDefineDataIdentifier = 0x2C,
		WriteDataByIdentifier = 0x2E,
		WriteMemoryByAddress = 0x3D,
		ClearDiagnosticInformation = 0x14,
		ReadDTCInformation = 0x19,
		InputOutputControlByIdentifier = 0x2F,
		RoutineControl = 0x31,
		RequestDownload = 0x34,
		RequestUpload = 0x35,
		TransferData = 0x36,
		RequestTransferExit = 0x37,
		RequestFileTransfer = 0x38,
	}
}
