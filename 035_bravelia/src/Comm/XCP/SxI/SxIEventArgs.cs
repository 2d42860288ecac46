/*
 * Carries one chunk of received serial bytes to SxIDataReceived handlers.
 */
using System;

namespace bravelia.Comm.XCP.SxI
{
    public sealed class SxIEventArgs : EventArgs
    {
        public readonly byte[] Data;

        public SxIEventArgs(byte[] data)
        {
            Data = data;
        }
    }
}
