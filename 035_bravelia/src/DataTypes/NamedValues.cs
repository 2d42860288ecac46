/*
 * Pairs a name with an array of long values.
 */
namespace DataTypes {
    
    
    internal struct NamedValues {
        
        public string Name;
        
        public long[] Values;
    }
}
