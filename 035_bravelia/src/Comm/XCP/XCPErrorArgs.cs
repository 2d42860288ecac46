/*
 * Event data pairing a command code with its result code, both readonly once built.
 */
using System;

namespace bravelia.Comm.XCP
{
  public sealed class XCPErrorArgs : EventArgs
  {
    public readonly CommandCode Command;
    public readonly CmdResult ErrorCode;

    /// <summary>
    /// Result comes first here and command second, the reverse of the field order.
    /// </summary>
    internal XCPErrorArgs(CmdResult errorCode, CommandCode command)
    {
      ErrorCode = errorCode;
      Command = command;
    }
  }
}
