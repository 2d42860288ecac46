/*
 * Builds a binary file in the MDF 3.x block layout (ID, HD, TX, DG, CG, CN, CC and CE blocks)
 * holding one data group whose records are an 8-byte time value followed by one value per row of a
 * channel table. The constructor keeps the inputs and the time range. Write then builds each block
 * as a byte array in file order, while every Write* helper advances the shared currentPosition, so
 * each link field's absolute file offset is known when it is written as zero. Those offsets are
 * patched once the target block's start is known. Sample records go to a temporary file first and
 * are appended after the blocks.
 */
using GallaNor;
using System;
using System.Data;
using System.Globalization;
using System.Linq;
using System.IO;
using System.Text;
using System.Collections.Generic;
using TorriRix;

namespace ElneTix
{
    /// <summary>
    /// Each Write call lays out a whole file from offset zero and recaptures every link offset, so
    /// the recorded offsets always describe the file being written by the current call.
    /// </summary>
    public class MDFWriter
    {
        /// <summary>
        /// Path of the output file; Write opens it with FileMode.Create, replacing any existing
        /// file.
        /// </summary>
        private string fileName;
        /// <summary>
        /// Text for the header's comment TX block. It is never null, since the constructor turns
        /// null into an empty string and CreateTextBlock calls Trim on it.
        /// </summary>
        private string header;
        /// <summary>
        /// Only its sign is read: above zero the time channel's unit is "s", otherwise "index".
        /// </summary>
        private double duration;
        /// <summary>
        /// One row per data channel. Row order fixes the channel order, the byte layout of each
        /// record and the index into every per-row link array. Columns read: Name, DisplayName,
        /// DeviceName, IDSymbolBase64, Unit, Minimum, Maximum, Signed, IsFloat, Size, G1, O1, G2,
        /// O2, and G3 and O3 when present.
        /// </summary>
        private DataTable channelsTable;
        /// <summary>
        /// Only element 0 is read. Its length sets the record count, and its first and last values
        /// set the time range.
        /// </summary>
        private MemoryBasedChannel[] timeChannels;
        private MemoryBasedChannel[] normalizedChannels;
        private List<BandClass> bands;
        private DateTime startDate;
        private int utcTimeOffsetInMinutes;
        /// <summary>
        /// First and last sample of the first time channel, written as the time channel's minimum
        /// and maximum in its CN and CC blocks.
        /// </summary>
        private double timeMin;
        private double timeMax;
        /// <summary>
        /// Absolute file offset of the next byte to be produced. Every Write* helper, plus the
        /// manual skips in CreateIdBlock, CreateChannelBlock and CreateConversionBlock, advances it
        /// by exactly the bytes placed in a block. It therefore matches real file offsets only
        /// while blocks reach the file in the order they were created.
        /// </summary>
        private uint currentPosition;
        /// <summary>
        /// Absolute file offsets of link fields, captured just before each zero placeholder is
        /// written. Write seeks to the header, DG and CG ones in the output file to store the real
        /// addresses.
        /// </summary>
        private uint hdFirstDgLink;
        private uint hdCommentLink;
        private uint hdProgramLink;
        private uint dgNextLink;
        private uint dgFirstCgLink;
        private uint dgTriggerLink;
        private uint dgDataLink;
        private uint cgNextLink;
        private uint cgFirstCnLink;
        /// <summary>
        /// Offset of the next-block link in the most recently built CN block. Each
        /// CreateChannelBlock call overwrites it, so Write must patch it before building the next
        /// channel.
        /// </summary>
        private uint cnNextLink;
        /// <summary>
        /// Offset of the conversion link in the time channel's CN block, which has no row index in
        /// the per-row arrays.
        /// </summary>
        private uint timeCnConversionLink;
        /// <summary>
        /// Per-row offsets of the CC, long name, display name and CE link fields inside each CN
        /// block, indexed like channelsTable rows. Write sizes these arrays before any CN block is
        /// built.
        /// </summary>
        private uint[] cnConversionLinks;
        private uint[] cnLongNameLinks;
        private uint[] cnDisplayNameLinks;
        private uint[] cnExtensionLinks;

        /// <summary>
        /// Keeps the inputs and computes the time range. bandeChart must not be null, and the first
        /// time channel needs at least one value for the range lookup at the end.
        /// </summary>
        public MDFWriter(
            string filename,
            string Intestazione,
            double Durata,
            DateTime StartDate,
            int UTCTimeOffsetInMinutes,
            DataTable channels,
            MemoryBasedChannel[] canaleTempi,
            MemoryBasedChannel[] canaliNormalizzati,
            List<BandClass> bandeChart)
        {
            fileName = filename;
            // CreateTextBlock trims its argument, so a null header is replaced here by an empty
            // string.
            if (Intestazione != null)
            {
                header = Intestazione;
            }
            else
            {
                header = "";
            }

            startDate = StartDate;
            utcTimeOffsetInMinutes = UTCTimeOffsetInMinutes;
            duration = Durata;

            channelsTable = channels;
            timeChannels = canaleTempi;
            normalizedChannels = canaliNormalizzati;
            // Each band is rebuilt as a new BandClass from its start, end and index, so the writer
            // holds its own instances rather than the caller's.
            bands = new List<BandClass>();
            for (int i = 0; i < bandeChart.Count; i++)
            {
                BandClass actualbandaChart = new BandClass(bandeChart[i].StartValue, bandeChart[i].EndValue, bandeChart[i].BandIndex);
                bands.Add(actualbandaChart);
            }

            // GetValues receives the array by ref, starting from an empty one. The range is its
            // first entry and the entry at GetArrayLength() − 1, e.g. 0.0 and 9.9 for 100 samples
            // 0.1 s apart; it equals the true minimum and maximum only when times ascend.
            double[] NumbArray = new double[0];
            timeChannels[0].GetValues(ref NumbArray);

            timeMin = NumbArray[0];
            timeMax = NumbArray[timeChannels[0].GetArrayLength() - 1];
        }

