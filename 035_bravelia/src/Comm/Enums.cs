/*
 * Shared connection options, start/stop mode bytes, EPK comparison outcomes and an interface for
 * responses whose byte order can be switched.
 */
namespace bravelia.Comm {
    public enum ConnectBehaviourType {
        Automatic,
        Manual
    }

    public enum StartStopMode : byte {
        Stop = 0x00,
        Start = 0x01,
        Select = 0x02,
    }

    public enum EPKCheckResult {
        Equal,
        NotEqual,
        Failed,
        NotApplicable
    }

    public interface IResponse {
        void changeEndianness();
    }

}
