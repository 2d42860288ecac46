/*
 * Lists LIN protocol versions 1.3, 2.0 and 2.1 as enum values.
 */
using bravelia.ASAP2If;

namespace bravelia.Comm.LIN
{
    public enum LinVersion { _1_3, _2_0, _2_1 }
}