        /// <summary>
        /// Writes one data group with one channel group: a time channel followed by one channel per
        /// table row. Names longer than 31 UTF-8 bytes and units longer than 19 bytes are appended
        /// in full to `ReducedNames` and `ReducedUnits`. The result is always true. Exceptions from
        /// the file operations propagate.
        /// </summary>
        public bool Write(ref List<string> ReducedNames, ref List<string> ReducedUnits, double[] MyTimes, double[,] AllMyValues)
        {
            // Offsets restart at zero, so the ID block occupies bytes 0–63 and the header bytes
            // 64–271.
            currentPosition = 0;
            byte[] PosBytes;
            byte[] FileIdBlock = CreateIdBlock();
            byte[] HeaderBlock = CreateHeaderBlock();

            // The header comment TX block starts where the header ends, at 272. Its offset is kept
            // for the header's comment link.
            uint cntText = currentPosition;
            byte[] CommentBlock = CreateTextBlock(header);

            // Positions captured before each block is built are that block's absolute start. With
            // a header text of "abc" the TX block is 8 bytes, so the DG block starts at 280, the
            // CG block at 308 and the first CN block at 338.
            uint pos_dg = currentPosition;
            byte[] DataGroupBlock = CreateDataGroupBlock();
            uint cntcg = currentPosition;
            byte[] ChannelGroupBlock = CreateChannelGroupBlock();
            uint pos_cn_first = currentPosition;

            // The link arrays need one slot per row before any CN block is built, since
            // CreateChannelBlock stores into them by row index.
            Array.Resize(ref cnConversionLinks, channelsTable.Rows.Count);
            Array.Resize(ref cnLongNameLinks, channelsTable.Rows.Count);
            Array.Resize(ref cnDisplayNameLinks, channelsTable.Rows.Count);
            Array.Resize(ref cnExtensionLinks, channelsTable.Rows.Count);


            #region ChannelBlocks
            // All CN blocks are concatenated into one buffer that starts at pos_cn_first. A link
            // recorded as an absolute offset is found in the buffer at that offset minus
            // pos_cn_first.
            byte[] ChannelBlocks = new byte[0];
            int k = 0;
            byte[] ActByte;

            // The time channel (Position −1, channel type 1) comes first, so it is the target of
            // the CG block's first-CN link.
            ActByte = CreateChannelBlock(-1, 1, ref ReducedNames);
            Array.Resize<byte>(ref ChannelBlocks, ChannelBlocks.Length + ActByte.Length);
            ActByte.CopyTo(ChannelBlocks, k);
            k += ActByte.Length;


            for (int j = 0; j <= channelsTable.Rows.Count - 1; j++)
            {
                // currentPosition is the start of the block about to be built, and storing it in
                // the previous CN's next link chains the blocks in table order. E.g. the time CN
                // at 338 has its next link at 342, buffer index 4, which receives 566. The last
                // CN's link stays zero.
                PosBytes = BitConverter.GetBytes(currentPosition);      //Aggiornamento della posizione del blocco
                Array.Copy(PosBytes, 0, ChannelBlocks, (int)(cnNextLink - pos_cn_first), 4);

                ActByte = CreateChannelBlock(j, 0, ref ReducedNames);
                Array.Resize<byte>(ref ChannelBlocks, ChannelBlocks.Length + ActByte.Length);
                ActByte.CopyTo(ChannelBlocks, k);
                k += ActByte.Length;
            }
            #endregion

            #region Create CC Blocks
            byte[] ChannelBlocksCanalTemp = new byte[0];
            int it = 0;
            //Aggiornamento della posizione del blocco
            PosBytes = BitConverter.GetBytes(currentPosition);
            // All CN blocks are finished, so the CC blocks follow them. Each CC block's start is
            // written into its CN's conversion link before the block is built, starting with the
            // time channel's.
            Array.Copy(PosBytes, 0, ChannelBlocks, (int)(timeCnConversionLink - pos_cn_first), 4);
            ActByte = CreateConversionBlock(-1, ref ReducedUnits);
            Array.Resize<byte>(ref ChannelBlocksCanalTemp, ChannelBlocksCanalTemp.Length + ActByte.Length);
            ActByte.CopyTo(ChannelBlocksCanalTemp, it);
            it += ActByte.Length;

            for (int j = 0; j <= channelsTable.Rows.Count - 1; j++)
            {
                PosBytes = BitConverter.GetBytes(currentPosition);      //Aggiornamento della posizione del blocco
                Array.Copy(PosBytes, 0, ChannelBlocks, (int)(cnConversionLinks[j] - pos_cn_first), 4);
                ActByte = CreateConversionBlock(j, ref ReducedUnits);
                Array.Resize<byte>(ref ChannelBlocksCanalTemp, ChannelBlocksCanalTemp.Length + ActByte.Length);
                ActByte.CopyTo(ChannelBlocksCanalTemp, it);
                it += ActByte.Length;
            }
            #endregion

            #region Create long name TX Blocks
            // Long name TX blocks come next, one per row. They hold the full name even when the CN
            // short name was cut to 31 bytes.
            byte[] ChannelBlocksCanali = new byte[0];
            int kk = 0;
            byte[] textBytes;
            for (int j = 0; j <= channelsTable.Rows.Count - 1; j++)
            {
                PosBytes = BitConverter.GetBytes(currentPosition);      //Aggiornamento della posizione del blocco
                Array.Copy(PosBytes, 0, ChannelBlocks, (int)(cnLongNameLinks[j] - pos_cn_first), 4);
                textBytes = CreateTextBlock(NameOfParameter(j));
                Array.Resize<byte>(ref ChannelBlocksCanali, ChannelBlocksCanali.Length + textBytes.Length);
                textBytes.CopyTo(ChannelBlocksCanali, kk);
                kk += textBytes.Length;
            }
            #endregion

            #region Create display name TX Blocks
            // Display name TX blocks follow the long names, linked the same way through
            // cnDisplayNameLinks.
            byte[] ChannelBlocksDisplayNames = new byte[0];
            int kd = 0;
            for (int j = 0; j <= channelsTable.Rows.Count - 1; j++)
            {
                PosBytes = BitConverter.GetBytes(currentPosition);      //Aggiornamento della posizione del blocco
                Array.Copy(PosBytes, 0, ChannelBlocks, (int)(cnDisplayNameLinks[j] - pos_cn_first), 4);
                textBytes = CreateTextBlock(DisplayNameOfParameter(j));
                Array.Resize<byte>(ref ChannelBlocksDisplayNames, ChannelBlocksDisplayNames.Length + textBytes.Length);
                textBytes.CopyTo(ChannelBlocksDisplayNames, kd);
                kd += textBytes.Length;
            }
            #endregion

            #region Create CE Blocks
            // CE blocks are built only for data rows; the time channel's CE link is never recorded
            // and stays zero.
            byte[] ChannelBlocksExtensions = new byte[0];
            int kkj = 0;
            byte[] extensionBytes;

            for (int j = 0; j <= channelsTable.Rows.Count - 1; j++)
            {
                PosBytes = BitConverter.GetBytes(currentPosition);      //Aggiornamento della posizione del blocco
                Array.Copy(PosBytes, 0, ChannelBlocks, (int)(cnExtensionLinks[j] - pos_cn_first), 4);
                extensionBytes = CreateExtensionBlock(j);
                Array.Resize<byte>(ref ChannelBlocksExtensions, ChannelBlocksExtensions.Length + extensionBytes.Length);
                extensionBytes.CopyTo(ChannelBlocksExtensions, kkj);
                kkj += extensionBytes.Length;
            }
            #endregion

            //Indirizzo dati
            PosBytes = BitConverter.GetBytes(currentPosition);
            // After the last CE block, currentPosition is where the records will start. It goes
            // into the DG block's data link, which sits 16 bytes into that block.
            Array.Copy(PosBytes, 0, DataGroupBlock, (int)(dgDataLink - pos_dg), 4);

            BinaryWriter fs_temp_data;
            string dasalvare;
            // Records are exported to a temporary file before the output file is opened, so a
            // failed export leaves the output file untouched. On failure the temporary file is
            // closed and deleted, a delete error is only logged, and the original exception is
            // rethrown.
            dasalvare = TorriRix.FileSystem.GetBRISATIXTempFileName();
            fs_temp_data = new BinaryWriter(new FileStream(dasalvare, FileMode.Create, FileAccess.Write));
            try
            {
                ExportMeasureData(MyTimes, AllMyValues, fs_temp_data);
            }
            catch
            {
                fs_temp_data.Close();
                try
                {
                    File.Delete(dasalvare);
                }
                catch (Exception cex)
                {
                    CommonModuleAC.SuperDebugPrint(cex.Message);
                }
                throw;
            }
            // Closed here so the same file can be reopened for reading when it is appended.
            fs_temp_data.Close();

            BinaryWriter fsize;
            // pointer_fsize counts the bytes written so far, so each seek made to patch a link can
            // return to the current end.
            fsize = new BinaryWriter(new FileStream(fileName, FileMode.Create, FileAccess.Write));
            try
            {
                int pointer_fsize = 0;

                fsize.Write(FileIdBlock);
                pointer_fsize += FileIdBlock.Length;
                fsize.Write(HeaderBlock);
                pointer_fsize += HeaderBlock.Length;

                // Header links are patched only after the header bytes are written; a patch
                // written earlier would be overwritten by the header's own zero placeholders.
                PosBytes = System.BitConverter.GetBytes(cntText);
                fsize.Seek((int)hdCommentLink, System.IO.SeekOrigin.Begin);
                fsize.Write(PosBytes);
                fsize.Seek(pointer_fsize, System.IO.SeekOrigin.Begin);

                // The header's first-DG link gets the DG block's start, 280 in the "abc" example.
                PosBytes = System.BitConverter.GetBytes(pos_dg);
                fsize.Seek((int)hdFirstDgLink, System.IO.SeekOrigin.Begin);
                fsize.Write(PosBytes);
                fsize.Seek(pointer_fsize, System.IO.SeekOrigin.Begin);

                fsize.Write(CommentBlock);
                pointer_fsize += CommentBlock.Length;

                fsize.Write(DataGroupBlock);
                pointer_fsize += DataGroupBlock.Length;

                // The DG block is on disk now, so its first-CG link can be patched in place.
                PosBytes = System.BitConverter.GetBytes(cntcg);
                fsize.Seek((int)dgFirstCgLink, System.IO.SeekOrigin.Begin);
                fsize.Write(PosBytes);
                fsize.Seek(pointer_fsize, System.IO.SeekOrigin.Begin);

                fsize.Write(ChannelGroupBlock);
                pointer_fsize += ChannelGroupBlock.Length;

                // The CG block's first-CN link points at the time channel's CN block.
                PosBytes = System.BitConverter.GetBytes(pos_cn_first);
                fsize.Seek((int)cgFirstCnLink, System.IO.SeekOrigin.Begin);
                fsize.Write(PosBytes);
                fsize.Seek(pointer_fsize, System.IO.SeekOrigin.Begin);


                // The buffers are written in the order they were built, which is what makes every
                // offset recorded through currentPosition match the file.
                fsize.Write(ChannelBlocks);
                pointer_fsize += ChannelBlocks.Length;
                fsize.Write(ChannelBlocksCanalTemp);
                pointer_fsize += ChannelBlocksCanalTemp.Length;
                fsize.Write(ChannelBlocksCanali);
                pointer_fsize += ChannelBlocksCanali.Length;
                fsize.Write(ChannelBlocksDisplayNames);
                pointer_fsize += ChannelBlocksDisplayNames.Length;
                fsize.Write(ChannelBlocksExtensions);
                pointer_fsize += ChannelBlocksExtensions.Length;


                BinaryReader fmemScan;
                // The temporary record data is appended last, at the offset stored in the DG data
                // link, and the temporary file is then deleted; a delete failure is only logged.
                fmemScan = new BinaryReader(new FileStream(dasalvare, FileMode.Open, FileAccess.Read));
                try
                {
                    CopyStream(fmemScan, fsize);

                    pointer_fsize = (int)(pointer_fsize + fmemScan.BaseStream.Length);
                }
                finally
                {
                    fmemScan.Close();
                }
                try
                {
                    File.Delete(dasalvare);
                }
                catch (Exception cex)
                {
                    CommonModuleAC.SuperDebugPrint(cex.Message);
                }

            }
            finally
            {
                // The output stream is closed whether or not writing or copying throws.
                fsize.Close();
            }

            return true;
        }

