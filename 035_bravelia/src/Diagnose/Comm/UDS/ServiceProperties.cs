/*
 * Records, for each listed service identifier, whether its request has a sub-function byte. The
 * static constructor fills the lookup table once, before the class is first used, and
 * HasSubfunction only reads from it.
 */
using bravelia.Helpers;
using System.Collections.Generic;

namespace bravelia.Diagnose.Comm.UDS
{
    /// <summary>
    /// Immutable holder for one flag; default(ServiceInfo) reports false.
    /// </summary>
    internal struct ServiceInfo
    {
        private readonly bool hasSubfunction;

        internal bool HasSubfunction => hasSubfunction;

        internal ServiceInfo(bool hasSubfunction)
        {
            this.hasSubfunction = hasSubfunction;
        }
    }

    public static class ServiceProperties
    {

        /// <summary>
        /// Assigned only in the static constructor and never changed afterwards, so all reads see
        /// the same set of entries.
        /// </summary>
        private static Dictionary<SID, ServiceInfo> services;

        static ServiceProperties()
        {
            // The collection initializer calls Add, so a duplicated SID key would throw while the
            // type initializes and make every later use of ServiceProperties fail.
            services = new Dictionary<SID, ServiceInfo>
            {
                { SID.DiagnosticSessionControl, new ServiceInfo(true) },
                { SID.ECUReset, new ServiceInfo(true) },
                { SID.SecurityAccess, new ServiceInfo(true) },
                { SID.CommunicationControl, new ServiceInfo(true) },
                { SID.TesterPresent, new ServiceInfo(true) },
                { SID.AccessTimingParameter, new ServiceInfo(true) },
                { SID.SecuredDataTransmission, new ServiceInfo(false) },
                { SID.ControlDTCSetting, new ServiceInfo(true) },
                { SID.ResponseOnEvent, new ServiceInfo(true) },
                { SID.LinkControl, new ServiceInfo(true) },
                { SID.ReadDataByIdentifier, new ServiceInfo(false) },
                { SID.ReadMemoryByAddress, new ServiceInfo(false) },
                { SID.ReadScalingDataByIdentifier, new ServiceInfo(false) },
                { SID.ReadDataByPeriodicIdentifier, new ServiceInfo(false) },
                { SID.DynamicallyDefineDataIdentifier, new ServiceInfo(true) },
                { SID.WriteDataByIdentifier, new ServiceInfo(false) },
                { SID.WriteMemoryByAddress, new ServiceInfo(false) },
                { SID.ClearDiagnosticInformation, new ServiceInfo(false) },
                { SID.ReadDTCInformation, new ServiceInfo(true) },
                { SID.InputOutputControlByIdentifier, new ServiceInfo(false) },
                { SID.RoutineControl, new ServiceInfo(true) },
                { SID.RequestDownload, new ServiceInfo(false) },
                { SID.RequestUpload, new ServiceInfo(false) },
                { SID.TransferData, new ServiceInfo(false) },
                { SID.RequestTransferExit, new ServiceInfo(false) },
                { SID.RequestFileTransfer, new ServiceInfo(false) }
            };

        }

        public static bool HasSubfunction(SID sid)
        {
            // Example: TesterPresent yields true and TransferData yields false; a SID not listed
            // above makes the indexer throw KeyNotFoundException.
            return services[sid].HasSubfunction;
        }

    }

}
