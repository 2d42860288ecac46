namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// Annex E (normative)
	// Table E.1 — Definition of RoutineIdentifier parameter values
	public enum RoutineIdentifierType : ushort
	{
		/// <summary>
		/// A 16-bit identifier, sent high byte first as UDS requires. EraseMemory 0xFF00 goes out
		/// as FF 00.
		/// </summary>
		DeployLoopRoutineID = 0xE200,
		EraseMemory = 0xFF00,
		CheckProgrammingDependencies = 0xFF01,
		EraseMirrorMemoryDTCs = 0xFF02
	}
}
