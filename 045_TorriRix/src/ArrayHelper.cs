using System.Linq;

namespace TorriRix
{
    /// <summary>Array helpers.</summary>
    public static class ArrayHelper
    {
        /// <summary>The arrays joined one after the other into a new array.</summary>
        public static T[] ConcatArrayLINQ<T>(params T[][] arrays)
        {
            return arrays.SelectMany(a => a).ToArray();
        }
    }
}
