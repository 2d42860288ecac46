/*
 * Pairs a CCP source with a raster in a mutable value type with public fields.
 */
using System.Xml.Serialization;

namespace bravelia.ASAP2.CCP
{
    public struct SourceAndRaster
    {
        public SourceAndRaster(A2LCCP_SOURCE source, A2LCCP_RASTER raster)
        {
            Source = source;
            Raster = raster;
        }
        
        public A2LCCP_SOURCE Source;

        public A2LCCP_RASTER Raster;
    }
}
