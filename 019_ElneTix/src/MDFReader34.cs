/*
 * Reads an MDF version 3 measurement file into memory: MDFReader34.Read loads the whole file into
 * a MemoryStream, parses the 64-byte identification block, then the header block that follows it,
 * the optional comment and program text blocks, and finally walks the linked chain of data groups.
 * Each DGBLOCK3 walks its own chain of channel groups, reads the record data and computes an
 * X-axis duration, which the reader reduces to a maximum over all groups. All block readers share
 * one MDFReadError passed by ref and return true only while it is still ok, so the first failure
 * stops the caller's chain. Blocks are located by absolute file offsets taken from links in
 * earlier blocks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using ElneTix;
using GallaNor;
using LandaVik;

namespace ElneTix
{
    /// <summary>
    /// Data group block: holds the links read from the file, the channel groups found by following
    /// the channel group chain, and the duration derived from their X-axis channels after the
    /// records are read.
    /// </summary>
    public class DGBLOCK3
    {
        // link to the next data group block
        private uint linkToNextDataGroup;

        // link to the trigger block
        private uint linkToTriggerBlock;

        // link to the data records
        private uint linkToDataBlock;

        // number of channel groups
        private ushort numberOfChannelGroups;

        // number of record IDs in the data block (0, 1 or 2)
        private ushort numberOfRecordIDs;

        /// <summary>
        /// Filled in file order by Read as the channel group chain is followed; stays empty if the
        /// first channel group fails to read.
        /// </summary>
        private readonly List<CGBLOCK3> channelGroupList;
        /// <summary>
        /// Largest last-minus-first X-axis value among this group's channel groups; stays 0 when no
        /// group has an X-axis channel or records.
        /// </summary>
        private double duration;

        /// <summary>
        /// Sum over channel groups of their channel count minus one, e.g. groups with 5 and 3
        /// channels give 6.
        /// </summary>
        private int numberOfChannelsOfAllChannelGroups;

        /// <summary>
        /// Starts as an empty TRBLOCK3 so the property never returns null; replaced and read only
        /// when the trigger link is nonzero.
        /// </summary>
        private TRBLOCK3 triggerBlock;

        public DGBLOCK3()
        {
            linkToNextDataGroup = 0;
            linkToTriggerBlock = 0;
            linkToDataBlock = 0;
            numberOfChannelGroups = 0;
            numberOfRecordIDs = 0;
            channelGroupList = new List<CGBLOCK3>();
            duration = 0;
            numberOfChannelsOfAllChannelGroups = 0;
            triggerBlock = new TRBLOCK3();
        }

        public uint LinkToNextDataGroup => linkToNextDataGroup;

        public uint LinkToTriggerBlock => linkToTriggerBlock;

        public uint LinkToDataBlock => linkToDataBlock;

        public ushort NumberOfChannelGroups => numberOfChannelGroups;

        public ushort NumberOfRecordIDs => numberOfRecordIDs;

        public double Duration => duration;

        public List<CGBLOCK3> ChannelGroupList => channelGroupList;

        public int NumberOfChannelsOfAllChannelGroups => numberOfChannelsOfAllChannelGroups;

        public TRBLOCK3 TriggerBlock => triggerBlock;

        /// <summary>
        /// Seeks to pointer, reads the header fields, follows the channel group chain, reads all
        /// records from the data block, then derives the duration; the caller's stream position is
        /// put back only when no exception occurs, because the restore sits at the end of the try
        /// block. Returns true when error is still ok.
        /// </summary>
        public bool Read(BinaryReader br, MDFReader34.VersionType version, int codePageNumber, ushort defaultByteOrder,
            long pointer, ref MDFReader34.MDFReadError error)
        {
            try
            {
                // Saved so the caller's data group chain can keep reading from where it was after
                // this block jumps around the file.
                var originalLocation = br.BaseStream.Position;

                br.BaseStream.Position = pointer;

                // The two-byte block identifier is read and discarded, only advancing the stream.
                Encoding.ASCII.GetString(br.ReadBytes(2));
                // Block size, read only to step over it.
                br.ReadUInt16();
                linkToNextDataGroup = br.ReadUInt32();
                var linkToFirstChannelGroup = br.ReadUInt32();
                linkToTriggerBlock = br.ReadUInt32();

                // The fields after the trigger link are read right after this call, so they depend
                // on TRBLOCK3.Read leaving the stream where it found it.
                if (linkToTriggerBlock > 0)
                {
                    triggerBlock = new TRBLOCK3();
                    triggerBlock.Read(br, codePageNumber, linkToTriggerBlock, ref error);
                }

                linkToDataBlock = br.ReadUInt32();
                numberOfChannelGroups = br.ReadUInt16();
                numberOfRecordIDs = br.ReadUInt16();
                // Four more bytes are read and discarded to finish the fixed header before jumping
                // to channel groups.
                br.ReadUInt32();

                // A set of visited offsets ends the walk if a link points back to a group already
                // read, so a looping chain cannot repeat forever; a failed channel group read also
                // ends it, keeping the groups read so far.
                long n = linkToFirstChannelGroup;
                var visitedChannelGroups = new HashSet<long>();

                do
                {
                    if (!visitedChannelGroups.Add(n))
                        break;

                    var channelGroup = new CGBLOCK3();
                    if (!channelGroup.Read(br, version, codePageNumber, defaultByteOrder, (uint)n, ref error))
                        break;

                    numberOfChannelsOfAllChannelGroups += channelGroup.NumberOfChannels - 1;

                    channelGroupList.Add(channelGroup);
                    n = channelGroup.LinkToNextChannelGroup;
                } while (n > 0);

                // Records of all channel groups share one data block, so the loop below must read
                // the sum of every group's record count, e.g. 100 plus 40 gives 140 iterations.
                var totalNumberOfRecords = 0;
                foreach (var channelGroup in channelGroupList)
                {
                    totalNumberOfRecords += (int)channelGroup.NumberOfRecords;
                }

                // Position is set explicitly because the channel group reads above moved the
                // stream elsewhere.
                var r = linkToDataBlock;
                if (r > 0)
                {
                    br.BaseStream.Position = r;
                    for (var i = 0; i < totalNumberOfRecords; i++)
                    {
                        // With record IDs each record starts with one byte that selects its
                        // channel group; an ID matching no group stops the loop with a general
                        // read error.
                        if (numberOfRecordIDs > 0)
                        {
                            var recordIdentifier = br.ReadByte();
                            var channelGroup = FindChannelGroup(recordIdentifier);
                            if (channelGroup == null)
                            {
                                error = MDFReader34.MDFReadError.generalReadError;
                                break;
                            }

                            channelGroup.ReadChannelValuesRecord(br, ref error);

                            if (error != MDFReader34.MDFReadError.ok) break;

                            if (numberOfRecordIDs == 2)
                            {
                                // with two record IDs the identifier is repeated after the record
                                br.ReadByte();
                            }
                        }
                        else
                        {
                            // Without record IDs records are read only when there is exactly one
                            // channel group; with more groups the loop runs but reads nothing.
                            if (channelGroupList.Count == 1)
                            {
                                channelGroupList[0].ReadChannelValuesRecord(br, ref error);

                                if (error != MDFReader34.MDFReadError.ok) break;
                            }
                        }
                    }
                }

                // Duration is computed only after a clean read, since it indexes into the data
                // arrays filled above.
                if (error == MDFReader34.MDFReadError.ok)
                {
                    foreach (var channelGroup in channelGroupList)
                    {
                        // X-axis time or angle channel
                        if (channelGroup.XAxisChannelIndex >= 0)
                        {
                            var d = 0.0;
                            if (channelGroup.NumberOfRecords > 0)
                            {
                                // Last minus first X-axis value, e.g. samples from 0.5 to 13.0
                                // give 12.5; a group with no records contributes 0.
                                d = channelGroup.ChannelList[channelGroup.XAxisChannelIndex]
                                        .DataArray[(int)channelGroup.NumberOfRecords - 1] -
                                    channelGroup.ChannelList[channelGroup.XAxisChannelIndex].DataArray[0];
                            }

                            if (d > duration) // keep the channel with the larger X-axis duration
                                duration = d;
                        }
                    }
                }

                // Put back only on success; the exception path leaves the stream where the failure
                // happened.
                br.BaseStream.Position = originalLocation;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                // Any exception, including reading past the end of the stream, becomes a general
                // read error.
                error = MDFReader34.MDFReadError.generalReadError;
            }

            return error == MDFReader34.MDFReadError.ok;
        }

        /// <summary>
        /// Returns the last channel group whose RecordID equals recordID, since each match
        /// overwrites the previous one, or null when none matches.
        /// </summary>
        private CGBLOCK3 FindChannelGroup(int recordID)
        {
            CGBLOCK3 channelGroup = null;
            foreach (var c in channelGroupList.Where(c => c.RecordID == recordID))
                channelGroup = c;
            return channelGroup;
        }
    }

    public static class StringExtensions
    {
        /// <summary>
        /// Removes every NUL character, not only trailing padding, e.g. "AB\0C\0\0" becomes "ABC".
        /// </summary>
        public static string Clean0(this string str)
        {
            return str.Replace("\0", string.Empty);
        }
    }

    // Header Block
    public class HDBLOCK3
    {
        // link to the first data group block
        private uint linkToFirstDataGroupBlock;

        // link to the file comment text block
        private uint linkToFileCommentText;

        // link to the program block
        private uint linkToProgramBlock;

        // number of data groups
        private ushort numberOfDataGroups;

        // date at which recording was started, format "DD:MM:YYYY" (10 characters)
        private string dateString;

        // time at which recording was started, format "HH:MM:SS" (8 characters)
        private string timeString;

        // name of author (32 characters)
        private string author;

        // name of organization (32 characters)
        private string organization;

        // name of project (32 characters)
        private string project;

        // name of subject of measurement (32 characters)
        private string subject;

        // time in nanoseconds since 1970-01-01 00:00
        private ulong startTimeInNanoSeconds;

        // UTC time offset in minutes
        private int utcTimeOffsetInMinutes;

        // time quality class
        private ushort timeQuality;

        // timer identification (32 characters)
        private string timerIdentification;

        /// <summary>
        /// Sets only the start time; the link and count fields stay 0 and the string fields stay
        /// null, unlike the parameterless constructor which sets them to empty strings.
        /// </summary>
        public HDBLOCK3(ulong timeStamp)
        {
            startTimeInNanoSeconds = timeStamp;
        }

        public HDBLOCK3()
        {
            linkToFirstDataGroupBlock = 0;
            linkToFileCommentText = 0;
            linkToProgramBlock = 0;
            numberOfDataGroups = 0;
            dateString = "";
            timeString = "";
            author = "";
            organization = "";
            project = "";
            subject = "";
            startTimeInNanoSeconds = 0;
            utcTimeOffsetInMinutes = 0;
            timeQuality = 0;
            timerIdentification = "";
        }

        public string Author => author;

        public string Organization => organization;

        public string Project => project;

        public string Subject => subject;

        public string DateString => dateString;

        public string TimeString => timeString;

        public uint LinkToFirstDataGroupBlock => linkToFirstDataGroupBlock;

        public uint LinkToFileCommentText => linkToFileCommentText;

        public uint LinkToProgramBlock => linkToProgramBlock;

        public ushort NumberOfDataGroup => numberOfDataGroups;

        public ulong StartTimeInNanoSeconds => startTimeInNanoSeconds;

        public int UtcTimeOffsetInMinutes => utcTimeOffsetInMinutes;

        /// <summary>
        /// Reads from the current stream position, so it must be called right after the 64-byte
        /// identification block; it does not seek and does not restore the position afterward.
        /// </summary>
        public bool Read(BinaryReader br, MDFReader34.VersionType version, int codePageNumber,
            ref MDFReader34.MDFReadError error)
        {
            try
            {
                var originalLocation = br.BaseStream.Position;

                Encoding.ASCII.GetString(br.ReadBytes(2));

                // Kept to decide below whether the block is long enough to hold the extended time
                // fields.
                var block_length = br.ReadUInt16();

                linkToFirstDataGroupBlock = br.ReadUInt32();
                linkToFileCommentText = br.ReadUInt32();
                linkToProgramBlock = br.ReadUInt32();
                numberOfDataGroups = br.ReadUInt16();

                // Date and time keep any NUL bytes, since they are not passed through Clean0 and
                // must match the exact parse format below.
                dateString = Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(10));

                timeString = Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(8));

                author = Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).Clean0();

                organization = Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).Clean0();

                project = Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).Clean0();

                subject = Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).Clean0();

                var mdfDate = "";
                // The date and time text is turned into a parseable string, e.g. "24:12:2019" with
                // "10:30:00" becomes "24/12/2019 10:30:00", read day first as the block stores it
                // (whatever the current culture); a failure ends in the general read error below.
                mdfDate = dateString.Replace(":", "/") + " " + timeString;
                // Dates that are not exactly two-digit day and month, four-digit year and
                // two-digit time parts throw here and end in the general read error.
                var dt = DateTime.ParseExact(mdfDate, "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
                var dt0 = new DateTime(1970, 1, 1);

                // DateTime ticks are 100 ns, so the tick difference times 100 gives nanoseconds,
                // e.g. one second after the 1970 epoch is 10,000,000 ticks and 1,000,000,000 ns; a
                // date before 1970 gives a negative value, Convert.ToUInt64 throws, and the read
                // fails.
                startTimeInNanoSeconds = Convert.ToUInt64((dt.Ticks - dt0.Ticks) * 100);

                // Bytes consumed so far are 164; from version number 320 on, the extra fields are
                // read only if block_length is larger than that.
                if (version.ToNumber() >= 320)
                {
                    if (block_length > (br.BaseStream.Position - originalLocation))
                    {
                        startTimeInNanoSeconds = br.ReadUInt64();
                        // The stored value is multiplied by 60, e.g. 2 becomes 120.
                        utcTimeOffsetInMinutes = br.ReadInt16() * 60; // in minutes
                        timeQuality = br.ReadUInt16();

                        timerIdentification = Encoding.GetEncoding(codePageNumber).GetString(br.ReadBytes(32)).Clean0();
                    }
                }

                // When the extended field holds 0, the time parsed from the date and time text is
                // used again.
                if (startTimeInNanoSeconds == 0)
                {
                    startTimeInNanoSeconds = Convert.ToUInt64(
                        (dt.Ticks - dt0.Ticks) * 100);
                }
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReader34.MDFReadError.generalReadError;
            }

            return error == MDFReader34.MDFReadError.ok;
        }
    }

    public class MDFReader34
    {
        /// <summary>
        /// Shared by all block readers through ref parameters; any value other than ok makes their
        /// Read methods return false.
        /// </summary>
        public enum MDFReadError
        {
            ok = 0,
            fileDoesNotExist,
            fileReadError,
            generalReadError,
            unsupportedVersion,
            mdfIsUnfinalized,
            unsupportedConversionFormula,
            dataReading,
            noDataGroupBlock,
            noTimeChannel
        }

        private MDFReadError error;

        // file identifier
        private string fileIdentifier;

        // version as text
        private string versionString;

        // version format x.y.z
        public struct VersionType
        {
            public int major;
            public int minor;
            public int revision;

            /// <summary>
            /// Needed because a struct field cannot be given initial values in its declaration
            /// here; the reader calls it from its constructor.
            /// </summary>
            public void Init()
            {
                major = 0;
                minor = 0;
                revision = 0;
            }

            public override string ToString()
            {
                return $"{major}.{minor}.{revision}";
            }

            /// <summary>
            /// Packs the parts as decimal digits, e.g. 3.3.0 gives 330; each part is expected to be
            /// a single digit, since 3.12.0 would give 420.
            /// </summary>
            public int ToNumber()
            {
                return major * 100 + minor * 10 + revision;
            }

            /// <summary>
            /// Reverse of ToNumber, e.g. 330 gives major 3, minor (330 - 300) / 10 = 3 and revision
            /// 0.
            /// </summary>
            public void FromNumber(int number)
            {
                major = number / 100;
                minor = (number - major * 100) / 10;
                revision = number - major * 100 - minor * 10;
            }
        }

        private VersionType fileVersion;
        private string programIdentifier;
        private ushort defaultByteOrder; // Byte order: 0 = Little endian, 1 =Big endian
        private ushort defaultFloatingPointFormat;
        private ushort versionNumber;
        private ushort codePageNumber;

        // file comment
        private string comment;

        // text of the program block
        private string prBlockContent;

        // header block
        private HDBLOCK3 hdblock;

        // Measurements (called data groups in MDF format)
        private readonly List<DGBLOCK3> dataGroupList;
        private double duration; // max Duration of all DataGroup

        private int numberOfChannelsOfAllDataGroups;

        internal VersionType FileVersion => fileVersion;

        public string ProgramIdentifier => programIdentifier;

        /// <summary>
        /// Settable, so a caller can reset or overwrite the state GetErrorString reports.
        /// </summary>
        public MDFReadError Error
        {
            get => error;
            set => error = value;
        }

        public string Comment => comment;

        public HDBLOCK3 Hdblock => hdblock;

        public double Duration => duration;

        public ushort CodePageNumber => codePageNumber;

        public ushort DefaultFloatingPointFormat => defaultFloatingPointFormat;

        public ushort DefaultByteOrder => defaultByteOrder;

        public List<DGBLOCK3> DataGroupList => dataGroupList;

        public int NumberOfChannelsOfAllDataGroups => numberOfChannelsOfAllDataGroups;

        public string PrBlockContent => prBlockContent;

        public MDFReader34()
        {
            fileIdentifier = "";
            versionString = "";
            programIdentifier = "";
            defaultByteOrder = 0;
            defaultFloatingPointFormat = 0;
            fileVersion.Init();
            versionNumber = 0;
            codePageNumber = 0;
            comment = "";
            prBlockContent = "";
            dataGroupList = new List<DGBLOCK3>();
            duration = 0;
            numberOfChannelsOfAllDataGroups = 0;
        }

        /// <summary>
        /// Returns false with Error set on the first failing stage; the header, comments and data
        /// groups read before a failure remain available through the properties.
        /// </summary>
        public bool Read(string fileName)
        {
            // check file state
            error = MDFReadError.ok;
            if (!File.Exists(fileName))
            {
                error = MDFReadError.fileDoesNotExist;
                return false;
            }

            // Files over int.MaxValue bytes cannot be held in one byte array read with an int
            // count, so they are refused with the unsupportedVersion code.
            if (new FileInfo(fileName).Length > 2147483647)
            {
                error = MDFReadError.unsupportedVersion;
                return false;
            }

            // open file
            var saData = new byte[0];
            BinaryReader br;
            try
            {
                // The whole file is read into memory at once, so all later block reads seek inside
                // a MemoryStream instead of the file.
                using (var fs = new FileStream(fileName, FileMode.Open, FileAccess.Read))
                {
                    saData = new byte[fs.Length];
                    fs.Read(saData, 0, (int)fs.Length);
                }
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReadError.fileReadError;
                return false;
            }

            try
            {
                var ms = new MemoryStream();
                ms.Write(saData, 0, saData.Length);
                br = new BinaryReader(ms);
                // Writing left the position at the end of the stream; reading must start at the
                // identification block at offset 0.
                br.BaseStream.Position = 0;
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReadError.generalReadError;
                return false;
            }

            // header block
            if (!ReadIdentificationBlock(br))
                return false;

            // ReadIdentificationBlock returns true only for major version 3, so this branch runs
            // whenever reading gets here.
            if (fileVersion.major == 3)
            {
                // v3.xx binary format read
                hdblock = new HDBLOCK3();
                // Relies on ReadIdentificationBlock having consumed exactly 64 bytes, since
                // HDBLOCK3.Read starts at the current position.
                if (!hdblock.Read(br, fileVersion, codePageNumber, ref error))
                    return false;

                // file comment
                if (hdblock.LinkToFileCommentText != 0)
                {
                    // The comment link is an absolute offset that TXBLOCK3.Read is given directly.
                    var TXBlock = new TXBLOCK3();
                    if (!TXBlock.Read(br, hdblock.LinkToFileCommentText, codePageNumber, ref error))
                        return false;
                    comment = TXBlock.Text;
                }

                // comment text of program block
                if (hdblock.LinkToProgramBlock != 0)
                {
                    // The program block text is passed to StringModule with the "<TX>" and "</TX>"
                    // markers, and what it returns is stored as PrBlockContent.
                    var TXBlock = new TXBLOCK3();
                    if (!TXBlock.Read(br, hdblock.LinkToProgramBlock, codePageNumber, ref error))
                        return false;
                    var tmp0 = TXBlock.Text;
                    var iStartPositionV2 = -1;
                    var iEndPositionV2 = -1;
                    var estratto = StringModule.EstrapolaStringaFraDelimitatoriSemplificato(tmp0, "<TX>", "</TX>",
                        ref iStartPositionV2, ref iEndPositionV2);
                    prBlockContent = estratto;
                }

                // extract measurements
                if (hdblock.LinkToFirstDataGroupBlock != 0)
                {
                    // Follows the data group chain from the header link; a set of visited offsets
                    // stops the walk if a link repeats, and a failed group read stops it while
                    // keeping the groups already added.
                    var linkToNextDataGroup = hdblock.LinkToFirstDataGroupBlock;
                    var visitedDataGroups = new HashSet<uint>();
                    do
                    {
                        if (!visitedDataGroups.Add(linkToNextDataGroup))
                            break;

                        var DataGroup = new DGBLOCK3();

                        if (!DataGroup.Read(br, fileVersion, codePageNumber, defaultByteOrder, linkToNextDataGroup,
                                ref error))
                            break;

                        // Channel counts and the maximum duration are gathered per group as the
                        // chain is walked, so both cover only groups that read successfully.
                        numberOfChannelsOfAllDataGroups += DataGroup.NumberOfChannelsOfAllChannelGroups;

                        if (DataGroup.Duration > duration) // keep the data group with the max duration on x-axis
                            duration = DataGroup.Duration;

                        dataGroupList.Add(DataGroup);
                        linkToNextDataGroup = DataGroup.LinkToNextDataGroup;
                    } while (linkToNextDataGroup > 0);

                    // A failed data group read leaves error set, so the method reports failure
                    // even though earlier groups were added.
                    if (error != MDFReadError.ok)
                        return false;
                }
            }

            // Reached with error still ok unless a stage set it without returning.
            return error == MDFReadError.ok;
        }

        /// <summary>
        /// Reads the fixed 64-byte block at the start of the file: identifier, version text,
        /// program name, byte order, float format, numeric version, code page and 32 padding bytes;
        /// returns false when the file is unfinalized, not version 3, or unreadable.
        /// </summary>
        private bool ReadIdentificationBlock(BinaryReader b)
        {
            try
            {
                // block 0: 64 byte
                const byte idLength = 8; // identification block consists of 8 bytes
                // member               // index, len. description
                fileIdentifier =
                    Encoding.ASCII.GetString(b.ReadBytes(idLength)).Clean0(); // 0,      8, identification if string "MDF     "
                // The error is recorded but reading continues, so the block is still fully
                // consumed; the later version check may replace this error.
                if (fileIdentifier == "UnFinMF␣")
                    error = MDFReadError.mdfIsUnfinalized;

                versionString =
                    Encoding.ASCII.GetString(b.ReadBytes(idLength)).Clean0(); // 8,      8, version number as text xyzb in MDF < 4.00, xyzabbb in MDF >= 4.1
                // Padding to four characters lets the three Substring calls below read indexes 0,
                // 2 and 3 without throwing, e.g. "3.3" becomes "3.30" giving 3, 3 and 0; a
                // character that is not a digit leaves that part 0 through TryParse.
                versionString = versionString.PadRight(4, '0');
                try
                {
                    int.TryParse(versionString.Substring(0, 1), out fileVersion.major);
                }
                catch (Exception ex)
                {
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                    fileVersion.major = 0;
                }

                try
                {
                    int.TryParse(versionString.Substring(2, 1), out fileVersion.minor);
                }
                catch (Exception ex)
                {
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                    fileVersion.minor = 0;
                }

                try
                {
                    int.TryParse(versionString.Substring(3, 1), out fileVersion.revision);
                }
                catch (Exception ex)
                {
                    CommonModuleAC.SuperDebugPrint(ex.Message);
                    fileVersion.revision = 0;
                }

                programIdentifier = Encoding.ASCII.GetString(b.ReadBytes(idLength)).Clean0(); // 16, 8, Program that generates the MDF file

                defaultByteOrder =
                    b.ReadUInt16(); // 24, 2, Default byte order (0 = Little endian, 1= Big endian) of the recorded binary values, when not specified in a data group.
                defaultFloatingPointFormat =
                    b.ReadUInt16(); // 26, 2, Default floating point number format of the recorded binary values, when not specified in a data group.

                versionNumber = b.ReadUInt16(); // 28, 2, Version number (xyz) used by the program generating the file.

                // The numeric version field wins over the text, e.g. text "3.30" with number 320
                // ends as 3.2.0.
                if (fileVersion.ToNumber() != versionNumber)
                    fileVersion.FromNumber(versionNumber);

                codePageNumber =
                    b.ReadUInt16(); // 30, 2, Code of code page stored as UINT16 (e.g. 1252 for Windows Latin-1 character set)

                b.ReadBytes(32); // 32, 32, reserved (padding bytes)

                // Checked after the numeric override, so the numeric field decides whether the
                // file counts as version 3.
                if (fileVersion.major < 3 || fileVersion.major >= 4)
                {
                    error = MDFReadError.unsupportedVersion;
                }
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
                error = MDFReadError.generalReadError;
            }

            return error == MDFReadError.ok;
        }

        /// <summary>
        /// Maps each MDFReadError value to a message; a value outside the enum, possible through
        /// the settable Error property, gives "Unhandled error".
        /// </summary>
        public string GetErrorString()
        {
            var errorString = "Unhandled error";
            switch (error)
            {
                case MDFReadError.ok:
                    errorString = "Ok!";
                    break;
                case MDFReadError.fileDoesNotExist:
                    errorString = "File does not exist";
                    break;
                case MDFReadError.fileReadError:
                    errorString = "File reading error";
                    break;
                case MDFReadError.generalReadError:
                    errorString = "General reading error";
                    break;
                case MDFReadError.unsupportedVersion:
                    errorString = "Unsupported MDF version";
                    break;
                case MDFReadError.mdfIsUnfinalized:
                    errorString = "MDF is unfinalized";
                    break;
                case MDFReadError.unsupportedConversionFormula:
                    errorString = "Unsupported conversion formula";
                    break;
                case MDFReadError.dataReading:
                    errorString = "Error while trying to extract and convert data";
                    break;
                case MDFReadError.noDataGroupBlock:
                    errorString = "No data group block";
                    break;
                case MDFReadError.noTimeChannel:
                    errorString = "No time channel";
                    break;
            }

            return errorString;
        }
    }
}
