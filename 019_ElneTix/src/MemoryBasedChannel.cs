/*
 * Keeps one channel's double samples in a named memory-mapped region instead of a managed array. A
 * new channel gets a GUID name and a region of 16 bytes per expected item, so it can hold twice
 * the expected count of 8-byte doubles. A second constructor reopens an existing region by name.
 * SetValues writes from offset 0 and fixes ItemCount, AddValues appends after the last write, and
 * GetValues, GetValue and GetValueBytes read back from offset 0. Failures give a false or partial
 * return rather than an exception, and Clean releases the mapping, also from the finalizer.
 */
using System;
using System.IO;
using System.IO.MemoryMappedFiles;
using GallaNor;

namespace ElneTix
{
    public class MemoryBasedChannel : ICloneable
    {
        /// <summary>
        /// GUID string that names the mapping; passing it to the second constructor opens the same
        /// region.
        /// </summary>
        private string _myMemoryFileName;
        private int _itemCount;   //number of datapoints in normal case this is the same as time stamp count
        /// <summary>
        /// Byte offset where AddValues writes next; SetValues resets it to the length it wrote.
        /// </summary>
        private int _byteLenth;
        private bool _enabled;

        private MemoryMappedFile _memoryMappedFile;
        private MemoryMappedViewAccessor _memoryMappedViewAccessor;

        public int ItemCount { get => _itemCount; }

        public MemoryBasedChannel(int _itemCount)
        {
            _myMemoryFileName = Guid.NewGuid().ToString();
            this._itemCount = _itemCount;
            _byteLenth = 0;

            // A new mapping cannot be created with zero capacity, so an empty channel gets a
            // 1-byte region; otherwise 8 bytes per double times 2, e.g. 1000 items give 16000
            // bytes.
            if (_itemCount == 0)
            _memoryMappedFile = MemoryMappedFile.CreateNew(_myMemoryFileName, 1);
            else
                _memoryMappedFile = MemoryMappedFile.CreateNew(_myMemoryFileName, _itemCount * 8 * 2);

            _memoryMappedViewAccessor = _memoryMappedFile.CreateViewAccessor();
        }

        /// <summary>
        /// Opens a region created under this name; itemCount is not checked against the region's
        /// size, and the append offset starts at 0.
        /// </summary>
        public MemoryBasedChannel(string _myMemoryFileName, int _itemCount)
        {
            this._myMemoryFileName = _myMemoryFileName;
            this._itemCount = _itemCount;
            _memoryMappedFile = MemoryMappedFile.OpenExisting(_myMemoryFileName);
            _memoryMappedViewAccessor = _memoryMappedFile.CreateViewAccessor();            
        }

        /// <summary>
        /// Changes only how many items later reads return; the mapped data and the append offset
        /// are untouched.
        /// </summary>
        public void SetArrayLength(int _itemcount)
        {
            this._itemCount = _itemcount;
        }

        public int GetArrayLength()
        {            
            return _itemCount;
        }

        public void SetEnabled(bool _enabled)
        {
            this._enabled = _enabled;
        }

        public bool GetEnabled()
        {
            return this._enabled;
        }