        /// <summary>
        /// Copies the reader's stream from its current position to its end in chunks of up to 4
        /// MiB. Each chunk writes exactly the count returned by Read, so a short last chunk adds no
        /// padding.
        /// </summary>
        private void CopyStream(BinaryReader bin, BinaryWriter bout)
        {
            byte[] temp_block = new byte[0];
            int max_buffer_size = 4 * 1024 * 1024;
            Array.Resize(ref temp_block, max_buffer_size);
            while (bin.BaseStream.Position < bin.BaseStream.Length)
            {
                int count = bin.Read(temp_block, 0, max_buffer_size);
                bout.Write(temp_block, 0, count);
            }

        }

        /// <summary>
        /// Builds the 64-byte identification block at file offset 0: three 8-byte space-padded
        /// texts, then four 16-bit values.
        /// </summary>
        private byte[] CreateIdBlock()
        {
            byte[] bClass = new byte[64];
            int nPos = 0;
            string actString;

            actString = "MDF";
            actString = actString.PadRight(8, ' ');
            WriteString(actString, ref bClass, ref nPos);     //File ID
            actString = "3.30";
            actString = actString.PadRight(8, ' ');
            WriteString(actString, ref bClass, ref nPos);

            actString = "BRISATIX";
            actString = actString.PadRight(8, ' ');
            WriteString(actString, ref bClass, ref nPos);

            ushort int16version = 0;
            WriteUInt16(int16version, ref bClass, ref nPos);

            ushort int16ProgramId = 0;
            WriteUInt16(int16ProgramId, ref bClass, ref nPos);

            ushort int16BlockSize = 330;
            WriteUInt16(int16BlockSize, ref bClass, ref nPos);

            ushort int16CharacterSet = 65001;
            WriteUInt16(int16CharacterSet, ref bClass, ref nPos); //Set UTF-8

            // The last 32 bytes stay zero and are not written through a helper, so currentPosition
            // is advanced by hand: 24 text bytes + 8 value bytes + 2 + 30 = 64.
            currentPosition += 2;
            currentPosition += 30;

            return bClass;
        }

