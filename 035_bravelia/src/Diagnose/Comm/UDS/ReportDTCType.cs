/*
 * Byte-backed sub-function values of ReadDTCInformation (SID 0x19), sent as the second request
 * byte. Values 0x01–0x19 run without gaps, and then 0x42 and 0x55 stand apart. For example, 0x19
 * 0x02 0x08 asks for ReportDTCByStatusMask with the ConfirmedDTC bit of DTCStatusMaskType.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 11.2.1.5 subFunction parameter definition
	public enum ReportDTCType : byte
	{
		// UDS standard
		ReportNumberOfDTCByStatusMask = 0x01,
		ReportDTCByStatusMask = 0x02,
		ReportDTCSnapshotIdentification = 0x03,
		ReportDTCSnapshotRecordByDTCNumber = 0x04,
		ReportDTCStoredDataByRecordNumber = 0x05,
		ReportDTCExtDataRecordByDTCNumber = 0x06,
		/// <summary>
		/// Values 0x07–0x09 select by severity mask rather than by status mask.
		/// </summary>
		ReportNumberOfDTCBySeverityMaskRecord = 0x07,
		ReportDTCBySeverityMaskRecord = 0x08,
		ReportSeverityInformationOfDTC = 0x09,
		ReportSupportedDTC = 0x0A,
		ReportFirstTestFailedDTC = 0x0B,
		ReportFirstConfirmedDTC = 0x0C,
		ReportMostRecentTestFailedDTC = 0x0D,
		ReportMostRecentConfirmedDTC = 0x0E,
		ReportMirrorMemoryDTCByStatusMask = 0x0F,
		ReportMirrorMemoryDTCExtDataRecordByDTCNumber = 0x10,
		ReportNumberOfMirrorMemoryDTCByStatusMask = 0x11,
		ReportNumberOfEmissionsOBDDTCByStatusMask = 0x12,
		ReportEmissionsOBDDTCByStatusMask = 0x13,
		ReportDTCFaultDetectionCounter = 0x14,
		ReportDTCWithPermanentStatus = 0x15,
		ReportDTCExtDataRecordByRecordNumber = 0x16,
		ReportUserDefMemoryDTCByStatusMask = 0x17,
		ReportUserDefMemoryDTCSnapshotRecordByDTCNumber = 0x18,
		ReportUserDefMemoryDTCExtDataRecordByDTCNumber = 0x19,

		/// <summary>
		/// Bytes from 0x1A to 0x41 have no member and cast to unnamed values.
		/// </summary>
		ReportWWHOBDDTCByMaskRecord = 0x42,
		ReportWWHOBDDTCWithPermanentStatus = 0x55,
	}
}
