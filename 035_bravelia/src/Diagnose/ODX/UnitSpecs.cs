/*
 * Holds units and physical dimensions in lists that are created once and cannot be reassigned,
 * only filled.
 */
using System.Collections.Generic;

namespace bravelia.Diagnose.ODX
{
    public sealed class UnitSpecs
    {
        public readonly List<Unit> Units = new List<Unit>();
        public readonly List<PhysicalDimension> PhysicalDimensions = new List<PhysicalDimension>();
    }
}