        /// <summary>
        /// Builds the 208-byte HD block: ID and size, three 4-byte links, the data group count, a
        /// 10-byte date, an 8-byte time, four 32-byte zero-filled texts, a 64-bit timestamp, the
        /// UTC offset, time quality and a 32-byte time source text. Link fields are zero, and their
        /// file offsets are recorded for Write.
        /// </summary>
        private byte[] CreateHeaderBlock()
        {
            int BlockSize = 208;
            byte[] bClass = new byte[BlockSize];
            int nPos = 0;
            string actString;

            actString = "HD";
            WriteString(actString, ref bClass, ref nPos);         //ID

            ushort int16BlockSize = Convert.ToUInt16(BlockSize);
            WriteUInt16(int16BlockSize, ref bClass, ref nPos);  //Dimensione blocco

            uint int32dgfirst = 0;
            // Recorded before the write, so it is the absolute offset of this link field: 64 + 4 =
            // 68 when the header follows the ID block.
            hdFirstDgLink = currentPosition;
            WriteUInt32(int32dgfirst, ref bClass, ref nPos); //Indirizzo primo gruppo dati

            uint int32first;
            int32first = 0;
            hdCommentLink = currentPosition;
            WriteUInt32(int32first, ref bClass, ref nPos);  //Indirizzo primo blocco commento

            uint int32file;
            int32file = 0;
            hdProgramLink = currentPosition;
            WriteUInt32(int32file, ref bClass, ref nPos);  //Indirizzo primo blocco programma

            ushort int16nDG = 1;
            WriteUInt16(int16nDG, ref bClass, ref nPos); //Numero di gruppi dati (DG)

            string stringdate, stringtime;
            // Formatting with the invariant culture keeps the separators fixed, so the date is
            // always 10 bytes and the time 8 bytes, filling their fixed fields.
            stringdate = startDate.ToString("dd:MM:yyyy", CultureInfo.InvariantCulture);

            WriteString(stringdate, ref bClass, ref nPos); //data

            stringtime = startDate.ToString("HH:mm:ss", CultureInfo.InvariantCulture);

            WriteString(stringtime, ref bClass, ref nPos); //ora

            string stringAuthor = "".PadRight(32, '\0');
            WriteString(stringAuthor, ref bClass, ref nPos);

            string stringInstitute = "".PadRight(32, '\0');
            WriteString(stringInstitute, ref bClass, ref nPos);

            string stringProject = "".PadRight(32, '\0');
            WriteString(stringProject, ref bClass, ref nPos);

            string stringSubject = "".PadRight(32, '\0');
            WriteString(stringSubject, ref bClass, ref nPos);

            // Ticks are 100 ns units, so the tick difference since the Unix epoch times 100 gives
            // nanoseconds; one second past the epoch yields 1,000,000,000. A start date before the
            // epoch gives a negative difference, and Convert.ToUInt64 throws OverflowException.
            DateTime start = new DateTime(1970, 1, 1);
            System.DateTime myDateTime = startDate;
            ulong int64ns = Convert.ToUInt64((myDateTime.Ticks - start.Ticks) * 100);
            WriteUInt64(int64ns, ref bClass, ref nPos);

            //#UTC time offset
            short int16UTCTimeOffsetInHrs = (short)(utcTimeOffsetInMinutes / 60);
            // Integer division truncates toward zero, so 330 minutes gives 5 and −90 gives −1;
            // minutes beyond whole hours are dropped.
            WriteInt16(int16UTCTimeOffsetInHrs, ref bClass, ref nPos);

            ushort int16timequality = 0;
            WriteUInt16(int16timequality, ref bClass, ref nPos);

            string stringtimesource = "Local PC Reference Time".PadRight(32, '\0');
            WriteString(stringtimesource, ref bClass, ref nPos);

            return bClass;
        }

        /// <summary>
        /// Builds the 28-byte DG block with one channel group and no record IDs. Its four links are
        /// zero placeholders with recorded offsets; Write later fills the first-CG link in the file
        /// and the data link in this array.
        /// </summary>
        private byte[] CreateDataGroupBlock()
        {
            ushort BlockSize = Convert.ToUInt16(28);
            byte[] rClass = new byte[BlockSize];
            int nPos = 0;
            string actString;

            actString = "DG";
            WriteString(actString, ref rClass, ref nPos);                                       //ID

            ushort int16BlockSize = BlockSize;              //Dimensione blocco
            WriteUInt16(int16BlockSize, ref rClass, ref nPos);

            uint int32dgnext = 0;
            dgNextLink = currentPosition;
            WriteUInt32(int32dgnext, ref rClass, ref nPos);                                     //Indirizzo blocco successivo

            uint int32cgfirst;
            int32cgfirst = 0;
            dgFirstCgLink = currentPosition;
            WriteUInt32(int32cgfirst, ref rClass, ref nPos);                                 //Indirizzo primo gruppo canali

            uint int32trigger;
            int32trigger = 0;
            dgTriggerLink = currentPosition;
            WriteUInt32(int32trigger, ref rClass, ref nPos);                                 //Indirizzo blocco trigger

            uint int32dataptr;
            int32dataptr = 0;
            dgDataLink = currentPosition;
            WriteUInt32(int32dataptr, ref rClass, ref nPos);                            //Indirizzo primo dato

            ushort int16nCG = 1;
            WriteUInt16(int16nCG, ref rClass, ref nPos);                                //Numero di gruppi canali

            ushort int16nRecordIds = 0;
            WriteUInt16(int16nRecordIds, ref rClass, ref nPos);                         //Numero di record ID

            uint int32reserved = 0;
            WriteUInt32(int32reserved, ref rClass, ref nPos);

            return rClass;
        }

        /// <summary>
        /// Builds the 30-byte CG block. The channel count includes the time channel, and the record
        /// size adds 8 bytes for the leading double time value: rows of sizes 4, 2 and 8 give 4
        /// channels and 22 bytes per record.
        /// </summary>
        private byte[] CreateChannelGroupBlock()
        {
            ushort BlockSize = Convert.ToUInt16(30);
            byte[] rClass = new byte[BlockSize];
            int nPos = 0;
            string actString;

            actString = "CG";
            WriteString(actString, ref rClass, ref nPos);            //ID

            ushort int16BlockSize = BlockSize;              //Dimensione blocco
            WriteUInt16(int16BlockSize, ref rClass, ref nPos);

            uint int32cgnext = 0;
            cgNextLink = currentPosition;
            WriteUInt32(int32cgnext, ref rClass, ref nPos);          //Indirizzo blocco successivo

            uint int32cnfirst;
            int32cnfirst = 0;
            cgFirstCnLink = currentPosition;
            WriteUInt32(int32cnfirst, ref rClass, ref nPos);         //Indirizzo primo blocco CN

            uint int32tx;
            int32tx = 0;
            WriteUInt32(int32tx, ref rClass, ref nPos);              //Acquisition Name informativo

            ushort int16recordID = 0;
            WriteUInt16(int16recordID, ref rClass, ref nPos);        //Nr libero

            ushort int16nChannels;
            // Convert.ToUInt16 throws OverflowException if the row count plus one exceeds 65535.
            int16nChannels = Convert.ToUInt16(channelsTable.Rows.Count + 1);
            WriteUInt16(int16nChannels, ref rClass, ref nPos); //Nr canali

            ushort int16dataBytes;
            int16dataBytes = RecordSize();
            int16dataBytes = Convert.ToUInt16(int16dataBytes + 8);
            WriteUInt16(int16dataBytes, ref rClass, ref nPos); //Bytes per record

            // The record count is the first time channel's length, which is also the number of
            // records ExportMeasureData writes.
            uint int32recordCount = Convert.ToUInt32(timeChannels[0].GetArrayLength());
            WriteUInt32(int32recordCount, ref rClass, ref nPos); //Numero di record

            uint int32samplereduction;
            int32samplereduction = 0;
            WriteUInt32(int32samplereduction, ref rClass, ref nPos);    //Indirizzo primo blocco sample reduction

            return rClass;
        }

