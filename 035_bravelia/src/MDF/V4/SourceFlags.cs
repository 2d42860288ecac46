/*
 * None is 0. SimulatedSource is the only flag, with value 1.
 */
using System;
namespace bravelia.MDF.V4
{
	[Flags()]
	public enum SourceFlags
	{
		None = 0,
		SimulatedSource = 1
	}
}
