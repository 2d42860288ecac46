using System;
using System.Collections.Generic;
using bravelia.ASAP2If;

namespace bravelia.Comm.LIN
{
	public abstract partial class LINProvider
	{
		/// <summary>
		/// A LIN driver lists its interfaces; the base knows none (as CANProvider).
		/// </summary>
		public virtual IEnumerable<object> GetAvailableHardware(MediaType type) { throw new NotSupportedException(); }
	}
}