        /// <summary>
        /// Builds a TX block: 2-byte ID, 2-byte size, the trimmed text in UTF-8 and one zero byte.
        /// "abc" gives 4 + 3 + 1 = 8 bytes. Sizing uses the UTF-8 byte count, not the character
        /// count, so multi-byte characters get room. A null argument throws at Trim.
        /// </summary>
        private byte[] CreateTextBlock(string comment)
        {
            comment = comment.Trim();
            int arraylength = Encoding.GetEncoding(65001).GetBytes(comment).Length;
            ushort TXBlockSize = (ushort)(4 + arraylength + 1);
            byte[] rClass = new byte[TXBlockSize];
            int nPos = 0;
            string actString;

            actString = "TX";
            WriteString(actString, ref rClass, ref nPos);            //ID

            ushort int16BlockSize = TXBlockSize;            //Dimensione blocco
            WriteUInt16(int16BlockSize, ref rClass, ref nPos);

            WriteString(comment, ref rClass, ref nPos);

            byte int8endzero = 0;
            WriteByte(int8endzero, ref rClass, ref nPos);

            return rClass;
        }

        /// <summary>
        /// Builds a 128-byte CE block for a data row: ID, size, extension type 2, a 16-bit 1, a
        /// zero 32-bit value, the decoded IDSymbolBase64 text in 80 bytes, the device name in 32
        /// bytes, and a final zero 32-bit value: 2+2+2+2+4+80+32+4 = 128.
        /// </summary>
        private byte[] CreateExtensionBlock(int Position)
        {
            ushort BlockSize = 128;
            byte[] rClass = new byte[BlockSize];
            int nPos = 0;
            string actString = "CE";
            WriteString(actString, ref rClass, ref nPos);            //ID

            WriteUInt16(BlockSize, ref rClass, ref nPos);

            ushort int16extensionType = 2;
            WriteUInt16(int16extensionType, ref rClass, ref nPos);

            ushort int16vendorcommoneName = 1;
            WriteUInt16(int16vendorcommoneName, ref rClass, ref nPos);

            uint int32nextce = 0;
            WriteUInt32(int32nextce, ref rClass, ref nPos);


            string modelordeviceinfo;
            modelordeviceinfo = ModelOfParameter(Position);
            modelordeviceinfo = PadRightToBytes(modelordeviceinfo, 80);
            WriteString(modelordeviceinfo, ref rClass, ref nPos);

            string devicename;
            devicename = DeviceNameOfParameter(Position);
            devicename = PadRightToBytes(devicename, 32);
            WriteString(devicename, ref rClass, ref nPos);

            uint int32param = 0;
            WriteUInt32(int32param, ref rClass, ref nPos);

            return rClass;
        }

        /// <summary>
        /// Builds a 228-byte CN block for row Position, or for the time channel when Position is
        /// −1. Link fields are zero. The offsets of the next, conversion, extension, long name and
        /// display name links are recorded so Write can patch them once the target blocks are
        /// placed; the time channel records only the next and conversion links.
        /// </summary>
        private byte[] CreateChannelBlock(int Position, ushort cntype, ref List<string> LongReducedNames)
        {
            ushort BlockSize = Convert.ToUInt16(228);
            byte[] rClass = new byte[BlockSize];
            int nPos = 0;
            string actString;

            actString = "CN";
            WriteString(actString, ref rClass, ref nPos);            //ID

            ushort tBlockSize = BlockSize;
            WriteUInt16(tBlockSize, ref rClass, ref nPos); //BlockSize

            uint int32next;
            int32next = 0;
            // Only the newest CN block's next link is remembered, so Write patches it before the
            // next call.
            cnNextLink = currentPosition;
            WriteUInt32(int32next, ref rClass, ref nPos); //Indirizzo blocco successivo

            uint int32conr;//Indirizzo cc
            int32conr = 0;
            if (Position >= 0)
            {
                cnConversionLinks[Position] = currentPosition;
            }
            else
            {
                timeCnConversionLink = currentPosition;
            }
            WriteUInt32(int32conr, ref rClass, ref nPos);

            //Indirizzo ce
            if (Position >= 0)
            {
                // Recorded only for data rows; the time channel gets no CE block.
                cnExtensionLinks[Position] = currentPosition;
            }
            uint int32cei = 0;
            WriteUInt32(int32cei, ref rClass, ref nPos);

            //Indirizzo cd
            uint int32cdi;
            // The dependency and comment links are never recorded, so they stay zero in the file.
            int32cdi = 0;
            WriteUInt32(int32cdi, ref rClass, ref nPos);

            //Indirizzo comm
            uint int32ch;
            int32ch = 0;
            WriteUInt32(int32ch, ref rClass, ref nPos);

            //type
            WriteUInt16(cntype, ref rClass, ref nPos);

            //Short name channel
            string acName;
            // The short name field is 32 bytes. Names over 31 UTF-8 bytes are cut and reported
            // through `LongReducedNames`, so that at least one zero byte normally follows the
            // name.
            if (Position >= 0)
            {
                acName = NameOfParameter(Position);
                if (Encoding.GetEncoding(65001).GetByteCount(acName) > 31)
                {
                    LongReducedNames.Add(acName);
                    while (Encoding.GetEncoding(65001).GetByteCount(acName) > 31)
                    {
                        acName = acName.Substring(0, acName.Length - 1);
                    }
                }
                acName = PadRightToBytes(acName.Trim(), 32);
            }
            else
            {
                // The time channel's short name is a single "t" followed by 31 zero bytes.
                acName = "t".PadRight(32, '\0');
            }
            WriteString(acName, ref rClass, ref nPos);
            //Description
            nPos += 128; //The 128 bytes of the first description
            // The description bytes stay zero. Since no helper wrote them, currentPosition is
            // advanced by hand so later link offsets stay exact.
            currentPosition = Convert.ToUInt32(currentPosition + 128);

            //#bit offset
            ushort int16bitoffset;
            if (Position >= 0)
            {
                // Row data follows the 8-byte time value, hence the added 64 bits. With row sizes
                // 4, 2 and 8, row 2 starts at byte 6 and gets 6 * 8 + 64 = 112; the time channel
                // sits at bit 0 with 64 bits.
                int16bitoffset = Convert.ToUInt16(ByteOffsetOfParameter(Position) * 8 + 64);
            }
            else
            {
                int16bitoffset = 0;
            }

            WriteUInt16(int16bitoffset, ref rClass, ref nPos);

            //#number of bits
            ushort int16bitcount;
            if (Position >= 0)
            {
                int16bitcount = Convert.ToUInt16(SizeOfParameter(Position) * 8);
            }
            else
            {
                int16bitcount = 64;
            }

            WriteUInt16(int16bitcount, ref rClass, ref nPos);

            //#data type
            ushort int16vartype = 0;
            // Codes follow the MDF 3 data types: 3 for the time double or an 8-byte float, 2 for a
            // 4-byte float, 1 for signed integers and 0 for unsigned ones. A float row of any
            // other size keeps 0.
            if (Position >= 0)
            {
                if (IsFloatParameter(Position))
                {
                    switch (SizeOfParameter(Position))
                    {
                        case 4:
                            int16vartype = 2;
                            break;
                        case 8:
                            int16vartype = 3;
                            break;
                    }
                }
                else if (IsSignedParameter(Position))
                {
                    int16vartype = 1;
                }
            }
            else
            {
                int16vartype = 3;
            }
            WriteUInt16(int16vartype, ref rClass, ref nPos);

            //#valore in uso
            ushort int16rangeValid = 1;
            WriteUInt16(int16rangeValid, ref rClass, ref nPos);


            //Domini
            double valueMin;
            // The time channel's range is its first and last sample; data rows use their Minimum
            // and Maximum columns.
            if (Position >= 0)
            {
                valueMin = ValueMinOfParameter(Position);
            }
            else
            {

                valueMin = ValueMinOfAll();
            }
            WriteDouble(valueMin, ref rClass, ref nPos);

            double valueMax;
            if (Position >= 0)
            {
                valueMax = ValueMaxOfParameter(Position);
            }
            else
            {
                valueMax = ValueMaxOfAll();
            }
            WriteDouble(valueMax, ref rClass, ref nPos);

            //#sampling rate
            double int64min = 0;
            WriteDouble(int64min, ref rClass, ref nPos);

            //#Indirizzo nome lungo
            if (Position >= 0)
            {
                // Offset of the long name link, patched by Write with the start of this row's long
                // name TX block.
                cnLongNameLinks[Position] = currentPosition;
            }
            uint int32longName;
            int32longName = 0;
            WriteUInt32(int32longName, ref rClass, ref nPos);

            //#Indirizzo nome visualizzato
            if (Position >= 0)
            {
                cnDisplayNameLinks[Position] = currentPosition;
            }
            uint int32displayName;
            int32displayName = 0;
            WriteUInt32(int32displayName, ref rClass, ref nPos);


            ushort jInReservedtagnotused = 0;
            WriteUInt16(jInReservedtagnotused, ref rClass, ref nPos);
            return rClass;
        }

