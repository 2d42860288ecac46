/*
 * Enumerations describing how raw values are stored and shown: byte order, numeric data types,
 * display format and protocol flags. Most members carry Description attributes for display text.
 */
using System;
using ComponentModel = System.ComponentModel;

namespace bravelia.Helpers
{
    /// <summary>
    /// MSB_FIRST and BIG_ENDIAN share 1, and MSB_LAST and LITTLE_ENDIAN share 2, so ToString may
    /// return either alias. NotSet (0) is the default.
    /// </summary>
    public enum BYTEORDER_TYPE
    {
        [ComponentModel.Description("Big endian")]
        MSB_FIRST = 1, // Big Endian - DEFAULT
        [ComponentModel.Description("Big endian")]
        BIG_ENDIAN = 1,
        [ComponentModel.Description("Little endian")]
        MSB_LAST = 2, // Little Endian
        [ComponentModel.Description("Little endian")]
        LITTLE_ENDIAN = 2,
        [ComponentModel.Description("Not set")]
        NotSet = 0
    };

    /// <summary>
    /// Members carry explicit codes 0 to 11, so reordering them does not change stored values.
    /// </summary>
    public enum DATA_TYPE
    {
        [ComponentModel.Description("8 Bit unsigned")]
        UBYTE = 0,
        [ComponentModel.Description("8 Bit signed")]
        SBYTE = 1,
        [ComponentModel.Description("16 Bit unsigned")]
        UWORD = 2,
        [ComponentModel.Description("16 Bit signed")]
        SWORD = 3,
        [ComponentModel.Description("32 Bit unsigned")]
        ULONG = 4,
        [ComponentModel.Description("32 Bit signed")]
        SLONG = 5,
        [ComponentModel.Description("32 Bit float")]
        FLOAT32_IEEE = 6,
        [ComponentModel.Description("64 Bit unsigned")]
        A_UINT64 = 7,
        [ComponentModel.Description("64 Bit signed")]
        A_INT64 = 8,
        [ComponentModel.Description("64 Bit float")]
        FLOAT64_IEEE = 9,
        [ComponentModel.Description("16 Bit float")]
        FLOAT16_IEEE = 10,
        [ComponentModel.Description("Bitfield")]
        BITFIELD = 11
    }

    public enum ValueObjectFormat
    {
        [ComponentModel.Description("Physical values")]
        Physical,
        [ComponentModel.Description("Raw values (decimal)")]
        Raw,
        [ComponentModel.Description("Raw values (hexadecimal)")]
        RawHex,
        [ComponentModel.Description("Raw values (binary)")]
        RawBin
    }

    /// <summary>
    /// Powers of two so protocols combine, e.g. CCP | XCP is 3; Unknown (0) means none is set.
    /// </summary>
    [Flags]
    public enum SKType
    {
        Unknown = 0,
        CCP = 1,
        XCP = 2,
        UDS = 4
    }
}
