/// <summary>
/// Declares only a static method that does nothing when called.
/// </summary>
internal class Module1
{
    internal static void DoNothing()
    {
    }
}
