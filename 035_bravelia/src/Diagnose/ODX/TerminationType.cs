/*
 * Lists the ways a value's end is marked, with the hyphenated XML names mapped to enum members.
 */
using System.Xml.Serialization;
namespace bravelia.Diagnose.ODX
{
    public enum TerminationType { [XmlEnum("HEX-FF")] HEX_FF, ZERO, [XmlEnum("END-OF-PDU")] END_OF_PDU }
}
