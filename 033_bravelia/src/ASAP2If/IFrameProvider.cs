/*
 * Contract for a disposable source of bus frames. Clients register event handlers for all frames,
 * for one ID or for a set of IDs. The provider also reports its client count, can be closed and
 * lists available hardware for a media type.
 */
using System;
using System.Collections.Generic;

namespace bravelia.ASAP2If
{
    public enum MediaType
    {
        CAN,
        LIN
    };

    public interface IFrameProvider<T> : IDisposable where T : EventArgs
    {
        void RegisterClient(EventHandler<T> handler);
        void RegisterClient(uint Id, EventHandler<T> handler);
        void RegisterClient(IEnumerable<uint> Ids, EventHandler<T> handler);
        void UnregisterClient(EventHandler<T> handler);
        int ClientCount { get; }

        void Close();
        IEnumerable<object> GetAvailableHardware(MediaType type);
    }
}
