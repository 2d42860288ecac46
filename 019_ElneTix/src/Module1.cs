/// <summary>
/// Holds only an empty static Initialize method, so calling it does nothing.
/// </summary>
internal class Module1
{
	internal static void Initialize()
	{
	}
}
