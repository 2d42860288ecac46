/*
 * Byte-backed KWP negative response codes. A response byte casts straight to this type. A byte
 * with no member, such as 0x30, still casts but gives an unnamed value that Enum.IsDefined
 * rejects. Positive is 0, so default(NegRespCode) reads as Positive.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.KWP
{
	// ISO 14230-3
	// 8.2.4 Negative response code definition
	public enum NegRespCode : byte
	{
		Positive = 0x00,
		GeneralReject = 0x10,
		ServiceNotSupported = 0x11,
		SubFunctionNotSupported = 0x12,
		BusyRepeatRequest = 0x21,
		ConditionsNotCorrect = 0x22,
		RoutineNotCompleteOrServiceInProgress = 0x23,
		RequestOutOfRange = 0x31,
		SecurityAccessDenied = 0x33,
		InvalidKey = 0x35,
		ExceededNumberOfAttempts = 0x36,
		RequiredTimeDelayNotExpired = 0x37,
		DownloadNotAccepted = 0x40,
		ImproperDownloadType = 0x41,
		CanNotDownloadToSpecifiedAddress = 0x42,	// see 8.2.4.3
		CanNotDownloadNumberOfBytesRequested = 0x43, // see 8.2.4.3
		UploadNotAccepted = 0x50,
		ImproperUploadType = 0x51,
		CanNotUploadFromSpecifiedAddress = 0x52,	// see 8.2.4.3
		CanNotUploadNumberOfBytesRequested = 0x53, // see 8.2.4.3
		TransferSuspended = 0x71,
		TransferAborted = 0x72,
		IllegalAddressInBlockTransfer = 0x74,
		IllegalByteCountInBlockTransfer = 0x75,
		IllegalBlockTransferType = 0x76,
		BlockTransferDataChecksumError = 0x77,
		/// <summary>
		/// In the protocol, 0x78 means the request was received but the final reply is still to
		/// come, so the tester keeps waiting instead of ending the request.
		/// </summary>
		RequestCorrectlyReceivedResponsePending = 0x78,
		IncorrectByteCountDuringBlockTransfer = 0x79,
		ServiceNotSupportedInActiveSession = 0x80,
	}
}
