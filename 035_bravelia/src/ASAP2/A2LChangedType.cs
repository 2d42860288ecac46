/*
 * Lists the change states an item can have: none, added, changed or removed.
 */
using bravelia.ASAP2.Values.CDF;
using bravelia.Helpers;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    public enum A2LChangedType
    {
        None,
        Added,
        Changed,
        Removed,
    }
}
