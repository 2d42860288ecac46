/*
 * Description attributes hold the version text for each member. V3 is 0 and the default.
 */
using System.ComponentModel;

namespace bravelia.MDF
{
    public enum MDFType
    {
		[Description("V3.30")]
        V3,
		[Description("V4.10")]
        V4,
    }
}
