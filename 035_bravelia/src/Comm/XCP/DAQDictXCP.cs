using System;
using System.Collections.Generic;
using System.Linq;
using bravelia.ASAP2.XCP;
using bravelia.Helpers;
using bravelia.ASAP2;

namespace bravelia.Comm.XCP
{
    /// <summary>
    /// Encapsulates all DAQLists
    /// </summary>
    public sealed class DAQDictXCP : DAQDict
    {
        /// <summary>
        /// Gets the ODT list.
        /// </summary>
        /// <param name="frame">The frame</param>
        /// <param name="pidType">Type of the pid.</param>
        /// <param name="littleEndian">if set to <c>true</c> [little endian].</param>
        /// <param name="daqList">The DAQ list.</param>
        /// <param name="offset">The offset in the frame where timestamp data starts.</param>
        /// <returns>List of ODTs</returns>
        internal ODTList getODTList(XCPFrame frame, XCP_ID_FIELD_TYPE pidType, bool littleEndian, out DAQListXCP daqList, out int offset)
        {
            // The offset is set by getDAQList even when no list is found.
            daqList = getDAQList(frame, pidType, littleEndian, out offset);

            if (daqList == null)
                return null;

            ODTList odt;
            // ODTs are keyed by PID relative to the list's FirstPID, and the byte cast wraps.
            // Example: PID 5 with FirstPID 3 looks up key 2.
            if (!daqList.ODTs.TryGetValue((byte)(frame.Data[0] - daqList.FirstPID), out odt))
                return null;

            return odt;
        }

        /// <summary>
        /// Gets the DAQ list.
        /// </summary>
        /// <param name="frame">The frame.</param>
        /// <param name="pidType">Type of the pid.</param>
        /// <param name="littleEndian">if set to <c>true</c> words are byte swapped.</param>
        /// <param name="index">The offset of the first data of ODT in frame (excluding startpid ) - index = 4 for ALIGNED, 3 for WORD, 2 for BYTE...</param>
        /// <returns>DAQList or null on error</returns>
        private DAQListXCP getDAQList(XCPFrame frame, XCP_ID_FIELD_TYPE pidType, bool littleEndian, out int index)
        {
            // If pidType matches no case, the lookup at the end searches for DAQ number 0xFFFF.
            ushort daqIndex = 0xFFFF;
            // With absolute identification only the PID byte precedes the ODT data.
            index = 1;

            switch (pidType)
            {
                case XCP_ID_FIELD_TYPE.ABSOLUTE:
                    if (frame.Data.Length < 1)
                        return null;
                    byte odtIndex = frame.Data[0];
                    // Absolute PIDs are global: the list whose range [FirstPID, FirstPID + ODT
                    // count) contains the byte is chosen. Example: FirstPID 4 with 3 ODTs covers
                    // PIDs 4 to 6.
                    return this.FirstOrDefault(x => odtIndex >= x.FirstPID && odtIndex < x.FirstPID + x.ODTs.Count) as DAQListXCP;

                case XCP_ID_FIELD_TYPE.BYTE:
                    if (frame.Data.Length < 2)
                        return null;
                    daqIndex = (ushort)frame.Data[1];
                    index = 2;
                    break;

                case XCP_ID_FIELD_TYPE.WORD:
                    if (frame.Data.Length < 3)
                        return null;
                    // The DAQ number sits in bytes 1 and 2, directly after the PID.
                    daqIndex = BitConverter.ToUInt16(frame.Data, 1);
                    if (littleEndian)
                        daqIndex = daqIndex.changeEndianess();
                    index = 3;
                    break;

                case XCP_ID_FIELD_TYPE.ALIGNED:
                    if (frame.Data.Length < 4)
                        return null;
                    // Byte 1 is a fill byte, so the DAQ number starts at byte 2 and the ODT data
                    // at byte 4.
                    daqIndex = BitConverter.ToUInt16(frame.Data, 2);
                    if (littleEndian)
                        daqIndex = daqIndex.changeEndianess();
                    index = 4;
                    break;
            }

            return this.FirstOrDefault(x => x.DAQNo == daqIndex) as DAQListXCP;
        }

        internal int init_from_EV_DAQ_LIST_INFO(ushort daq_processor_ODT, int ID_offset, int timestamp_offset, bool littleEndian, IDictionary<ushort, DAQAndEvt> DAQ_list_info, IList<DAQMeasurement> meas_PID_list)
        {
            int odtCount = 0;

            // Add all DAQ lists
            foreach (var item in DAQ_list_info)
            {
                // The check runs before a list is added, so the last accepted list can take the
                // total past 252 ODTs.
                if (ID_offset == 1 && odtCount >= 0xFF - 3)
                    break;

                var daqNo = item.Key;
                var daqList = item.Value.DAQList;

                // Inactive lists get no entry here and so receive no PIDs.
                if (!daqList.Active)
                    continue;

                var dl = new DAQListXCP(daqNo, item.Value.Evt, daq_processor_ODT, daqList.MaxODT, daqList.MaxODTEntries, ID_offset, timestamp_offset);
                Add(dl);
                odtCount += dl.ODTs.Count;
            }

            // Must run before applyPIDOffset, which drops lists left without ODTs after filling.
            var n = fillDAQLists(meas_PID_list, false);

            applyPIDOffset(DAQ_list_info);

            return n;
        }

        /// <summary>
        /// Apply valid PIDs if ODT configuration allows (EV_ALLOCATE_ODT_ENTRY was proceeded).
        /// </summary>
        private void applyPIDOffset(IDictionary<ushort, DAQAndEvt> DAQ_list_info)
        {
            // Renumbering starts one past the highest DAQ number among lists without allocated ODT
            // entries, or at 0 if all have them. Example: lists 0, 1 and 2 with only 2 unallocated
            // start at 3. Max throws on an empty dictionary.
            ushort PIDoffset = (ushort)DAQ_list_info.Values.Max(x => !x.DAQList.HasAllocatedODTEntries ? x.DAQList.DAQNo + 1 : 0);

            // Alway remove non-valid DAQ lists
            for (int i = Count - 1; i >= 0; i--)
                if (this[i].ODTs.Count == 0)
                    RemoveAt(i);

            // Runs after the backward removal loop, which deletes by index from the end so no list
            // is skipped. Allocated lists are numbered consecutively in collection order.
            foreach (var item in this)
            {
                // Looked up by the list's current DAQNo; each list is renumbered only after its
                // own lookup.
                if (DAQ_list_info[item.DAQNo].DAQList.HasAllocatedODTEntries) // 4th stage EV_ALLOCATE_ODT_ENTRY available?
                {
                    // 5th stage - set valid DAQ list PID
                    item.DAQNo = PIDoffset++;
                }
            }
        }

        /// <summary>
        /// Determines the first PID.
        /// </summary>
        /// <param name="daqList">The daq list.</param>
        /// <returns>PID of first ODT in daq list</returns>
        public byte getFirstPID(DAQList daqList)
        {
            // PIDs are assigned in collection order: the result is the sum of ODT counts of all
            // preceding lists, wrapping as a byte. Example: lists with 2 and 3 ODTs give the third
            // list PID 5. An unknown list gets the total of all lists.
            byte pid = 0;
            foreach (var list in this)
            {
                if (list.DAQNo == daqList.DAQNo)
                    break;

                pid += (byte)((DAQListXCP)list).ODTDict.Count;
            }

            return pid;
        }
    }
}
