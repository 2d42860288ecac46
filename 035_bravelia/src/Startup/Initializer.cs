/*
 * Initialize has an empty body, so calling it has no effect.
 */
namespace Startup {
    using System.Runtime.CompilerServices;
    
    
    internal class Initializer {
        
        private static bool sInitialized;
        
        internal static void Initialize() {
        }
    }
}
