/*
 * Describes one named channel: its unit, memory address, size, bytes per value, signedness, float
 * flag, scaling converter, minimum, maximum, increment and format string. All values come in
 * through the constructor. Only Address and Size can be changed afterwards.
 */
using GallaNor;
namespace Asap3ClassLibrary
{
   public  class Asap3Channel
    {
        string asapName;
        string unit;
        public string AsapName { get { return asapName; } }
        ulong address;
        /// <summary>
        /// Address and Size are the only settable members, so a channel can be moved or resized
        /// after construction without rebuilding it.
        /// </summary>
        public ulong Address { get { return address; } set { address = value; } }
        int size;
        public int Size { get { return size; } set { size = value; } }
        /// <summary>
        /// Readonly, so the per-value byte width is fixed by the constructor, unlike Size.
        /// </summary>
        readonly int nByteSingleValue;
        public int NByteSingleValue { get { return nByteSingleValue; } }
        bool signed, float_;
        public bool IsSigned { get { return signed; } }
        public bool IsFloat { get { return float_; } }
        ScaleConverter scaling;
        public ScaleConverter Scaling { get { return scaling; } }
        float minimumValue, maximumValue, minimumIncrement;
        public float MinimunValue { get { return minimumValue; } }
        public float MaximunValue { get { return maximumValue; } }
        public float MinimumIncrement { get { return minimumIncrement; } }
        public string Unit { get { return unit; } }
        string format;
        public string Format { get { return format; } }
        public Asap3Channel(string _asapName, string _unit, ulong _address, int _size, int _nByteSingleValue, bool _signed, bool _float, ScaleConverter _scaling, float _minimumValue, float _maximumValue, float _minimumIncrement, string _format)
        {
            asapName = _asapName;
            unit = _unit;
            address = _address;
            size = _size;
            nByteSingleValue = _nByteSingleValue;
            signed = _signed;
            float_ = _float;
            // Keeps the result of Clone rather than the caller's reference. A null converter
            // throws here, before the limits and format are assigned.
            scaling = (ScaleConverter)_scaling.Clone();
            minimumValue = _minimumValue;
            maximumValue = _maximumValue;
            minimumIncrement = _minimumIncrement;
            format = _format;
        }
    }
}
