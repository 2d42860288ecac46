/*
 * Holds one session: a header text, start and end dates, and a list of PartClass parts filled from
 * one of several sources. Each loader replaces parti with a new list and creates parts of the
 * matching DataFileTypeEnum. It lets each part read its data, then marks it read, copies header
 * fields into it, calls FixChannelFields with the part index and a multi-part flag, and adds it.
 * The session dates go by ref into the ETL and CSV part loaders. For CSV, TDMS and MDF the end
 * date is then derived from the part's Duration. WriteToEBLFile and ReadEBLFromFile share one
 * binary layout, with each part handling its own record inside it.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace ElneTix
{
    public class SessionClass
    {

        string _IntestazioneSessione;
        public string FileName;
        public string IntestazioneSessione
        {
            get { return _IntestazioneSessione; }
            set { _IntestazioneSessione = value; }
        }
        string _DescrizioneSessione;
        public string DescrizioneSessione
        {
            get { return _DescrizioneSessione; }
            set { _DescrizioneSessione = value; }
        }
        /// <summary>
        /// Passed to parts as prBlockTextContentMiaSessione. Loaders set it to empty, except the
        /// MDF loader, which copies it from the part.
        /// </summary>
        public string prBlockTextContent;
        public DateTime dataInizioSessione;
        /// <summary>
        /// Passed by ref to the ETL and CSV part loaders, which may set it. Only LoadAllETLParts
        /// resets it to false, once, so all parts of an ETL session share it.
        /// </summary>
        bool wasCorrectedForNegativeTime;
        public DateTime dataFineSessione;



        /// <summary>
        /// Non-null from construction on; every loader replaces it with a fresh list rather than
        /// clearing it.
        /// </summary>
        public List<PartClass> parti;


        public SessionClass()
        {
            parti = new List<PartClass>();
        }

        /// <summary>
        /// Record layout: an Int32 byte count and the header bytes, then start and end as Int64
        /// from DateTime.ToBinary, an Int32 part count, and each part's record in list order. Code
        /// page 65001 is UTF-8. A null header makes GetBytes throw ArgumentNullException.
        /// </summary>
        public void WriteToEBLFile(System.Windows.Forms.Form ownerform, System.IO.BinaryWriter MyBinaryWriter)
        {
            System.Text.Encoding ANSIEncoding = System.Text.Encoding.GetEncoding(65001);

            byte[] binArray;

            binArray = ANSIEncoding.GetBytes(IntestazioneSessione);
            MyBinaryWriter.Write(binArray.Length);
            MyBinaryWriter.Write(binArray);

            MyBinaryWriter.Write(dataInizioSessione.ToBinary());
            MyBinaryWriter.Write(dataFineSessione.ToBinary());

            MyBinaryWriter.Write(parti.Count);

            for (int j = 0; j < parti.Count; j++)
            {
                parti[j].WriteToEBLFile(ownerform, MyBinaryWriter);
            }

        }

        /// <summary>
        /// Reads the layout of WriteToEBLFile, but decodes the header with the caller's
        /// fileEncoding and forwards versione to each part. The record stores no description or
        /// block text, so these become the header and an empty string.
        /// </summary>
        public bool ReadEBLFromFile(System.Windows.Forms.Form ownerform, System.IO.BinaryReader MyBinaryReader, int versione, System.Text.Encoding fileEncoding)
        {
            int arrayLength = MyBinaryReader.ReadInt32();
            byte[] buffer = MyBinaryReader.ReadBytes(arrayLength);
            IntestazioneSessione = fileEncoding.GetString(buffer);
            DescrizioneSessione = IntestazioneSessione;
            prBlockTextContent = "";
            dataInizioSessione = DateTime.FromBinary(MyBinaryReader.ReadInt64());
            dataFineSessione = DateTime.FromBinary(MyBinaryReader.ReadInt64());
            int LastCount = MyBinaryReader.ReadInt32();

            parti = new List<PartClass>();

            // Stops at the first part that fails. Earlier parts stay in parti, the method returns
            // false, and the reader is left inside the failed record.
            for (int j = 0; j < LastCount; j++)
            {
                PartClass lParte = new PartClass(CommonEnums.DataFileTypeEnum.EBL);

                bool lEsitoRead = lParte.ReadEBLFromFile(ownerform, MyBinaryReader, versione);
                if (lEsitoRead)
                {
                    lParte.dataHaveAlreadyBeenRead = true;
                    lParte.IntestazioneParte = IntestazioneSessione;
                    lParte.prBlockTextContentMiaSessione = "";
                    // The flag is true whenever the record holds more than one part. With
                    // LastCount 3 every part gets (j, true); with LastCount 1 the only part gets
                    // (0, false).
                    lParte.FixChannelFields(ownerform, j, (LastCount > 1));

                    parti.Add(lParte);
                }
                else
                {
                    return false;
                }

            }

            return true;
        }



     
        /// <summary>
        /// Builds a session with no source file: an empty header, both dates from DateTime.Now, and
        /// one untyped part read from channelTable. On failure parti stays empty.
        /// </summary>
        public bool ReadEmptyPartFromChannelTable(System.Windows.Forms.Form ownerform, System.Data.DataTable channelTable)
        {
            IntestazioneSessione = "";
            DescrizioneSessione = IntestazioneSessione;
            prBlockTextContent = "";
            dataInizioSessione = DateTime.Now;
            dataFineSessione = DateTime.Now;

            parti = new List<PartClass>();
            PartClass lParte = new PartClass(CommonEnums.DataFileTypeEnum.none);
            bool lEsitoRead = lParte.ReadEmptyPartFromChannelTable(ownerform, channelTable);
            if (lEsitoRead)
            {
                lParte.dataHaveAlreadyBeenRead = true;
                lParte.IntestazioneParte = IntestazioneSessione;
                lParte.prBlockTextContentMiaSessione = prBlockTextContent;
                lParte.FixChannelFields(ownerform, 0, false);

                parti.Add(lParte);
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Splits the text between the two positions into blocks, using a state machine in
        /// lSubStatus. State 0 waits for a Scaling: line and then End scaling:. State 1 skips the
        /// block's header lines. State 2 extends the block over data lines until a terminator, and
        /// state 3 marks a block just closed. Each block is loaded as one ETL part, from its
        /// Scaling: line up to the terminator.
        /// </summary>
        public bool LoadAllETLParts(System.Windows.Forms.Form ownerform, System.Windows.Forms.ProgressBar progressoParte, System.IO.StreamReader ETLStreamReader, long puntatoreInizioSessione, long puntatoreFineSessione, string intestazioneIN, ref DateTime datainiziosessioneINOUT, ref DateTime datafinesessioneINOUT, bool SoloDivisione)
        {
            IntestazioneSessione = intestazioneIN;
            DescrizioneSessione = IntestazioneSessione;
            prBlockTextContent = "";
            dataInizioSessione = datainiziosessioneINOUT;
            wasCorrectedForNegativeTime = false;
            dataFineSessione = datafinesessioneINOUT;

            // pointerStart and pointerStop bound the current block. superReadLine stores into
            // pointerBefore the position before the line it just read.
            long pointerStart = 0;
            long pointerStop = 0;
            string lstr;
            int eventCount = 0;
            bool ScalingActive = false;
            int lSubStatus = 0;
            // Counts data lines accepted in state 2 and is passed to LoadFromETL. It is reset to 0
            // only when a Scaling: line ends a block.
            int lOffsetTime = 0;

            long pointerBefore = 0;
            long pointerPrevious = 0;

            parti = new List<PartClass>();

            StreamReaderExtensions.SetPosition(ETLStreamReader, puntatoreInizioSessione);

            while (StreamReaderExtensions.GetPosition(ETLStreamReader) < puntatoreFineSessione)
            {
                pointerPrevious = pointerBefore;

                lstr = StreamStaticClass.superReadLine(ETLStreamReader, ref pointerBefore);

                // A blank line leaves state 1 unchanged, so the check waits for the first
                // non-blank line after End scaling:.
                if (lSubStatus == 1 && !String.IsNullOrEmpty(lstr.Trim()))//The internal part has a header we need to discard, so, jump the next lines !
                {
                    // CountChar gives separators plus one. For ";12;;5" that is 4 fields: "",
                    // "12", "", "5". Field 0 is not checked. If IsInt accepts "12" and "5", two
                    // more lines are skipped; any other checked value skips only one.
                    int lNumCh1 = CountChar(lstr, Convert.ToChar(";"));
                    string[] lentries1 = new string[lNumCh1];
                    SplitStrings(lstr, Convert.ToChar(";"), lNumCh1, ref lentries1);

                    bool lEsitoVerifica1 = true;
                    for (int lj = 1; lj <= lentries1.Length - 1; lj++)
                    {
                        if (!((LandaVik.StringModule.IsInt(lentries1[lj].Trim()) | string.IsNullOrEmpty(lentries1[lj].Trim()))))        /* la maggioranza dei parametri devono essere interi, a eccezione di Potenza Duty e li Hw Supporter mette sempre 0 se il valore e' non significativo, la riga inizia sempre per ; */
                        {
                            lEsitoVerifica1 = false;
                            break;
                        }
                    }

                    if (lEsitoVerifica1)
                    {
                        StreamStaticClass.superReadLine(ETLStreamReader, ref pointerBefore);
                        StreamStaticClass.superReadLine(ETLStreamReader, ref pointerBefore);
                        /* non leggo ... non mi servono, ma le leggo per incrementare il puntatore di n elementi */
                    }
                    else
                    {
                        StreamStaticClass.superReadLine(ETLStreamReader, ref pointerBefore);
                        /* non leggo ... non mi serve, ma la leggo per incrementare il puntatore di un elemento */
                    }

                    lSubStatus = 2;
                    // The first line after the skipped ones is handled by the state 2 block below
                    // in this same iteration.
                    lstr = StreamStaticClass.superReadLine(ETLStreamReader, ref pointerBefore);
                }


                if (lSubStatus == 2)
                {
                    // A block also ends on a blank line, or on a line that starts exactly at the
                    // session end. Here Scaling: is matched case-sensitively. In every case the
                    // stop is the position before the terminating line.
                    if (String.IsNullOrEmpty(lstr.Trim()) | lstr.StartsWith("Scaling:") | pointerBefore == puntatoreFineSessione)
                    {
                        if (lstr.ToUpper().StartsWith("Scaling:".ToUpper()))
                        {
                            // When a "Scaling:" line ends the block, the stop is the start of the
                            // Scaling line, so the last data row stays in the block.
                            pointerStop = pointerBefore;
                        }
                        else
                        {
                            pointerStop = pointerBefore;
                        }

                        /* Finito di leggere l'array , ne trovo uno di Min Max e o è l'utilmo utile oppure è un array inutile */
                        lSubStatus = 3;
                        // With SoloDivisione true no part is created, so block bounds are tracked
                        // but parti stays empty.
                        if (!SoloDivisione)
                        {
                            PartClass lPart = new PartClass(CommonEnums.DataFileTypeEnum.ETL);

                            int tickInit = Environment.TickCount;

                            if ((pointerStop - pointerStart) > 500000) /* first part time wast about 1111ms (on a i7), so, for speed sake show it only if "long" */
                            {
                                progressoParte.Visible = true;
                            }

                            // LoadFromETL gets the block bounds and lOffsetTime, and may update
                            // the negative-time flag and both session dates through ref. A part
                            // that fails to load is dropped and the scan goes on.
                            bool esito = lPart.LoadFromETL(ownerform, ETLStreamReader, pointerStart, pointerStop, lOffsetTime, intestazioneIN, ref wasCorrectedForNegativeTime, ref dataInizioSessione, ref dataFineSessione, progressoParte);

                            if (esito)
                            {
                                lPart.dataHaveAlreadyBeenRead = true;
                                // parti.Count before Add is this part's index among loaded parts,
                                // so a failed block leaves no gap in the indexes.
                                lPart.FixChannelFields(ownerform, parti.Count, true);
                                parti.Add(lPart);
                            }
                            progressoParte.Visible = false;
                        }

                        eventCount = eventCount + 1;
                        pointerStart = 0;
                        pointerStop = 0;
                        lSubStatus = 0;
                        // The Scaling: line that closed a block opens the next one at once, since
                        // state 0 will not see this line again.
                        if (lstr.ToUpper().StartsWith("Scaling:".ToUpper()))
                        {
                            ScalingActive = true;
                            pointerStart = pointerBefore;
                            lOffsetTime = 0;
                        }
                    }
                    else
                    {
                        // Each data line moves the stop to its own start, so the stop trails one
                        // line behind until the terminator sets it past the last data line.
                        lOffsetTime = lOffsetTime + 1;
                        pointerStop = pointerBefore;
                    }
                }
                else
                {
                    /* ricerca ini loop */
                    if (lstr.ToUpper().StartsWith("Scaling:".ToUpper()))
                    {
                        ScalingActive = true;
                        pointerStart = pointerBefore;
                    }
                    /* ricerca fine loop */
                    if (ScalingActive && lstr.ToUpper().StartsWith("End scaling:".ToUpper()))
                    {
                        lSubStatus = 1;
                        ScalingActive = false;
                    }
                }

            }/* end while */


            #region once the file was ended, saving the last chunk read (in the case in which on the list has not been saved for whathever disfunction)

            // Data lines still open at the session end become a last block. A block starting at
            // position 1000, with no terminator before an end at 5000, is loaded from 1000 to
            // 5000.
            if (lSubStatus == 2)
            {
                pointerStop = puntatoreFineSessione;
                if (!SoloDivisione)
                {
                    PartClass lPart = new PartClass(CommonEnums.DataFileTypeEnum.ETL);

                    int tickInit = Environment.TickCount;

                    if ((pointerStop - pointerStart) > 500000) /* first part time wast about 1111ms (on a i7), so, for speed sake show it only if "long" */
                    {
                        progressoParte.Visible = true;
                    }

                    bool esito = lPart.LoadFromETL(ownerform, ETLStreamReader, pointerStart, pointerStop, lOffsetTime, intestazioneIN, ref wasCorrectedForNegativeTime, ref dataInizioSessione, ref dataFineSessione, progressoParte);

                    if (esito)
                    {
                        lPart.dataHaveAlreadyBeenRead = true;
                        lPart.FixChannelFields(ownerform, parti.Count, true);
                        parti.Add(lPart);
                    }
                    progressoParte.Visible = false;

                    lSubStatus = 3;
                }
            }

            #endregion

            // The result is true in every case; failed blocks only leave fewer parts.
            bool lEsito = true;

            // The session dates, as updated by LoadFromETL through ref, are passed back to the
            // caller through the INOUT arguments.
            datainiziosessioneINOUT = dataInizioSessione;
            datafinesessioneINOUT = dataFineSessione;

            return lEsito;
        }


        /// <summary>
        /// Loads a whole CSV file as one part. Separator detection must return a non-zero character
        /// and result code. The encoding falls back to Encoding.Default, and FileShare.ReadWrite
        /// lets a file that another process has open for writing still be read.
        /// </summary>
        public bool SessionLevelLoadCSVPart(System.Windows.Forms.Form ownerform, System.Windows.Forms.ProgressBar progressoParte, string nomeFileCSV)
        {
            parti = new List<PartClass>();
            PartClass lParte = new PartClass(CommonEnums.DataFileTypeEnum.CSV);

            int lEsitoCSVSeparator = 0;
            char lCSVSeparator = CsvSeperatorDetector.DetectSeparator(nomeFileCSV, ref lEsitoCSVSeparator);
            if (lCSVSeparator == (char)0)
            {
                return false;
            }
            if (lEsitoCSVSeparator == 0)
            {
                return false;
            }

            var fileName = nomeFileCSV;
            System.Text.Encoding enc = TorriRix.TextFileEncodingDetector.DetectTextFileEncoding(fileName);
            if (enc == null) enc = System.Text.Encoding.Default;

            System.IO.FileStream fStream;
            System.IO.StreamReader tfReader;

            try
            {
                fStream = new System.IO.FileStream( nomeFileCSV, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite);
                // false turns off byte order mark detection, so the encoding chosen above is used
                // as is.
                tfReader = new System.IO.StreamReader((System.IO.Stream)fStream, enc, false, 8192);
            }
            catch
            {
                return false;
            }

            progressoParte.Visible = true;

            // LoadFromCSV may change the start date through ref; the end date is recomputed below
            // from Duration.
            bool lEsito11 = lParte.LoadFromCSV(ownerform, tfReader, enc, lCSVSeparator, lEsitoCSVSeparator, ref wasCorrectedForNegativeTime, ref dataInizioSessione, ref dataFineSessione, progressoParte);

            progressoParte.Visible = false;
            // Closed before the result is checked, so the file is released whether loading
            // succeeded or not.
            tfReader.Close();
            tfReader = null;
            fStream.Close();
            fStream = null;

            if (lEsito11)
            {
                try
                {
                    // The formula treats Duration as seconds: 2.5 gives 2.5 × 10000 × 1000 =
                    // 25,000,000 ticks, so the end is 2.5 s after the start. An out-of-range
                    // result throws and is caught below, returning false.
                    DateTime lDataInizioPres = new DateTime(Convert.ToInt64(lParte.Duration * TimeSpan.TicksPerMillisecond * 1000d + dataInizioSessione.Ticks));
                    dataFineSessione = lDataInizioPres;


                    IntestazioneSessione = "";
                    DescrizioneSessione = IntestazioneSessione;
                    prBlockTextContent = "";

                    lParte.dataHaveAlreadyBeenRead = true;
                    lParte.IntestazioneParte = IntestazioneSessione;
                    lParte.prBlockTextContentMiaSessione = prBlockTextContent;
                    lParte.DataInizioParte = dataInizioSessione;
                    lParte.DataFineParte = dataFineSessione;
                    // parti was just replaced, so the index is 0 and the multi-part flag is false.
                    lParte.FixChannelFields(ownerform, parti.Count, false);

                    parti.Add(lParte);
                }
                catch (Exception e2)
                {
                    GallaNor.CommonModuleAC.SuperDebugPrint(e2.Message);
                    return false;
                }

                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Loads a TDMS file as one part, with errorCode and errorString from LoadFromTDMS. The
        /// start date comes from the part, the end is derived from Duration as in the CSV loader,
        /// and the header is the part's.
        /// </summary>
        public bool SessionLevelLoadTDMSPart(System.Windows.Forms.Form ownerform, bool interactionflag, string nomefileTDMS, int maxSegmentCount, out int errorCode, out string errorString)
        {
            bool lEsito;
            errorCode = 0;
            errorString = "";
            
            parti = new List<PartClass>();
            PartClass lParte = new PartClass(CommonEnums.DataFileTypeEnum.TDMS);

            DateTime lDataInizioLetta;

            bool lEsito11 = lParte.LoadFromTDMS(ownerform, interactionflag, nomefileTDMS, maxSegmentCount, out lDataInizioLetta, out errorCode, out errorString);

            if (lEsito11)
            {
                try
                {
                    try
                    {
                        dataInizioSessione = lDataInizioLetta;
                    }
                    catch
                    {
                    }


                    DateTime lDataInizioPres = new DateTime(Convert.ToInt64(lParte.Duration * TimeSpan.TicksPerMillisecond * 1000d + dataInizioSessione.Ticks));
                    dataFineSessione = lDataInizioPres;


                    IntestazioneSessione = lParte.IntestazioneParte;
                    DescrizioneSessione = IntestazioneSessione;

                    lParte.dataHaveAlreadyBeenRead = true;
                    lParte.IntestazioneParte = IntestazioneSessione;
                    lParte.DataInizioParte = dataInizioSessione;
                    lParte.DataFineParte = dataFineSessione;
                    lParte.FixChannelFields(ownerform, parti.Count, false);

                    parti.Add(lParte);
                }
                catch (Exception e)
                {
                    GallaNor.CommonModuleAC.SuperDebugPrint(e.Message);
                    return false;
                }

                lEsito = true;
            }
            else
            {
                return false;
            }

            return lEsito;
        }

        /// <summary>
        /// Loads an MDF file as one part. With readData false only the structure is read, and
        /// dataHaveAlreadyBeenRead is set to that same value.
        /// </summary>
        public bool SessionLevelLoadMDFPart(System.Windows.Forms.Form ownerform, bool interactionflag, string nomefilemdf, bool readData, List<int> selectedChannelTableIndexes)
        {
            parti = new List<PartClass>();
            PartClass lParte = new PartClass(CommonEnums.DataFileTypeEnum.MDF);

            bool EsitoLoad = lParte.LoadFromMDF(ownerform, interactionflag, nomefilemdf, readData, selectedChannelTableIndexes, false);

            if (EsitoLoad)
            {
                try
                {
                    // Takes year, month and day from characters 6-9, 3-4 and 0-1 of datev, and
                    // hour, minute and second from 0-1, 3-4 and 6-7 of timev. On any parse error
                    // dataInizioSessione keeps its value, DateTime.MinValue for a new session.
                    try
                    {
                        // format is "dd/MM/yyyy" and "HH:mm:ss"
                        dataInizioSessione = new DateTime(Convert.ToInt32(lParte.MDFInfoParte.datev.Substring(6, 4)), Convert.ToInt32(lParte.MDFInfoParte.datev.Substring(3, 2)), Convert.ToInt32(lParte.MDFInfoParte.datev.Substring(0, 2)), Convert.ToInt32(lParte.MDFInfoParte.timev.Substring(0, 2)), Convert.ToInt32(lParte.MDFInfoParte.timev.Substring(3, 2)), Convert.ToInt32(lParte.MDFInfoParte.timev.Substring(6, 2)));
                    }
                    catch
                    {
                    }

                    // If the Duration-based end below throws, the session keeps zero length.
                    dataFineSessione = dataInizioSessione;
                    try
                    {
                        DateTime lDataInizioPres = new DateTime(Convert.ToInt64(lParte.Duration * TimeSpan.TicksPerMillisecond * 1000d + dataInizioSessione.Ticks));
                        dataFineSessione = lDataInizioPres;
                    }
                    catch
                    {
                    }


                    IntestazioneSessione = lParte.IntestazioneParte;
                    // Only this loader takes the block text from the part.
                    prBlockTextContent = lParte.prBlockTextContentMiaSessione;
                    DescrizioneSessione = IntestazioneSessione;

                    lParte.dataHaveAlreadyBeenRead = readData;
                    lParte.MDFInfoParteIsFilled = true;
                    lParte.IntestazioneParte = IntestazioneSessione;
                    lParte.DataInizioParte = dataInizioSessione;
                    lParte.DataFineParte = dataFineSessione;
                    lParte.FixChannelFields(ownerform, parti.Count, false);

                    parti.Add(lParte);
                }
                catch (Exception e)
                {
                    GallaNor.CommonModuleAC.SuperDebugPrint(e.Message);
                    return false;
                }

                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the occurrences of InputChar plus one: "a;b;c" gives 3, and a string without it,
        /// or an empty one, gives 1.
        /// </summary>
        int CountChar(string InputString, Char InputChar)
        {
            int lret = 1;
            int lpos = 0;
            while (true)
            {
                lpos = InputString.IndexOf(InputChar, lpos);
                if (lpos == -1)
                {
                    break;
                }
                else
                {
                    lpos = lpos + 1;
                    lret = lret + 1;
                }
            }

            return lret;
        }

        /// <summary>
        /// Appends the separator so the last field is terminated too, then writes trimmed fields in
        /// order, stopping after NumberOfItems. With the count from CountChar the array fills
        /// exactly: "a; b" becomes "a; b;" and yields "a" and "b".
        /// </summary>
        void SplitStrings(string InputString, Char InputChar, int NumberOfItems, ref string[] OutString)
        {

            InputString = InputString + InputChar;

            int currentIndex = -1;
            int previousPos = 0;
            int items = NumberOfItems - 1;

            int lLength = InputString.Length;
            for (int i = 0; i < lLength; i++)
            {
                if (InputString[i] == InputChar)
                {
                    currentIndex = currentIndex + 1;
                    OutString[currentIndex] = InputString.Substring(previousPos, i - previousPos).Trim(); /* added .Trim() because the server adds a useless whitespace */
                    previousPos = i + 1;
                    if (currentIndex == items)
                        break;
                }
            }

        }


    }
}
