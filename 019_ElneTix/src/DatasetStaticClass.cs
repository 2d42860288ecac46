/*
 * Creates a DataColumn from a field name and type code by calling CommonModuleAC.AggiungiCampo
 * with null.
 */
using System.Data;

namespace ElneTix
{
    public static class DatasetStaticClass
    {
        public static DataColumn MacroAggiungiCampo(string FieldName, byte type)
        {
            return GallaNor.CommonModuleAC.AggiungiCampo(FieldName, type, null);
        }
    }
}
