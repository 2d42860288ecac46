/*
 * Reads linked binary blocks from a seekable stream into objects, then turns raw record bytes into
 * converted values for each channel. CGBLOCK3.Read parses a group header and follows a chain of
 * channel pointers, building one CNBLOCK3 per channel. Each CNBLOCK3 reads its own conversion
 * (CCBLOCK3), extension (CEBLOCK3) and text blocks, and precomputes a signalbitmap saying where
 * its value lies in a record. Each Read here jumps to an absolute pointer, parses, and on its
 * normal path puts the stream back, so nested reads can run in the middle of a parent's fields.
 * ReadChannelValuesRecord is then called once per record, in order, filling each channel's
 * DataArray. Errors travel through a shared ref MDFReadError, and each Read returns whether that
 * value is still ok.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using GallaNor;




namespace ElneTix
{





    // Mapped to CCBlock - Conversion of values
    public class CCBLOCK3
    {
        /// <summary>
        /// Range and unit fields are only exposed read-only; Read fills them, and
        /// ConvertFromRawToDouble does not consult them.
        /// </summary>
        private bool physicalValueRangeValid;
        private double minimumPhysicalSignalValue;
        private double maximumPhysicalSignalValue;
        private string physicalUnit;
        /// <summary>
        /// conversionType decides both how many parameters Read takes from the stream and which
        /// formula ConvertFromRawToDouble applies; Read rewrites values it does not handle to 0.
        /// </summary>
        private UInt16 conversionType;
        private UInt16 sizeInformation;
        /// <summary>
        /// p1 to p7 are the formula parameters, and their meaning differs per conversionType; for
        /// type 0, p1 is the offset and p2 the factor.
        /// </summary>
        private double p1;
        private double p2;
        private double p3;
        private double p4;
        private double p5;
        private double p6;
        private double p7;
        public bool PhysicalValueRangeValid
        {
            get { return physicalValueRangeValid; }
        }
        public double MinimumPhysicalSignalValue
        {
            get { return minimumPhysicalSignalValue; }
        }
        public double MaximumPhysicalSignalValue
        {
            get { return maximumPhysicalSignalValue; }
        }
        public string PhysicalUnit
        {
            get { return physicalUnit; }
        }
        /// <summary>
        /// The defaults are type 0 with p1 = 0 and p2 = 1. A channel whose conversion pointer is 0
        /// keeps this object, so ConvertFromRawToDouble returns the raw value unchanged: raw 42
        /// gives 42 * 1 + 0 = 42.
        /// </summary>
        public CCBLOCK3()
        {
            physicalValueRangeValid = false;

            minimumPhysicalSignalValue = 0;
            maximumPhysicalSignalValue = 0;
            physicalUnit = "";
            conversionType = 0;
            sizeInformation = 0;
            p1 = 0;
            p2 = 1;
            p3 = 0;
            p4 = 0;
            p5 = 0;
            p6 = 0;
            p7 = 0;
        }

        /// <summary>
        /// Seeks to pointer, reads the header and only as many doubles as the conversion type
        /// needs, then seeks back. The result is true only when error is still ok, so an error set
        /// earlier through the same ref also makes this return false.
        /// </summary>
        public bool Read(System.IO.BinaryReader br, MDFReader34.VersionType version, int codePageNumber, long pointer, ref MDFReader34.MDFReadError error)
        {
            try
            {

                long backupPointer;
                // The caller's position is saved first because this block is reached by pointer
                // while another block's fields are being read.
                backupPointer = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                string dummyTXBlockID;

                // The two-byte identifier is read only to advance the stream; its content is not
                // checked.
                dummyTXBlockID = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));


                UInt16 unusedField;
                // This word is stepped over so the following fields are read at their offsets.
                unusedField = br.ReadUInt16();

                UInt16 physicalValueRangeValidFlag;
                physicalValueRangeValidFlag = br.ReadUInt16();
                // Only a flag value of exactly 1 counts as valid; 0, 2 or any other value gives
                // false.
                physicalValueRangeValid = (physicalValueRangeValidFlag == 1);

                // The limits are read whatever the flag says; PhysicalValueRangeValid tells the
                // caller whether they apply.
                minimumPhysicalSignalValue = br.ReadDouble();
                maximumPhysicalSignalValue = br.ReadDouble();

                // The unit is a fixed 20-byte field, decoded in the given code page and passed
                // through Clean0.
                physicalUnit = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(20)).Clean0();

                conversionType = br.ReadUInt16();
                sizeInformation = br.ReadUInt16();

                // Types 0, 6, 7, 8 and 9 read 2, 6, 7, 7 and 6 doubles respectively, and 65535
                // reads none, so the parameters not read keep their constructor values.
                switch (conversionType)
                {
                    case 0:
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble();
                        break;
                    case 6:
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble();
                        p3 = br.ReadDouble();
                        p4 = br.ReadDouble();
                        p5 = br.ReadDouble();
                        p6 = br.ReadDouble();
                        break;
                    case 7:
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble();
                        p3 = br.ReadDouble();
                        p4 = br.ReadDouble();
                        p5 = br.ReadDouble();
                        p6 = br.ReadDouble();
                        p7 = br.ReadDouble();
                        break;
                    case 8:
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble();
                        p3 = br.ReadDouble();
                        p4 = br.ReadDouble();
                        p5 = br.ReadDouble();
                        p6 = br.ReadDouble();
                        p7 = br.ReadDouble();
                        break;
                    case 9:
                        p1 = br.ReadDouble();
                        p2 = br.ReadDouble();
                        p3 = br.ReadDouble();
                        p4 = br.ReadDouble();
                        p5 = br.ReadDouble();
                        p6 = br.ReadDouble();
                        break;                       
                    case 65535:
                        break;                        
                    default:
                        // Any other type is stored as type 0 with p1 = 0 and p2 = 0, so
                        // ConvertFromRawToDouble then gives 0 for every input.
                        conversionType = 0;
                        p1 = 0;
                        p2 = 0;
                        break;
                }
                // Restoring the position lets CNBLOCK3.Read continue with its own fields after
                // this nested read.
                br.BaseStream.Position = backupPointer;
            }
            catch (Exception ex)
            {
                // Any exception, including reading past the end of the stream, has its message
                // passed to SuperDebugPrint and is reported as generalReadError.
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }

            return (error == MDFReader34.MDFReadError.ok);
        }

        /// <summary>
        /// Applies the formula chosen by conversionType to one raw value; types not handled give 0.
        /// </summary>
        public double ConvertFromRawToDouble(double myinputvalue)
        {
            double result = 0;

            switch (conversionType)
            {
                case 0:
                    // Linear case: raw 100 with p1 = 5 and p2 = 0.5 gives 100 * 0.5 + 5 = 55.
                    result = myinputvalue * p2 + p1;
                    break;
                case 6:
                    // Rational form in which the raw value is first shifted by p5 + p6. Under
                    // double arithmetic a zero denominator yields infinity or NaN, not an
                    // exception.
                    result = (p2 - p4 * (myinputvalue - p5 - p6)) / (p3 * (myinputvalue - p5 - p6) - p1);
                    break;
                case 7:
                    // p4 = 0 selects the first log form; otherwise p1 = 0 selects the second; when
                    // both are nonzero the result is 0. Math.Log of a zero or negative argument
                    // returns negative infinity or NaN rather than throwing.
                    if (p4 == 0)
                    {
                        result = (System.Math.Log(((myinputvalue - p7) * p6 - p3) / p1) / p2);
                    }
                    else if (p1 == 0)
                    {
                        result = (System.Math.Log((p3 / (myinputvalue - p7) - p6) / p4) / p5);
                    }
                    else
                    {
                        result = 0;
                    }
                    break;
                case 8:
                    // Same branch selection as type 7, with Math.Exp in place of Math.Log.
                    if (p4 == 0)
                    {
                        result = (System.Math.Exp(((myinputvalue - p7) * p6 - p3) / p1) / p2);
                    }
                    else if (p1 == 0)
                    {
                        result = (System.Math.Exp((p3 / (myinputvalue - p7) - p6) / p4) / p5);
                    }
                    else
                    {
                        result = 0;
                    }
                    break;
                case 9:
                    // Ratio of two quadratics in the raw value. Raw 2 with p1 to p6 = 1, 0, 0, 0,
                    // 0, 1 gives (1 * 4 + 0 + 0) / (0 + 0 + 1) = 4.
                    result = (p1 * myinputvalue * myinputvalue + p2 * myinputvalue + p3) / (p4 * myinputvalue * myinputvalue + p5 * myinputvalue + p6);
                    break;                    
                case 65535:
                    // Returns the raw value directly, bypassing result.
                    return myinputvalue;                                        
                default:
                    result = 0;
                    break;
            }
            return result;
        }
    }




    // Mapped to CEBlock - Extended field of Signalblock
    public class CEBLOCK3
    {
        /// <summary>
        /// extensionType decides which of the two field sets Read fills; the other set keeps its
        /// constructor defaults.
        /// </summary>
        private UInt16 extensionType;
        private UInt16 numberOfModule;
        private UInt32 address;
        private string description;
        private string identificationOfECU;
        private UInt32 identifierOfCANMessage;
        private UInt32 indexOfCANChannel;
        private string nameOfMessage;
        private string nameOfSender;
        public UInt16 ExtensionType
        {
            get { return extensionType; }
        }
        public UInt16 NumberOfModule
        {
            get { return numberOfModule; }
        }
        public UInt32 Address
        {
            get { return address; }
        }
        public string Description
        {
            get { return description; }
        }
        public string IdentificationOfECU
        {
            get { return identificationOfECU; }
        }
        public UInt32 IdentifierOfCANMessage
        {
            get { return identifierOfCANMessage; }
        }
        public UInt32 IndexOfCANChannel
        {
            get { return indexOfCANChannel; }
        }
        public string NameOfMessage
        {
            get { return nameOfMessage; }
        }
        public string NameOfSender
        {
            get { return nameOfSender; }
        }


        public CEBLOCK3()
        {
            extensionType = 0;
            numberOfModule = 0;
            address = 0;
            description = "";
            identificationOfECU = "";
            identifierOfCANMessage = 0;
            indexOfCANChannel = 0;
            nameOfMessage = "";
            nameOfSender = "";
        }

        /// <summary>
        /// Reads the header, then either the module fields (type 2) or the message fields (type
        /// 19); any other type reads nothing further. The stream position is restored afterwards,
        /// and the result reflects the shared error value.
        /// </summary>
        public bool Read(System.IO.BinaryReader br, MDFReader34.VersionType version, int codePageNumber, long pointer, ref MDFReader34.MDFReadError error)
        {
            try
            {

                long backupPointer;
                backupPointer = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                string dummyCEBlockID;
                UInt16 reserved1;                
                
                // The identifier and the reserved word are read only to reach the extension type.
                dummyCEBlockID = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                reserved1 = br.ReadUInt16();                
                extensionType = br.ReadUInt16();//block type

                if (extensionType == 2)
                {
                    numberOfModule = br.ReadUInt16();
                    address = br.ReadUInt32();
                    // Text fields are fixed width, 80 bytes for the description and 32 for the
                    // identification, each decoded in the given code page and passed through
                    // Clean0.
                    description = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(80)).Clean0();
                    identificationOfECU = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).Clean0();
                                      
                }
                else if (extensionType == 19)
                {
                    identifierOfCANMessage = br.ReadUInt32();
                    indexOfCANChannel = br.ReadUInt32();
                    // Both names occupy fixed 36-byte fields.
                    nameOfMessage = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(36)).Clean0();
                    nameOfSender = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(36)).Clean0();
                }

                br.BaseStream.Position = backupPointer;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }

            return (error == MDFReader34.MDFReadError.ok);
        }
    }




    // Mapped to CGBlock- Channel Group(s)
    public class CGBLOCK3
    {
        /// <summary>
        /// Exposed so the caller can walk to the next group; this class does not follow it.
        /// </summary>
        private UInt32 linkToNextChannelGroup;
        private string comment;
        private UInt16 recordID;
        private UInt16 numberOfChannels;
        private UInt16 sizeOfDataRecordWithoutRecordID;
        private UInt32 numberOfRecords;
        /// <summary>
        /// Filled in chain order by Read; ReadChannelValuesRecord writes into each entry's
        /// DataArray.
        /// </summary>
        private List<CNBLOCK3> channelList;
        /// <summary>
        /// Index in channelList of the channel whose type is 1; stays -1 when no such channel is
        /// read.
        /// </summary>
        private int xAxisChannelIndex;

        /// <summary>
        /// Slot in every channel's DataArray that the next ReadChannelValuesRecord call fills. It
        /// only ever increments, so one object reads its group's records once.
        /// </summary>
        private int recordIndex;

        // Read fields
        public UInt32 LinkToNextChannelGroup
        {
            get { return linkToNextChannelGroup; }
        }
        public UInt16 RecordID
        {
            get { return recordID; }
        }
        public UInt16 NumberOfChannels
        {
            get { return numberOfChannels; }
        }
        public UInt16 SizeOfDataRecordWithoutRecordID
        {
            get { return sizeOfDataRecordWithoutRecordID; }
        }
        public UInt32 NumberOfRecords
        {
            get { return numberOfRecords; }
        }
        public string Comment
        {
            get { return comment; }
        }
        public List<CNBLOCK3> ChannelList
        {
            get { return channelList; }
        }


        // Created

        public int XAxisChannelIndex
        {
            get { return xAxisChannelIndex; }
        }


        // Constructor

        public CGBLOCK3()
        {
            linkToNextChannelGroup = 0;
            comment = "";
            recordID = 0;
            numberOfChannels = 0;
            sizeOfDataRecordWithoutRecordID = 0;
            numberOfRecords = 0;

            channelList = new List<CNBLOCK3>();

            xAxisChannelIndex = -1;

            recordIndex = 0;
        }

        /// <summary>
        /// Parses the group header at pointer and reads its comment text. It then checks the data
        /// size against the file length and reads the channel chain. The stream position is
        /// restored on both the normal path and the size-check rejection.
        /// </summary>
        public bool Read(System.IO.BinaryReader br, MDFReader34.VersionType version, int codePageNumber, UInt16 defaultByteOrder, long pointer, ref MDFReader34.MDFReadError error)
        {
            try
            {

                // Save backup
                long backupPointer;
                backupPointer = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                string dummyCEBlockID;

                dummyCEBlockID = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                UInt16 dataGroupBlockSize;

                // The block size decides below whether an optional trailing word is present.
                dataGroupBlockSize = br.ReadUInt16();
                linkToNextChannelGroup = br.ReadUInt32(); //pointer to next cgblock

                UInt32 firstCNBlockPointer = br.ReadUInt32();
                UInt32 commentBlockPointer;
                commentBlockPointer = br.ReadUInt32();

                // A zero pointer means no comment, and comment stays empty.
                if (commentBlockPointer > 0)
                {
                    TXBLOCK3 txBlock = new TXBLOCK3();
                    if (txBlock.Read(br, commentBlockPointer, codePageNumber, ref error))
                    {
                        comment = txBlock.Text;
                    }
                }

                recordID = br.ReadUInt16();
                numberOfChannels = br.ReadUInt16();
                sizeOfDataRecordWithoutRecordID = br.ReadUInt16();
                numberOfRecords = br.ReadUInt32();


                // From version 300 on, a reserved 32-bit word is read when the declared size
                // exceeds the 26 bytes consumed so far. For example, size 30 reads it and size 26
                // does not; the value is discarded.
                if (version.ToNumber() >= 300)
                {
                    if (dataGroupBlockSize > (br.BaseStream.Position - pointer))
                    {
                        UInt32 reserved1;
                        reserved1 = br.ReadUInt32();
                    }
                }

                // The records of this group must fit inside the file.
                if ((UInt64)numberOfRecords * sizeOfDataRecordWithoutRecordID > (UInt64)br.BaseStream.Length)
                {
                    // The UInt64 casts keep the product from overflowing, since 4294967295 * 65535
                    // fits. For 1,000,000 records of 100 bytes, 100,000,000 must not exceed the
                    // stream length. Otherwise the group is rejected before any channel allocates
                    // its DataArray.
                    error = MDFReader34.MDFReadError.generalReadError;
                    br.BaseStream.Position = backupPointer;
                    return false;
                }

                // Channel blocks

                UInt32 nextCNBlockPointer;
                nextCNBlockPointer = firstCNBlockPointer;

                // A pointer already visited stops the walk, because HashSet.Add returns false for
                // a repeat, so a chain that links back to an earlier channel ends instead of
                // looping.
                HashSet<UInt32> visitedCNBlockPointers = new HashSet<UInt32>();

                int i;
                i = 0;
                do
                {
                    // A zero pointer also ends the chain; a zero first pointer leaves channelList
                    // empty.
                    if (nextCNBlockPointer == 0 || !visitedCNBlockPointers.Add(nextCNBlockPointer))
                    {
                        break;
                    }
                    // Each channel gets a DataArray sized to numberOfRecords up front, one slot
                    // per record.
                    CNBLOCK3 cnBlock = new CNBLOCK3((int)numberOfRecords);
                    if (!cnBlock.Read(br, version, codePageNumber, defaultByteOrder, nextCNBlockPointer, ref error))
                    {
                        // A failed channel read stops the walk; channels already added stay in the
                        // list, and error carries the failure to the return value.
                        break;
                    }
                    if (cnBlock.ChannelType == 1)
                    {
                        // i equals the index this block is about to get in channelList; with
                        // several type-1 channels the last one wins.
                        xAxisChannelIndex = i;
                    }
                    channelList.Add(cnBlock);
                    nextCNBlockPointer = cnBlock.LinkToNextChannelBlock;

                    i++;
                } while (nextCNBlockPointer > 0);



                // Reset backup-file pointer
                br.BaseStream.Position = backupPointer;

            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }

            return (error == MDFReader34.MDFReadError.ok);
        }


        /// <summary>
        /// Reads one record of SizeOfDataRecordWithoutRecordID bytes from the current stream
        /// position and stores each channel's converted value at recordIndex. The caller must
        /// position the stream at the record data and call once per record in order, at most
        /// numberOfRecords times, since each DataArray has that many slots.
        /// </summary>
        public void ReadChannelValuesRecord(System.IO.BinaryReader br, ref MDFReader34.MDFReadError error)
        {
            // Read a whole record.
            byte[] recordBuffer = new byte[SizeOfDataRecordWithoutRecordID];
            // ReadBytes can return fewer bytes at the end of the stream; ReadValue then fails on
            // the short buffer and sets error.
            recordBuffer = br.ReadBytes(SizeOfDataRecordWithoutRecordID);

            for (int i = 0; i < channelList.Count; i++)
            {
                var cnBlock = channelList[i];
                if (cnBlock.ChannelType == 1 )
                {
                     // A type-1 channel with zero bits and a positive sampling rate takes no
                     // record bytes. Its values are built as 0, rate, 2 * rate and so on, for
                     // example 0, 0.01, 0.02 for rate 0.01.
                     if( cnBlock.NumberOfBits == 0 && cnBlock.SamplingRate > 0 ) 
                     {
                        if (recordIndex == 0)
                        {
                            cnBlock.DataArray[recordIndex] = 0;
                        }
                        else
                        {
                            cnBlock.DataArray[recordIndex] = cnBlock.DataArray[recordIndex - 1] + cnBlock.SamplingRate;
                        }
                     }
                     else
                     {
                        cnBlock.DataArray[recordIndex] = cnBlock.ReadValue(recordBuffer, ref error);
                        // The first failing channel stops this record. Later channels leave their
                        // slot at its current value (0 in a fresh array), and recordIndex still
                        // advances.
                        if (error != MDFReader34.MDFReadError.ok)
                        {
                            break;
                        }
                     }
                }
                else
                {
                    cnBlock.DataArray[recordIndex] = cnBlock.ReadValue(recordBuffer, ref error);
                    if (error != MDFReader34.MDFReadError.ok)
                    {
                        break;
                    }
                }
            }
            recordIndex++;
        }
    }



    // Mapped to CNBlock- Channel(s)
    public class CNBLOCK3
    {
        /// <summary>
        /// CGBLOCK3.Read follows this to the next channel; 0 ends the chain.
        /// </summary>
        private UInt32 linkToNextChannelBlock;
        private string comment;
        private UInt16 channelType;
        private string shortSignalName;
        private string longSignalName;
        private string displayName;
        private string signalDescription;
        private UInt16 startOffsetInBits;
        private UInt16 numberOfBits;
        private UInt16 signalDataType;
        /// <summary>
        /// Set by Read from the data type; ReadValue uses it to choose signed or unsigned
        /// extraction for the integer types.
        /// </summary>
        private bool isSigned;
        /// <summary>
        /// 1 makes ReadValue reverse the isolated bytes before decoding; 0 keeps them in record
        /// order.
        /// </summary>
        private UInt16 byteOrder;
        /// <summary>
        /// Computed once at the end of Read; ReadValue uses its startbyte, bytelength and
        /// intelstartbit for every record.
        /// </summary>
        private signalbitmap bitMap;
        private UInt16 valueRangeValidFlag;
        private double minimumSignalValue;
        private double maximumSignalValue;
        private double samplingRate;
        private UInt16 additionalByteOffset;
        private CCBLOCK3 conversionFormula;
        private CEBLOCK3 extension;
        private int numberOfRecords;
        private double[] dataArray;

        public UInt32 LinkToNextChannelBlock { get { return linkToNextChannelBlock; } }
        public UInt16 ChannelType { get { return channelType; } }
        public string ShortSignalName { get { return shortSignalName; } }
        public string LongSignalName { get { return longSignalName; } }
        public string DisplayName { get { return displayName; } }
        public string SignalDescription { get { return signalDescription; } }
        public UInt16 StartOffsetInBits { get { return startOffsetInBits; } }
        public UInt16 NumberOfBits { get { return numberOfBits; } }
        public UInt16 SignalDataType { get { return signalDataType; } }
        public UInt16 ValueRangeValidFlag { get { return valueRangeValidFlag; } }
        public double MinimumSignalValue { get { return minimumSignalValue; } }
        public double MaximumSignalValue { get { return maximumSignalValue; } }
        public double SamplingRate { get { return samplingRate; } }
        public UInt16 AdditionalByteOffset { get { return additionalByteOffset; } }
        public string Comment { get { return comment; } }
        public CEBLOCK3 Extension { get { return extension; } }        // Extended field cnblock
        /// <summary>
        /// The public setter lets a caller replace the array that ReadChannelValuesRecord writes
        /// into; the replacement needs a slot for every record still to be read.
        /// </summary>
        public double[] DataArray { get { return dataArray; } 
            set { dataArray = value; } } //Values of one channel
        public CCBLOCK3 ConversionFormula { get { return conversionFormula; } }        // Computation cnblock

        public CNBLOCK3(int IN_numberOfRecords)
        {
            numberOfRecords = IN_numberOfRecords;
            // Array.Resize on a null array creates a new one of the given length, so dataArray
            // starts as numberOfRecords zeros; a negative count throws.
            Array.Resize(ref dataArray, numberOfRecords);

            shortSignalName = "";
            displayName = "";
            longSignalName = "";
            valueRangeValidFlag = 0;
            minimumSignalValue = 0;
            maximumSignalValue = 0;
            samplingRate = 0;
            additionalByteOffset = 0;
            comment = "";
            // Conversion and extension objects always exist, so a channel without those blocks
            // still converts through the identity defaults of CCBLOCK3.
            conversionFormula = new CCBLOCK3();
            extension = new CEBLOCK3();
            isSigned = false;
            byteOrder = 0;
        }

        /// <summary>
        /// Reads the channel block at pointer, following its conversion, extension and text
        /// pointers into nested reads, and ends by computing bitMap. Each nested read returns the
        /// stream to this block, so the fixed fields that follow are read in sequence.
        /// </summary>
        public bool Read(System.IO.BinaryReader br, MDFReader34.VersionType version, int codePageNumber, UInt16 defaultByteOrder, long pointer, ref MDFReader34.MDFReadError error)
        {
            try
            {

                long backupPointer;
                backupPointer = br.BaseStream.Position;
                br.BaseStream.Position = pointer;

                string dummyCNBlockID;
                UInt16 blockSize;

                dummyCNBlockID = System.Text.Encoding.ASCII.GetString(br.ReadBytes(2));
                blockSize = br.ReadUInt16();
                linkToNextChannelBlock = br.ReadUInt32();//pointer to next cnblock
                UInt32 conversionBlockPointer;

                conversionBlockPointer = br.ReadUInt32();
                if (conversionBlockPointer > 0)
                {
                    // The return value is ignored here, but a failure still sets error and so
                    // makes this Read return false.
                    conversionFormula.Read(br, version, codePageNumber, conversionBlockPointer, ref error);
                }
                UInt32 extensionBlockPointer;

                extensionBlockPointer = br.ReadUInt32();
                if (extensionBlockPointer > 0)
                {
                    extension.Read(br, version, codePageNumber, extensionBlockPointer, ref error);
                }
                UInt32 dependencyBlockPointer;

                // The dependency pointer is read only to step past it.
                dependencyBlockPointer = br.ReadUInt32();
                UInt32 commentBlockPointer;

                commentBlockPointer = br.ReadUInt32();
                if (commentBlockPointer > 0)
                {
                    TXBLOCK3 txBlock = new TXBLOCK3();
                    if (txBlock.Read(br, commentBlockPointer, codePageNumber, ref error))
                    {
                        comment = txBlock.Text;
                    }
                }
                // A channelType of 1 is what CGBLOCK3 records as XAxisChannelIndex and treats
                // specially when reading records.
                channelType = br.ReadUInt16();
                // The name and description are fixed 32-byte and 128-byte fields in the given code
                // page, passed through Clean0; the long name starts equal to the short name.
                shortSignalName = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).Clean0();
                longSignalName = shortSignalName;
                signalDescription = System.Text.Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(128)).Clean0();
                startOffsetInBits = br.ReadUInt16();
                numberOfBits = br.ReadUInt16();
                signalDataType = br.ReadUInt16();

                // Data types 1, 10 and 14 are extracted as signed integers; every other type stays
                // unsigned or is decoded as floating point.
                switch (signalDataType)
                {
                    case 1:
                    case 10:
                    case 14:
                        isSigned = true;
                        break;                   
                    default:
                        break;
                }

                // Any nonzero default byte order becomes 1. Types 9 to 12 then force 1 and types
                // 13 to 16 force 0, whatever the default.
                if (defaultByteOrder == 0)
                {
                    byteOrder = 0;
                }
                else
                {
                    byteOrder = 1;
                }
                switch (signalDataType)
                {
                    case 9:
                    case 10:
                    case 11:
                    case 12:
                        byteOrder = 1;
                        break;

                    case 13:
                    case 14:
                    case 15:
                    case 16:
                        byteOrder = 0;
                        break;
                }
                valueRangeValidFlag = br.ReadUInt16();
                minimumSignalValue = br.ReadDouble();
                maximumSignalValue = br.ReadDouble();
                // samplingRate drives the synthesized time values in ReadChannelValuesRecord for a
                // type-1 channel with zero bits.
                samplingRate = br.ReadDouble();

                // The fixed part above consumes 218 bytes, and each optional field is read only if
                // the version allows it and blockSize is larger than what has been consumed. For
                // example, blockSize 218 skips the long-name pointer, while 222 reads it.
                if (version.ToNumber() >= 212)
                {
                    if (blockSize > (br.BaseStream.Position - pointer))
                    {
                        UInt32 longNameBlockPointer = br.ReadUInt32();
                        if (longNameBlockPointer > 0)
                        {
                            TXBLOCK3 longNameTxBlock = new TXBLOCK3();
                            if (longNameTxBlock.Read(br, longNameBlockPointer, codePageNumber, ref error))
                            {
                                longSignalName = longNameTxBlock.Text;
                            }
                        }
                        else
                        {
                            longSignalName = shortSignalName;
                        }
                    }
                    else
                    {
                        longSignalName = shortSignalName;
                    }
                }
                else
                {
                    longSignalName = shortSignalName;
                }
                // From version 300, the display-name pointer and then a 16-bit additional byte
                // offset are each read only while the block still extends past the bytes consumed.
                if (version.ToNumber() >= 300)
                {
                    if (blockSize > (br.BaseStream.Position - pointer))
                    {
                        UInt32 displayNameBlockPointer;
                        displayNameBlockPointer = br.ReadUInt32();
                        if (displayNameBlockPointer > 0)
                        {
                            TXBLOCK3 displayNameTxBlock = new TXBLOCK3();
                            if (displayNameTxBlock.Read(br, displayNameBlockPointer, codePageNumber, ref error))
                            {
                                displayName = displayNameTxBlock.Text;
                            }
                        }
                    }
                    if (blockSize > (br.BaseStream.Position - pointer))
                    {
                        additionalByteOffset = br.ReadUInt16();
                    }
                }

                // The bit position combines both offsets: additional byte offset 2 and start bit 3
                // give 2 * 8 + 3 = 19.
                bitMap = GetBitFieldProperties((Byte)byteOrder, additionalByteOffset * 8 + startOffsetInBits, numberOfBits);

                br.BaseStream.Position = backupPointer;

            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }

            return (error == MDFReader34.MDFReadError.ok);
        }

        /// <summary>
        /// Isolates this channel's bytes from a whole record, orders them by byteOrder, decodes
        /// them by data type and passes the number through the conversion formula. Any exception,
        /// such as a record shorter than startbyte + bytelength, returns 0 and sets error to
        /// dataReading.
        /// </summary>
        public double ReadValue(byte[] recordBuffer, ref MDFReader34.MDFReadError error)
        {
            double value = 0;

            try
            {


                byte[] valueBuffer = IsolateBytesAndIntelizeOrderBytesToUnsignedNumber((Byte)byteOrder, recordBuffer, bitMap.startbyte, bitMap.bytelength);

                switch (signalDataType)
                {
                    case 2:
                    case 11:
                    case 15:
                        // Nums 2, 11, 15: 4 bytes read as single,
                        // otherwise as 64-bit double.
                        if (bitMap.bytelength == 4)
                        {
                            value = System.BitConverter.ToSingle(valueBuffer, 0);
                        }
                        else
                        {
                            value = System.BitConverter.ToDouble(valueBuffer, 0);
                        }
                        value = conversionFormula.ConvertFromRawToDouble(value);
                        break;
                    case 3:
                    case 12:
                    case 16:
                        // Nums 3, 12, 16 can be 64 or more. Interpreted always
                        // as 64-bit double. Max length essentially 8 bytes.
                        value = System.BitConverter.ToDouble(valueBuffer, 0);
                        value = conversionFormula.ConvertFromRawToDouble(value);
                        break;

                    case 0:
                    case 1:
                    case 9:
                    case 10:
                    case 13:
                    case 14:
                        // Signedness comes from isSigned, set in Read from the data type, not from
                        // which case label matched here.
                        if (!isSigned)
                        {
                            // Unsigned.
                            UInt64 unsignedValue = UnsignedBitExtracted(valueBuffer, (Byte)numberOfBits, bitMap.startbyte, bitMap.intelstartbit);
                            value = conversionFormula.ConvertFromRawToDouble(unsignedValue);
                        }
                        else
                        {
                            // Signed.
                            Int64 signedValue = SignedBitExtracted(valueBuffer, (Byte)numberOfBits, bitMap.startbyte, bitMap.intelstartbit);
                            value = conversionFormula.ConvertFromRawToDouble(signedValue);
                        }
                        break;

                    default:

                        // Data types not listed decode to 0 without setting an error.
                        value = 0;
                        break;
                }
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.dataReading;
            }
            return value;
        }




        /// Given buffer with either the complete record, or isolated wanted bytes from record, it extracts the
        /// wanted bits unsigned.
        /// BETA-version
        public static UInt64 UnsignedBitExtracted(byte[] buffer, int bitcount, int startbyteposition, int startbitposition)
        {
            // A start bit on a byte boundary with a width of 8, 16, 32 or 64 bits is read whole.
            // Other widths are extracted bit by bit below.
            if (startbitposition % 8 == 0 && (bitcount == 64 || bitcount == 32 || bitcount == 16 || bitcount == 8))
            {
                // Byte-aligned whole widths convert from index 0, so the buffer must start at the
                // field's first byte, as ReadValue's isolated buffer does; BitConverter reads in
                // host byte order.
                if (bitcount == 64)
                {
                    return System.BitConverter.ToUInt64(buffer, 0);
                }
                else if (bitcount == 32)
                {
                    return System.BitConverter.ToUInt32(buffer, 0);
                }
                else if (bitcount == 16)
                {
                    return System.BitConverter.ToUInt16(buffer, 0);
                }
                else if (bitcount == 8)
                {
                    return buffer[0];
                }
                else
                {
                    return 0;
                }
            }
            else
            {
                if (bitcount < 64)
                {
                    // relativeStartBit is the field's bit offset inside the buffer. Start bit 12
                    // with start byte 1 gives 12 - 8 = 4, relativeStartByte is 4 / 8 = 0, and so
                    // the shift passed on is 4.
                    int relativeStartBit = startbitposition - startbyteposition * 8;
                    int relativeStartByte = (int)System.Math.Truncate((double)(relativeStartBit / 8));
                    // The buffer length picks the integer width that holds it: 3 bytes are
                    // zero-padded to 4, and 5 to 7 bytes to 8, the padding landing at the high end
                    // on a little-endian host.
                    switch (buffer.Length)
                    {
                        case 1:
                            return BitExtracted(buffer[0], bitcount, relativeStartBit - relativeStartByte * 8);
                        case 2:
                            // Example: bytes 0x34, 0x12 read as 0x1234 on a little-endian host,
                            // and shifting by 4 with a 10-bit mask gives 0x123 = 291.
                            return BitExtracted(System.BitConverter.ToUInt16(buffer, 0), bitcount, relativeStartBit - relativeStartByte * 8);
                        case 3:
                            System.Array.Resize(ref buffer, 4);
                            return BitExtracted(System.BitConverter.ToUInt32(buffer, 0), bitcount, relativeStartBit - relativeStartByte * 8);
                        case 4:
                            return BitExtracted(System.BitConverter.ToUInt32(buffer, 0), bitcount, relativeStartBit - relativeStartByte * 8);
                        case 5:
                        case 6:
                        case 7:
                            // Padded to 64-bit
                            System.Array.Resize(ref buffer, 8);
                            return BitExtracted(System.BitConverter.ToUInt64(buffer, 0), bitcount, relativeStartBit - relativeStartByte * 8);
                        case 8:
                            return BitExtracted(System.BitConverter.ToUInt64(buffer, 0), bitcount, relativeStartBit - relativeStartByte * 8);
                        default:
                            break;
                    }
                }
                // Buffers longer than 8 bytes, and widths of 64 or more that are not byte-aligned,
                // give 0.
                return 0;
            }
        }

        /// Given buffer with either the complete record, or isolated wanted bytes from record, it extracts the
        /// wanted bits signed.
        /// BETA-version
        public static Int64 SignedBitExtracted(byte[] buffer, int bitcount, int startbyteposition, int startbitposition)
        {
            // Byte-aligned fields of 8, 16, 32 or 64 bits are read whole. Other fields are
            // extracted unsigned and then sign-extended.
            if (startbitposition % 8 == 0 && (bitcount == 64 || bitcount == 32 || bitcount == 16 || bitcount == 8))
            {
                // Aligned whole widths use BitConverter's signed conversions and the sbyte cast,
                // which already sign-extend.
                if (bitcount == 64)
                {
                    return System.BitConverter.ToInt64(buffer, 0);
                }
                else if (bitcount == 32)
                {
                    return System.BitConverter.ToInt32(buffer, 0);
                }
                else if (bitcount == 16)
                {
                    return System.BitConverter.ToInt16(buffer, 0);
                }
                else if (bitcount == 8)
                {
                    return (sbyte)buffer[0];
                }
                else
                {
                    return 0;
                }
            }
            // Other widths are extracted unsigned; the field's top bit is then shifted into bit 63
            // and arithmetically shifted back, copying it into all higher bits.
            Int64 rawValue = (Int64)UnsignedBitExtracted(buffer, bitcount, startbyteposition, startbitposition);
            int signShift = 64 - bitcount;
            // With 12 bits, raw 0xFFF becomes -1, raw 0x800 becomes -2048 and raw 0x7FF stays
            // 2047.
            return (rawValue << signShift) >> signShift;
        }

        public static byte BitExtracted(byte number, int bitcount, int startbitposition)
        {
            // Shifts the field down to bit 0 and masks it to bitcount ones: 0b10110100 with start
            // 2 and count 3 gives 0b00101101 & 0b111 = 5.
            return (byte)(((byte)((1 << bitcount) - 1)) & (byte)(number >> startbitposition));
        }

        public static UInt16 BitExtracted(UInt16 number, int bitcount, int startbitposition)
        {
            return (UInt16)(((UInt16)((1 << bitcount) - 1)) & (UInt16)(number >> startbitposition));
        }

        public static UInt32 BitExtracted(UInt32 number, int bitcount, int startbitposition)
        {
            return (((UInt32)1 << bitcount) - 1) & (number >> startbitposition);
        }

        public static UInt64 BitExtracted(UInt64 number, int bitcount, int startbitposition)
        {
            return (((UInt64)1 << bitcount) - 1) & (number >> startbitposition);
        }




        /// <summary>
        /// Location of one channel's field in a record, produced by GetBitFieldProperties. Its
        /// startbyte and bytelength select the bytes ReadValue isolates, and intelstartbit is the
        /// bit position passed to the extractors.
        /// </summary>
        public struct signalbitmap
        {
            public byte endianness;
            public int startbit;
            public int intelstartbit; // Actual startbit used in Intel.
            public int bitlength;
            public int startbyte;
            public int bytelength;
        }

        /// <summary>
        /// Fills a signalbitmap for a field of bitlength bits at an absolute startbit. Endianness 1
        /// takes its byte range from GetIntelBitFieldProperties and any other value from
        /// GetMotorolaBitFieldProperties; both branches set intelstartbit to startbit.
        /// </summary>
        public static signalbitmap GetBitFieldProperties(byte endianness, int startbit, int bitlength)
        {
            signalbitmap returnValue;
            returnValue.endianness = endianness;
            returnValue.startbit = startbit;
            returnValue.bitlength = bitlength;
            if (endianness == 1)
            {
                int intelstartbyte = 0;
                int intelbytelength = 0;
                int shadowIntelStartbit = 0;

                GetIntelBitFieldProperties(startbit, bitlength, ref intelstartbyte, ref intelbytelength, ref shadowIntelStartbit);

                returnValue.intelstartbit = startbit;
                returnValue.startbyte = intelstartbyte;
                returnValue.bytelength = intelbytelength;
                return returnValue;
            }
            else
            {
                int motostartbyte = 0;
                int motobytelength = 0;

                GetMotorolaBitFieldProperties(startbit, bitlength, ref motostartbyte, ref motobytelength);

                returnValue.intelstartbit = startbit; // Set intelstartbit as the same as startbit.
                returnValue.startbyte = motostartbyte;
                returnValue.bytelength = motobytelength;
                return returnValue;
            }

        }

        private static void GetIntelBitFieldProperties(int startbit, int bitlength, ref int startbyte, ref int bytelength, ref int intelstartbit)
        {
            // Start bit 12 with 10 bits gives startbyte 1 and last byte (12 + 10 - 1) / 8 = 2, so
            // bytelength is 2, and intelstartbit becomes 21, the field's last bit.
            startbyte = startbit / 8;
            int endbyte = (startbit + bitlength - 1) / 8;
            bytelength = endbyte - startbyte + 1;
            intelstartbit = startbit + bitlength - 1;
        }

        private static void GetMotorolaBitFieldProperties(int startbit, int bitlength, ref int startbyte, ref int bytelength)
        {
            // Counts bytes by walking every bit position from startbit, adding one each time a
            // later position is a multiple of 8. Start bit 12 with 10 bits crosses 16 once, giving
            // 2, and start bit 8 with 8 bits crosses none, giving 1. For a positive bitlength this
            // equals the other method's formula, while bitlength 0 leaves 1.
            startbyte = startbit / 8;

            int numberOfBytesCompliteMyeSong = 1;

            int intelstartbit = startbit - 1;
            for (int i = startbit; i < (startbit + bitlength); i++)
            {
                intelstartbit++;
                if (intelstartbit % 8 == 0 && i > startbit)
                {
                    numberOfBytesCompliteMyeSong = numberOfBytesCompliteMyeSong + 1;
                }
            }
            bytelength = numberOfBytesCompliteMyeSong + 0;
        }







        /// <summary>
        /// Copies bytelength bytes from startbyte into a new buffer. With endianness 1 they are
        /// reversed, so record bytes A, B, C at 2 to 4 become C, B, A and the byte at startbyte is
        /// most significant when BitConverter reads on a little-endian host. Any other value keeps
        /// A, B, C, and a range past the end of buffer throws IndexOutOfRangeException.
        /// </summary>
        public static byte[] IsolateBytesAndIntelizeOrderBytesToUnsignedNumber(byte endianness, byte[] buffer, int startbyte, int bytelength)
        {
            // Will first for signal allocate buffer
            byte[] returnBuffer = new byte[bytelength];

            if (endianness == 1)
            {
                for (int i = startbyte; i < (startbyte + bytelength); i++)
                {
                    returnBuffer[bytelength - (i - startbyte) - 1] = buffer[i];
                }
            }
            else
            {
                for (int i = startbyte; i < (startbyte + bytelength); i++)
                {
                    returnBuffer[i - startbyte] = buffer[i];
                }
            }


            return returnBuffer;
        }
    }




    /// <summary>
    /// Holds two struct definitions; its constructor does nothing.
    /// </summary>
    public class CommonStructures
    {

        /// <summary>
        /// Plain value holder of three doubles, a trigger time and the spans before and after it.
        /// </summary>
        public struct eventTimes
        {
            public double triggerTime;
            public double preTriggerTime;
            public double postTriggerTime;
        }



        /// <summary>
        /// Laid out for interop marshaling, with each string marshaled as a fixed-length inline
        /// field.
        /// </summary>
        public struct fileInfo
        {
            /// <summary>
            /// ByValTStr makes each string an inline array of SizeConst characters, including the
            /// terminating null. These fields therefore hold at most 8, 10, 8, 32 and so on visible
            /// characters, and longer strings are truncated when marshaled.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 9)]
            public string mdfFileVersion;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 11)]
            public string datev;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 9)]
            public string timev;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
            public string author;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
            public string organization;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
            public string project;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 33)]
            public string measurementObj;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 9)]
            public string programIdentifier;
        }

        public CommonStructures()
        {
        }
    }
}
