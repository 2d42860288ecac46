/*
 * Holds what is known about one DoIP entity: the vehicle identification reply it came from, later
 * status and power-mode replies, and an optional client that Dispose closes and clears.
 */
using System;
using System.Net.Sockets;
using bravelia.ASAP2;
using bravelia.Helpers;

#pragma warning disable 1591 

namespace bravelia.Diagnose.Comm.DoIp
{
    #region "EntityData"

    public sealed class EntityData : IDisposable
    {
        public VehicleIdResponse VehicleId;
        public EntityStatusResponse EntityStatus;
        public DiagnosticPowerModeResponse PowerMode;
        public DoIPClient Client;

        #region "Other"

        public EntityData(VehicleIdResponse vehicleId)
        {
            VehicleId = vehicleId;
        }

        public void Dispose()
        {
            Client?.Dispose();
            Client = null;
        }

        /// <summary>
        /// For example, logical address 4096 prints as [1000].
        /// </summary>
        public override string ToString()
        {
            return string.Format("{0} [{1:X}]", VehicleId.VIN, VehicleId.LogicalAdr);
        }

        #endregion
    }

    #endregion
}

#pragma warning restore 1591
