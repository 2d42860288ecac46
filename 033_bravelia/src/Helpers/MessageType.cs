/*
 * Three message severity levels: Info, Warning and Error.
 */
namespace bravelia.Helpers
{
    public enum MessageType { Info, Warning, Error }
}
