using System.Collections.Generic;

namespace bravelia.Comm.XCP
{
    /// <summary>
    /// Dictionary PID -> ODT
    /// </summary>
    public sealed class ODTDict : SortedDictionary<byte, ODT>
    {
    }
}
