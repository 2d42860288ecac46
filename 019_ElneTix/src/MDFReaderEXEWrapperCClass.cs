/*
 * Loads a measurement file in MDF 3.x or 4.x format into a caller-supplied DataTable of channel
 * rows. It also fills parallel arrays of value and time channels, plus file metadata, duration and
 * trigger times. The MDF34 method tries MDFReader34 first and hands the whole load to the bravelia
 * method when that reader rejects the version. Both methods write the same set of columns, and row
 * k of the table matches entry k of ChannelsYValues and TimeChannels. The bravelia method can run
 * as a metadata-only pass followed by a data pass limited to rows picked from that table. Private
 * helpers derive sampling rates from time arrays, strip control characters and pull TX text out of
 * XML comments.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Runtime.InteropServices;
using System.Xml;
using System.Linq;
using bravelia.MDF;
using bravelia.Helpers;
using V3 = bravelia.MDF.V3;
using V4 = bravelia.MDF.V4;
using static GallaNor.CommonModuleAC;
using static LandaVik.StringModule;

namespace ElneTix
{
    /// <summary>
    /// Declares no fields, so each call works only on its parameters and the objects it creates.
    /// Results go back through ref parameters, which the caller owns and which are overwritten or
    /// resized in place.
    /// </summary>
    public class MDFReaderEXEWrapperCClass
    {
        /// <summary>
        /// Reads a file with the in-house MDFReader34 and fills the channel table, the value arrays
        /// and the time arrays, one entry per channel that is not of type 1. If that reader reports
        /// unsupportedVersion, the whole load is passed to the bravelia-based reader below, reading
        /// all channels. Returns false and sets errorCode and errorString on failure. On the
        /// fallback path, errorCode is the bravelia error cast by number into MDFReadError, so the
        /// two enums must keep matching values.
        /// </summary>
        public bool ECTChartingTool3LoadMDF34BalancedPart(string filename, ref double duration,
           ref MemoryBasedChannel[] ChannelsYValues, ref MemoryBasedChannel[] TimeChannels, ref System.Data.DataTable Channels, ref CommonStructures.eventTimes[] TriggerTimes, ref CommonStructures.fileInfo partInfo, ref string partDescription, ref string programBlockTextContent, ref MDFReader34.MDFReadError errorCode, ref string errorString)
        {
            bool success;
            MDFReader34 mdf34;
            success = false;
            mdf34 = new MDFReader34();
            // Read both reports failure and keeps the reason in mdf34.Error. The branch below uses
            // that reason to choose between handing over to the bravelia reader and returning the
            // error.
            success = mdf34.Read(filename);
            if (!success)
            {
                if (mdf34.Error == MDFReader34.MDFReadError.unsupportedVersion)
                {
                    // The bravelia call is given readData true and an empty index list, so it
                    // reads every channel with its data, as a first full load would.
                    ElneTix.MDFReaderEXEWrapperCClass.JNMDFReadError jnMDFError = new MDFReaderEXEWrapperCClass.JNMDFReadError();
                    success = ECTChartingTool3LoadMDF34JNPart(filename, true, new List<int>(), ref duration, ref ChannelsYValues, ref TimeChannels, ref Channels, ref TriggerTimes, ref partInfo, ref partDescription, ref programBlockTextContent, ref jnMDFError, ref errorString);
                    errorCode = (MDFReader34.MDFReadError)jnMDFError;
                    return success;
                }
                else
                {
                    // Copying the reader's own error and text keeps errorCode and errorString
                    // consistent with each other on this path.
                    errorCode = mdf34.Error;
                    errorString = mdf34.GetErrorString();
                    return success;
                }
            }
 
            // A file with no data group is reported as noDataGroupBlock. mdf34.Error is set first,
            // because GetErrorString reads the text from that property.
            if (mdf34.DataGroupList.Count == 0)
            { 
                success = false;
                errorCode = MDFReader34.MDFReadError.noDataGroupBlock;
                mdf34.Error = errorCode;
                errorString = mdf34.GetErrorString();
                return success;

            }
            partDescription = mdf34.Comment;
            programBlockTextContent = mdf34.PrBlockContent;
            partInfo.mdfFileVersion = mdf34.FileVersion.ToString();
            // The header date has its ":" separators turned into "/", so the same separator
            // appears as in the dd/MM/yyyy text written by the bravelia path.
            partInfo.datev = mdf34.Hdblock.DateString.Replace(":", "/");
            partInfo.timev = mdf34.Hdblock.TimeString;
            partInfo.author = mdf34.Hdblock.Author;
            partInfo.organization = mdf34.Hdblock.Organization;
            partInfo.measurementObj = mdf34.Hdblock.Subject;
            partInfo.project = mdf34.Hdblock.Project;
            partInfo.programIdentifier = mdf34.ProgramIdentifier;

            duration = mdf34.Duration;

            Channels.Rows.Clear();
            // Both arrays are sized to the channel count of all data groups. Type-1 channels get
            // no row, so destinationRow can stop short of that size and leave trailing entries
            // unwritten.
            Array.Resize(ref ChannelsYValues, mdf34.NumberOfChannelsOfAllDataGroups);
            Array.Resize(ref TimeChannels, mdf34.NumberOfChannelsOfAllDataGroups);
            // destinationRow counts only the rows actually added. It is the shared index into the
            // table and both arrays, so it must advance only when a row is added.
            int destinationRow;
            destinationRow = 0;
            for (int DG = 0; DG <= mdf34.DataGroupList.Count - 1; DG += 1)
            {
                // Each data group overwrites TriggerTimes, so after the loop it holds the trigger
                // times of the last data group.
                TriggerTimes = mdf34.DataGroupList[DG].TriggerBlock.TriggerTimes;
                for (int CG = 0; CG <= mdf34.DataGroupList[DG].ChannelGroupList.Count - 1; CG += 1)
                {
                    // A channel group without an x-axis channel ends the whole load with
                    // noTimeChannel. Rows added for earlier groups stay in the table.
                    if (mdf34.DataGroupList[DG].ChannelGroupList[CG].XAxisChannelIndex == -1)
                    {
                        success = false;
                        errorCode = MDFReader34.MDFReadError.noTimeChannel;
                        mdf34.Error = errorCode;
                        errorString = mdf34.GetErrorString();
                        return success;

                    }
                    for (int CN = 0; CN <= mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList.Count - 1; CN += 1)
                    {
                        if ((int)(mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].ChannelType) != 1)
                        { // includes synchronization channel
                            DataRow row;
                            row = Channels.NewRow();
                            row["GUID"] = "";
                            string name = mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].LongSignalName;
                            // A channel named exactly "MARKER" is renamed "MARKER@ELVENO". The bravelia
                            // path applies the same rule, so both readers produce the same name.
                            if (name == "MARKER")
                            {
                                name = "MARKER@ELVENO";
                            }
                            row["Name"] = RemoveControlCharacters(name);
                            row["DisplayName"] = RemoveControlCharacters(mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].DisplayName);
                            row["DeviceName"] = RemoveControlCharacters(mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].Extension.IdentificationOfECU);
                            // The ECU description is turned back into bytes with the file's own
                            // code page and stored as Base64. This keeps its bytes unchanged
                            // through the string-typed table column.
                            string IDSymbolBase64 = Convert.ToBase64String(System.Text.Encoding.GetEncoding(mdf34.CodePageNumber).GetBytes(mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].Extension.Description.ToCharArray()));
                            row["IDSymbolBase64"] = IDSymbolBase64;
                            row["Unit"] = RemoveControlCharacters(mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].ConversionFormula.PhysicalUnit);
                            row["Formula"] = "";
                            row["Segment"] = 0;
                            if (mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].ConversionFormula.PhysicalValueRangeValid)
                            {
                                row["Minimum"] = mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].ConversionFormula.MinimumPhysicalSignalValue;
                                row["Maximum"] = mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].ConversionFormula.MaximumPhysicalSignalValue;
                            }
                            else
                            {
                                row["Minimum"] = 0;
                                row["Maximum"] = 0;
                            }
                            row["DataRecordCount"] = mdf34.DataGroupList[DG].ChannelGroupList[CG].NumberOfRecords;
                            row["VariableSamplingRate"] = false;
                            row["IsNumeric"] = true;
                            row["G1"] = 1;
                            row["O1"] = 0;
                            row["G2"] = 0;
                            row["O2"] = 1;
                            row["G3"] = 1;
                            row["O3"] = 0;
                            row["Size"] = 8;
                            row["Signed"] = false;
                            row["IsFloat"] = true;
                            row["MinimumSamplingRate"] = 1;
                            row["MaximumSamplingRate"] = 1;
                            row["AverageSamplingRate"] = 1;
                            // SourceIndex is the channel's position inside its channel group. The
                            // bravelia path instead stores the position in its flat list of open
                            // channels.
                            row["SourceIndex"] = CN;

                            // A channel with one record or none is marked unmanaged. The
                            // sampling-rate block below also skips such channels, so they keep the
                            // default rate of 1.
                            if (mdf34.DataGroupList[DG].ChannelGroupList[CG].NumberOfRecords <= 1)
                            {
                                row["Managed"] = false;
                            }
                            else
                            {
                                row["Managed"] = true;
                            }

                            ChannelsYValues[destinationRow] = new MemoryBasedChannel((int)mdf34.DataGroupList[DG].ChannelGroupList[CG].NumberOfRecords);
                            ChannelsYValues[destinationRow].SetValues(mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[CN].DataArray);
                            TimeChannels[destinationRow] = new MemoryBasedChannel((int)mdf34.DataGroupList[DG].ChannelGroupList[CG].NumberOfRecords);
                            // At first I use the channel time (each channel has its one time array, we could also use the timechannel)
                            TimeChannels[destinationRow].SetValues(mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[mdf34.DataGroupList[DG].ChannelGroupList[CG].XAxisChannelIndex].DataArray);

                            double[] tempArray;
                            // tempArray is the time data of the group's x-axis channel, shared by
                            // every channel of that group.
                            tempArray = mdf34.DataGroupList[DG].ChannelGroupList[CG].ChannelList[mdf34.DataGroupList[DG].ChannelGroupList[CG].XAxisChannelIndex].DataArray;

                            double min_sampling_rate;
                            double max_sampling_rate;
                            if (mdf34.DataGroupList[DG].ChannelGroupList[CG].NumberOfRecords > 1)
                            {
                                // Rates start at the extremes so that the first real rate found
                                // replaces both of them in CalculateSamplingRates.
                                min_sampling_rate = double.MaxValue;
                                max_sampling_rate = double.MinValue;
                                CalculateSamplingRates(tempArray, ref min_sampling_rate, ref max_sampling_rate);
                                row["MinimumSamplingRate"] = min_sampling_rate;
                                row["MaximumSamplingRate"] = max_sampling_rate;
                            }
                            if (mdf34.DataGroupList[DG].ChannelGroupList[CG].NumberOfRecords > 1)
                            {
                                double bandwith;
                                // The span is the last time minus the first time. For example, 501
                                // records from 2.0 to 12.0 give a span of 10, which raises
                                // duration if it is larger, and an average rate of 500 / 10 = 50.
                                bandwith = tempArray[Convert.ToInt32(mdf34.DataGroupList[DG].ChannelGroupList[CG].NumberOfRecords - 1)] - tempArray[0];
                                if (bandwith > duration)
                                {
                                    duration = bandwith;
                                }
                                // A zero or negative span leaves AverageSamplingRate at 1, which
                                // also avoids dividing by zero.
                                if (bandwith > 0)
                                {
                                    row["AverageSamplingRate"] = (mdf34.DataGroupList[DG].ChannelGroupList[CG].NumberOfRecords - 1d) / bandwith;
                                }
                            }
                            Channels.Rows.Add(row);
                            destinationRow += 1;
                        }
                    }
                }
            }
            return success;
        }

        /// <summary>
        /// Loads through the bravelia library, for MDF 3.x and 4.x. When readData is false, only the
        /// channel table and the metadata are filled. When readData is true and
        /// selectedChannelTableIndexes is not empty, only the rows it names are read again. Those
        /// rows are mapped to file channels through their SourceIndex, so the table must still hold
        /// the rows of an earlier full load. Any exception is logged and gives false. The reader is
        /// always disposed.
        /// </summary>
        public bool ECTChartingTool3LoadMDF34JNPart(string filename, bool readData, List<int> selectedChannelTableIndexes, ref double duration, ref MemoryBasedChannel[] ChannelsYValues, ref MemoryBasedChannel[] TimeChannels, ref System.Data.DataTable ChannelsDataTable, ref CommonStructures.eventTimes[] TriggerTimes, ref CommonStructures.fileInfo partInfo, ref string partDescription, ref string programBlockTextContent, ref ElneTix.MDFReaderEXEWrapperCClass.JNMDFReadError errorCode, ref string errorString)
        {
            // getData fills these out-arrays. Nothing below reads them after the call.
            DataLimits[] minMax = null;
            DataLimits[] minMaxNonRanged = null;
            bool result = false;

            try
            {
                // m is declared outside the inner try so the finally block can dispose it even
                // when reading throws partway through.
                MDFReader m = null;
                try
                {
                    m = MDFReader.open(filename, null);

                    if (m != null)
                    {
                        partInfo.mdfFileVersion = m.ID.Version.ToString();
                        // The date and time come from one RecordingTime value, formatted as
                        // dd/MM/yyyy and HH:mm:ss.fff.
                        partInfo.datev = m.Header.RecordingTime.ToString("dd/MM/yyyy");
                        partInfo.timev = m.Header.RecordingTime.ToString("HH:mm:ss.fff");
                        // codePageNumber stays 0 unless the file is 3.x, and is passed as it is to
                        // Encoding.GetEncoding when descriptions are encoded.
                        int codePageNumber = 0;
                        // Version is compared by number: 300 to 399 takes the 3.x header layout,
                        // 400 to 499 takes the 4.x layout. Other values skip both branches and
                        // leave those fields as they were.
                        if (m.ID.Version >= 300 && m.ID.Version < 400)
                        {
                            partDescription = ((IMDFComment)m.Header).Comment;
                            string programSpecificData;
                            programSpecificData = ((IMDFProgramSpecificData)m.Header).ProgramSpecificData;
                            Int32 taStartPos, taEndPos;
                            taStartPos = -1;
                            taEndPos = -1;
                            // The program-specific header data is searched between the "<TX>" and
                            // "</TX>" delimiters. Start and end positions are seeded with -1 and
                            // passed by ref.
                            programBlockTextContent = LandaVik.StringModule.EstrapolaStringaFraDelimitatoriSemplificato(programSpecificData, "<TX>", "</TX>", ref taStartPos, ref taEndPos);

                            partInfo.author = ((V3.HDBLOCK)m.Header).Author;
                            partInfo.organization = ((V3.HDBLOCK)m.Header).Organization;
                            partInfo.measurementObj = ((V3.HDBLOCK)m.Header).Subject;
                            partInfo.project = ((V3.HDBLOCK)m.Header).Project;
                            partInfo.programIdentifier = ((V3.IDBLOCK)m.ID).ProgramId;
                            codePageNumber = ((V3.IDBLOCK)m.ID).CodePage;
                        }
                        else if (m.ID.Version >= 400 && m.ID.Version < 500)
                        {
                            // In 4.x the header comment may be XML. Only an XML comment fills
                            // partDescription and the author, subject, project and organization
                            // fields; plain text leaves them as the caller passed them.
                            string s = ((V4.HDBLOCKV4)m.Header).Comment;

                            programBlockTextContent = "";
                            //Decode TX field if present
                            if (s != "" && s.StartsWith("<"))
                            {
                                try
                                {
                                    XmlDocument xd = new XmlDocument();
                                    xd.LoadXml(s);
                                    // Only the children of the first XML node are examined. A TX
                                    // child supplies the description, and common_properties holds
                                    // e elements.
                                    foreach (XmlNode n1 in xd.FirstChild.ChildNodes)
                                    {
                                        if (n1.Name == "TX")
                                        {
                                            partDescription = n1.InnerText;
                                        }
                                        else if (n1.Name == "common_properties")
                                        {
                                            foreach (XmlNode n2 in n1.ChildNodes)
                                            {
                                                if (n2.Name == "e")
                                                {
                                                    // The match is on attribute values, not names. An e
                                                    // element with any attribute valued "author"
                                                    // supplies the author, and likewise for subject,
                                                    // project and department.
                                                    foreach (XmlAttribute att in n2.Attributes)
                                                    {
                                                        if (att.Value == "subject")
                                                        {
                                                            partInfo.measurementObj = n2.InnerText;
                                                        }
                                                        if (att.Value == "author")
                                                        {
                                                            partInfo.author = n2.InnerText;
                                                        }
                                                        if (att.Value == "project")
                                                        {
                                                            partInfo.project = n2.InnerText;
                                                        }
                                                        if (att.Value == "department")
                                                        {
                                                            partInfo.organization = n2.InnerText;
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                catch (Exception ex)
                                {
                                    SuperDebugPrint(ex.Message);
                                }
                            }
                            partInfo.programIdentifier = ((V4.IDBLOCKV4)m.ID).ProgramId;
                        }

                        duration = m.getLength();
                        // A NaN length becomes 0. When data is read, duration can still be raised
                        // later by the time span of each channel.
                        if (double.IsNaN(duration))
                            duration = 0;

                        // l starts as a copy of all open channels in file order. Positions in this
                        // list are what SourceIndex holds after a full load.
                        List<ICNBLOCK> l = new List<ICNBLOCK>(m.OpenChannels);

                        bool partialReading = (readData && (selectedChannelTableIndexes.Count > 0));
                        List<int> selectedSourceIndexes = new List<int>();
                        if (partialReading)
                        {
                            // Selected table rows are turned into positions in the channel list
                            // through their SourceIndex column. Rows whose SourceIndex is missing,
                            // unparsable or negative are skipped.
                            for (int r = 0; r < ChannelsDataTable.Rows.Count; r++)
                            {
                                DataRow row = ChannelsDataTable.Rows[r];
                                int srcInd;
                                if (selectedChannelTableIndexes.Contains(r) && int.TryParse(StringaNonNull(row["SourceIndex"]), out srcInd) && (srcInd >= 0))
                                {
                                    selectedSourceIndexes.Add(srcInd);
                                }
                            }

                            List<ICNBLOCK> newChannels = new List<ICNBLOCK>();
                            // The filtered list keeps file order, not selection order. For
                            // example, selected rows whose SourceIndex values are 5 and 1 give l =
                            // [channel 1, channel 5].
                            for (int c = 0; c < l.Count; c++)
                                if (selectedSourceIndexes.Contains(c))
                                    newChannels.Add(l[c]);
                            l.Clear();
                            for (int k = 0; k < newChannels.Count; k++)
                                l.Add(newChannels[k]);
                        }

                        DataLimits dl;
                        dl = m.MasterLimits;
                        // d and amounts run in step with l. Each channel's count is the record
                        // count of its group's master channel.
                        IntPtr[] d = new IntPtr[l.Count];
                        uint[] amounts = new uint[l.Count];
                        for (int i = 0; i < amounts.Length; i++)
                        {
                            ulong count = 0;
                            count = MDFReader.getMasterChannel(l[i].CGBlock).CGBlock.RecordCount;
                            if (readData)
                                d[i] = Marshal.AllocHGlobal((DataPoint.Size * (int)count));
                            amounts[i] = (uint)count;
                        }

                        // getData is asked for physical values between the file's master limits
                        // and writes DataPoint records into the buffers. On failure every buffer
                        // is freed before returning dataReading; the finally block still disposes
                        // the reader.
                        if (readData && false == m.getData(ValueObjectFormat.Physical, dl.Min, dl.Max, l.ToArray(), amounts, d, out minMax, out minMaxNonRanged))
                        {
                            foreach (IntPtr ptr in d)
                                Marshal.FreeHGlobal(ptr);
                            errorCode = JNMDFReadError.dataReading;
                            return false;
                        }

                        Int32 nonMasterIndex;
                        nonMasterIndex = -1;
                        Dictionary<int, int> dataIndex_nonMasterIndex = new Dictionary<int, int>();
                        // Channels of the four data types with more than one sample get
                        // consecutive indexes. For example, types [other, Data with 100, Data with
                        // 1, VirtualData with 50] give the map {1→0, 3→1}, and the arrays are
                        // resized to 2.
                        for (int j = 0; j < l.Count; j++)
                        {
                            switch ((int)(l[j].ChannelType))
                            {
                                case (int)ChannelType.Data:
                                case (int)ChannelType.VariableData:
                                case (int)ChannelType.MaxLenData:
                                case (int)ChannelType.VirtualData:
                                    if (amounts[j] > 1)
                                    {
                                        nonMasterIndex++;
                                        dataIndex_nonMasterIndex.Add(j, nonMasterIndex);
                                    }
                                    break;
                            }
                        }

                        if (readData)
                        {
                            // nonMasterIndex is the last index handed out, so the arrays get
                            // exactly one entry per mapped channel. They get zero entries when no
                            // channel qualifies.
                            Array.Resize(ref ChannelsYValues, nonMasterIndex + 1);
                            Array.Resize(ref TimeChannels, nonMasterIndex + 1);
                            for (int i = 0; i < d.Length; i++)
                            {
                                if (dataIndex_nonMasterIndex.ContainsKey(i))
                                {
                                    dataIndex_nonMasterIndex.TryGetValue(i, out int nonMasterChannelIndex);
                                    ChannelsYValues[nonMasterChannelIndex] = new MemoryBasedChannel((int)amounts[i]);
                                    TimeChannels[nonMasterChannelIndex] = new MemoryBasedChannel((int)amounts[i]);
                                    double[] yArr = new double[(int)amounts[i]];
                                    double[] xArr = new double[(int)amounts[i]];
                                    for (int s = 0; (long)s < amounts[i]; s++)
                                    {
                                        switch ((int)(l[i].ChannelType))
                                        {
                                            case (int)ChannelType.Data:
                                            case (int)ChannelType.VariableData:
                                            case (int)ChannelType.MaxLenData:
                                            case (int)ChannelType.VirtualData:
                                                // Each DataPoint holds the time in X and the value
                                                // in Y. They are split into the time channel and the
                                                // value channel at the same index.
                                                DataPoint dp = MDFReader.getDatafromMemory(d[i], s);
                                                xArr[s] = dp.X;
                                                yArr[s] = dp.Y;
                                                break;
                                        }
                                    }
                                    TimeChannels[nonMasterChannelIndex].SetValues(xArr);
                                    ChannelsYValues[nonMasterChannelIndex].SetValues(yArr);

                                }
                            }

                            // The unmanaged buffers are released right after copying. After this
                            // point only the managed MemoryBasedChannel copies are read.
                            foreach (IntPtr ptr in d)
                                Marshal.FreeHGlobal(ptr);
                        }

                        // The table is rebuilt from l. After a partial read it holds only the
                        // re-read rows, so a later partial read needs the rows of a fresh full
                        // load.
                        ChannelsDataTable.Rows.Clear();
                        // Rows are added only for mapped channels and in the same order as their
                        // indexes. Row k therefore matches ChannelsYValues[k] and TimeChannels[k].
                        for (int i = 0; i < l.Count; i++)
                        {
                            ICNBLOCK cn = l[i];
                            if (dataIndex_nonMasterIndex.ContainsKey(i))
                            {
                                dataIndex_nonMasterIndex.TryGetValue(i, out int nonMasterChannelIndex);
                                System.Data.DataRow row = ChannelsDataTable.NewRow();
                                row["GUID"] = "";
                                string nm = "";
                                if (m.ID.Version >= 300 && m.ID.Version < 400)
                                {
                                    // In 3.x files the long name is preferred and the short name
                                    // is used only when the long name is empty.
                                    if (((V3.CNBLOCK)cn).LongName != "")
                                    {
                                        nm = ((V3.CNBLOCK)cn).LongName;
                                    }
                                    else
                                    {
                                        nm = ((V3.CNBLOCK)cn).Name;
                                    }
                                }
                                else
                                {
                                    nm = ((V4.CNBLOCKV4)cn).Name;
                                }

                                // Same renaming rule as in the MDF34 path, so both readers give
                                // this channel the same name.
                                if (nm == "MARKER")
                                {
                                    nm = "MARKER@ELVENO";
                                }
                                row["Name"] = RemoveControlCharacters(nm);


                                if (m.ID.Version >= 300 && m.ID.Version < 400)
                                { // Structure valid for v3.x
                                    row["DisplayName"] = ((V3.CNBLOCK)cn).DisplayName;

                                    // Device name and Base64 description are written only when the
                                    // channel has a 3.x extension block with a non-null DIM.
                                    // Otherwise the columns keep the DataTable defaults.
                                    if ((cn.CEBlock as V3.CEBLOCK) is V3.CEBLOCK ce && (ce.DIM is not null))
                                    {
                                        row["DeviceName"] = RemoveControlCharacters(ce.DIM.ECUId);
                                        string IDSymbolBase64 = Convert.ToBase64String(System.Text.Encoding.GetEncoding(codePageNumber).GetBytes(RemoveControlCharacters(ce.DIM.Description).ToCharArray()));
                                        row["IDSymbolBase64"] = IDSymbolBase64;
                                    };
                                }
                                else
                                { // Structure valid for v4.x
                                    // In 4.x the channel comment may be XML whose names element
                                    // holds display and description children. The description text
                                    // is reduced to its TX content before encoding.
                                    string xmlText = ((V4.CNBLOCKV4)cn).Comment.Trim();
                                    //Decode TX field if present
                                    if (xmlText != "" && xmlText.StartsWith("<"))
                                    {
                                        try
                                        {
                                            XmlDocument xd = new XmlDocument();
                                            xd.LoadXml(xmlText);
                                            foreach (XmlNode n1 in xd.FirstChild.ChildNodes)
                                            {
                                                if (n1.Name == "names")
                                                {
                                                    foreach (XmlNode n2 in n1.ChildNodes)
                                                    {
                                                        if (n2.Name == "display")
                                                        {
                                                            row["DisplayName"] = n2.InnerText;
                                                        }
                                                        else if (n2.Name == "description")
                                                        {
                                                            string id = Convert.ToBase64String(System.Text.Encoding.GetEncoding(codePageNumber).GetBytes(GetTextFromXmlComment(n2.InnerText).ToCharArray()));
                                                            row["IDSymbolBase64"] = id;
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                        catch (Exception ex)
                                        {
                                            SuperDebugPrint(ex.Message);
                                        }
                                    }
                                    row["DeviceName"] = "";
                                    row["IDSymbolBase64"] = "";
                                }
                                row["Unit"] = cn.Unit;
                                row["Formula"] = "";
                                row["Segment"] = 0;

                                double Minimum = 0, Maximum = 0;
                                bool MinimumMaximumAssigned = true;
                                // Reading CCBlock.Min or Max may throw. In that case the value is
                                // 0 and the range is marked unassigned, which stops the value scan
                                // below. A NaN simply leaves 0.
                                try
                                {
                                    if (!double.IsNaN(cn.CCBlock.Min)) Minimum = cn.CCBlock.Min;
                                }
                                catch
                                {
                                    Minimum = 0;
                                    MinimumMaximumAssigned = false;
                                }
                                try
                                {
                                    if (!double.IsNaN(cn.CCBlock.Max)) Maximum = cn.CCBlock.Max;
                                }
                                catch
                                {
                                    Maximum = 0;
                                    MinimumMaximumAssigned = false;
                                }
                                // In MDF 4.0 files the CCBlock_Min and CCBlock_Max are zero
                                if (readData && MinimumMaximumAssigned && ((Minimum == 0) && (Maximum == 0)))
                                {
                                    Minimum = double.MaxValue;
                                    Maximum = double.MinValue;
                                    double[] array = new double[0];
                                    ChannelsYValues[nonMasterChannelIndex].GetValues(ref array);
                                    for (int j = 0; j < array.Length; j++)
                                    {
                                        if (array[j] < Minimum)
                                        {
                                            Minimum = array[j];
                                        }
                                        if (array[j] > Maximum)
                                        {
                                            Maximum = array[j];
                                        }
                                    }
                                }

                                row["Minimum"] = Minimum;
                                row["Maximum"] = Maximum;


                                uint count = amounts[i];

                                row["DataRecordCount"] = count;
                                row["VariableSamplingRate"] = false;
                                row["IsNumeric"] = true;
                                row["G1"] = 1;
                                row["O1"] = 0;
                                row["G2"] = 0;
                                row["O2"] = 1;
                                row["G3"] = 1;
                                row["O3"] = 0;
                                row["Size"] = 8;
                                row["Signed"] = false;
                                row["IsFloat"] = true;
                                row["MinimumSamplingRate"] = 1;
                                row["MaximumSamplingRate"] = 1;
                                row["AverageSamplingRate"] = 1;
                                // Rows built from a partial read get SourceIndex -1. Their
                                // positions refer to the filtered list, not the file, and the
                                // parse check above skips negative values.
                                if (partialReading)
                                {
                                    row["SourceIndex"] = -1;
                                }
                                else
                                {
                                    row["SourceIndex"] = i;
                                }
                                if (amounts[i] <= 1)
                                {
                                    row["Managed"] = false;
                                }
                                else
                                {
                                    row["Managed"] = true;
                                }


                                if (readData)
                                {
                                    double[] tempArray = new double[0];
                                    // tempArray is this channel's own copy of its X values. Every
                                    // sampling-rate and span calculation below uses it.
                                    TimeChannels[nonMasterChannelIndex].GetValues(ref tempArray);
                                    if (amounts[i] > 1)
                                    {
                                        double min_sampling_rate;
                                        double max_sampling_rate;
                                        min_sampling_rate = double.MaxValue;
                                        max_sampling_rate = double.MinValue;
                                        CalculateSamplingRates(tempArray, ref min_sampling_rate, ref max_sampling_rate);
                                        row["MinimumSamplingRate"] = min_sampling_rate;
                                        row["MaximumSamplingRate"] = max_sampling_rate;

                                    }
                                    if (amounts[i] > 1)
                                    {
                                        double bandwith;
                                        bandwith = tempArray[Convert.ToInt32(amounts[i] - 1)] - tempArray[0];
                                        if (bandwith > duration)
                                        {
                                            duration = bandwith;
                                        }
                                        if (bandwith > 0)
                                        {
                                            // Same average as in the MDF34 path: samples minus
                                            // one, divided by the time span. The unsigned count is
                                            // widened to double by the division.
                                            row["AverageSamplingRate"] = (amounts[i] - 1) / bandwith;
                                        }
                                    }
                                }
                                ChannelsDataTable.Rows.Add(row);
                            }
                        }
                        result = true;

                        // Trigger events are collected only for 3.x files. For other versions
                        // TriggerTimes is left as the caller passed it.
                        if (m.ID.Type == MDFType.V3)
                        { // no support for MDF4.x
                            List<CommonStructures.eventTimes> TE = new List<CommonStructures.eventTimes>();

                            // Several channel groups can share one data group, so Distinct makes
                            // sure each data group's trigger events are added only once.
                            var dataGroups = m.OpenChannelGroups.Select(x => (V3.DGBLOCK)x.DGBlock).Distinct().ToDictionary(g => g, g => g);

                            foreach (var key in dataGroups.Keys)
                            {
                                if (key.TRBlock != null)
                                {
                                    foreach (var tE in key.TRBlock.TriggerEvents)
                                    {
                                        CommonStructures.eventTimes t;
                                        t.preTriggerTime = tE.PreTime;
                                        t.postTriggerTime = tE.PostTime;
                                        t.triggerTime = tE.Time;
                                        TE.Add(t);
                                    }
                                }
                            }

                            TriggerTimes = TE.ToArray();
                        }
                    }
                    else
                    {
                        // When open returns null, result stays false and both error outputs are
                        // set. This is the only failure here that fills errorString.
                        errorCode = JNMDFReadError.fileReadError;
                        errorString = GetErrorString(errorCode);
                    }
                }
                finally
                {
                    if (m is not null) ((IDisposable)m).Dispose();
                }
            }
            catch (Exception ex)
            {
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);
                result = false;
            }
            return result;
        }

        /// <summary>
        /// The numeric values are cast directly into MDFReader34.MDFReadError by the MDF34 method.
        /// </summary>
        public enum JNMDFReadError : int
        { ok = 0, fileDoesNotExist = 1, fileReadError = 2, generalReadError = 3, unsupportedVersion = 4, mdfIsUnfinalized = 5, unsupportedConversionFormula = 6, dataReading = 7, noDataGroupBlock = 8, noTimeChannel = 9, unsupportedSynchonizationChannel = 10 }
        /// <summary>
        /// Maps each code to a fixed English text. Codes without a case, such as
        /// unsupportedSynchonizationChannel, get "Unhandled error".
        /// </summary>
        public string GetErrorString(JNMDFReadError error)
        {
            switch (error)
            {
                case JNMDFReadError.ok:
                    return "Ok!";
                case JNMDFReadError.fileDoesNotExist:
                    return "File does not exist";
                case JNMDFReadError.fileReadError:
                    return "File reading error";
                case JNMDFReadError.generalReadError:
                    return "General reading error";
                case JNMDFReadError.unsupportedVersion:
                    return "Unsupported MDF version";
                case JNMDFReadError.mdfIsUnfinalized:
                    return "MDF is unfinalized";
                case JNMDFReadError.unsupportedConversionFormula:
                    return "Unsupported conversion formula";
                case JNMDFReadError.dataReading:
                    return "Error while trying to extract and convert data";
                case JNMDFReadError.noDataGroupBlock:
                    return "No data group block";
                case JNMDFReadError.noTimeChannel:
                    return "No time channel";
                default:
                    return "Unhandled error";
            }
        }


        #region "HELPERS"




        /// <summary>
        /// Text that does not start with "&lt;" after trimming is returned unchanged. XML text
        /// returns the inner text of the last TX child of its first node, or "" when there is none
        /// or parsing fails.
        /// </summary>
        private string GetTextFromXmlComment(string s)
        {
            string outStr = "";
            if (s.Trim().StartsWith("<"))
            {
                try
                {
                    XmlDocument xd = new XmlDocument();
                    xd.LoadXml(s);
                    foreach (XmlNode n1 in xd.FirstChild.ChildNodes)
                    {
                        if (n1.Name == "TX")
                        {
                            outStr = n1.InnerText;
                        }
                    }
                }
                catch (Exception ex)
                {
                    SuperDebugPrint(ex.Message);
                    outStr = "";
                }
            }
            else
            {
                outStr = s;
            }
            return outStr;
        }

        /// <summary>
        /// Each gap between successive times above 0.0049 gives a rate of 1 / gap, which narrows
        /// the min and max. For example, times 0, 0.01, 0.03 give rates 100 and 50, so min is 50
        /// and max is 100. The caller must seed min and max before calling.
        /// </summary>
        private void CalculateSamplingRates(double[] array, ref double min_sampling_rate, ref double max_sampling_rate)
        {
            double time_old = 0;
            bool is_equidistant = false;
            for (int j = 0; j < array.Length; j++)
            {
                double time_curr = array[j];
                if (j > 0)
                {
                    if ((time_curr - time_old > 0.0049))
                    {
                        double sampling_rate = 1 / (time_curr - time_old);
                        if (min_sampling_rate > sampling_rate)
                        {
                            min_sampling_rate = sampling_rate;
                        }
                        if (max_sampling_rate < sampling_rate)
                        {
                            max_sampling_rate = sampling_rate;
                        }
                    }
                    else
                    {
                        // The first gap of 0.0049 or less stops the scan and discards the rates
                        // found so far. Both results are then replaced by one average rate.
                        is_equidistant = true;
                        break;
                    }
                }
                time_old = time_curr;
            }

            if (is_equidistant)
            {
                double delta;
                // The average step is the whole span divided by the number of gaps. For example,
                // times 0, 0.001, 0.002, 0.003 give a step of 0.003 / 3 = 0.001, so both rates
                // become 1000.
                delta = (array[array.Length - 1] - array[0]) / (array.Length - 1);
                double rate;
                rate = 1 / delta;
                min_sampling_rate = rate;
                max_sampling_rate = rate;
            }

        }


        /// <summary>
        /// Keeps characters above code 31. Control characters before any kept text are skipped, and
        /// the first one after kept text ends the result. For example, "\tAB\0CD" gives "AB".
        /// </summary>
        private string RemoveControlCharacters(string s)
        {
            string outStr = "";
            string value = s;
            for (int i = 0; i < value.Length; i++)
            {
                char chr = value[i];
                if (chr > Convert.ToChar(31))
                {
                    outStr += chr.ToString();
                }
                else
                {
                    if (outStr.Length > 0)
                        break;
                }
            }
            return outStr;
        }

        #endregion


    }
}
