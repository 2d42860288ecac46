/*
 * Contract for building cross-references over a parsed A2L parser.
 */
using bravelia.ASAP2;

namespace ParserInterfaces {
    
    
    internal interface IA2LRefBuilder {
        
        void buildRefs(bravelia.ASAP2.A2LParser argument);
    }
}
