/*
 * A timestamped byte payload that starts unset, with the lowest double timestamp and null data.
 */
namespace bravelia.MDF
{
    public sealed class RawDataRecord
    {
        public double Timestamp;
        public byte[] Data;

        public RawDataRecord()
        {
            Timestamp = double.MinValue;
            Data = null;
        }
    }
}