        /// <summary>
        /// Fits a caller's array to ItemCount, cutting or zero-padding it, without reading the
        /// mapping.
        /// </summary>
        public bool ResizeArray(ref double[] Values)
        {
            try
            {
                Array.Resize(ref Values, _itemCount);
                return true;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Overwrites from offset 0, replacing earlier appends; e.g. 3 values set ItemCount to 3
        /// and the append offset to 24.
        /// </summary>
        public bool SetValues(double[] Values)                                          //set streamingdata as double
        {
            try
            {
                _memoryMappedViewAccessor.WriteArray(0, Values, 0, Values.Length);
                _byteLenth = Values.Length * 8;
                _itemCount = Values.Length;
                return true;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Appends at the current offset, but ItemCount is not changed here, so GetValues still
        /// returns only the first ItemCount values; writing past the region's capacity throws and
        /// yields false.
        /// </summary>
        public bool AddValues(double[] Values)                                          //add streamingdata as double
        {
            try
            {
                _memoryMappedViewAccessor.WriteArray(_byteLenth, Values, 0, Values.Length);
                _byteLenth += Values.Length * 8;
                return true;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                return false;
            }
        }

        public bool SetValues(BinaryWriter doubleValuesSourceBinaryWriter)
        {
            try
            {


                // The whole stream length counts as sample data, e.g. 24 bytes give 3 doubles.
                int totalLength = Convert.ToInt32(doubleValuesSourceBinaryWriter.BaseStream.Length);
                int itemCount = Convert.ToInt32(totalLength / 8.0);

                // Seeking the writer moves its base stream back to the start, so the read below
                // begins at the first byte.
                doubleValuesSourceBinaryWriter.Seek(0,SeekOrigin.Begin);        //reset stream pos.

                //read from stream ith known size
                byte[] bytes=new byte[0];   
                Array.Resize(ref bytes, totalLength);
                doubleValuesSourceBinaryWriter.BaseStream.Read(bytes,0,totalLength);

                double[] dValues = new double[itemCount];
                // BlockCopy reinterprets the raw bytes as doubles in the machine's byte order.
                Buffer.BlockCopy(bytes,0, dValues,0,totalLength);
                return SetValues(dValues);
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                return false;
            }
        }

        public bool GetValues(ref double[] Values)                                      //get streamingdata as double
        {
            try
            {
                // The array is resized to ItemCount first, so its incoming length does not matter.
                Array.Resize(ref Values, _itemCount);
                _memoryMappedViewAccessor.ReadArray(0, Values, 0, Values.Length);
                return true;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                return false;
            }
        }


        public bool GetValue(int index, ref double Value)
        {
            try
            {
                // Index counts items; the byte offset is index times 8, with no check against
                // ItemCount.
                Value = _memoryMappedViewAccessor.ReadDouble(index * 8);
                return true;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Raw bytes of the first ItemCount doubles; on failure the array is returned as far as it
        /// got rather than null.
        /// </summary>
        public byte[] GetValueBytes()
        {
            byte[] myBytes = new byte[0];
            try
            {
                Array.Resize(ref myBytes, _itemCount * 8);
                _memoryMappedViewAccessor.ReadArray(0, myBytes, 0, _itemCount * 8);
                return myBytes;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                return myBytes;
            }
        }



        /// <summary>
        /// The clone gets its own GUID-named region sized from ItemCount and copies only the first
        /// ItemCount values, plus the enabled flag.
        /// </summary>
        public object Clone()                                   //CLONE - WILL ALLOCATE NEW MEMORY
        {
            MemoryBasedChannel memoryBasedChannel =new MemoryBasedChannel(_itemCount)                              //new memory mapping instance
            {
                _itemCount = _itemCount,
                _enabled = _enabled
            };


            try
            {
                double[] myDoubleData=new double[0];
                GetValues(ref myDoubleData);                             //get old values
                memoryBasedChannel.SetValues(myDoubleData);                //and write into new
            }
            catch (Exception ex)
            {
                
                CommonModuleAC.SuperDebugPrint(ex.Message);
            }
            return memoryBasedChannel;
        }

       public void Clean()
        {
            try
            {
                // The view is released before the mapping it was created from.
                _memoryMappedViewAccessor.Dispose();
                _memoryMappedFile.Dispose();
            }
            catch (Exception ex)
            {             
                CommonModuleAC.SuperDebugPrint(ex.Message);
            }
        }


        /// <summary>
        /// Runs Clean when the object is collected, so a channel dropped without Clean still
        /// releases its region.
        /// </summary>
        ~MemoryBasedChannel()
        {
            Clean();
        }
    }
}
