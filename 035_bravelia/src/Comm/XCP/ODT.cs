using System;
using System.Collections.Generic;
using bravelia.ASAP2;

namespace bravelia.Comm.XCP
{
    /// <summary>
    /// ODT (Object Descriptor Table) is used as one PID in one praticular measure list
    /// </summary>
    public sealed class ODT
    {
        /// <summary>
        /// The measure list containing this ODT
        /// </summary>
        public readonly DAQList DAQList;

        /// <summary>
        /// True if this is the "root" PID (used for absolute identification type).
        /// </summary>
        private readonly bool isFirstPID;

        /// <summary>
        /// ODT ID
        /// </summary>
        private readonly byte pid;

        /// <summary>
        /// List of <see cref="ODTEntry"/>
        /// </summary>
        private readonly List<ODTEntry> odtEntries = new List<ODTEntry>();
        
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="daqList"></param>
        /// <param name="pid"></param>
        /// <param name="isFirstPID"></param>
        public ODT(DAQList daqList, byte pid, bool isFirstPID)
        {
            // The owning DAQ list is handed on to every entry created by addMeasurement.
            this.DAQList = daqList;
            this.pid = pid;
            this.isFirstPID = isFirstPID;
        }

        /// <summary>
        /// True if this is the "root" PID (used for absolute identification type).
        /// </summary>
        /// <returns>true or false</returns>
        public bool IsFirstPID
        {
            get { return isFirstPID; }
        }

        /// <summary>
        /// ODT ID (PID)
        /// </summary>
        /// <returns>PID</returns>
        public byte PID
        {
            get { return pid; }
        }

        /// <summary>
        /// List of <see cref="ODTEntry"/>
        /// </summary>
        /// <returns>List of ODT entries</returns>
        public List<ODTEntry> ODTEntries
        {
            get { return odtEntries; }
        }

        /// <summary>
        /// Add a measurement to be measured in this ODT at next free space.
        /// </summary>
        /// <param name="measurement"></param>
        /// <param name="arrayOffset"></param>
        /// <param name="size"></param>
        /// <param name="dataOffset"></param>
        public void addMeasurement(A2LMEASUREMENT measurement, int arrayOffset, byte size, int dataOffset)
        {
            // Entries keep the order of the calls. The caller supplies dataOffset; nothing is
            // computed here. The ODTEntry constructor takes size last, unlike this method.
            ODTEntries.Add(new ODTEntry(DAQList, measurement, arrayOffset, dataOffset, size));
        }
    }
}
