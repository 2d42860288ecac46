/*
 * Stores a band's start value, end value and index as public fields set by the constructor.
 */
namespace ElneTix
{
    public class BandClass
    {
        public double StartValue;
        public double EndValue;
        public int BandIndex;
        public BandClass(double sv, double ev, int index)
        {

            this.BandIndex = index;
            this.StartValue = sv;
            this.EndValue = ev;
        }
    }

}
