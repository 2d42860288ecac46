/*
 * Extends ParamContainer with the DTC values from DTC-VALUES, each read as an unsigned integer.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace bravelia.Diagnose.ODX
{
    public sealed class EnvDataParamContainer : ParamContainer
    {
        [XmlArrayItem("DTC-VALUE")]
        [XmlArray("DTC-VALUES")]
        public List<uint> DTCs { get; set; }
    }

}
