/*
 * Event data carrying one received RespService, readonly and built only inside this assembly.
 */
using System;

namespace bravelia.Comm.XCP
{
  public sealed class XCPServiceRequestArgs : EventArgs
  {
    public readonly RespService ReceivedServiceRequest;

    internal XCPServiceRequestArgs(RespService receivedSrvReq)
    {
      ReceivedServiceRequest = receivedSrvReq;
    }
  }
}
