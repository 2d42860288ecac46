/// <summary>
/// Holds one static method with an empty body.
/// </summary>
class Module1
{
    internal static void RunPlaceholder()
    {
    }
}
