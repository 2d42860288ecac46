/*
 * ToString of a member gives the bare extension text, for example mf4. dat is the default.
 */
namespace bravelia.MDF
{
    public enum MDFFileExtension
    {
        dat,
        mdf,
        mf3,
        mf4,
    }
}
