/*
 * Byte-backed UDS negative response codes, taken from the third byte of a reply that reads 0x7F,
 * SID, code. Positive is 0 and the default. Some names match the KWP enum while the values differ:
 * ServiceNotSupportedInActiveSession is 0x7F here but 0x80 in KWP, and 0x72 is
 * GeneralProgrammingFailure here but TransferAborted there.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// A.1 List of negative response codes
	public enum NegRespCode : byte
	{
		// common or used by multiple services
		Positive = 0x00,
		GeneralReject = 0x10,
		ServiceNotSupported = 0x11,
		SubFunctionNotSupported = 0x12,
		IncorrectMessageLengthOrInvalidFormat = 0x13,
		ResponseTooLong = 0x14,
		BusyRepeatRequest = 0x21,
		ConditionsNotCorrect = 0x22,
		RequestSequenceError = 0x24,
		NoResponseFromSubnetComponent = 0x25,
		FailurePreventsExecutionOfRequestedAction = 0x26,
		RequestOutOfRange = 0x31,
		SecurityAccessDenied = 0x33,
		InvalidKey = 0x35,
		ExceededNumberOfAttempts = 0x36,
		RequiredTimeDelayNotExpired = 0x37,

		UploadDownloadNotAccepted = 0x70,
		TransferDataSuspended = 0x71,
		GeneralProgrammingFailure = 0x72,
		WrongBlockSequenceCounter = 0x73,
		/// <summary>
		/// 0x78 keeps the request open, because the final positive or negative reply is still to
		/// come.
		/// </summary>
		RequestCorrectlyReceivedResponsePending = 0x78,
		SubFunctionNotSupportedInActiveSession = 0x7E,
		ServiceNotSupportedInActiveSession = 0x7F,
		RpmTooHigh = 0x81,
		RpmTooLow = 0x82,
		EngineIsRunning = 0x83,
		EngineIsNotRunning = 0x84,
		EngineRunTimeTooLow = 0x85,
		TemperatureTooHigh = 0x86,
		TemperatureTooLow = 0x87,
		VehicleSpeedTooHigh = 0x88,
		VehicleSpeedTooLow = 0x89,
		ThrottlePedalTooHigh = 0x8A,
		ThrottlePedalTooLow = 0x8B,
		TransmissionRangeNotInNeutral = 0x8C,
		TransmissionRangeNotInGear = 0x8D,
		BrakeSwitchesNotClosed = 0x8F,
		ShifterLeverNotInPark = 0x90,
		TorqueConverterClutchLocked = 0x91,
		VoltageTooHigh = 0x92,
		VoltageTooLow = 0x93,

		/// <summary>
		/// 0xFE and 0xFF sit at the top of the byte range, above every code listed before them.
		/// </summary>
		UserCancelled = 0xFE,
		Timeout = 0xFF
	}
}