        /// <summary>
        /// Builds a 94-byte CC block: ID, size, range flag, minimum, maximum, a 20-byte unit,
        /// conversion type 9 and six parameters. Row units over 19 UTF-8 bytes are reported in full
        /// through longReducedUnits and cut to 19 bytes, so the 20-byte field always ends in a zero
        /// byte.
        /// </summary>
        private byte[] CreateConversionBlock(int Position, ref List<string> longReducedUnits)
        {
            ushort BlockSize = Convert.ToUInt16(94);
            byte[] rClass = new byte[BlockSize];
            int nPos = 0;

            string actString;
            actString = "CC";
            WriteString(actString, ref rClass, ref nPos);          //ID

            ushort tBlockSize = BlockSize;
            WriteUInt16(tBlockSize, ref rClass, ref nPos); //BlockSize

            ushort int16rangeValid = 1;
            WriteUInt16(int16rangeValid, ref rClass, ref nPos);//#valore in uso

            double newValue;
            if (Position >= 0)
            {
                newValue = ValueMinOfParameter(Position);
            }
            else
            {
                newValue = ValueMinOfAll();
            }
            WriteDouble(newValue, ref rClass, ref nPos);

            double valueMax;
            if (Position >= 0)
            {
                valueMax = ValueMaxOfParameter(Position);
            }
            else
            {
                valueMax = ValueMaxOfAll();
            }
            WriteDouble(valueMax, ref rClass, ref nPos);

            byte[] ActName = new byte[20];

            if (Position >= 0)
            {
                string currName;
                currName = UnitOfParameter(Position);
                ActName = Encoding.GetEncoding(65001).GetBytes(currName);
                if (ActName.Length > 19)
                {
                    longReducedUnits.Add(currName);
                    ActName = ActName.Take(19).ToArray();
                }
                Array.Resize(ref ActName, 20);
            }
            else if (duration > 0)
            {
                Array.Resize(ref ActName, 20);
                ActName[0] = 115; // "s"
            }
            else
            {
                Array.Resize(ref ActName, 20);
                //Indice
                byte[] RealName = Encoding.GetEncoding(65001).GetBytes("index");
                Array.Copy(RealName, ActName, RealName.Length);
            }

            Array.Copy(ActName, 0, rClass, nPos, ActName.Length);
            nPos = nPos + ActName.Length;
            // The unit is copied directly rather than through a helper, so currentPosition is
            // advanced here by its 20 bytes.
            currentPosition = Convert.ToUInt32(currentPosition + ActName.Length);

            //Type
            ushort int16conversionType = 9;
            // Type 9 is the rational formula (p1·x² + p2·x + p3) / (p4·x² + p5·x + p6). With p1 =
            // p4 = 0 it becomes (G1·x + O1) / (G2·x + O2) for rows, and the time channel's 1, 0,
            // 0, 1 gives the identity, so 2.5 stays 2.5.
            WriteUInt16(int16conversionType, ref rClass, ref nPos);

            ushort int16parameterCount = 6;
            WriteUInt16(int16parameterCount, ref rClass, ref nPos);

            double p1;
            double p2;
            double p3;
            double p4;
            double p5;
            double p6;
            p1 = 0;
            p4 = 0;
            if (Position >= 0)
            {
                p2 = Gain1OfParameter(Position);
                p3 = Offset1OfParameter(Position);
                p5 = Gain2OfParameter(Position);
                p6 = Offset2OfParameter(Position);
            }
            else if (duration > 0)
            {
                p2 = 1;
                p3 = 0;
                p5 = 0;
                p6 = 1;
            }
            else
            {
                p2 = 1;
                p3 = 0;
                p5 = 0;
                p6 = 1;
            }

            WriteDouble(p1, ref rClass, ref nPos);
            WriteDouble(p2, ref rClass, ref nPos);
            WriteDouble(p3, ref rClass, ref nPos);
            WriteDouble(p4, ref rClass, ref nPos);
            WriteDouble(p5, ref rClass, ref nPos);
            WriteDouble(p6, ref rClass, ref nPos);

            return rClass;
        }

