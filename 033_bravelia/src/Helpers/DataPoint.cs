using System.Runtime.InteropServices;

namespace bravelia.Helpers
{
    /// <summary>
    /// One sample: time (X) and value (Y); laid out as two doubles in unmanaged buffers.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct DataPoint
    {
        public static readonly int Size = Marshal.SizeOf(typeof(DataPoint));
        public double X;
        public double Y;

        public DataPoint(double x, double y)
        {
            X = x;
            Y = y;
        }
    }

    /// <summary>
    /// One sample as two floats.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct DataPointF
    {
        public static readonly int Size = Marshal.SizeOf(typeof(DataPointF));
        public float X;
        public float Y;

        public DataPointF(double x, double y)
        {
            X = (float)x;
            Y = (float)y;
        }
    }

    /// <summary>
    /// Lowest and highest value of a range.
    /// </summary>
    public struct DataLimits
    {
        public double Min;
        public double Max;

        /// <summary>
        /// The width of the range.
        /// </summary>
        public double AbsoluteDiff => System.Math.Abs(Max - Min);

        public DataLimits(double min, double max)
        {
            Min = min;
            Max = max;
        }
    }
}
