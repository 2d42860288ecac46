/*
 * Byte-backed CommunicationControl sub-function values 0x00–0x05. EnableRxAndTx is 0, so it is the
 * default.
 */
namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 14.2.1.5 subFunction parameter definition
	public enum CommunicationControlType : byte
	{
		EnableRxAndTx = 0x00,
		EnableRxAndDisableTx = 0x01,
		DisableRxAndEnableTx = 0x02,
		DisableRxAndTx = 0x03,
		EnableRxAndDisableTxWithEnhancedAddressInformation = 0x04,
		EnableRxAndTxWithEnhancedAddressInformation = 0x05
	}
}
