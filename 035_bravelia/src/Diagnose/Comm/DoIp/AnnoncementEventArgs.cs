/*
 * Wraps one EntityData so it can travel as EventArgs; only code in this assembly can create it,
 * and the entity reference cannot be reassigned afterwards.
 */
using System;
using System.Net.Sockets;
using bravelia.ASAP2;
using bravelia.Helpers;

#pragma warning disable 1591 

namespace bravelia.Diagnose.Comm.DoIp
{
    #region "Annoncement EventArgs"

    public sealed class AnnoncementEventArgs : EventArgs
    {
        public readonly EntityData Entity;

        internal AnnoncementEventArgs(EntityData entity)
        {
            Entity = entity;
        }
    }

    #endregion
}

#pragma warning restore 1591
