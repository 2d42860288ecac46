/*
 * Event data carrying one received event, fixed at construction.
 */
using System;

namespace bravelia.Comm.XCP
{
  public sealed class XCPEventArgs : EventArgs
  {
    public readonly EventBase ReceivedEvent;

    internal XCPEventArgs(EventBase receivedEvent)
    {
      ReceivedEvent = receivedEvent;
    }
  }
}
