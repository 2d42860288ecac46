/*
 * Internal contract taking an ODXRoot in resolve. Only this assembly, or its friend assemblies,
 * can implement it.
 */
using bravelia.Diagnose.ODX;

namespace bravelia.Diagnose.ODX.Internal
{
	internal interface IOdxResolvable
	{
		#region Methods
		void resolve(ODXRoot odx);
		#endregion
	}
}