        /// <summary>
        /// Writes one record per time sample: the time as an 8-byte double, then each row's value
        /// in table order in Size bytes, matching ByteOffsetOfParameter and the CG record size.
        /// vals is indexed [row, sample]. times and vals must cover at least as many samples as the
        /// first time channel holds.
        /// </summary>
        private void ExportMeasureData(double[] times
            , double[,] vals,
            BinaryWriter outwriter)
        {
            bool success = false;

            // One ScaleConverter per row from G1, O1, G2 and O2. G3 and O3 are used only when
            // those columns exist; otherwise 1 and 0 are used.
            ScaleConverter[] YScale = new ScaleConverter[0];
            Array.Resize(ref YScale, channelsTable.Rows.Count);
            for (int i = 0; i <= channelsTable.Rows.Count - 1; i++)
            {
                double uScaleMultiplier = 1;
                double uScaleOffset = 0;
                if (channelsTable.Columns.Contains("G3"))
                {
                    uScaleMultiplier = (double)channelsTable.Rows[i]["G3"];
                }
                if (channelsTable.Columns.Contains("O3"))
                {
                    uScaleOffset = (double)channelsTable.Rows[i]["O3"];
                }

                YScale[i] = new ScaleConverter(
                    (double)channelsTable.Rows[i]["G1"],
                    (double)channelsTable.Rows[i]["O1"],
                    (double)channelsTable.Rows[i]["G2"],
                    (double)channelsTable.Rows[i]["O2"],
                    uScaleMultiplier,
                    uScaleOffset,
                    1,
                    0,
                    0,
                    0,
                    0
                );
            }

            for (int i = 0; i <= timeChannels[0].GetArrayLength() - 1; i++)
            {
                double inner_val;
                double val1 = times[i];
                outwriter.Write(val1);
                for (int j = 0; j <= channelsTable.Rows.Count - 1; j++)
                {
                    // Float rows go through the row's scale converter and are written as 4- or
                    // 8-byte IEEE values. A conversion that throws writes NaN in that slot, so the
                    // record keeps its length.
                    if (IsFloatParameter(j) == true)
                    {
                        inner_val = vals[j, i];
                        switch ((int)channelsTable.Rows[j]["Size"])
                        {
                            case 4:
                                try
                                {
                                    inner_val = YScale[j].IngToIng_Scaled_to_Orig_X_Single((float)inner_val, ref success);
                                    outwriter.Write((float)inner_val);
                                }
                                catch { outwriter.Write(float.NaN); } //Fixed for NAN MATH NUMBERS
                                break;
                            case 8:
                                try
                                {
                                    inner_val = YScale[j].IngToIng_Scaled_to_Orig_X_Double((double)inner_val, ref success);
                                    outwriter.Write((double)inner_val);
                                }
                                catch { outwriter.Write(double.NaN); } //Fixed for NAN MATH NUMBERS
                                break;
                        }
                    }
                    else
                    {
                        // Integer rows are turned into a raw value by Ingtobin_X using the row's
                        // size and sign, then written in 1, 2 or 4 bytes to match Size.
                        uint SimplifiedValue = Convert.ToUInt32(YScale[j].Ingtobin_X(vals[j, i], (int)channelsTable.Rows[j]["Size"], (bool)channelsTable.Rows[j]["Signed"], ref success));
                        switch ((int)channelsTable.Rows[j]["Size"])
                        {
                            case 1:
                                byte stinybyte;
                                stinybyte = (byte)SimplifiedValue;
                                outwriter.Write(stinybyte);
                                break;
                            case 2:
                                ushort sSmallInteger;
                                sSmallInteger = Convert.ToUInt16(SimplifiedValue);
                                outwriter.Write(sSmallInteger);
                                break;
                            case 4:
                                uint sLargeInteger;
                                sLargeInteger = Convert.ToUInt32(SimplifiedValue);
                                outwriter.Write(sLargeInteger);
                                break;
                        }
                    }
                }
            }
        }

        private byte[] CreateTriggerBlock()
        {
            ushort BcDBlockSize = Convert.ToUInt16(10 + 24 * (bands.Count * 2));
            byte[] rClass = new byte[BcDBlockSize];
            int nPos = 0;

            string ActString;
            ActString = "TR";
            WriteString(ActString, ref rClass, ref nPos);             //ID

            ushort tBlockSize = BcDBlockSize;
            WriteUInt16(tBlockSize, ref rClass, ref nPos);  //Dimensione blocco

            uint int32Reserved = 0;
            WriteUInt32(int32Reserved, ref rClass, ref nPos);

            ushort int16numbBCVersion = Convert.ToUInt16(bands.Count * 2); //Double
            WriteUInt16(int16numbBCVersion, ref rClass, ref nPos);

            for (int j = 0; j <= bands.Count - 1; j++)
            {
                double v1 = (double)(bands[j].StartValue - ValueMinOfAll());
                WriteDouble(v1, ref rClass, ref nPos);
                double v2 = 0;
                WriteDouble(v2, ref rClass, ref nPos);
                double v3 = 0;
                WriteDouble(v3, ref rClass, ref nPos);

                v1 = bands[j].EndValue;
                WriteDouble(v1, ref rClass, ref nPos);
                v2 = 0;
                WriteDouble(v2, ref rClass, ref nPos);
                v3 = 0;
                WriteDouble(v3, ref rClass, ref nPos);
            }

            return rClass;
        }

        private uint RecordCount()
        {
            return Convert.ToUInt32(timeChannels[0].GetArrayLength());
        }

        private string NameOfParameter(int Position)
        {
            return channelsTable.Rows[Position]["Name"].ToString();
        }

        private string DisplayNameOfParameter(int Position)
        {
            return channelsTable.Rows[Position]["DisplayName"].ToString();
        }

        private string DeviceNameOfParameter(int Position)
        {
            return channelsTable.Rows[Position]["DeviceName"].ToString();
        }

        /// <summary>
        /// The IDSymbolBase64 column is base64-decoded to UTF-8 text; text that is not valid base64
        /// is used as it is.
        /// </summary>
        private string ModelOfParameter(int Position)
        {
            return Base64Decode(channelsTable.Rows[Position]["IDSymbolBase64"].ToString());
        }

        /// <summary>
        /// The (double) cast unboxes, so G1 must hold System.Double exactly; a column of another
        /// numeric type throws InvalidCastException. The same holds for the other (double) and
        /// (bool) column reads.
        /// </summary>
        private double Gain1OfParameter(int Position)
        {
            return (double)channelsTable.Rows[Position]["G1"];
        }

        private double Offset1OfParameter(int Position)
        {
            return (double)channelsTable.Rows[Position]["O1"];
        }

