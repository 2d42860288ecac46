/*
 * Defines an abstract communication master: subclasses supply raw memory access (readSync,
 * writeSync, setPage, mapAddress) and measurement control, and the base builds higher-level
 * operations on top of them. Reading and writing a characteristic finds its memory segment in a
 * data file, switches the active page if needed, transfers the layout's bytes and then handles
 * referenced common axes once more without further recursion. Periodic refresh re-reads fixed
 * memory ranges and groups of adaptive characteristics keyed by refresh unit and rate, and copies
 * the bytes into the data files. DAQ values are looked up by address under a lock on DAQs, and
 * frame counters feed a bits-per-second rate measured between calls.
 */
namespace bravelia.Comm
{
    using bravelia.ASAP2;
    using bravelia.ASAP2.Helpers;
    using bravelia.ASAP2.Values;
    using bravelia.Comm.Streams;
    using bravelia.Helpers;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    public abstract class CommMaster : IComparable, IDisposable
    {
        /// <summary>
        /// Characters stripped from the end of an expected EPK before comparison: NUL, 0xFF and
        /// space.
        /// </summary>
        public static readonly char[] mStrTrimmer = new char[] { (char)0x00, (char)0xFF, (char)0x20 };

        // fields
        int millSecStartTick = -1;
        /// <summary>
        /// Bits counted by both the send and receive counters since the last rate sample;
        /// getTransmissionRate clears it on every call.
        /// </summary>
        protected long mBitsTransferred = 0;
        internal string mErrorText = string.Empty;
        /// <summary>
        /// Volatile so other threads see changes without a lock; it is checked before every
        /// characteristic transfer and before each adaptive range read.
        /// </summary>
        protected internal volatile bool SlaveConnected = false;

        protected NativeSKDLL mSeedAndKeyDLL = null;
        StreamProviderBase mStreamProvider = null;
        /// <summary>
        /// Adaptive characteristic groups keyed by (refresh unit &lt;&lt; 32) + refresh rate; the
        /// dictionary also serves as the lock for rebuilding and snapshotting it.
        /// </summary>
        protected IDictionary<ulong, AdaptiveState> mAdaptiveCharDict = new Dictionary<ulong, AdaptiveState>();
        /// <summary>
        /// Data files from the last non-null addAdaptiveCharacteristics call; adaptive refresh
        /// writes its bytes into each of them that has a segment at the range start.
        /// </summary>
        protected List<IDataFile> mDataFiles;

        // properties
        public abstract bool CanWrite { get; }
        public abstract ECUPage ActivePage { get; }
        public abstract bool Disconnect(int useTimeout = -1);
        public abstract int getAliveCycleTime();
        public abstract bool internalGetStatus();
        public abstract void setConnectionState<T>(T respConnect) where T : IResponse;
        public abstract string LastErrorText { get; }
        public abstract Enum LastErrorEnum { get; }

        // memory methods
        public abstract bool writeSync(byte addressExtension, uint address, byte[] data, EventHandler<ProgressArgs> progressHandler = null);
        public abstract bool programSync(byte addressExtension, uint address, byte[] data, EventHandler<ProgressArgs> progressHandler = null, XCPPrgParams modes = null);
        public abstract bool readSync(int len, byte addressExtension, uint address, out byte[] data, EventHandler<ProgressArgs> progressHandler = null);
        public abstract bool copyPage2Page(ECUPage srcPage, ECUPage dstPage);
        public abstract bool setPage(ECUPage page);
        public abstract UInt32 mapAddress(UInt32 address);
        public abstract bool getChecksum(byte addressExtension, uint address, uint size, out uint checksum);

        // measurement methods
        public abstract void resetLastError();
        public abstract void configureMeasurements(IList<DAQMeasurement> measurements);
        public abstract bool stopMeasurements(bool doSynchronized);
        public abstract bool startMeasurements(bool doSynchronized);

        internal StreamProviderBase StreamProvider 
        { 
            get => mStreamProvider;
            set => mStreamProvider = value;
        }

        /// <summary>
        /// Only stores the connect behaviour and the interface description; no communication
        /// happens here.
        /// </summary>
        public CommMaster(ConnectBehaviourType connectBehaviour, A2LIF_DATA srcIf)
        {
            ConnectBehaviour = connectBehaviour;
            Interface = srcIf;
        }
        public ConnectBehaviourType ConnectBehaviour { get; set; }
        private bool connected = false;
        public virtual bool Connected
        {
            get => connected;
            protected set => connected = value;
        }
        public long LastReceivedTime { get; protected set; }
        public DateTime LastStateChange { get; protected set; }
        protected internal bool ChangeEndianess { get; set; }
        public ulong FramesSent { get; protected internal set; }
        public ulong ErrorsReceived { get; protected internal set; }
        public ulong FramesReceived { get; protected internal set; }
        public ulong EventsReceived { get; protected internal set; }
        public ulong ServicesReceived { get; protected internal set; }

        public DAQDict DAQs { get; protected internal set; }

        public NativeSKDLL SeedAndKeyDLL
        {
            get => mSeedAndKeyDLL;
            set => mSeedAndKeyDLL = value;
        }
        public A2LIF_DATA Interface { get; private set; }

        public event EventHandler ConnectionStateChanged;
        public void RaiseConnectionStateChanged()
        {
            ConnectionStateChanged?.Invoke(this, EventArgs.Empty);
        }

        public event EventHandler<ValuesReceivedEventArgs> OnValuesReceived;
        /// <summary>
        /// Wraps the DAQ list number, timestamp in seconds and raw payload in event args; without
        /// subscribers nothing is allocated.
        /// </summary>
        public void RaiseOnValuesReceived(int daqListNo, double seconds, byte[] data)
        {
            OnValuesReceived?.Invoke(this, new ValuesReceivedEventArgs(daqListNo, seconds, data));
        }

        // methods
        protected internal virtual void increaseCtr(int bitLength)
        {
            // Counts one sent frame and adds its bits to the total that getTransmissionRate
            // divides by elapsed time.
            FramesSent++;
            mBitsTransferred += bitLength;
        }
        internal void increaseRxCtr(int bitLength)
        {
            // Same as increaseCtr but for received frames, feeding the same shared bit total.
            FramesReceived++;
            mBitsTransferred += bitLength;
        }
        /// <summary>
        /// Reports the average bits per second since the previous call and starts a new window. The
        /// first call only opens the window and reports 0; for example 48,000 bits over 1,500 ms
        /// gives 32,000 bits/s.
        /// </summary>
        public void getTransmissionRate(out double bitsPerSec)
        {
            bitsPerSec = 0;

            if (millSecStartTick == -1)
            {
                mBitsTransferred = 0;
                millSecStartTick = Environment.TickCount;
                return;
            } else
            {
                int newTick = Environment.TickCount;
                double s = TimeSpan.FromMilliseconds(newTick - millSecStartTick).TotalSeconds;
                bitsPerSec = mBitsTransferred / s;
                mBitsTransferred = 0;
                millSecStartTick = newTick;
            }
        }

        /// <summary>
        /// Rebuilds the adaptive groups from scratch under the dictionary lock. Null dataFiles
        /// leaves the groups empty and keeps the previous data file list. Characteristics are
        /// sorted by address first, so each group receives its members in ascending address order.
        /// </summary>
        public void addAdaptiveCharacteristics(A2LPROJECT project, List<IDataFile> dataFiles)
        {
            lock (mAdaptiveCharDict)
            {
                this.mAdaptiveCharDict.Clear();

                if (dataFiles == null)
                {
                    return;
                }
                else
                {
                    this.mDataFiles = dataFiles;
                    var sortedList = new List<A2LRECORD_LAYOUT_REF>(project.CharDict.Values);
                    sortedList.Sort(A2LNODE.sortByAddress);

                    foreach (var item in sortedList)
                    {
                        // Only characteristics whose refresh unit lies between SECONDS and SLOTS
                        // in enum order take part.
                        if (item is A2LCHARACTERISTIC characteristic &&
                            characteristic.MaxRefreshUnit >= ScalingUnits.SECONDS &&
                            characteristic.MaxRefreshUnit <= ScalingUnits.SLOTS)
                        {
                            // Packs unit and rate into one key; a unit with enum value 2 and rate
                            // 100 gives (2 << 32) + 100 = 8,589,934,692.
                            ulong combinedValue = ((ulong)characteristic.MaxRefreshUnit << 32) + characteristic.MaxRefreshRate;
                            AdaptiveState state;
                            if (!mAdaptiveCharDict.TryGetValue(combinedValue, out state))
                            {
                                state = new AdaptiveState();
                                mAdaptiveCharDict[combinedValue] = state;
                            }
                            state.add(characteristic);
                        }
                    }
                }
            }
        }

        public MeasurementAccessData MeasurementAccessData { get; set; }

        /// <summary>
        /// Re-reads each range of MeasurementAccessData in order with address extension 0 and
        /// stores the bytes in the matching DataChunks slot. Next is exclusive, so a range from
        /// 0x1000 to 0x1010 reads 16 bytes. The first failed read stops the loop, and later chunks
        /// keep their previous contents.
        /// </summary>
        void refreshChunks()
        {
            if (MeasurementAccessData != null)
            {
                for (int i = 0; i < MeasurementAccessData.MemoryRanges.Count; i++)
                {
                    var rng = MeasurementAccessData.MemoryRanges[i];
                    uint len = (uint)(rng.Next - rng.Start);
                    byte[] data;
                    if (!this.readSync((int)len, 0, rng.Start, out data)) break;
                    MeasurementAccessData.DataChunks[i] = data;
                }
            }
        }
        void refreshAdpativeCharacteristics()
        {
            // The groups are copied under the lock and read afterwards, so slow device reads never
            // hold the lock that addAdaptiveCharacteristics needs.
            IDictionary<ulong, AdaptiveState> clonedDict = null;
            lock (mAdaptiveCharDict)
            {
                if (this.mAdaptiveCharDict.Count == 0) return;
                clonedDict = this.mAdaptiveCharDict.ToDictionary(k => k.Key, v => v.Value);
            }
            var ticks = TimeBase.ElapsedTicks;

            foreach (var item in clonedDict)
            {
                // Reverses the key packing: the upper 32 bits give the unit and the lower 32 bits
                // give the rate.
                ScalingUnits unit = (ScalingUnits)(item.Key >> 32);
                int rate = (int)(item.Key & 0xffffffff);
                AdaptiveState stateInfo = item.Value;

                if (stateInfo.isUpdateRequired(unit, rate, ticks))
                {
                    // itarate over memory ranges
                    foreach (var memRng in stateInfo.MemoryRanges)
                    {
                        // Leaves the whole refresh, not just this group; LastElapsedTicks stays
                        // unchanged, so the group is still due on the next refresh.
                        if (!SlaveConnected) return;

                        int len = (int)(memRng.Next - memRng.Start);
                        byte[] data;
                        if (!this.readSync(len, 0, memRng.Start, out data)) return;

                        // associate read data with all data segs
                        for (int i = mDataFiles.Count - 1; i >= 0; i--)
                        {
                            var memSeg = mDataFiles[i].findMemSeg(memRng.Start);
                            memSeg?.setDataBytes(data, memRng.Start);
                        }
                    }
                    // Reached only when all ranges of the group were read, so the group's timer
                    // restarts only after a complete update.
                    stateInfo.LastElapsedTicks = ticks;
                }
            }
        }
        internal virtual void refreshCharacteristics()
        {
            // Refresh runs only while connected and with the RefreshCharacteristics setting on.
            // Fixed chunks are read first, then adaptive groups.
            if (!Connected || !ASAP2.Properties.Settings.Default.RefreshCharacteristics) return;

            this.refreshChunks();
            this.refreshAdpativeCharacteristics();
        }

        public virtual bool internalConnect()
        {
            // StreamProvider must be assigned before connecting; the base only resets it and
            // reports success.
            StreamProvider.reset();
            return true;
        }
        
        /// <summary>
        /// Copies the characteristic's bytes from the data file segment to the device, switching to
        /// the RAM page first if another page is active. Returns false if the slave is
        /// disconnected, no segment holds the address, the segment cannot supply getSize() bytes,
        /// the page switch fails or the write fails.
        /// </summary>
        public bool writeCharacteristic(IDataFile dataFile, A2LRECORD_LAYOUT_REF layoutRef, bool writeAxisRefs = true, IList<string> criterionValues = null)
        {
            if (!SlaveConnected) return false;

            uint address = layoutRef.getAddress(criterionValues);
            MemorySegment memSeg = dataFile.findMemSeg(address);

            if (memSeg == null) return false;

            byte[] data;
            try
            {
                data = memSeg.getDataBytes(address, (uint)layoutRef.getSize());
            }
            catch (ArgumentOutOfRangeException)
            {
                return false;
            }

            bool sucess = false;
            if (ActivePage != ECUPage.RAM)
            {
                if (!(sucess = this.setPage(ECUPage.RAM))) return sucess;
            }
            
            sucess = this.writeSync((byte)layoutRef.AddressExtension, address, data);

            // Common axes are written with writeAxisRefs false, so axis points never recurse
            // further. Because &= on bool always evaluates its right side, later axes are still
            // written after one fails. A COM_AXIS without referenced axis points makes the result
            // false.
            if (sucess && writeAxisRefs)
            {
                List<A2LAXIS_DESCR> descrList = layoutRef.getNodeList<A2LAXIS_DESCR>(false);
                for (int i = 0; i < descrList.Count; i++)
                {
                    if (descrList[i].AxisType == AXIS_TYPE.COM_AXIS)
                    {
                        A2LAXIS_PTS axisPts = descrList[i].RefAxisPtsRef;
                        sucess &= (axisPts != null && this.writeCharacteristic(dataFile, axisPts, false, criterionValues));
                    }
                }
            }
            return sucess;
        }
        /// <summary>
        /// The mirror of writeCharacteristic: reads from the requested page, switching to it if
        /// needed. The segment is located before any device traffic, and the bytes are stored in it
        /// only after a successful read.
        /// </summary>
        public bool readCharacteristic(ECUPage pageToReadFrom, IDataFile dataFile, A2LRECORD_LAYOUT_REF layoutRef, bool readAxisRefs = true, IList<string> criterionValues = null)
        {
            if (!SlaveConnected) return false;

            uint address = layoutRef.getAddress(criterionValues);
            MemorySegment memSeg = dataFile.findMemSeg(address);

            if (memSeg == null) return false;

            bool sucess = false;
            if (ActivePage != pageToReadFrom)
            {
                if (!(sucess = this.setPage(pageToReadFrom))) return sucess;
            }
            
            int len = layoutRef.getSize();
            byte[] data;
            sucess = this.readSync(len, (byte)layoutRef.AddressExtension, address, out data);

            if (sucess) memSeg.setDataBytes(data, address);

            if (sucess && readAxisRefs)
            {
                List<A2LAXIS_DESCR> descrList = layoutRef.getNodeList<A2LAXIS_DESCR>(false);
                for (int i = 0; i < descrList.Count; i++)
                {
                    if (descrList[i].AxisType == AXIS_TYPE.COM_AXIS)
                    {
                        A2LAXIS_PTS axisPts = descrList[i].RefAxisPtsRef;
                        sucess &= (axisPts != null && this.readCharacteristic(pageToReadFrom, dataFile, axisPts, false, criterionValues));
                    }
                }
            }
            return sucess;
        }

        public EPKCheckResult epkCheck(A2LMOD_PAR modPar, out string epkFromDevice)
        {
            epkFromDevice = null;
            // A missing module parameter or an empty EPK means there is nothing to check.
            // mapAddress turns the description address into a device address before reading.
            if (string.IsNullOrEmpty(modPar?.EPK)) return EPKCheckResult.NotApplicable;
            uint epkAddr = this.mapAddress(modPar.EPKAddress);

            return epkCheck(epkAddr, modPar.EPK, out epkFromDevice);
        }
        public EPKCheckResult epkCheck(UInt32 epkAddress, string expectedEPK, out string epkFromDevice)
        {
            epkFromDevice = null;

            // After trimming, exactly as many bytes are read as the expected string has
            // characters. For example, "ABC  " becomes "ABC" and 3 bytes are read.
            expectedEPK = expectedEPK.TrimEnd(mStrTrimmer);

            if (string.IsNullOrEmpty(expectedEPK))
                return EPKCheckResult.NotApplicable;

            byte[] data;
            if (!this.readSync(expectedEPK.Length, 0, epkAddress, out data)) return EPKCheckResult.Failed;

            // ASCII decoding turns bytes above 0x7F into '?', so such device bytes never match.
            epkFromDevice = System.Text.Encoding.ASCII.GetString(data);
            if (epkFromDevice != null) epkFromDevice = epkFromDevice.TrimEnd('\0');
            
            return expectedEPK == epkFromDevice ? EPKCheckResult.Equal : EPKCheckResult.NotEqual;
        }

        /// <summary>
        /// Returns the current physical values of the measurements feeding the characteristic's
        /// axes, one element per axis, up to five. Returns null when disconnected or when there are
        /// no axis descriptors. An axis without a measurement, or whose measurement is not in the
        /// DAQ table, yields NaN.
        /// </summary>
        public double[] getOperatingPoint(A2LCHARACTERISTIC characteristic)
        {
            if (!Connected) return null;

            List<A2LAXIS_DESCR> axisDescrs = characteristic.getNodeList<A2LAXIS_DESCR>(false);
            if (axisDescrs.Count == 0) return null;

            // first axis
            A2LMEASUREMENT meas = axisDescrs[0].RefMeasurement;
            double val1 = double.NaN;
            if (meas != null)
            {
                getDAQPhysValue(meas, out val1);
                // Math.Round accepts at most 15 digits, so DecimalCount is capped; 3.14159 with
                // DecimalCount 2 becomes 3.14.
                val1 = Math.Round(val1, Math.Min(15, meas.DecimalCount));
            }

            if (axisDescrs.Count < 2) return new double[] { val1 };

            // second axis
            meas = axisDescrs[1].RefMeasurement;
            double val2 = double.NaN;
            if (meas != null)
            {
                getDAQPhysValue(meas, out val2);
                val2 = Math.Round(val2, Math.Min(15, meas.DecimalCount));
            }

            if (axisDescrs.Count < 3) return new double[] { val1, val2 };

            // third axis
            meas = axisDescrs[2].RefMeasurement;
            double val3 = double.NaN;
            if (meas != null)
            {
                getDAQPhysValue(meas, out val3);
                val3 = Math.Round(val3, Math.Min(15, meas.DecimalCount));
            }

            if (axisDescrs.Count < 4) return new double[] { val1, val2, val3 };

            // fourth axis
            meas = axisDescrs[3].RefMeasurement;
            double val4 = double.NaN;
            if (meas != null)
            {
                getDAQPhysValue(meas, out val4);
                val4 = Math.Round(val4, Math.Min(15, meas.DecimalCount));
            }

            if (axisDescrs.Count < 5) return new double[] { val1, val2, val3, val4 };

            // fifth axis
            meas = axisDescrs[4].RefMeasurement;
            double val5 = double.NaN;
            if (meas != null)
            {
                getDAQPhysValue(meas, out val5);
                val5 = Math.Round(val5, Math.Min(15, meas.DecimalCount));
            }

            return new double[] { val1, val2, val3, val4, val5 };
        }

        public bool getDAQRawValue(A2LMEASUREMENT measurement, out double rawValue)
        {
            return getDAQRawValue(measurement, 0, 0, out rawValue);
        }

        /// <summary>
        /// Non-zero x or y requires a matrix dimension; otherwise an ApplicationException is
        /// thrown. The element address is the measurement address plus the offset for (x, y), and
        /// only an ODT entry registered at exactly that address matches. On a miss the result is
        /// NaN and false.
        /// </summary>
        public virtual bool getDAQRawValue(A2LMEASUREMENT measurement, int x, int y, out double rawValue)
        {
            if (x > 0 || y > 0)
            {
                if (measurement.MatrixDim == null)
                {
                    throw new ApplicationException(); // matrix not defined
                }
            }

            UInt32 obj_address = measurement.Address + measurement.getAddressOffset(x, y);
            lock (this.DAQs)
            {
                rawValue = double.NaN;
                ODTEntry odte;
                if (!this.DAQs.ODTEntries.TryGetValue(obj_address, out odte))
                    return false;

                rawValue = odte.Value;
            }

            return true;
        }
        public bool getDAQPhysValue(A2LMEASUREMENT measurement, out double value)
        {
            return getDAQPhysValue(measurement, 0, 0, out value);
        }
        public bool getDAQPhysValue(A2LMEASUREMENT measurement, int x, int y, out double value)
        {
            if (!this.getDAQRawValue(measurement, x, y, out value)) return false;

            // Converts with the measurement's compu method; a failed lookup skips this and leaves
            // NaN.
            value = measurement.RefCompuMethod.toPhysical(value);

            return true;
        }

        int IComparable.CompareTo(object obj)
        {
            // Orders masters by hash code, so two masters with equal hash codes compare as equal.
            return this.GetHashCode().CompareTo(obj.GetHashCode());
        }

        public virtual void Dispose()
        {
            // Deregisters and clears both events before disconnecting, so no handlers run during
            // teardown. Disconnect uses timeout 0, and the stream provider is disposed last.
            CommKernel.DeregisterClient(this);

            mSeedAndKeyDLL?.Dispose();
            mSeedAndKeyDLL = null;
            ConnectionStateChanged = null;
            OnValuesReceived = null;
            this.Disconnect(0);
            StreamProvider?.Dispose();
            StreamProvider = null;
        }
    }
}
