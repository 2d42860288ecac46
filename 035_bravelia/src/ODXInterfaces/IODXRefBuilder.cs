/*
 * Contract for building cross-references over a parsed ODX root.
 */
using bravelia.Diagnose.ODX;

namespace ODXInterfaces {
    
    
    internal interface IODXRefBuilder {
        
        void buildRefs(bravelia.Diagnose.ODX.ODXRoot argument);
    }
}
