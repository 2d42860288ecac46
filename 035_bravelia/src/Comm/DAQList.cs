/*
 * Splits requested measurement elements into ODT entries and packs them into ODT lists, bounded by
 * the ODT count, the bytes per ODT and the entries per ODT. DAQDict.fillDAQLists fills event-bound
 * lists first with the measurements that ask for their event, then with the rest, and gives each
 * filled list a frame collector. Each placed element is mapped by address to an entry holding its
 * byte position in the list's data.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using bravelia.Comm.DAQStorage;
using bravelia.ASAP2;
using bravelia.Helpers;
using bravelia.Comm.XCP;
using bravelia.Comm.DAQFrames;

namespace bravelia.Comm
{
	public abstract class DAQList
	{
		internal double LastTimestamp;
		int daqPosition;
		readonly ushort maxDTO;
		readonly byte maxODT, maxODTEntries;
		readonly int dataOffsetFirstPid, dataOffset;
		public readonly SortedDictionary<byte, ODTList> ODTs;
		internal DAQFrameCollector FrameCollector;
		internal readonly DAQDataStore DataStore;

		// dynamic
		ushort daqNo;
		public readonly ushort EvtNo;
		byte firstPID;

		public readonly string TimeCycle;
		uint canId;

		public ushort DAQNo { get { return daqNo; } internal set { daqNo = value; } }
		public byte FirstPID { get { return firstPID; } internal set { firstPID = value; } }
		public uint CANId { get { return canId; } set { canId = value; } }

		/// <summary>
		/// Leaves the ODT limits at zero and EvtNo at 0xFFFF, so fillDAQList places nothing and
		/// fillDAQLists skips this list.
		/// </summary>
		protected internal DAQList(ushort daqNo, byte firstPID)
		{
			LastTimestamp = double.NaN;
			ODTs = new SortedDictionary<byte, ODTList>();
			DataStore = new DAQDataStore();
			EvtNo = 0xFFFF;
			DAQNo = daqNo;
			FirstPID = firstPID;
		}
		protected internal DAQList(ushort daqNo, ushort evtNo, ushort maxDTO, byte maxODT, byte maxODTEntries, int dataOffsetFirstPid, int dataOffset, string timeCycle)
		{
			LastTimestamp = double.NaN;
			ODTs = new SortedDictionary<byte, ODTList>();
			DataStore = new DAQDataStore();
			EvtNo = 0xFFFF;
			this.DAQNo = daqNo;
			this.EvtNo = evtNo;
			this.maxDTO = maxDTO;
			this.maxODT = maxODT;
			this.maxODTEntries = maxODTEntries;
			this.dataOffsetFirstPid = dataOffsetFirstPid;
			this.dataOffset = dataOffset;
			this.TimeCycle = timeCycle;
		}

		internal void addData(double time, byte[] data, bool flag)
		{
			DataStore.addData(time, data);
		}

		public virtual void clearData()
		{
			LastTimestamp = double.NaN;
			FrameCollector?.Clear();
			DataStore.clearData();
		}

		protected internal System.Collections.Generic.IList<DAQMeasurement> fillDAQList(System.Collections.Generic.IEnumerable<DAQMeasurement> measurements, System.Collections.Generic.IDictionary<uint, ODTEntry> odtEntries,
			bool isCCP, bool reset = false)
		{
			// With reset the byte position restarts at 0; otherwise packing continues after what
			// an earlier call placed, as the second pass in fillDAQLists needs.
			daqPosition = reset ? 0 : daqPosition;
			ODTList lastODTList = null;
			var usedMeasurements = new System.Collections.Generic.List<DAQMeasurement>();
			foreach (var daqMeasurement in measurements)
			{
				var measurement = daqMeasurement.Measurement;
				int idx = daqMeasurement.Index;
				int asz = measurement.getArraySize();
				if (idx < 0 || idx >= asz)
					throw new System.ArgumentOutOfRangeException($"{measurement.Name} - Index:{idx}");

				byte elemSize = (byte)measurement.DataType.getSizeInByte();
				// mapOffset locates array element idx: a 4-byte type at index 3 starts 12 bytes
				// past the measurement address.
				int mapOffset = elemSize * idx;
				var address = (uint)(measurement.Address + mapOffset);

				// split elements into parts
				byte elemOffset = 0;
				while (elemOffset < elemSize)
				{
					if (lastODTList == null || lastODTList.RemainingBytes == 0 || lastODTList.RemainingEntries == 0)
					{
						lastODTList = createOdtListByMaxBytes(elemOffset, usedMeasurements, odtEntries);
						if (lastODTList == null)
							return usedMeasurements;
					}

					int ts = elemSize - elemOffset;
					byte tsp = (byte)System.Math.Min(ts, lastODTList.RemainingBytes);
					// For CCP, an odd-sized first part of a multi-byte element loses one byte. If
					// fewer than 2 bytes remain, it becomes the whole element (up to 7 bytes),
					// fails canAdd and moves to a new ODT. With a 4-byte element, 3 free bytes
					// give tsp 2 and 1 free byte gives tsp 4.
					if (isCCP && elemOffset == 0 && elemSize > 1 && (tsp & 0x1) != 0)
					{
						if (lastODTList.RemainingBytes < 2)
							tsp = (byte)System.Math.Min(7, ts);
						else
							tsp--;
					}
					var entry = new ODTEntry(this, measurement, mapOffset, elemOffset, tsp);
					if (!lastODTList.canAdd(entry))
					{
						lastODTList = createOdtListByMaxBytes(elemOffset, usedMeasurements, odtEntries);
						if (lastODTList == null)
							return usedMeasurements;
					}
					lastODTList.addEntry(entry);

					// add measurement
					if (elemOffset == 0)
					{
						// Only the first part records the position, the address mapping and the
						// used measurement; the position advances by the whole element size.
						entry.DAQPosition = daqPosition;
						daqPosition += elemSize;
						odtEntries[address] = entry;
						usedMeasurements.Add(daqMeasurement);
					}

					elemOffset += tsp;
				}
			}
			return usedMeasurements;
		}

		/// <summary>
		/// Opens the next ODT list, or returns null once maxODT lists exist. In that case the
		/// element being split is rolled back: entries are removed from the end, stepping into
		/// earlier ODTs as they empty, until the sizes subtracted bring elemOffset to 0. The first
		/// part's used-measurement and address records are dropped as well.
		/// </summary>
		ODTList createOdtListByMaxBytes(byte elemOffset, System.Collections.Generic.IList<DAQMeasurement> usedMeasurements, System.Collections.Generic.IDictionary<uint, ODTEntry> odtEntries)
		{
			ODTList lastODTList = ODTs.Count <= 0 ? null : ODTs.Last().Value;
			// ODT limit reached: remove a partially inserted element
			if (ODTs.Count == maxODT)
			{
				if (lastODTList != null)
				{
					int idx;
					while (elemOffset > 0)
					{
						if (lastODTList.Count == 0)
						{
							ODTs.Remove(lastODTList.PID);
							lastODTList = ODTs.Last().Value;
						}
						idx = lastODTList.Count - 1;
						var entry = lastODTList[idx];
						elemOffset -= (byte)entry.Size;
						if (elemOffset == 0)
						{
							usedMeasurements.RemoveAt(usedMeasurements.Count - 1);
							odtEntries.Remove(entry.Address);
						}
						lastODTList.RemoveAt(idx);
					}
					if (lastODTList.Count == 0)
						ODTs.Remove(lastODTList.PID);
				}
				return null;
			}
			// PIDs continue from the last list's PID, starting at FirstPID; maxDTO 8 with an
			// offset of 1 leaves 7 bytes.
			byte pid = (byte)(lastODTList?.PID + 1 ?? FirstPID);
			int maxBytes = maxDTO - (pid == FirstPID ? dataOffsetFirstPid : dataOffset);
			var v = new ODTList(pid, maxBytes, maxODTEntries);
			ODTs[pid] = v;
			return v;
		}
	}

	public abstract class DAQDict : List<DAQList>
	{
		public readonly Dictionary<uint, ODTEntry> ODTEntries;

		protected DAQDict()
		{
			ODTEntries = new Dictionary<uint, ODTEntry>();
		}

		/// <summary>
		/// Hides List.Clear, so the address map and data are only cleared through a DAQDict
		/// reference.
		/// </summary>
		public new void Clear()
		{
			ODTEntries.Clear();
			clearData();
			base.Clear();
		}

		public void clearData()
		{
			lock (this)
			{
				foreach (var d in this)
					d.clearData();
			}
		}

		public ODTEntry getODTEntry(A2LMEASUREMENT measurement)
		{
			return ODTEntries.TryGetValue(measurement.Address, out var e) ? e : null;
		}

		/// <summary>
		/// Returns how many measurements stayed unplaced and removes placed ones from the caller's
		/// list. fillDAQList consumes the lazy Where query fully before any Remove runs.
		/// </summary>
		protected internal int fillDAQLists(System.Collections.Generic.IList<DAQMeasurement> measurements, bool isCCP)
		{
			// first all for specific events
			foreach (var daq in this)
			{
				if (daq.EvtNo != 0xFFFF)
				{
					var ms = measurements.Where(x => x.DesiredEventChannels?.Contains(daq.EvtNo) ?? false);
					foreach (var used in daq.fillDAQList(ms, ODTEntries, isCCP, reset: true))
						measurements.Remove(used);
				}
			}
			// then other
			foreach (var daq in this)
			{
				if (daq.EvtNo != 0xFFFF)
				{
					foreach (var used in daq.fillDAQList(measurements, ODTEntries, isCCP))
						measurements.Remove(used);
				}
			}
			foreach (var daq in this)
			{
				var odts = daq.ODTs;
				// Each collector expects one part per ODT and the sum of their TotalBytes.
				if (daq.EvtNo != 0xFFFF && odts.Count != 0)
					daq.FrameCollector = new DAQFrameCollector(odts.Count, odts.Sum(x => x.Value.TotalBytes));
			}
			return measurements.Count;
		}
	}
}
