/*
 * Enumerations for data file formats and Intel HEX record types, with Description text for
 * display, plus the XML shape of an instance specification.
 */
using System.ComponentModel;

namespace bravelia.ASAP2.Values
{

    public enum DataFileType
    {
        IntelHex,
        MotorolaS,
        Binary
    }

    /// <summary>
    /// Record type of an Intel HEX line (the byte after the load offset).
    /// </summary>
    public enum HEX_LINE_RECORD_TYPE : byte
    {
        Data = 0,
        End_Of_File = 1,
        Extended_Segment_Address = 2,
        Start_Segment_Address = 3,
        Extended_Linear_Address = 4,
        Start_Linear_Address = 5
    }

    public enum MotorolaFileType
    {
        /// <summary>
        /// Each value equals the S-record digit, e.g. _4Byte is 3 for S3 records, while NotSet is
        /// 0.
        /// </summary>
        [Description("Use original file format")]
        NotSet = 0,
        [Description("S3 Records (4 byte addresses)")]
        _4Byte = 3,
        [Description("S2 Records (3 byte addresses)")]
        _3Byte = 2,
        [Description("S1 Records (2 byte addresses)")]
        _2Byte = 1
    }

}

namespace bravelia.ASAP2.Values.CDF
{
    public struct SWINSTANCESPEC
    {
        /// <summary>
        /// Each SW-INSTANCE-TREE child element maps directly to a list entry, with no wrapper
        /// element.
        /// </summary>
        [System.Xml.Serialization.XmlElement("SW-INSTANCE-TREE")]
        public System.Collections.Generic.List<SWINSTANCETREE> SWINSTANCETREEs;
    }
}