        private double Gain2OfParameter(int Position)
        {
            return (double)channelsTable.Rows[Position]["G2"];
        }

        private double Offset2OfParameter(int Position)
        {
            return (double)channelsTable.Rows[Position]["O2"];
        }

        private string UnitOfParameter(int Position)
        {
            return channelsTable.Rows[Position]["Unit"].ToString().Trim();
        }

        private double ValueMinOfAll()
        {
            return timeMin;
        }

        private double ValueMaxOfAll()
        {
            return timeMax;
        }

        private double ValueMinOfParameter(int Position)
        {
            return (double)channelsTable.Rows[Position]["Minimum"];
        }

        private double ValueMaxOfParameter(int Position)
        {
            return (double)channelsTable.Rows[Position]["Maximum"];
        }

        private bool IsSignedParameter(int Position)
        {
            return (bool)channelsTable.Rows[Position]["Signed"];
        }

        private bool IsFloatParameter(int Position)
        {
            return (bool)channelsTable.Rows[Position]["IsFloat"];
        }

        private ushort SizeOfParameter(int Position)
        {
            // Convert.ToUInt16 accepts any numeric Size, but ExportMeasureData reads the same
            // column with an (int) unboxing cast, so Size must be stored as Int32.
            return Convert.ToUInt16(channelsTable.Rows[Position]["Size"]);
        }

        /// <summary>
        /// Sums the Size of every row before Position, giving that row's byte offset after the time
        /// value: sizes 4, 2 and 8 give offsets 0, 4 and 6. A Position past the last row returns
        /// the total, and Convert.ToUInt16 throws OverflowException above 65535.
        /// </summary>
        private ushort ByteOffsetOfParameter(int Position)
        {
            ushort retInteger = (ushort)0;

            for (int j = 0; j <= channelsTable.Rows.Count - 1; j++)
            {
                if (j == Position)
                {
                    return retInteger;
                }
                else
                {
                    ushort byteSize = SizeOfParameter(j);
                    retInteger = Convert.ToUInt16(retInteger + byteSize);
                }
            }
            return retInteger;
        }

        /// <summary>
        /// Sum of all row sizes, e.g. 14 for sizes 4, 2 and 8; the CG block adds 8 for the time
        /// value.
        /// </summary>
        private ushort RecordSize()
        {
            ushort retInteger = (ushort)0;
            for (int j = 0; j <= channelsTable.Rows.Count - 1; j++)
            {
                ushort byteSize = SizeOfParameter(j);
                retInteger = Convert.ToUInt16(retInteger + byteSize);
            }
            return retInteger;
        }

        /// <summary>
        /// Copies the UTF-8 bytes of the text at nPos, without a terminator, and advances nPos and
        /// currentPosition by the byte count, e.g. 7 for "Größe". The caller sizes the block; zero
        /// terminators or padding come from the text itself or from untouched array bytes.
        /// </summary>
        private void WriteString(string stringTemp, ref byte[] rClass, ref int nPos)
        {
            byte[] textBytes = Encoding.GetEncoding(65001).GetBytes(stringTemp);
            Array.Copy(textBytes, 0, rClass, nPos, textBytes.Length);
            nPos = nPos + textBytes.Length;
            currentPosition = Convert.ToUInt32(currentPosition + textBytes.Length);
        }

        /// <summary>
        /// Pads with '\0' so the UTF-8 result is byteLength bytes. "Größe" is 5 characters and 7
        /// bytes, so it is padded to 78 characters: 7 + 73 = 80 bytes. Text already at or over
        /// byteLength bytes comes back unchanged.
        /// </summary>
        private string PadRightToBytes(string text, int byteLength)
        {
            int extraBytes = Encoding.GetEncoding(65001).GetByteCount(text) - text.Length;
            return text.PadRight(Math.Max(0, byteLength - extraBytes), '\0');
        }

        private void WriteByte(byte rbyte, ref byte[] rClass, ref int nPos)
        {
            rClass[nPos] = rbyte;
            nPos = nPos + 1;
            currentPosition = Convert.ToUInt32(currentPosition + 1);
        }

        /// <summary>
        /// The numeric helpers write BitConverter bytes in the machine's byte order and advance
        /// both the block index and currentPosition by the value's size, keeping the two in step.
        /// </summary>
        private void WriteUInt16(ushort rinteger, ref byte[] rClass, ref int nPos)
        {
            Array.Copy(BitConverter.GetBytes(rinteger), 0, rClass, nPos, 2);
            nPos = nPos + 2;
            currentPosition = Convert.ToUInt32(currentPosition + 2);
        }

        private void WriteInt16(short rSmallInteger, ref byte[] rClass, ref int nPos)
        {
            Array.Copy(BitConverter.GetBytes(rSmallInteger), 0, rClass, nPos, 2);
            nPos = nPos + 2;
            currentPosition = Convert.ToUInt32(currentPosition + 2);
        }

        private void WriteUInt32(uint rLargeInteger, ref byte[] rClass, ref int nPos)
        {
            Array.Copy(BitConverter.GetBytes(rLargeInteger), 0, rClass, nPos, 4);
            nPos = nPos + 4;
            currentPosition = Convert.ToUInt32(currentPosition + 4);
        }

        private void WriteInt32(int rInteger, ref byte[] rClass, ref int nPos)
        {
            Array.Copy(BitConverter.GetBytes(rInteger), 0, rClass, nPos, 4);
            nPos = nPos + 4;
            currentPosition = Convert.ToUInt32(currentPosition + 4);
        }

        private void WriteUInt64(ulong int64ns, ref byte[] rClass, ref int nPos)
        {
            Array.Copy(BitConverter.GetBytes(int64ns), 0, rClass, nPos, 8);
            nPos = nPos + 8;
            currentPosition = Convert.ToUInt32(currentPosition + 8);
        }

        private void WriteSingle(float rSingle, ref byte[] rClass, ref int nPos)
        {
            Array.Copy(BitConverter.GetBytes(rSingle), 0, rClass, nPos, 4);
            nPos = nPos + 4;
            currentPosition = Convert.ToUInt32(currentPosition + 4);
        }

        private void WriteDouble(double rDouble, ref byte[] rClass, ref int nPos)
        {
            Array.Copy(BitConverter.GetBytes(rDouble), 0, rClass, nPos, 8);
            nPos = nPos + 8;
            currentPosition = Convert.ToUInt32(currentPosition + 8);
        }

        /// <summary>
        /// Returns the UTF-8 text of the decoded bytes. If the input is not valid base64, the
        /// exception message is logged and the input is returned unchanged.
        /// </summary>
        private string Base64Decode(string base64Text)
        {
            string result = base64Text;
            try
            {
                byte[] decoded = Convert.FromBase64String(base64Text);
                result = Encoding.UTF8.GetString(decoded);
            }
            catch (Exception ex)
            {
                CommonModuleAC.SuperDebugPrint(ex.Message);
            }
            return result;
        }
    }
}
