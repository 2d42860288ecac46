using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using GallaNor;
using LandaVik;
using TorriRix;

namespace ElneTix
{

    /// <summary>
    /// Row i of Channels describes the channel whose samples are CoordinatePuntiCanale[i] and whose
    /// times are CanaleTempi[i]. Every loader rebuilds all three together so the indexes stay
    /// aligned, and any code that adds or removes a channel must do the same in all three.
    /// </summary>
    public class PartClass : ICloneable
    {

        /// <summary>
        /// Set only by the constructor and exposed read-only through DataFileType.
        /// </summary>
        private CommonEnums.DataFileTypeEnum m_DataFileType;
        /// <summary>
        /// Read from the AutomaticallyDeleteDuplicateChannels setting, true when no settings object
        /// exists; when true, FixChannelFields merges same-named channels with identical
        /// coefficients without asking the user.
        /// </summary>
        private bool m_ConcatenaDuplicatedChannels;
        /// <summary>
        /// Read from the AskTheUserWhetherToShowDuplicateChannels setting, false when no settings
        /// object exists; ShowDuplicatedChannelsReport returns at once while it is false.
        /// </summary>
        private bool m_ShowDuplicatedChannels;

        /// <summary>
        /// One row per channel. InitPart creates the full schema, and the EBL readers and
        /// FixChannelFields add columns that an older or foreign table lacks, so code reading a
        /// column must run after one of them.
        /// </summary>
        public DataTable Channels;
        /// <summary>
        /// Time axis per channel, same index as the Channels rows. The text loaders give every
        /// channel the same times, and ReadEBLFromFile clones the times of an earlier channel into
        /// each channel saved without its own.
        /// </summary>
        public MemoryBasedChannel[] CanaleTempi;
        /// <summary>
        /// Sample values per channel. The EBL writer converts them back through the row's
        /// ScaleConverter before storing them, and the reader converts stored values forward again.
        /// </summary>
        public MemoryBasedChannel[] CoordinatePuntiCanale;
        public bool dataHaveAlreadyBeenRead = true;

        /// <summary>
        /// Filled by TDMSClass.Read through LoadFromTDMS; InitPart replaces both dictionaries with
        /// empty ones.
        /// </summary>
        public Dictionary<String, object> mainProperties;
        public Dictionary<String, object> groupProperties;

        /// <summary>
        /// Backing field of DataInizioParte. The text loaders set it from the first time stamp, and
        /// ReadEmptyPartFromChannelTable sets it from the system clock.
        /// </summary>
        private DateTime m_dataInizioParte;

        /// <summary>
        /// Minutes from UTC. InitPart sets 0, and ReadEmptyPartFromChannelTable sets the local
        /// offset at the time of the call.
        /// </summary>
        public int UTCTimeOffsetInMinutes;

        /// <summary>
        /// Time of the last accepted sample in the ETL and CSV loaders, returned to the caller as
        /// the session end. The EBL writer saves it and the reader restores it.
        /// </summary>
        public DateTime DataFineParte;

        /// <summary>
        /// Seconds from the first to the last time stamp when a text part has a time column. It is
        /// 0 without one, 1 for an empty placeholder part, and whatever the TDMS or MDF reader
        /// returns through ref.
        /// </summary>
        public double Duration;
        /// <summary>
        /// Reset to 0 by InitPart; the text loaders store their rates per channel in the
        /// AverageSamplingRate, MinimumSamplingRate and MaximumSamplingRate columns instead.
        /// </summary>
        public double AverageSamplingRate;

        /// <summary>
        /// Backing field of IntestazioneParte. LoadFromETL sets it to the session header it is
        /// given, and the TDMS and MDF readers write it through ref.
        /// </summary>
        private string m_intestazioneParte;

        /// <summary>
        /// Cleared by InitPart and by each loader; only the two MDF reader calls write content into
        /// it, through ref.
        /// </summary>
        public string prBlockTextContentMiaSessione;

        /// <summary>
        /// Set false by the ETL and CSV loaders when no time column exists and the times are plain
        /// row indexes; InitPart sets it back to true.
        /// </summary>
        public bool timeFlag = true;

        /// <summary>
        /// Trigger times, resized to the number found. The array is empty after InitPart and for
        /// placeholder parts, and it is filled from MDF trigger events or from the optional trigger
        /// block of an EBL stream.
        /// </summary>
        public double[] TriggerTime;

        /// <summary>
        /// Filled through ref by either MDF reader call in LoadFromMDF; InitPart only resets the
        /// companion flag below.
        /// </summary>
        public CommonStructures.fileInfo MDFInfoParte;
        public bool MDFInfoParteIsFilled = false;

        /// <summary>
        /// Backing field of InitialOffsetInSeconds; LoadFromTDMS resets it to 0 before reading.
        /// </summary>
        private double m_InitialOffsetInSeconds;

        /// <summary>
        /// Writes this part in the exact order ReadEBLFromFile reads it. The sequence is: a
        /// length-prefixed serialized Channels table; the channel count; per channel the enabled
        /// flag, value count, a time block (all doubles for channel 0, a false flag and an int 0
        /// for the others), the sample byte count and the samples at their stored width; and
        /// finally the start, end and Duration. When a channel's values cannot be obtained it shows
        /// a message and returns false, leaving the stream part-written.
        /// </summary>
        internal bool WriteToEBLFile(System.Windows.Forms.Form ownerform, BinaryWriter tdmbwobj)
        {
            // Only receives the flag that the ScaleConverter calls set through ref. The method's
            // own result comes from the early returns and the final true.
            bool output = false;

            // Scrivo i CoordinatePuntiCanale
            MemoryStream msTemp = new MemoryStream();
            // The table is serialized to memory first so that its byte length is known and written
            // ahead of it. The reader takes exactly that many bytes and ends up positioned at the
            // channel count.
            BinaryFormatter formatta2 = new BinaryFormatter();
            formatta2.Serialize(msTemp, Channels);
            byte[] msBuf = new byte[System.Convert.ToInt32(msTemp.Length)];
            msTemp.Seek(0L, SeekOrigin.Begin);
            msTemp.Read(msBuf, 0, System.Convert.ToInt32(msTemp.Length));
            msTemp.Close();
            tdmbwobj.Write(msBuf.Length);
            tdmbwobj.Write(msBuf);

            // The count comes from the values array, but the loop indexes CanaleTempi and
            // Channels.Rows with the same index, so both must have at least this many entries.
            tdmbwobj.Write(CoordinatePuntiCanale.Length);
            for (int etlch = 0; etlch <= CoordinatePuntiCanale.Length - 1; etlch++)
            {
                tdmbwobj.Write(CoordinatePuntiCanale[etlch].GetEnabled());
                // The count is taken from the time channel's length and is used both for this
                // channel's times and for its samples, so both arrays are expected to be the same
                // length.
                int numvalues = CanaleTempi[etlch].GetArrayLength();
                tdmbwobj.Write(numvalues);
                // salvo o meno i canali tempi
                bool savetimes;
                // Only channel 0 stores its time axis. Every other channel stores false and an int
                // 0, which ReadEBLFromFile takes as the index of the channel whose times to clone,
                // so all channels come back with channel 0's times.
                if (etlch == 0)
                {
                    savetimes = true;
                    tdmbwobj.Write(savetimes);
                    double[] values = new double[0];
                    // When GetValues returns false the method shows message 63 and returns false,
                    // with the header and earlier channels already in the stream.
                    if (!(CanaleTempi[etlch].GetValues(ref values)))
                    {
                        string[] etlMsg510 = new string[0];
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg510);
                        return false;
                    }
                    // Byte count of the time block at 8 bytes per double, e.g. 1000 times give
                    // 8000. The reader reads this int but then reads the doubles by value count.
                    int valuesLength = 8 * CanaleTempi[etlch].GetArrayLength();
                    tdmbwobj.Write(valuesLength);
                    for (int etlcelem = 0; etlcelem <= CanaleTempi[etlch].GetArrayLength() - 1; etlcelem++)
                    {
                        double dbl = values[etlcelem];
                        tdmbwobj.Write(dbl);
                    }
                }
                else
                {
                    savetimes = false;
                    tdmbwobj.Write(savetimes);
                    int valuesLength = 0;
                    tdmbwobj.Write(valuesLength);
                }
                // The six coefficients build the same converter the reader builds. Here the G3 and
                // O3 columns must exist, while the reader falls back to 1 and 0 when they are
                // absent.
                double g1 = System.Convert.ToDouble(Channels.Rows[etlch]["G1"]);
                double o1 = System.Convert.ToDouble(Channels.Rows[etlch]["O1"]);
                double g2 = System.Convert.ToDouble(Channels.Rows[etlch]["G2"]);
                double o2 = System.Convert.ToDouble(Channels.Rows[etlch]["O2"]);
                double g3 = System.Convert.ToDouble(Channels.Rows[etlch]["G3"]);
                double o3 = System.Convert.ToDouble(Channels.Rows[etlch]["O3"]);
                ScaleConverter ScCon = new GallaNor.ScaleConverter(g1, o1, g2, o2, g3, o3);
                // Size is the stored width in bytes per sample and selects the write branch below;
                // Signed is passed to the integer conversion.
                int etlcSize = System.Convert.ToInt32(Channels.Rows[etlch]["Size"]);
                bool etlcSigned = System.Convert.ToBoolean(Channels.Rows[etlch]["Signed"]);
                // A table without an IsFloat column is written as integer samples.
                bool etlcIsFloat = false;
                if (Channels.Columns.Contains("IsFloat"))
                {
                    etlcIsFloat = System.Convert.ToBoolean(Channels.Rows[etlch]["IsFloat"]);
                }

                // Byte count of the sample block, e.g. Size 2 with 500 values gives 1000.
                int valuesLength1 = etlcSize * numvalues;
                tdmbwobj.Write(valuesLength1);

                double[] values1 = new double[0];
                if (!(CoordinatePuntiCanale[etlch].GetValues(ref values1)))
                {
                    string[] etlMsg587 = new string[0];
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg587);
                    return false;
                }
                for (int etlcelem = 0; etlcelem <= numvalues - 1; etlcelem++)
                {
                    double dbl = values1[etlcelem];
                    // Float channels: the converter turns each scaled value back into its original
                    // unit, and the result is written as a 4-byte single or an 8-byte double. If
                    // the conversion or write throws, the exception is swallowed and no bytes are
                    // written for that sample. A float channel with any size other than 4 or 8
                    // writes nothing.
                    if (etlcIsFloat)
                    {
                        switch (etlcSize)
                        {
                            case 4:
                                {
                                    try
                                    {
                                        dbl = ScCon.IngToIng_Scaled_to_Orig_X_Single(System.Convert.ToSingle(dbl), ref output);
                                        tdmbwobj.Write(System.Convert.ToSingle(dbl));
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }
                            case 8:
                                {
                                    try
                                    {
                                        dbl = ScCon.IngToIng_Scaled_to_Orig_X_Double(System.Convert.ToDouble(dbl), ref output);
                                        tdmbwobj.Write(System.Convert.ToDouble(dbl));
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }
                        }
                    }
                    else
                    {
                        // Integer channels: Ingtobin_X maps the value to an unsigned raw pattern
                        // for the width and sign, and the switch writes it as a 1, 2 or 4-byte
                        // unsigned number. System.Convert throws OverflowException when the
                        // pattern exceeds the width; that is swallowed and nothing is written for
                        // the sample, the same as for any other width.
                        ulong bin = ScCon.Ingtobin_X(dbl, etlcSize, etlcSigned, ref output);
                        switch (etlcSize)
                        {
                            case 1:
                                {
                                    try
                                    {
                                        tdmbwobj.Write(System.Convert.ToByte(bin));
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }

                            case 2:
                                {
                                    try
                                    {
                                        tdmbwobj.Write(System.Convert.ToUInt16(bin));
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }

                            case 4:
                                {
                                    try
                                    {
                                        tdmbwobj.Write(System.Convert.ToUInt32(bin));
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }
                        }
                    }
                }
            }
            // ToBinary keeps the DateTime Kind, so FromBinary in the reader restores the same
            // value and Kind.
            tdmbwobj.Write(DataInizioParte.ToBinary());
            tdmbwobj.Write(DataFineParte.ToBinary());
            tdmbwobj.Write(Duration);
            return true;
        }

        /// <summary>
        /// Builds a placeholder part from a channel table. It copies the table, adds the columns it
        /// lacks and renames MARKER names, then gives each channel two samples of 0 at times 0 s
        /// and 1 s. The start is the current clock time and Duration is 1. Returns false after
        /// message 63 when a channel array cannot be sized.
        /// </summary>
        internal bool ReadEmptyPartFromChannelTable(System.Windows.Forms.Form ownerform, DataTable tableChannels)
        {
            bool output = true;

            // Copy leaves the caller's table unchanged; every column added below goes to the
            // part's own table.
            Channels = tableChannels.Copy();
            // Each absent column is added with a default so that later code can read it from any
            // row; adding a column with a DefaultValue fills the rows that already exist.
            if (!Channels.Columns.Contains("GUID"))
            {
                DataColumn newCol = new DataColumn()
                {
                    ColumnName = "GUID",
                    DataType = typeof(System.String),
                    DefaultValue = ""
                };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("LinePenWidth"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "LinePenWidth", DataType = typeof(System.Int32), DefaultValue = 1 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("LineType"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "LineType", DataType = typeof(System.Int32), DefaultValue = 0 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("Formula"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "Formula", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("Segment"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "Segment", DataType = typeof(System.Int32), DefaultValue = 0 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("DisplayName"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "DisplayName", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("DeviceName"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "DeviceName", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("IDSymbolBase64"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "IDSymbolBase64", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            // Both the display name and the internal name go through DisambiguazioneMarker, so an
            // exact MARKER in either becomes MARKER@ELVENO.
            for (int etlri = 0; etlri <= Channels.Rows.Count - 1; etlri++)
            {
                string dsply = System.Convert.ToString(Channels.Rows[etlri]["DisplayName"]);
                Channels.Rows[etlri]["DisplayName"] = DisambiguazioneMarker(dsply);
                string channame = System.Convert.ToString(Channels.Rows[etlri]["Name"]);
                Channels.Rows[etlri]["Name"] = DisambiguazioneMarker(channame);
            }
            int ChanCount = Channels.Rows.Count;
            CoordinatePuntiCanale = new MemoryBasedChannel[ChanCount];
            CanaleTempi = new MemoryBasedChannel[ChanCount];

            List<string> lstAzzNomiUguali = new List<string>();
            for (int etli = 0; etli <= ChanCount - 1; etli++)
            {
                bool enab = true;
                // Two slots make the smallest drawable line: values 0 and 0 at times 0 and 1.
                Int32 defInitialArrayLength = 2;
                CoordinatePuntiCanale[etli] = new MemoryBasedChannel(defInitialArrayLength);
                double[] DMValori = new double[0];
                // ResizeArray must hand back through ref an array with at least two slots, since
                // the code writes indexes 0 and 1 before passing the array to SetValues.
                if (!(CoordinatePuntiCanale[etli].ResizeArray(ref DMValori)))
                {
                    string[] etlMsg719 = new string[0];
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg719);
                    return false;
                }
                DMValori[0] = 0d;
                DMValori[1] = 0d;
                CoordinatePuntiCanale[etli].SetValues(DMValori);
                CoordinatePuntiCanale[etli].SetEnabled(enab);

                CanaleTempi[etli] = new MemoryBasedChannel(defInitialArrayLength);
                double[] DMTempi = new double[0];
                if (!(CanaleTempi[etli].ResizeArray(ref DMTempi)))
                {
                    string[] etlMsg732 = new string[0];
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg732);
                    return false;
                }
                DMTempi[0] = 0d;
                DMTempi[1] = 1d;
                CanaleTempi[etli].SetValues(DMTempi);
                CanaleTempi[etli].SetEnabled(enab);
            }
            if (lstAzzNomiUguali.Count > 0)
            {
                string[] etl127 = lstAzzNomiUguali.ToArray();
                string etlAZS = string.Join("\n", etl127);
                string[] etlMsg739 = new string[] { etlAZS };
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 65, etlMsg739);
            }

            // If NON SAPPIAMO il data e ora -> le dò io (data e ora attuali) !!!
            m_dataInizioParte = System.DateTime.Now;

            // 2023-03-16
            TimeSpan tsOffset = TimeZoneInfo.Local.GetUtcOffset(DateTime.UtcNow);
            // Offset of the local zone at the current instant in whole minutes, e.g. a 7200-second
            // offset gives 120; the short cast drops any fraction toward zero.
            UTCTimeOffsetInMinutes = (short)(tsOffset.TotalSeconds / 60.0);

            // The end is one second after the start, matching the 0 to 1 s time axis and Duration
            // 1.
            DataFineParte = m_dataInizioParte.AddSeconds(double.Parse("1"));
            Duration = 1.0d;

            // Resizing to 0 leaves an empty trigger array, creating one if the field was null.
            System.Array.Resize<double>(ref TriggerTime, 0);

            return output;
        }

        /// <summary>
        /// The channel table as WriteToEBLFile writes it holds a DataTable and its remoting Version
        /// only; any other type in the bytes is refused, not built.
        /// </summary>
        private sealed class ChannelTableBinder : System.Runtime.Serialization.SerializationBinder
        {
            /// <summary>
            /// Matches on the full type name only and ignores assemblyName. Any other name throws
            /// SerializationException carrying that name; ReadEBLFromFile does not catch it, so the
            /// read ends with that exception.
            /// </summary>
            public override Type BindToType(string assemblyName, string typeName)
            {
                if (typeName == typeof(DataTable).FullName) return typeof(DataTable);
                if (typeName == typeof(Version).FullName) return typeof(Version);
                throw new System.Runtime.Serialization.SerializationException(typeName);
            }
        }

        /// <summary>
        /// Reads one part in the order WriteToEBLFile writes it and rebuilds Channels,
        /// CoordinatePuntiCanale and CanaleTempi, converting each stored sample through the row's
        /// coefficients. version only decides whether the optional trigger block at the end is
        /// read. Returns false after a message when an array cannot be sized or when a channel
        /// refers to times before any time block has been read.
        /// </summary>
        internal bool ReadEBLFromFile(System.Windows.Forms.Form ownerform, BinaryReader tdmbr, int version)
        {
            bool output = true;
            // Carico i CoordinatePuntiCanale
            int Lunghmatrice = tdmbr.ReadInt32();
            // Exactly the prefixed number of bytes is taken, so the stream is left at the channel
            // count that follows the table.
            MemoryStream msTemp = new MemoryStream(tdmbr.ReadBytes(Lunghmatrice));
            BinaryFormatter formatta2 = new BinaryFormatter() { Binder = new ChannelTableBinder() };
            msTemp.Seek(0L, SeekOrigin.Begin);
            Channels = (DataTable)formatta2.Deserialize(msTemp);
            msTemp.Close();
            // These are the same columns that ReadEmptyPartFromChannelTable adds, so a saved table
            // without them still loads, with defaults in every row.
            if (!Channels.Columns.Contains("GUID"))
            {
                DataColumn newCol = new DataColumn()
                {
                    ColumnName = "GUID",
                    DataType = typeof(System.String),
                    DefaultValue = ""
                };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("LinePenWidth"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "LinePenWidth", DataType = typeof(System.Int32), DefaultValue = 1 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("LineType"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "LineType", DataType = typeof(System.Int32), DefaultValue = 0 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("Formula"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "Formula", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("Segment"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "Segment", DataType = typeof(System.Int32), DefaultValue = 0 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("DisplayName"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "DisplayName", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("DeviceName"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "DeviceName", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("IDSymbolBase64"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "IDSymbolBase64", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            for (int etlri = 0; etlri <= Channels.Rows.Count - 1; etlri++)
            {
                string dsply = System.Convert.ToString(Channels.Rows[etlri]["DisplayName"]);
                Channels.Rows[etlri]["DisplayName"] = DisambiguazioneMarker(dsply);
                string channame = System.Convert.ToString(Channels.Rows[etlri]["Name"]);
                Channels.Rows[etlri]["Name"] = DisambiguazioneMarker(channame);
            }

            // The channel count comes from the stream, but the loop reads Channels.Rows by the
            // same index, so the deserialized table must have at least this many rows.
            int numchans = tdmbr.ReadInt32();
            CoordinatePuntiCanale = new MemoryBasedChannel[numchans];
            CanaleTempi = new MemoryBasedChannel[numchans];

            MemoryBasedChannel TempCoordinate = null;
            List<string> lstAzzNomiUguali = new List<string>();

            for (int etlch = 0; etlch <= numchans - 1; etlch++)
            {
                // The enabled flag and the value count open each channel record; the count sizes
                // both the sample and the time channel.
                bool enab = tdmbr.ReadBoolean();
                int etlcNumvalues = tdmbr.ReadInt32();
                // values is the buffer that the sample loops below fill and that SetValues stores
                // at the end of the iteration.
                CoordinatePuntiCanale[etlch] = new MemoryBasedChannel(etlcNumvalues);
                double[] values = new double[0];
                if (!(CoordinatePuntiCanale[etlch].ResizeArray(ref values)))
                {
                    string[] etlMsg850 = new string[0];
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg850);
                    return false;
                }
                CoordinatePuntiCanale[etlch].SetEnabled(enab);

                CanaleTempi[etlch] = new MemoryBasedChannel(etlcNumvalues);
                bool savetimes = tdmbr.ReadBoolean();
                // A time block is present: its byte-count int is read into Lunghmatrice and the
                // doubles are then read by value count, e.g. 1000 values read 1000 doubles.
                if (savetimes)
                {
                    Lunghmatrice = tdmbr.ReadInt32();
                    TempCoordinate = new MemoryBasedChannel(etlcNumvalues);
                    double[] valuesTc = new double[0];
                    if (!(TempCoordinate.ResizeArray(ref valuesTc)))
                    {
                        string[] etlMsg865 = new string[0];
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg865);
                        return false;
                    }
                    for (int etlcelem = 0; etlcelem <= etlcNumvalues - 1; etlcelem++)
                    {
                        double dbl = tdmbr.ReadDouble();
                        valuesTc[etlcelem] = dbl;
                    }
                    TempCoordinate.SetValues(valuesTc);

                    // TempCoordinate was just created, so this branch always clones; the clone
                    // gives the channel its own copy of the times.
                    if (TempCoordinate != null)
                        CanaleTempi[etlch] = (MemoryBasedChannel)TempCoordinate.Clone();
                    else
                    {
                        string[] etlMsg874 = new string[0];
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 64, etlMsg874);
                        output = false;
                        return output;
                    }
                }
                else // assegno le coordinate del primo canale
                {
                    // No time block: the int read is the index of the channel whose times to copy,
                    // which is 0 in streams from WriteToEBLFile. TempCoordinate is non-null only
                    // after some channel has carried a time block, so a first channel without
                    // times fails with message 64. The index must point to a channel already read.
                    int etlcNumdacopiare = tdmbr.ReadInt32();
                    if (TempCoordinate != null)
                        CanaleTempi[etlch] = (MemoryBasedChannel)CanaleTempi[etlcNumdacopiare].Clone();
                    else
                    {
                        string[] etlMsg885 = new string[0];
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 64, etlMsg885);
                        output = false;
                        return output;
                    }
                }

                // This int is the sample block's byte count as the writer stores it; the width
                // used for each sample below comes from the Size column instead.
                int etlcSize = tdmbr.ReadInt32();
                double g1 = System.Convert.ToDouble(Channels.Rows[etlch]["G1"]);
                double o1 = System.Convert.ToDouble(Channels.Rows[etlch]["O1"]);
                double g2 = System.Convert.ToDouble(Channels.Rows[etlch]["G2"]);
                double o2 = System.Convert.ToDouble(Channels.Rows[etlch]["O2"]);
                // Defaults of 1 and 0 apply when the table has no G3 or O3 column.
                double g3 = 1d;
                double o3 = 0d;
                if (Channels.Columns.Contains("G3"))
                {
                    g3 = System.Convert.ToDouble(Channels.Rows[etlch]["G3"]);
                }
                if (Channels.Columns.Contains("O3"))
                {
                    o3 = System.Convert.ToDouble(Channels.Rows[etlch]["O3"]);
                }
                ScaleConverter ScCon = new ScaleConverter(g1, o1, g2, o2, g3, o3);
                int etlcSize1 = System.Convert.ToInt32(Channels.Rows[etlch]["Size"]);
                bool etlcSigned = System.Convert.ToBoolean(Channels.Rows[etlch]["Signed"]);
                // A Size of 0 marks a channel that cannot be decoded. Its name is collected for
                // message 65 and its row is set not Managed. No bytes are read for it, because no
                // case below matches 0, so every one of its values comes from the default raw
                // value.
                if (etlcSize1 == 0L)
                {
                    lstAzzNomiUguali.Add((string)Channels.Rows[etlch]["Name"]);
                    Channels.Rows[etlch]["Managed"] = false;
                }
                bool etlcIsFloat = false;
                if (Channels.Columns.Contains("IsFloat"))
                {
                    etlcIsFloat = System.Convert.ToBoolean(Channels.Rows[etlch]["IsFloat"]);
                }

                // Float samples are read as a single or a double according to Size and converted
                // through IngOrigToScaledIng_X_Double. dbl keeps the previous sample's value if a
                // read throws or the size matches no case.
                if (etlcIsFloat)
                {
                    double dbl = default(double);
                    for (int etlcelem = 0; etlcelem <= etlcNumvalues - 1; etlcelem++)
                    {
                        switch (etlcSize1)
                        {
                            case 4:
                                {
                                    try
                                    {
                                        dbl = tdmbr.ReadSingle();
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }
                            case 8:
                                {
                                    try
                                    {
                                        dbl = tdmbr.ReadDouble();
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }
                        }
                        values[etlcelem] = ScCon.IngOrigToScaledIng_X_Double(dbl);
                    }
                }
                else
                {
                    // Integer samples are read unsigned at 1, 2 or 4 bytes. BintoingDouble_X
                    // converts the raw pattern using the width and the Signed flag. ulng carries
                    // over from the previous sample in the same way dbl does above.
                    ulong ulng = default(int);
                    for (int etlcelem = 0; etlcelem <= etlcNumvalues - 1; etlcelem++)
                    {
                        switch (etlcSize1)
                        {
                            case 1:
                                {
                                    try
                                    {
                                        ulng = tdmbr.ReadByte();
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }

                            case 2:
                                {
                                    try
                                    {
                                        ulng = tdmbr.ReadUInt16();
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }

                            case 4:
                                {
                                    try
                                    {
                                        ulng = tdmbr.ReadUInt32();
                                    }
                                    catch
                                    {
                                    }

                                    break;
                                }
                        }
                        values[etlcelem] = ScCon.BintoingDouble_X(ulng, etlcSize1, etlcSigned);
                    }
                }
                // Stores the filled buffer as this channel's samples.
                CoordinatePuntiCanale[etlch].SetValues(values);

            }

            // The undecodable channel names are joined one per line into a single message
            // argument.
            if (lstAzzNomiUguali.Count > 0)
            {
                string[] etl143 = lstAzzNomiUguali.ToArray();
                string etlAZS = string.Join("\n", etl143);
                string[] etlMsg969 = new string[] { etlAZS };
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 65, etlMsg969);
            }
            // carico data e ora
            DataInizioParte = System.DateTime.FromBinary(tdmbr.ReadInt64());
            // The start and end are restored from the ToBinary values saved by the writer, and
            // Duration follows as a double.
            DataFineParte = System.DateTime.FromBinary(tdmbr.ReadInt64());
            Duration = tdmbr.ReadDouble();

            // 2023-03-16
            if (version >= 3)
            {
                // The trigger block is read only when bytes remain in the stream. A negative count
                // leaves TriggerTime as it was, 0 empties it, and a count n reads n doubles.
                if (tdmbr.BaseStream.Position < tdmbr.BaseStream.Length) // controllo se lo stream è terminato
                {
                    int numTrigInData = tdmbr.ReadInt32();
                    if (numTrigInData >= 0)
                    {
                        System.Array.Resize<double>(ref TriggerTime, numTrigInData);
                        if (numTrigInData > 0)
                        {
                            for (int i = 0; i <= numTrigInData - 1; i++)
                            {
                                TriggerTime[i] = tdmbr.ReadDouble();
                            }
                        }
                    }
                }
            }

            return output;
        }

        /// <summary>
        /// MemberwiseClone followed by explicit copies. Channels becomes an independent table.
        /// CoordinatePuntiCanale is a new array holding the same MemoryBasedChannel objects.
        /// CanaleTempi, TriggerTime and the two property dictionaries remain the same references as
        /// in the original.
        /// </summary>
        public object Clone()
        {
            PartClass result = (PartClass)MemberwiseClone();
            result.DataInizioParte = DataInizioParte;
            result.UTCTimeOffsetInMinutes = UTCTimeOffsetInMinutes;
            result.DataFineParte = DataFineParte;
            result.Duration = Duration;
            result.IntestazioneParte = IntestazioneParte;
            result.prBlockTextContentMiaSessione = prBlockTextContentMiaSessione;
            result.MDFInfoParte = MDFInfoParte;
            result.Channels = new DataTable();
            // Copy provides the schema and rows; CopyTables then clears those rows and re-adds the
            // source rows by ItemArray, so the result holds the same values.
            result.Channels = Channels.Copy();
            CopyTables(Channels, result.Channels);
            // Array.Clone copies references only, so changing samples through a channel object of
            // the clone also changes the original part.
            result.CoordinatePuntiCanale = (MemoryBasedChannel[])CoordinatePuntiCanale.Clone();
            return result;
        }

        /// <summary>
        /// Closes every writer and then deletes every file, swallowing each error so that every
        /// item is attempted. The loaders call it before returning, and on success only after
        /// SetValues has been given the writers.
        /// </summary>
        private void CloseAndDeleteTempFiles(List<string> tempFileNames, List<BinaryWriter> tempWriters)
        {
            foreach (BinaryWriter bw in tempWriters) try { if (bw != null) bw.Close(); } catch { }
            foreach (string tf in tempFileNames) try { System.IO.File.Delete(tf); } catch { }
        }

        // Restituisce data e ora e durata massima disponibile dalla leggitura in memoria
        public bool LoadFromETL(
            System.Windows.Forms.Form ownerform,
            StreamReader sr,
            long puntatoreInizioParte,
            long puntatoreFineParte,
            int partRowCount,
            string intestazioneSessione,
            ref bool dataInizioSessioneINOUT_flag,
            ref DateTime dataInizioSessioneINOUT,
            ref DateTime dataFineSessioneINOUT,
            System.Windows.Forms.ProgressBar progressoParte)
        {
            // Parses the ETL text between the two stream pointers as a flag-driven sequence. Lines
            // after "Scaling:" define channels until "End scaling:"; then come an optional
            // all-integer EFIID row, a header row that only triggers allocation, a units row and
            // the data rows. Each data row writes one double per channel to a temporary file and
            // one time to temparray, and at the end the files and times are loaded into the
            // channels. Any parse or allocation failure returns false after the temporary files
            // are deleted.
            bool output = false;

            List<string> tempFileNames = new List<string>();
            List<BinaryWriter> tempWriters = new List<BinaryWriter>();
            double[] temparray = new double[0];
            double starttime = default(double);

            // The part header is the session header text passed in.
            this.m_intestazioneParte = intestazioneSessione;
            prBlockTextContentMiaSessione = "";
            // An end pointer before the start pointer is an empty range and is reported as
            // failure.
            if (puntatoreFineParte < puntatoreInizioParte)
            {
                CloseAndDeleteTempFiles(tempFileNames, tempWriters);
                return output;
            }
            // The progress step is a tenth of the expected rows, e.g. 1000 rows give 100, so the
            // bar moves in 10% increments.
            int progressstep = System.Convert.ToInt32(partRowCount / 10);

            // scalingFound and scalingEnded bracket the channel definitions; after that,
            // efiidRead, channelsReady and unitsRead advance in that order over the following
            // non-empty lines.
            bool scalingFound = false;
            bool scalingEnded = false;
            bool efiidRead = false;
            bool channelsReady = false;
            bool unitsRead = false;
            // Per channel: numericflag becomes false for good at the first value that cannot be
            // parsed, and the channel gets zeros from then on. legatimediverso becomes true once a
            // value had to be read as binary, and from then on every value must be valid binary.
            bool[] numericflag = new bool[0];
            bool[] legatimediverso = new bool[0];
            int timeColumnCount = 0;
            double firstTime = default(double);
            double endtime = default(double);
            bool firstoffsetset = false;
            // Index of the last accepted data row, -1 before the first, so the accepted row count
            // is always atimeindex + 1.
            int atimeindex = -1;
            string[] splitedlines = new string[1];
            int scalingPartsCount = 0;
            int dataPartsCount = 0;
            // _difftimemax ends up holding the lowest instantaneous rate and _difftimemin the
            // highest; each starts at the opposite extreme so the first kept interval sets both.
            double _difftimemax = double.MaxValue;
            double _difftimemin = double.MinValue;
            bool timeflagset = false;

            // Until a time stamp is read, the part starts at the session start passed in;
            // time-of-day-only stamps take their date from it.
            DataInizioParte = dataInizioSessioneINOUT;

            // partRowCount sizes the times buffer and every channel, so a part with more accepted
            // data rows than partRowCount overruns temparray, and the load returns false from the
            // column catch.
            int arraylength = partRowCount;
            int DataRecordcounter = 0;

            bool valueError = false;
            double offsSec = 0d;

            long linelength = 0L;
            // Lines are read from the start pointer until the reader's position reaches the end
            // pointer.
            StreamReaderExtensions.SetPosition(sr, puntatoreInizioParte);
            while (StreamReaderExtensions.GetPosition(sr) < puntatoreFineParte)
            {
                string strline = StreamStaticClass.superReadLine(sr, ref linelength);
                // The blocks run in the order data, units, header, scaling, then "Scaling:"
                // detection. Each stage starts only after an earlier block has flipped its flag,
                // so a line is consumed by at most one stage and the marker lines themselves are
                // never parsed as content.
                if (scalingEnded)
                {
                    // LEGGO I DATI
                    if (unitsRead && !string.IsNullOrEmpty(strline))
                    {
                        DataRecordcounter++;
                        // The field count is fixed by the first non-empty line after the scaling
                        // block and reused for every later row; fields beyond it are ignored.
                        if (dataPartsCount == 0)
                        {
                            dataPartsCount = RicavaNumeroPartiArrayDaSeparatore(strline, System.Convert.ToChar(";"));
                            splitedlines = new string[dataPartsCount];
                        }
                        RicavaArrayDaSeparatore(strline, System.Convert.ToChar(";"), dataPartsCount, ref splitedlines);

                        // Without a time column the row index itself is the time, e.g. the fourth
                        // accepted row gets 3.
                        atimeindex++;
                        endtime = atimeindex;
                        if (timeColumnCount == 0)
                        {
                            offsSec = endtime;
                        }
                        // Columns are walked up to the smaller of the row's field count and the
                        // channel count plus the time column.
                        for (int etlIndex = 0; etlIndex <= MathModule.MinOfInt(splitedlines.Length - 1, this.Channels.Rows.Count + timeColumnCount - 1); etlIndex++)
                        {
                            try
                            {
                                if (timeColumnCount == 1 & etlIndex == 0)
                                {
                                    // gestisco il tempo !!!!
                                    if (splitedlines[0].Contains(":"))
                                    {
                                        // Clock time. The digits after the point become
                                        // milliseconds: fewer than three are right-padded with
                                        // zeros, and more than three get a point after the third.
                                        // For example, ".5" gives 500 and ".123456" gives 123.456.
                                        string value = splitedlines[0];
                                        double nanosecond = 0d;
                                        if (value.Contains("."))
                                        {
                                            int pointIndex = value.IndexOf('.');
                                            int length = value.Length - pointIndex - 1;
                                            if (length > 0)
                                            {
                                                string tcicnsco = value.Substring(pointIndex + 1, length);
                                                if (tcicnsco.Length < 3)
                                                    tcicnsco = tcicnsco.PadRight(3, '0');
                                                else if (tcicnsco.Length > 3)
                                                    tcicnsco = tcicnsco.Insert(3, ".");
                                                nanosecond = StringModule.ValVirgoleDouble(tcicnsco, ref valueError);
                                            }
                                            value = value.Substring(0, pointIndex);
                                        }

                                        DateTime etlActual;
                                        // With a date part, the whole stamp is parsed. The first
                                        // stamp fixes the part start, fixes the session start if
                                        // no earlier part set it, and sets starttime, which is the
                                        // part start's offset in seconds from the session start.
                                        if (value.Contains("/") || value.Contains("-"))
                                        {
                                            etlActual = System.Convert.ToDateTime(value);
                                            etlActual = etlActual.AddMilliseconds(nanosecond);
                                            if (!timeflagset)
                                            {
                                                DataInizioParte = etlActual; // dovrebbe esserci il tempo !
                                                if (!dataInizioSessioneINOUT_flag)
                                                {
                                                    dataInizioSessioneINOUT = DataInizioParte;
                                                    dataInizioSessioneINOUT_flag = true;
                                                }
                                                TimeSpan tsDSS = DataInizioParte - dataInizioSessioneINOUT;
                                                starttime = tsDSS.TotalSeconds;
                                                timeflagset = true;
                                            }
                                        }
                                        else
                                        {
                                            // Time of day only: the first stamp goes on the date
                                            // of DataInizioParte, with hours, minutes and seconds
                                            // from the text. The milliseconds are added to this
                                            // sample's time but not to the part start.
                                            etlActual = System.Convert.ToDateTime(value);
                                            if (!timeflagset)
                                            {
                                                DateTime dataOra = DataInizioParte;
                                                dataOra = new DateTime(dataOra.Year, dataOra.Month, dataOra.Day);
                                                dataOra = dataOra.AddHours(etlActual.Hour);
                                                dataOra = dataOra.AddMinutes(etlActual.Minute);
                                                dataOra = dataOra.AddSeconds(etlActual.Second);
                                                DataInizioParte = dataOra;
                                                if (!dataInizioSessioneINOUT_flag)
                                                {
                                                    dataInizioSessioneINOUT = DataInizioParte;
                                                    dataInizioSessioneINOUT_flag = true;
                                                }
                                                TimeSpan tsDSS = DataInizioParte - dataInizioSessioneINOUT;
                                                starttime = tsDSS.TotalSeconds;
                                                timeflagset = true;
                                            }
                                            etlActual = etlActual.AddMilliseconds(nanosecond);
                                        }
                                        {
                                            // endtime is the number of seconds since the session
                                            // start, e.g. a sample 90.5 s after it gives 90.5.
                                            TimeSpan tsETL = etlActual - dataInizioSessioneINOUT;
                                            endtime = tsETL.TotalSeconds;
                                        }
                                        DataFineParte = etlActual;
                                    }
                                    else
                                    {
                                        // Numeric seconds: the whole text is the time value. Its
                                        // fractional digits are also parsed as milliseconds, but
                                        // only to place the part start on the first row.
                                        string intervalocsotot = splitedlines[0];
                                        double nanoseconds = 0d;
                                        if (intervalocsotot.Contains("."))
                                        {
                                            int pointIndex = intervalocsotot.IndexOf('.');
                                            int length = intervalocsotot.Length - pointIndex - 1;
                                            if (length > 0)
                                            {
                                                string tcicnsco = intervalocsotot.Substring(pointIndex + 1, length);
                                                if (tcicnsco.Length < 3)
                                                    tcicnsco = tcicnsco.PadRight(3, '0');
                                                else if (tcicnsco.Length > 3)
                                                    tcicnsco = tcicnsco.Insert(3, ".");
                                                nanoseconds = StringModule.ValVirgoleDouble(tcicnsco, ref valueError);
                                            }
                                            intervalocsotot = intervalocsotot.Substring(0, pointIndex);
                                        }
                                        endtime = StringModule.ValVirgoleDouble(splitedlines[0], ref valueError);

                                        if (!timeflagset)
                                        {
                                            // First row: the part start becomes DataInizioParte
                                            // cut to whole seconds plus this value's integer
                                            // seconds and milliseconds, e.g. "12.25" adds 12 s and
                                            // 250 ms.
                                            DateTime dataOra = DataInizioParte;
                                            dataOra = new DateTime(dataOra.Year, dataOra.Month, dataOra.Day);
                                            dataOra = dataOra.AddHours(DataInizioParte.Hour);
                                            dataOra = dataOra.AddMinutes(DataInizioParte.Minute);
                                            dataOra = dataOra.AddSeconds(DataInizioParte.Second);
                                            dataOra = dataOra.AddSeconds(StringModule.ValVirgoleDouble(intervalocsotot, ref valueError));
                                            dataOra = dataOra.AddMilliseconds(nanoseconds);
                                            DataInizioParte = dataOra;
                                            if (!dataInizioSessioneINOUT_flag)
                                            {
                                                dataInizioSessioneINOUT = DataInizioParte;
                                                dataInizioSessioneINOUT_flag = true;
                                            }
                                            TimeSpan tsDSS = DataInizioParte - dataInizioSessioneINOUT;
                                            starttime = tsDSS.TotalSeconds;
                                            timeflagset = true;
                                        }

                                        // DateTime ticks are 100 ns, so seconds times 10,000,000
                                        // added to the session start gives the end time; for
                                        // example, 2.5 s adds 25,000,000 ticks.
                                        DateTime etlTempota = new DateTime(System.Convert.ToInt64(endtime * 10000d * 1000d + dataInizioSessioneINOUT.Ticks));
                                        DataFineParte = etlTempota;
                                    }
                                    // From the second row on, an interval shorter than the shared
                                    // time tolerance drops the row. atimeindex steps back, and
                                    // break leaves the column loop before any channel value of
                                    // that row is written, because the time is field 0.
                                    if (atimeindex > 0)
                                    {
                                        double tempodifference = endtime - offsSec; // delta time rispetto al tempo precedente
                                        if (tempodifference < TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                                        {
                                            atimeindex--;
                                            break;
                                        }
                                        else
                                        {
                                            // 2023/06/14
                                            double _freq = 1 / tempodifference;
                                            // Each kept interval gives a rate of 1/Δt, e.g. 0.01 s
                                            // gives 100 Hz, and updates the lowest and the highest
                                            // rate seen.
                                            if (_difftimemax > _freq)
                                                _difftimemax = _freq;
                                            if (_difftimemin < _freq)
                                                _difftimemin = _freq;
                                        }
                                    }
                                    // offsSec advances only for kept rows, so the next interval is
                                    // measured from the last accepted sample.
                                    offsSec = endtime;

                                }
                                else
                                {
                                    // The channel index skips the time column, e.g. field 3 with a
                                    // time column is channel 2.
                                    int arrayIndex = etlIndex - timeColumnCount;
                                    string valori = splitedlines[etlIndex];

                                    double value = 0d;

                                    // 2023/12/09 cambio il parsing in caso di esa o bin
                                    bool etlkRecherchTime_local = false;
                                    // The decimal, hex and separator forms are tried first. If
                                    // that flags an error and the text is valid binary, the text
                                    // is converted to hex and parsed as "0x" plus the hex digits.
                                    // Any remaining failure marks the channel non-numeric and
                                    // writes 0.
                                    if (numericflag[arrayIndex])
                                    {
                                        // Once a channel is in binary mode, only valid binary text
                                        // keeps it numeric.
                                        if (legatimediverso[arrayIndex])
                                        {
                                            if (StringModule.ValidBinary(valori))
                                            {
                                                legatimediverso[arrayIndex] = true;
                                                string esa = StringModule.BIN_TO_ESA(valori);
                                                value = StringModule.ValTollerante_BinEsaDecSeparatori("0x" + esa, ref etlkRecherchTime_local);
                                                if (etlkRecherchTime_local)
                                                {
                                                    numericflag[arrayIndex] = false;
                                                    value = 0;
                                                }
                                            }
                                            else
                                            {
                                                numericflag[arrayIndex] = false;
                                                value = 0;
                                            }
                                        }
                                        else
                                        {
                                            value = StringModule.ValTollerante_BinEsaDecSeparatori(valori, ref etlkRecherchTime_local);
                                            if (etlkRecherchTime_local)
                                            {
                                                if (StringModule.ValidBinary(valori))
                                                {
                                                    legatimediverso[arrayIndex] = true;
                                                    string esa = StringModule.BIN_TO_ESA(valori);
                                                    value = StringModule.ValTollerante_BinEsaDecSeparatori("0x" + esa, ref etlkRecherchTime_local);
                                                    if (etlkRecherchTime_local)
                                                    {
                                                        numericflag[arrayIndex] = false;
                                                        value = 0;
                                                    }
                                                }
                                                else
                                                {
                                                    numericflag[arrayIndex] = false;
                                                    value = 0;
                                                }
                                            }
                                        }
                                    }
                                    else
                                        value = 0;

                                    // One double per accepted row goes to the channel's temp file,
                                    // and the time slot holds seconds from the part start, e.g.
                                    // endtime 95.5 with starttime 90 stores 5.5.
                                    tempWriters[arrayIndex].Write(value);
                                    temparray[atimeindex] = endtime - starttime;
                                }
                            }
                            catch
                            {
                                // Any exception in a column, including an index beyond
                                // partRowCount, ends the load with false after the temp files are
                                // removed.
                                CloseAndDeleteTempFiles(tempFileNames, tempWriters);
                                return output;
                            }
                        }

                        // imposto primo offset temporale
                        if (!firstoffsetset)
                        {
                            // firstTime is the endtime of the first data row and is the base for
                            // Duration.
                            firstTime = endtime;
                            firstoffsetset = true;
                        }
                    }

                    // CARICO UNIT

                    if (channelsReady & !unitsRead && !string.IsNullOrEmpty(strline))
                    {
                        // The line after the header row supplies the units, one per channel after
                        // the time column; a value beyond the channel rows throws and ends the
                        // load.
                        if (dataPartsCount == 0)
                        {
                            dataPartsCount = RicavaNumeroPartiArrayDaSeparatore(strline, System.Convert.ToChar(";"));
                            splitedlines = new string[dataPartsCount];
                        }
                        RicavaArrayDaSeparatore(strline, System.Convert.ToChar(";"), dataPartsCount, ref splitedlines);
                        for (int etlIndex = timeColumnCount; etlIndex <= MathModule.MinOfInt(splitedlines.Length - 1, this.Channels.Rows.Count + timeColumnCount - 1); etlIndex++)
                        {
                            int increment = etlIndex - timeColumnCount;
                            try
                            {
                                Channels.Rows[increment]["Unit"] = splitedlines[etlIndex];
                            }
                            catch
                            {
                                CloseAndDeleteTempFiles(tempFileNames, tempWriters);
                                return output;
                            }
                        }
                        unitsRead = true;
                    }

                    // EFIID detection: a row whose fields after the time column are all integers
                    // or empty. It is checked only while no EFIID row has been read, so a second
                    // all-integer row is taken as the header.
                    if (!channelsReady && !string.IsNullOrEmpty(strline.Trim()))
                    {
                        if (dataPartsCount == 0)
                        {
                            dataPartsCount = RicavaNumeroPartiArrayDaSeparatore(strline, System.Convert.ToChar(";"));
                            splitedlines = new string[dataPartsCount];
                        }
                        RicavaArrayDaSeparatore(strline, System.Convert.ToChar(";"), dataPartsCount, ref splitedlines);
                        bool isEfiidRow = false;
                        if (!efiidRead)
                        {
                            isEfiidRow = true;
                            for (int i = timeColumnCount; i <= splitedlines.Length - 1; i++)
                            {
                                if (!(StringModule.IsInt(splitedlines[i]) | string.IsNullOrEmpty(splitedlines[i])))
                                {
                                    isEfiidRow = false;
                                    break;
                                }
                            }
                        }
                        // EFIID values are parsed in the tolerant hex, binary and separator form
                        // and stored per channel in row order.
                        if (isEfiidRow)
                        {
                            for (int etlIndex = timeColumnCount; etlIndex <= MathModule.MinOfInt(splitedlines.Length - 1, this.Channels.Rows.Count + timeColumnCount - 1); etlIndex++)
                            {
                                int increment = etlIndex - timeColumnCount;
                                try
                                {
                                    Channels.Rows[increment]["EFIID"] = StringModule.ValTollerante_BinEsaDecSeparatori(splitedlines[etlIndex], ref valueError);
                                }
                                catch
                                {
                                    CloseAndDeleteTempFiles(tempFileNames, tempWriters);
                                    return output;
                                }
                            }
                            efiidRead = true;
                        }
                        else
                        {
                            // Any other first row is the header. Its content is not used; it
                            // triggers creation of one temp file and writer per channel defined in
                            // the scaling block, plus the times buffer and the channel objects,
                            // all sized by partRowCount.
                            CoordinatePuntiCanale = new MemoryBasedChannel[Channels.Rows.Count];
                            CanaleTempi = new MemoryBasedChannel[Channels.Rows.Count];
                            try
                            {
                                for (int i = 0; i < Channels.Rows.Count; i++)
                                {
                                    tempFileNames.Add(TorriRix.FileSystem.GetECTTempFileName());
                                    tempWriters.Add(new BinaryWriter(new FileStream(tempFileNames[i], System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)));
                                }

                                temparray = new double[arraylength];
                            }
                            catch
                            {
                                string[] etlMsg1482 = new string[0];
                                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg1482);
                                CloseAndDeleteTempFiles(tempFileNames, tempWriters);
                                return false;
                            }
                            for (int i = 0; i <= Channels.Rows.Count - 1; i++)
                            {
                                MemoryBasedChannel _tempCoordinatePuntiCanale = new MemoryBasedChannel(arraylength);
                                CoordinatePuntiCanale[i] = _tempCoordinatePuntiCanale;
                                CanaleTempi[i] = new MemoryBasedChannel(arraylength);
                            }
                            // Every channel starts as numeric and in decimal mode.
                            numericflag = new bool[Channels.Rows.Count];
                            for (int i = 0; i <= Channels.Rows.Count - 1; i++)
                            {
                                numericflag[i] = true;
                            }
                            legatimediverso = new bool[Channels.Rows.Count];
                            for (int i = 0; i <= Channels.Rows.Count - 1; i++)
                            {
                                legatimediverso[i] = false;
                            }
                            channelsReady = true;
                        }

                    }
                }
                // Scaling lines hold a name, then comma-separated words: G1, O1, G2, O2, an
                // optional type ("C2" signed, "F" float), size, minimum, maximum, format, device
                // name, IDSymbolBase64, display name, G3 and O3. A line with fewer than four words
                // adds no channel.
                if (scalingFound & !scalingEnded && !string.IsNullOrEmpty(strline))
                {
                    if (strline.StartsWith("End scaling:"))
                        scalingEnded = true;
                    else
                    {
                        if (scalingPartsCount == 0)
                        {
                            scalingPartsCount = RicavaNumeroPartiArrayDaSeparatore(strline, System.Convert.ToChar(";"));
                            splitedlines = new string[scalingPartsCount];
                        }
                        RicavaArrayDaSeparatore(strline, System.Convert.ToChar(";"), scalingPartsCount, ref splitedlines);

                        if (splitedlines.Length > 1)
                        {
                            // Channel names pass through DisambiguazioneMarker before they are
                            // stored.
                            string manNome = DisambiguazioneMarker(splitedlines[0]);
                            string[] words = splitedlines[1].Split(new char[] { ',' });
                            bool isKnownChannel;
                            for (int i = 0; i < words.Length; i++)
                            {
                                words[i] = words[i].Trim();
                            }
                            // A "Time" entry with a single word is the time column. It sets
                            // timeColumnCount to 1 and builds a row that is then not added, so
                            // Channels lists only data channels.
                            if (words.Length == 1 && manNome == "Time")
                            {
                                // canale tempo
                                words = new string[] { "1", "0", "0", "1", "N", "8" };
                                timeColumnCount = 1;
                                isKnownChannel = true;
                            }
                            else
                            {
                                isKnownChannel = false;
                            }

                            if (words.Length >= 4)
                            {
                                if (string.IsNullOrEmpty(manNome))
                                    manNome = "";
                                DataRow newRow = Channels.NewRow();
                                newRow["GUID"] = "";
                                newRow["Name"] = manNome;
                                newRow["DisplayName"] = "";
                                newRow["Formula"] = "";
                                newRow["Segment"] = 0;
                                newRow["G1"] = StringModule.ValVirgoleDouble(words[0], ref valueError);
                                newRow["O1"] = StringModule.ValVirgoleDouble(words[1], ref valueError);
                                newRow["G2"] = StringModule.ValVirgoleDouble(words[2], ref valueError);
                                newRow["O2"] = StringModule.ValVirgoleDouble(words[3], ref valueError);
                                newRow["G3"] = 1;
                                newRow["O3"] = 0;

                                if (words.Length > 4)
                                    newRow["Signed"] = (words[4] == "C2");
                                else
                                    newRow["Signed"] = false;
                                if (words.Length > 4)
                                    newRow["Isfloat"] = (words[4] == "F");
                                else
                                    newRow["Isfloat"] = false;

                                // Size defaults to 1 when absent, and a size of 0 becomes 2.
                                if (words.Length > 5)
                                    newRow["Size"] = StringModule.ValVirgoleDouble(words[5], ref valueError);
                                else
                                    newRow["Size"] = 1;
                                if (System.Convert.ToInt32(newRow["Size"]) == 0)
                                    newRow["Size"] = 2;

                                // Each optional group is read only when all of its words exist,
                                // e.g. G3 and O3 need at least 14 words.
                                if (words.Length >= 8)
                                {
                                    try
                                    {
                                        newRow["Minimum"] = StringModule.ValVirgoleDouble(words[6], ref valueError);
                                        newRow["Maximum"] = StringModule.ValVirgoleDouble(words[7], ref valueError);
                                    }
                                    catch
                                    {
                                        newRow["Minimum"] = 0;
                                        newRow["Maximum"] = 0;
                                    }
                                }
                                if (words.Length >= 9)
                                {
                                    try
                                    {
                                        newRow["Format"] = words[8];
                                    }
                                    catch
                                    {
                                        newRow["Format"] = "";
                                    }
                                }
                                if (words.Length >= 12)
                                {
                                    try
                                    {
                                        newRow["DeviceName"] = words[9];
                                        newRow["IDSymbolBase64"] = words[10];
                                        newRow["DisplayName"] = words[11];
                                    }
                                    catch
                                    {
                                        newRow["DeviceName"] = "";
                                        newRow["IDSymbolBase64"] = "";
                                        newRow["DisplayName"] = "";
                                    }
                                }
                                if (words.Length >= 14)
                                {
                                    try
                                    {
                                        newRow["G3"] = StringModule.ValVirgoleDouble(words[12], ref valueError);
                                        newRow["O3"] = StringModule.ValVirgoleDouble(words[13], ref valueError);
                                    }
                                    catch
                                    {
                                        newRow["G3"] = 1;
                                        newRow["O3"] = 0;
                                    }

                                }

                                if (!isKnownChannel)
                                {
                                    Channels.Rows.Add(newRow);
                                }
                            }
                        }
                    }
                }
                // Checked last so that the "Scaling:" line itself is not parsed as a definition.
                if (!scalingFound && strline.StartsWith("Scaling:"))
                    scalingFound = true;

                // The counter counts data rows only, so while header lines are read 0 % step is 0
                // and the bar is set to 0; with step 100, row 300 sets 30.
                if (progressoParte.Visible)
                {
                    if (progressstep > 0)
                    {
                        if (DataRecordcounter % progressstep == 0)
                        {
                            int i = System.Convert.ToInt32(Conversion.Fix(DataRecordcounter / progressstep));
                            if (i > 10)
                                i = 10;
                            int val = i * 10;
                            if (val < progressoParte.Maximum)
                                progressoParte.Value = val;
                        }
                    }
                }
            }

            if (progressoParte.Visible)
                progressoParte.Value = progressoParte.Maximum;
            double _freqmean = 0.0d;
            // With a time column, Duration is the last time minus the first, and the mean rate is
            // intervals over Duration; for example, 101 rows spanning 1 s give 100 Hz. Without
            // one, the times become row indexes and all three rates are 1.
            if (timeColumnCount == 1)
            {
                Duration = endtime - firstTime;
                if (Duration > 0.0d)
                    _freqmean = (atimeindex) / Duration;
            }
            else
            {
                // crea il canale tempo
                for (int i = 0; i < temparray.Length; i++)
                {
                    temparray[i] = i;
                }
                Duration = 0;
                timeFlag = false;
                _freqmean = 1.0d;
                _difftimemax = 1.0d;
                _difftimemin = 1.0d;
            }
            // Trims the times to the accepted rows.
            System.Array.Resize<double>(ref temparray, atimeindex + 1);
            // Every channel gets the same row count, rates and times. SetValues receives the
            // channel's temp-file writer, and the files are closed and deleted only after this
            // loop.
            for (int i = 0; i <= Channels.Rows.Count - 1; i++)
            {

                Channels.Rows[i]["IsNumeric"] = numericflag[i];
                Channels.Rows[i]["DataRecordCount"] = atimeindex + 1;

                CoordinatePuntiCanale[i].SetArrayLength(atimeindex + 1);
                double[] tempddouble = new double[0];
                if (!(CoordinatePuntiCanale[i].ResizeArray(ref tempddouble)))
                {
                    string[] etlMsg1788 = new string[0];
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg1788);
                    CloseAndDeleteTempFiles(tempFileNames, tempWriters);
                    return false;
                }
                CoordinatePuntiCanale[i].SetValues(tempWriters[i]);

                CanaleTempi[i].SetArrayLength(atimeindex + 1);
                if (!(CanaleTempi[i].ResizeArray(ref temparray)))
                {
                    string[] etlMsg1798 = new string[0];
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, etlMsg1798);
                    CloseAndDeleteTempFiles(tempFileNames, tempWriters);
                    return false;
                }
                CanaleTempi[i].SetValues(temparray);

                Channels.Rows[i]["VariableSamplingRate"] = true; // file ETL forzato a variabile

                Channels.Rows[i]["AverageSamplingRate"] = _freqmean;
                Channels.Rows[i]["MinimumSamplingRate"] = _difftimemax;
                Channels.Rows[i]["MaximumSamplingRate"] = _difftimemin;
                Channels.Rows[i]["SourceIndex"] = i;
                Channels.Rows[i]["Managed"] = true;
            }

            CloseAndDeleteTempFiles(tempFileNames, tempWriters);
            // The session end returned to the caller is this part's last time stamp.
            dataFineSessioneINOUT = DataFineParte;
            return true;
        }

        /// <summary>
        /// Matches the exact, case-sensitive name only; any other name is returned unchanged.
        /// </summary>
        public string DisambiguazioneMarker(string nomecanale)
        {
            // Aggiorna il nome del canale MARKER in MARKER@ELVENO
            // per differenziarlo dal marker individuale del Fly per profili ottico-lineari.
            // Se in ELVENO si dovesse fare l'opposto, chiamando MARKER il Fly Marker, andrebbe
            // cambiata qui la funzione di disambiguazione.
            if (nomecanale == "MARKER")
                nomecanale = "MARKER@ELVENO";
            return nomecanale;
        }

        /// <summary>
        /// Stores the file type and runs InitPart to build the empty schema and read the
        /// duplicate-channel settings.
        /// </summary>
        public PartClass(CommonEnums.DataFileTypeEnum IN_dataFileType)
        {
            dataHaveAlreadyBeenRead = true;
            m_DataFileType = IN_dataFileType;
            InitPart();
        }

        /// <summary>
        /// Resets the part to empty: new property dictionaries, empty channel arrays and triggers,
        /// cleared header fields and a new Channels table with the full column schema the loaders
        /// fill. bool.TryParse leaves a setting false when its stored text cannot be parsed.
        /// </summary>
        public void InitPart()
        {
            dataHaveAlreadyBeenRead = true;

            mainProperties = new Dictionary<string, object>();
            groupProperties = new Dictionary<string, object>();
            UTCTimeOffsetInMinutes = 0;

            if (SettingsStaticClass.ApplicationLevelSettingsObj != null)
            {
                bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AutomaticallyDeleteDuplicateChannels", bool.TrueString).settingValue, out m_ConcatenaDuplicatedChannels);
                bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("AskTheUserWhetherToShowDuplicateChannels", bool.FalseString).settingValue, out m_ShowDuplicatedChannels);
            }
            else
            {
                m_ConcatenaDuplicatedChannels = true;
                m_ShowDuplicatedChannels = false;
            }

            AverageSamplingRate = 0;
            IntestazioneParte = "";
            prBlockTextContentMiaSessione = "";
            MDFInfoParteIsFilled = false;
            Duration = 0.0d;
            timeFlag = true;
            System.Array.Resize<double>(ref TriggerTime, 0);
            CanaleTempi = new MemoryBasedChannel[0];
            CoordinatePuntiCanale = new MemoryBasedChannel[0];
            // The loaders, writers and FixChannelFields all index these columns by name, so
            // renaming a column means changing every one of those places.
            Channels = new DataTable();
            DataColumn newCol = new DataColumn()
            {
                ColumnName = "GUID",
                DataType = typeof(System.String),
                DefaultValue = ""
            };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "SourceIndex", DataType = typeof(System.Int32), DefaultValue = -1 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Name", DataType = typeof(System.String), DefaultValue = "" };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "DisplayName", DataType = typeof(System.String), DefaultValue = "" };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "DeviceName", DataType = typeof(System.String), DefaultValue = "" };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "IDSymbolBase64", DataType = typeof(System.String), DefaultValue = "" };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Unit", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "G1", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "O1", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "G2", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "O2", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "G3", DataType = typeof(System.Double), DefaultValue = 1 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "O3", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Signed", DataType = typeof(System.Boolean), DefaultValue = false };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Size", DataType = typeof(System.Int32), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Minimum", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Maximum", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "EFIID", DataType = typeof(System.Int32), DefaultValue = "0" };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "IsNumeric", DataType = typeof(System.Boolean), DefaultValue = false };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Isfloat", DataType = typeof(System.Boolean), DefaultValue = false };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "DataRecordCount", DataType = typeof(System.Int32), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "VariableSamplingRate", DataType = typeof(System.Boolean), DefaultValue = true };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "AverageSamplingRate", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "MinimumSamplingRate", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "MaximumSamplingRate", DataType = typeof(System.Double), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Managed", DataType = typeof(System.Boolean), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "LinePenWidth", DataType = typeof(System.Int32), DefaultValue = 1 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "LineType", DataType = typeof(System.Int32), DefaultValue = 0 };
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Segment", DataType = typeof(System.Int32), DefaultValue = 0};
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Formula", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = ""};
            Channels.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Format", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
            Channels.Columns.Add(newCol);
        }

        public CommonEnums.DataFileTypeEnum DataFileType
        {
            get
            {
                return m_DataFileType;
            }
        }

        public DateTime DataInizioParte
        {
            get
            {
                return m_dataInizioParte;
            }
            set
            {
                m_dataInizioParte = value;
            }
        }

        public double InitialOffsetInSeconds { get { return m_InitialOffsetInSeconds; } set { m_InitialOffsetInSeconds = value; } }

        public string IntestazioneParte
        {
            get
            {
                return m_intestazioneParte;
            }
            set
            {
                m_intestazioneParte = value;
            }
        }

        /// <summary>
        /// Delegates the whole read to TDMSClass.Read, which fills Duration, the channel arrays,
        /// Channels, the start date, the header and both property dictionaries through ref. On
        /// failure with interactionflag set, it shows message 66 with the upper-case extension
        /// without its dot (e.g. "TDMS" for a .tdms file), the error text and the code. The result
        /// is the reader's own.
        /// </summary>
        public bool LoadFromTDMS(
            System.Windows.Forms.Form ownerform, bool interactionflag, string filename, int maxSegmentCount,
            out DateTime acquisitionStartDate, out int errorCode, out string errorString)
        {
            acquisitionStartDate = DateTime.MinValue;
            InitialOffsetInSeconds = 0;

            errorCode = 0;
            errorString = "";
            prBlockTextContentMiaSessione = "";

            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Restart();

            TDMSClass tDMS34Local = new TDMSClass();
            bool okay = tDMS34Local.Read(filename, maxSegmentCount, ref Duration, ref CoordinatePuntiCanale, ref CanaleTempi, ref Channels,
                ref acquisitionStartDate, ref this.m_intestazioneParte, ref mainProperties, ref groupProperties,
                ref errorCode, ref errorString);
            stopwatch.Stop();
            if (!okay)
            {
                if (interactionflag)
                {
                    string[] strings = new string[] { Path.GetExtension(filename).Replace(".", "").ToUpper(), errorString, errorCode.ToString() };
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 66, strings);
                }
            }

            return okay;
        }

        /// <summary>
        /// Reads an MDF file through MDFReaderEXEWrapperCClass. The balanced call is used only when
        /// the BalancedMDFParser setting is on (true by default), data is requested, and either no
        /// channel or the full selection is chosen. Otherwise the JN call receives readData and the
        /// selected indexes. Both fill the part through ref and report trigger events.
        /// </summary>
        public bool LoadFromMDF(
            System.Windows.Forms.Form ownerform, bool interactionflag, string filename,
            bool readData,
            List<int> selectedChannelTableIndexes, bool fullSelection)
        {
            MDFReaderEXEWrapperCClass mDFReaderEXEWrapperCClass = new MDFReaderEXEWrapperCClass();
            int errorCode = 0;
            string errorString = "";
            CommonStructures.eventTimes[] triggerEvents = new CommonStructures.eventTimes[0];

            Stopwatch stopwatch = new Stopwatch();
            stopwatch.Restart();

            bool okay = false;

            bool BalancedMDFParser = true;
            if (SettingsStaticClass.ApplicationLevelSettingsObj != null)
            {
                bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("BalancedMDFParser", bool.TrueString).settingValue, out BalancedMDFParser);
            }

            if (BalancedMDFParser && readData && (selectedChannelTableIndexes.Count == 0 || fullSelection))
            {
                MDFReader34.MDFReadError mDFReadErrorMDF34 = MDFReader34.MDFReadError.ok;
                okay = mDFReaderEXEWrapperCClass.ECTChartingTool3LoadMDF34BalancedPart(
                    filename,
                    ref this.Duration, ref this.CoordinatePuntiCanale, ref this.CanaleTempi, ref this.Channels, ref triggerEvents,
                    ref this.MDFInfoParte, ref this.m_intestazioneParte, ref this.prBlockTextContentMiaSessione,
                    ref mDFReadErrorMDF34, ref errorString);
                // The two readers use different error enums; each is cast to int for the shared
                // failure message.
                errorCode = (int)mDFReadErrorMDF34;
            }
            else
            {
                // caso generico o fallback
                MDFReaderEXEWrapperCClass.JNMDFReadError mDFReadErrorMDFNI = MDFReaderEXEWrapperCClass.JNMDFReadError.ok;
                okay = mDFReaderEXEWrapperCClass.ECTChartingTool3LoadMDF34JNPart(filename, readData,
                    selectedChannelTableIndexes,
                    ref this.Duration, ref this.CoordinatePuntiCanale, ref this.CanaleTempi, ref this.Channels, ref triggerEvents,
                    ref this.MDFInfoParte, ref this.m_intestazioneParte, ref this.prBlockTextContentMiaSessione,
                    ref mDFReadErrorMDFNI, ref errorString);
                errorCode = (int)mDFReadErrorMDFNI;
            }

            stopwatch.Stop();
            if (!okay)
            {
                if (interactionflag)
                {
                    string[] strings = new string[] { Path.GetExtension(filename).Replace(".", "").ToUpper(), errorString, errorCode.ToString() };
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 66, strings);
                }
            }
            else
            {
                // An array length is never negative, so on success TriggerTime is always resized:
                // 0 events empty it, otherwise each event's trigger time is copied in order.
                int rc = triggerEvents.Length;
                if (rc >= 0)
                {
                    // 2023-03-16
                    System.Array.Resize<double>(ref this.TriggerTime, rc);
                    if (rc > 0)
                    {
                        for (int i = 0; i <= rc - 1; i++)
                        {
                            this.TriggerTime[i] = triggerEvents[i].triggerTime;
                        }
                    }
                }
            }
            return okay;
        }

        public bool LoadFromCSV(
            System.Windows.Forms.Form ownerform, StreamReader CVSStreamReader, System.Text.Encoding enc, char separator, int averageLineLength,
            ref bool dataInizioSessioneINOUT_flag, ref DateTime dataInizioSessioneINOUT, ref DateTime dataFineSessioneINOUT,
            System.Windows.Forms.ProgressBar progressoParte)
        {
            // Loads a delimited text file. The user picks the time column from the first header
            // line. The file is then read in a loop that can restart with a user-entered time step
            // when clock times cannot be parsed. Lines starting with "#" carry the date and
            // per-column names, devices and units; the first other line is the header. Later rows
            // send their values to per-channel temp files and their times to lstTiempo. Returns
            // false on cancel, a time or value failure, or when arrays cannot be sized.
            bool output = false;

            // Scales the time-column dialog for the screen it opens on.
            float multiplierSchermo = ScreenInfo.GetScreenBasedMultiplier(ownerform);

            // strutture temporanee di supporto
            List<string> lstTmpFileNames = new List<string>();
            List<BinaryWriter> lstTmpFileBIN = new List<BinaryWriter>();
            double[] lstTiempo = new double[0];

            IntestazioneParte = "";
            prBlockTextContentMiaSessione = "";
            bool headerRead = false;
            bool[] numericflag = new bool[0];
            bool[] legatimediverso = new bool[0];
            int timeColumnIndex = -1;

            double starttime = default(double);
            double endtime = default(double);
            bool firstoffsetset = false;
            int atimeindex = -1;
            string[] splitedlines = new string[1];
            bool timeflagset = false;
            int numeroParti = 0;
            double _difftimemax = double.MaxValue;
            double _difftimemin = double.MinValue;

            // The part start and the session start passed in are both overwritten with the current
            // time. A "#date" line or the first time stamp then replaces them, and only replaces
            // the session start while its flag is false.
            DataInizioParte = System.DateTime.Now;
            dataInizioSessioneINOUT = DataInizioParte;

            // Expected row count is the file length over the average line length plus 5%, e.g.
            // 1,000,000 bytes at 50 per line gives 20,000 and then 21,000. averageLineLength must
            // be non-zero; zero throws DivideByZeroException.
            int ReadRows = (int)(CVSStreamReader.BaseStream.Length / averageLineLength);
            ReadRows = (int)(ReadRows * 1.05d);

            int progressstep = System.Convert.ToInt32(ReadRows / 10);
            int totalRowcounter = 0;

            bool valueError = false;

            double offsSec = 0d;

            long linelength = 0L;
            // Name of the column treated as time; it stays "Time" unless the user picks another.
            string timeChanName = "Time";

            // scelta della colonna dei tempi dall'intestazione
            StreamReaderExtensions.SetPosition(CVSStreamReader, linelength);
            // First pass: the first line that is neither a comment nor blank is the header and is
            // offered as a single-choice list. Closing with no record ends the load with false; an
            // empty selection keeps "Time"; a file with no such line also keeps "Time".
            while (CVSStreamReader.Peek() >= 0)
            {
                string strline = StreamStaticClass.superReadLine(CVSStreamReader, ref linelength);
                if (!strline.StartsWith("#") && strline.Trim() != "")
                {
                    // Separators at both ends are trimmed so that an empty edge column is not
                    // offered.
                    strline = strline.Trim(separator);
                    int numPartiHeader = RicavaNumeroPartiArrayDaSeparatore(strline, separator);
                    splitedlines = new string[numPartiHeader];
                    RicavaArrayDaSeparatore(strline, separator, numPartiHeader, ref splitedlines);

                    IxneLor.FrmListaStringhePlain frmTimeColumn = new IxneLor.FrmListaStringhePlain();
                    LanguageAndUIStaticClass.MacroCaricaLinguaForm(frmTimeColumn, "frmListaStringhePlain", false, multiplierSchermo);
                    frmTimeColumn.SearchVisible = true;
                    frmTimeColumn.My_MultiSelectFlag = false;
                    frmTimeColumn.My_MultiSelectSelectAll = false;
                    frmTimeColumn.My_RecordsCount = 0;
                    frmTimeColumn.My_Record = null;
                    frmTimeColumn.My_List = new DataTable();
                    frmTimeColumn.My_Rowfilter = "";
                    frmTimeColumn.My_List.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("TimeColumnName", 10));
                    frmTimeColumn.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "TimeColumnSelector_Title", null);
                    for (int i = 0; i < splitedlines.Length; i++)
                    {
                        DataRow timeRow = frmTimeColumn.My_List.NewRow();
                        timeRow["TimeColumnName"] = splitedlines[i];
                        frmTimeColumn.My_List.Rows.Add(timeRow);
                    }
                    frmTimeColumn.My_ColumnNamesToShowInTheVariableList = new string[1, 2];
                    frmTimeColumn.My_ColumnNamesToShowInTheVariableList[0, 0] = "TimeColumnName";
                    frmTimeColumn.My_ColumnNamesToShowInTheVariableList[0, 1] = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "TimeColumnSelector_columnName", null);
                    frmTimeColumn.CaricaValori();
                    frmTimeColumn.ShowDialog(ownerform);
                    if (frmTimeColumn.My_Record != null)
                    {
                        if (frmTimeColumn.My_Record.Length != 0)
                            timeChanName = System.Convert.ToString(frmTimeColumn.My_Record[0]["TimeColumnName"]);
                        frmTimeColumn.Dispose();
                        break;
                    }
                    frmTimeColumn.Dispose();
                    return output;
                }
            }

            // A positive timeStepSeconds replaces the time column with synthetic times 0, step,
            // 2·step and so on; only the restart path below sets it.
            double timeStepSeconds = 0d;
            double syntheticTime = 0d;

            bool restartReading = true;
            // Each pass rereads the file from the start with fresh metadata lists. A pass ends at
            // the end of the stream, or early when a restart is requested.
            while (restartReading)
            {
                restartReading = false;
                List<string> lstDisplayNames = new List<string>();
                List<string> lstFactoryNames = new List<string>();
                List<string> lstDeviceNames = new List<string>();
                List<string> lstDeviceDescriptions = new List<string>();
                List<string> lstUnits = new List<string>();
                linelength = 0L;
                StreamReaderExtensions.SetPosition(CVSStreamReader, linelength);
                string previousTimeText = "";
                while (CVSStreamReader.Peek() >= 0)
                {
                    string strline = StreamStaticClass.superReadLine(CVSStreamReader, ref linelength);

                    if (strline.StartsWith("#"))
                    {
                        strline = strline.Trim();
                        // "#date" sets the part start once, before any data row, and sets the
                        // session start if none is set. Fraction digits mean seconds here: padded
                        // or cut to six digits after "0.", so ".25" gives 0.25 s. Only stamps with
                        // ":" and a "/" or "-" date part are used, and a parse error is only
                        // logged.
                        if (strline.StartsWith("#date"))
                        {
                            string etlData = strline.Replace("#date", "").Trim().Trim(separator).Trim();

                            // gestisco il data !!!!
                            if (etlData.Contains(":"))
                            {
                                string value = etlData;
                                double nanosecond = 0d;
                                if (value.Contains("."))
                                {
                                    int pointIndex = value.IndexOf('.');
                                    int length = value.Length - pointIndex - 1;
                                    if (length > 0)
                                    {
                                        string tcicnsco = value.Substring(pointIndex + 1, length);
                                        if (tcicnsco.Length < 6)
                                            tcicnsco = tcicnsco.PadRight(6, '0');
                                        else if (tcicnsco.Length > 6)
                                            tcicnsco = tcicnsco.Insert(6, ".");
                                        tcicnsco = "0." + tcicnsco;
                                        nanosecond = StringModule.ValVirgoleDouble(tcicnsco, ref valueError);
                                    }
                                    value = value.Substring(0, pointIndex);
                                }
                                if (value.Contains("/") || value.Contains("-"))
                                {
                                    try
                                    {
                                        DateTime etlActual = System.Convert.ToDateTime(value).AddSeconds(nanosecond);
                                        if (!timeflagset)
                                        {
                                            DataInizioParte = etlActual; // dovrebbe esserci il data !
                                            if (!dataInizioSessioneINOUT_flag)
                                            {
                                                dataInizioSessioneINOUT = DataInizioParte;
                                                dataInizioSessioneINOUT_flag = true;
                                            }
                                            timeflagset = true;
                                        }
                                    }
                                    catch (System.Exception ex)
                                    {
                                        CommonModuleAC.SuperDebugPrint(ex.Message);
                                    }
                                }
                            }
                        }
                        // Metadata rows are split like data and get an empty first entry, e.g.
                        // "#unit;V;A" becomes "", "V", "A", so header column 1 takes "V".
                        if (strline.StartsWith("#displayname"))
                        {
                            strline = strline.Replace("#displayname", "").Trim().Trim(separator).Trim();
                            int numParti = RicavaNumeroPartiArrayDaSeparatore(strline, separator);
                            if (numParti > 0)
                            {
                                string[] commands = new string[numParti];
                                RicavaArrayDaSeparatore(strline, separator, numParti, ref commands);
                                lstDisplayNames = commands.ToList();
                                lstDisplayNames.Insert(0, ""); // lasciamo allineato con le colonne dell'intestazione
                            }
                        }
                        else if (strline.StartsWith("#factoryname"))
                        {
                            strline = strline.Replace("#factoryname", "").Trim().Trim(separator).Trim();
                            int numParti = RicavaNumeroPartiArrayDaSeparatore(strline, separator);
                            if (numParti > 0)
                            {
                                string[] commands = new string[numParti];
                                RicavaArrayDaSeparatore(strline, separator, numParti, ref commands);
                                lstFactoryNames = commands.ToList();
                                lstFactoryNames.Insert(0, "");
                            }
                        }
                        else if (strline.StartsWith("#devicename"))
                        {
                            strline = strline.Replace("#devicename", "").Trim().Trim(separator).Trim();
                            int numParti = RicavaNumeroPartiArrayDaSeparatore(strline, separator);
                            if (numParti > 0)
                            {
                                string[] commands = new string[numParti];
                                RicavaArrayDaSeparatore(strline, separator, numParti, ref commands);
                                lstDeviceNames = commands.ToList();
                                lstDeviceNames.Insert(0, ""); // lasciamo allineato con le colonne dell'intestazione
                            }
                        }
                        else if (strline.StartsWith("#devicedescription"))
                        {
                            strline = strline.Replace("#devicedescription", "").Trim().Trim(separator).Trim();
                            int numParti = RicavaNumeroPartiArrayDaSeparatore(strline, separator);
                            if (numParti > 0)
                            {
                                string[] commands = new string[numParti];
                                RicavaArrayDaSeparatore(strline, separator, numParti, ref commands);
                                lstDeviceDescriptions = commands.ToList();
                                lstDeviceDescriptions.Insert(0, ""); // lasciamo allineato con le colonne dell'intestazione
                            }
                        }
                        else if (strline.StartsWith("#unit"))
                        {
                            strline = strline.Replace("#unit", "").Trim().Trim(separator).Trim();
                            int numParti = RicavaNumeroPartiArrayDaSeparatore(strline, separator);
                            if (numParti > 0)
                            {
                                string[] commands = new string[numParti];
                                RicavaArrayDaSeparatore(strline, separator, numParti, ref commands);
                                lstUnits = commands.ToList();
                                lstUnits.Insert(0, ""); // aggiunto il canale tempo forzato senza unità di misura
                            }
                        }
                    }
                    else
                    {

                        // Data rows come after the header. A row that starts with the previous
                        // row's time text followed by the separator is skipped without being
                        // counted, which drops repeated time stamps.
                        if (headerRead && !string.IsNullOrEmpty(strline) && !strline.StartsWith(previousTimeText + separator.ToString()))
                        {
                            totalRowcounter++;
                            // numeroParti was fixed by the header line, so every row is split into
                            // the header's field count.
                            if (numeroParti == 0)
                            {
                                numeroParti = RicavaNumeroPartiArrayDaSeparatore(strline, separator);
                                splitedlines = new string[numeroParti];
                            }
                            RicavaArrayDaSeparatore(strline, separator, numeroParti, ref splitedlines);
                            atimeindex++;
                            endtime = atimeindex;

                            string timeText;
                            // Time text comes from the row index when there is no time column,
                            // from the synthetic step after a restart, or otherwise from the
                            // chosen column.
                            if (timeColumnIndex == -1)
                            {
                                offsSec = endtime;
                                timeText = atimeindex.ToString();
                            }
                            else if (timeStepSeconds > 0d)
                            {
                                timeText = StringModule.NUM_to_STRINGA_decimali_significativi(syntheticTime, 10, ".");
                                syntheticTime += timeStepSeconds;
                            }
                            else
                            {
                                timeText = splitedlines[timeColumnIndex];
                            }

                            try
                            {
                                // Clock time. The fraction is read as seconds with six digits,
                                // e.g. ".5" gives 0.5, and is removed before the stamp is parsed.
                                if (timeText.Contains(":")) // controllo la presenza di : per l'orario
                                {
                                    string value = timeText;
                                    double nanosecond = 0d;
                                    if (value.Contains("."))
                                    {
                                        int pointIndex = value.IndexOf('.');
                                        int length = value.Length - pointIndex - 1;
                                        if (length > 0)
                                        {
                                            string tcicnsco = value.Substring(pointIndex + 1, length);
                                            if (tcicnsco.Length < 6)
                                                tcicnsco = tcicnsco.PadRight(6, '0');
                                            else if (tcicnsco.Length > 6)
                                                tcicnsco = tcicnsco.Insert(6, ".");
                                            tcicnsco = "0." + tcicnsco;
                                            nanosecond = StringModule.ValVirgoleDouble(tcicnsco, ref valueError);
                                        }
                                        value = value.Substring(0, pointIndex);
                                    }

                                    DateTime etlActual;
                                    try
                                    {
                                        etlActual = System.Convert.ToDateTime(value);
                                    }
                                    catch (System.Exception ex1)
                                    {
                                        IxneLor.FormAndControlModule.Gestione_MsgBox(ownerform, "", ex1.Message, MsgBoxStyle.OkOnly, MessageBoxIcon.Hand);
                                        string[] bn1Mess = new string[0];
                                        // Answering Yes makes the user enter a positive step in
                                        // seconds; cancelling the entry ends the load. Then all
                                        // per-pass state, temp files and channel rows are reset,
                                        // and the file is read again with synthetic numeric times.
                                        // Answering No ends the load with false.
                                        if (LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.YesNo, 71, bn1Mess) == MsgBoxResult.Yes)
                                        {
                                            // l'utente indica il passo temporale e si rilegge il file
                                            while (timeStepSeconds <= 0.0d)
                                            {
                                                bool Interrompi = false;
                                                string InputBoxtemp = LanguageAndUIStaticClass.Filtered_Gestione_InputBox(ownerform, (short)CommonEnums.TipoDatoEnum.Floating_Type, bn1Mess, "1", "0123456789.", ref Interrompi, false);
                                                if (Interrompi)
                                                {
                                                    CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
                                                    return output;
                                                }
                                                try
                                                {
                                                    bool dummy = false;
                                                    timeStepSeconds = StringModule.ValVirgoleDouble(InputBoxtemp, ref dummy);
                                                }
                                                catch
                                                {
                                                    timeStepSeconds = 0;
                                                }
                                            }
                                            System.Array.Resize<double>(ref lstTiempo, 0);
                                            starttime = 0.0d;
                                            endtime = 0.0d;
                                            firstoffsetset = false;
                                            atimeindex = -1;
                                            CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
                                            lstTmpFileNames = new List<string>();
                                            lstTmpFileBIN = new List<BinaryWriter>();
                                            Channels.Rows.Clear();
                                            headerRead = false;
                                            dataInizioSessioneINOUT_flag = false;
                                            timeflagset = false;
                                            restartReading = true;
                                            // break leaves the line loop, and restartReading makes
                                            // the outer loop start a new pass.
                                            break;
                                        }
                                        CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
                                        return output;
                                    }

                                    // A stamp with a date part sets the part start, and the
                                    // session start if its flag is false, only on the first row.
                                    if (value.Contains("/") || value.Contains("-"))
                                    {
                                        DateTime etlApp = etlActual.AddSeconds(nanosecond);
                                        if (!timeflagset)
                                        {
                                            DataInizioParte = etlApp;
                                            if (!dataInizioSessioneINOUT_flag)
                                            {
                                                dataInizioSessioneINOUT = DataInizioParte;
                                                dataInizioSessioneINOUT_flag = true;
                                            }
                                            timeflagset = true;
                                        }
                                    }
                                    else
                                    {
                                        // A time-of-day stamp on the first row is placed on the
                                        // date of DataInizioParte, with its fraction added.
                                        if (!timeflagset)
                                        {
                                            // uso data iniziale
                                            DateTime tempodata = new DateTime(DataInizioParte.Year, DataInizioParte.Month, DataInizioParte.Day);
                                            tempodata = tempodata.AddHours(etlActual.Hour);
                                            tempodata = tempodata.AddMinutes(etlActual.Minute);
                                            tempodata = tempodata.AddSeconds(etlActual.Second);
                                            tempodata = tempodata.AddSeconds(nanosecond);
                                            DataInizioParte = tempodata;
                                            if (!dataInizioSessioneINOUT_flag)
                                            {
                                                dataInizioSessioneINOUT = DataInizioParte;
                                                dataInizioSessioneINOUT_flag = true;
                                            }
                                            timeflagset = true;
                                        }
                                    }
                                    // endtime is the seconds from the session start to the
                                    // whole-second stamp plus the fraction, e.g. a stamp 1 s after
                                    // the session start with ".5" gives 1.5.
                                    endtime = (etlActual - dataInizioSessioneINOUT).TotalSeconds + nanosecond; // da data iniziale
                                    DataFineParte = etlActual;
                                }
                                else
                                {
                                    // Numeric seconds: the whole text is the time. The split-off
                                    // integer and fraction are used only to place the part start
                                    // on the first row, e.g. "12.25" adds 12 s and 0.25 s to the
                                    // current start.
                                    string intervalocsotot = timeText;
                                    double nanoseconds = 0d;
                                    if (intervalocsotot.Contains("."))
                                    {
                                        int pointIndex = intervalocsotot.IndexOf('.');
                                        int length = intervalocsotot.Length - pointIndex - 1;
                                        if (length > 0)
                                        {
                                            string tcicnsco = intervalocsotot.Substring(pointIndex + 1, length);
                                            if (tcicnsco.Length < 6)
                                                tcicnsco = tcicnsco.PadRight(6, '0');
                                            else if (tcicnsco.Length > 6)
                                                tcicnsco = tcicnsco.Insert(6, ".");
                                            tcicnsco = "0." + tcicnsco;
                                            nanoseconds = StringModule.ValVirgoleDouble(tcicnsco, ref valueError);
                                        }
                                        intervalocsotot = intervalocsotot.Substring(0, pointIndex);
                                    }
                                    endtime = StringModule.ValVirgoleDouble(timeText, ref valueError);
                                    if (!timeflagset)
                                    {
                                        DateTime tempodata = new DateTime(DataInizioParte.Year, DataInizioParte.Month, DataInizioParte.Day);
                                        tempodata = tempodata.AddHours(DataInizioParte.Hour);
                                        tempodata = tempodata.AddMinutes(DataInizioParte.Minute);
                                        tempodata = tempodata.AddSeconds(DataInizioParte.Second);
                                        tempodata = tempodata.AddSeconds(StringModule.ValVirgoleDouble(intervalocsotot, ref valueError));
                                        tempodata = tempodata.AddSeconds(nanoseconds);
                                        DataInizioParte = tempodata;
                                        if (!dataInizioSessioneINOUT_flag)
                                        {
                                            dataInizioSessioneINOUT = DataInizioParte;
                                            dataInizioSessioneINOUT_flag = true;
                                        }
                                        timeflagset = true;
                                    }

                                    // Ticks are 100 ns, so endtime times 10,000,000 added to the
                                    // session start gives the end, e.g. 2.5 s adds 25,000,000.
                                    DateTime etlTempota = new DateTime(System.Convert.ToInt64(endtime * 10000d * 1000d + dataInizioSessioneINOUT.Ticks));
                                    DataFineParte = etlTempota;
                                }

                                // Interval checks apply only with a real time column. A too-short
                                // interval drops the row: atimeindex steps back, and continue
                                // skips the row's values and leaves previousTimeText unchanged.
                                if (atimeindex > 0 && timeColumnIndex != -1)
                                {
                                    if (endtime - offsSec < TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                                    {
                                        atimeindex--;
                                        continue;
                                    }
                                    // 2023/06/14
                                    double _freq = 1 / (endtime - offsSec);
                                    if (_difftimemax > _freq)
                                        _difftimemax = _freq;
                                    if (_difftimemin < _freq)
                                        _difftimemin = _freq;
                                }
                                offsSec = endtime;
                                // lstTiempo grows by 1000 slots whenever the estimate is exceeded,
                                // so a file longer than the estimate still loads.
                                if (atimeindex >= lstTiempo.Length)
                                    System.Array.Resize<double>(ref lstTiempo, lstTiempo.Length + 1000);
                                // Times are stored as seconds from the session start; starttime is
                                // the first of them and is used only to compute Duration.
                                lstTiempo[atimeindex] = endtime;
                                if (!firstoffsetset)
                                {
                                    starttime = endtime;
                                    firstoffsetset = true;
                                }
                            }
                            catch (System.Exception ex2)
                            {
                                CommonModuleAC.SuperDebugPrint(ex2.Message);
                                CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
                                return output;
                            }

                            previousTimeText = timeText;
                            for (int etlLok = 0; etlLok < splitedlines.Length; etlLok++)
                            {
                                try
                                {
                                    if (etlLok != timeColumnIndex)
                                    {
                                        int arrayIndex = etlLok;
                                        // Columns after the time column shift down by one, e.g.
                                        // with header "A;Time;B" field 0 is channel 0 and field 2
                                        // is channel 1.
                                        if (timeColumnIndex != -1 && etlLok > timeColumnIndex)
                                        {
                                            arrayIndex--;
                                        }
                                        string valori = splitedlines[etlLok];
                                        valori = StringModule.PULISCI_STRINGA(valori, false, false);
                                        valori = StringModule.PULISCI_STRINGA_DA_CARATTERE(valori, '?');
                                        double value = 0d;
                                        bool etlkRecherchTime_local = false;
                                        if (numericflag[arrayIndex])
                                        {
                                            if (legatimediverso[arrayIndex])
                                            {
                                                if (StringModule.ValidBinary(valori))
                                                {
                                                    legatimediverso[arrayIndex] = true;
                                                    string esa = StringModule.BIN_TO_ESA(valori);
                                                    value = StringModule.ValTollerante_BinEsaDecSeparatori("0x" + esa, ref etlkRecherchTime_local);
                                                    if (etlkRecherchTime_local)
                                                    {
                                                        numericflag[arrayIndex] = false;
                                                        value = 0;
                                                    }
                                                }
                                                else
                                                {
                                                    numericflag[arrayIndex] = false;
                                                    value = 0;
                                                }
                                            }
                                            else
                                            {
                                                value = StringModule.ValTollerante_BinEsaDecSeparatori(valori, ref etlkRecherchTime_local);
                                                if (etlkRecherchTime_local)
                                                {
                                                    if (StringModule.ValidBinary(valori))
                                                    {
                                                        legatimediverso[arrayIndex] = true;
                                                        string esa = StringModule.BIN_TO_ESA(valori);
                                                        value = StringModule.ValTollerante_BinEsaDecSeparatori("0x" + esa, ref etlkRecherchTime_local);
                                                        if (etlkRecherchTime_local)
                                                        {
                                                            numericflag[arrayIndex] = false;
                                                            value = 0;
                                                        }
                                                    }
                                                    else
                                                    {
                                                        numericflag[arrayIndex] = false;
                                                        value = 0;
                                                    }
                                                }
                                            }
                                        }
                                        else
                                        {
                                            value = 0;
                                        }

                                        lstTmpFileBIN[arrayIndex].Write(value);
                                    }
                                }
                                catch (System.Exception ex3)
                                {
                                    // Any failure while parsing or writing a value shows its
                                    // message and ends the load with false after the temp files
                                    // are removed.
                                    IxneLor.FormAndControlModule.Gestione_MsgBox(ownerform, "", ex3.Message, MsgBoxStyle.OkOnly, MessageBoxIcon.Hand);
                                    CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
                                    return output;
                                }
                            }
                        }
                        // The header builds one Channels row per column. A non-empty metadata
                        // entry at the same index overrides the name, display name, device name or
                        // unit, and the device description is encoded with enc and stored as
                        // Base64.
                        if (!headerRead && !string.IsNullOrEmpty(strline.Trim()))
                        {
                            if (numeroParti == 0)
                            {
                                numeroParti = RicavaNumeroPartiArrayDaSeparatore(strline, separator);
                                splitedlines = new string[numeroParti];
                            }
                            if (numeroParti == 0)
                            {
                                CVSStreamReader.Close();
                                return false;
                            }
                            RicavaArrayDaSeparatore(strline, separator, numeroParti, ref splitedlines);

                            for (int i = 0; i < numeroParti; i++)
                            {
                                string valori = StringModule.PULISCI_STRINGA(splitedlines[i], false, false);
                                valori = StringModule.PULISCI_STRINGA_DA_CARATTERE(valori, '?');

                                if (string.IsNullOrEmpty(valori))
                                    valori = "";

                                DataRow newRow = Channels.NewRow();
                                newRow["GUID"] = "";
                                if (lstFactoryNames.Count > i && lstFactoryNames[i] != "")
                                    newRow["Name"] = lstFactoryNames[i];
                                else
                                    newRow["Name"] = valori;
                                if (lstDisplayNames.Count > i && lstDisplayNames[i] != "")
                                    newRow["DisplayName"] = lstDisplayNames[i];
                                else
                                    newRow["DisplayName"] = valori;
                                if (lstDeviceNames.Count > i && lstDeviceNames[i] != "")
                                    newRow["DeviceName"] = lstDeviceNames[i];
                                else
                                    newRow["DeviceName"] = "";
                                if (lstDeviceDescriptions.Count > i && lstDeviceDescriptions[i] != "")
                                {
                                    byte[] asciiCodes = enc.GetBytes(lstDeviceDescriptions[i].ToCharArray());
                                    newRow["IDSymbolBase64"] = System.Convert.ToBase64String(asciiCodes);
                                }
                                else
                                    newRow["IDSymbolBase64"] = "";
                                if (lstUnits.Count > i && lstUnits[i] != "")
                                    newRow["Unit"] = lstUnits[i];
                                else
                                    newRow["Unit"] = "";
                                newRow["Formula"] = "";
                                newRow["Segment"] = 0;

                                bool isTimeChannel;
                                // Every column gets G1=1, O1=0, G2=0, O2=1, G3=1 and O3=0. The
                                // chosen time column gets Size 8, is remembered by index and is
                                // not added to Channels. Other columns become 4-byte floats; when
                                // no column matches, all columns are channels.
                                if (valori == timeChanName)
                                {
                                    newRow["G1"] = 1;
                                    newRow["O1"] = 0;
                                    newRow["G2"] = 0;
                                    newRow["O2"] = 1;
                                    newRow["G3"] = 1;
                                    newRow["O3"] = 0;
                                    // per compatibilità col TDM è necessario che i tempi siano a 64 bit
                                    newRow["Size"] = 8;
                                    timeColumnIndex = i;
                                    isTimeChannel = true;
                                }
                                else
                                {
                                    newRow["G1"] = 1;
                                    newRow["O1"] = 0;
                                    newRow["G2"] = 0;
                                    newRow["O2"] = 1;
                                    newRow["G3"] = 1;
                                    newRow["O3"] = 0;
                                    newRow["Size"] = 4;
                                    isTimeChannel = false;
                                }
                                newRow["Signed"] = false;
                                newRow["Isfloat"] = true;
                                newRow["Minimum"] = 0;
                                newRow["Maximum"] = 0;
                                newRow["Format"] = "";
                                if (!isTimeChannel)
                                    Channels.Rows.Add(newRow);
                            }

                            // Allocation mirrors the ETL loader: one temp file and writer per
                            // channel, a time buffer and channel objects sized by the row
                            // estimate.
                            CoordinatePuntiCanale = new MemoryBasedChannel[Channels.Rows.Count];

                            CanaleTempi = new MemoryBasedChannel[Channels.Rows.Count];

                            try
                            {
                                for (int i = 0; i < Channels.Rows.Count; i++)
                                {
                                    lstTmpFileNames.Add(TorriRix.FileSystem.GetECTTempFileName());
                                    lstTmpFileBIN.Add(new BinaryWriter(new FileStream(lstTmpFileNames[i], System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)));
                                }
                                lstTiempo = new double[ReadRows];
                            }
                            catch
                            {
                                string[] Mess = new string[0];
                                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, Mess);
                                CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
                                return false;
                            }
                            for (int i = 0; i <= Channels.Rows.Count - 1; i++)
                            {
                                MemoryBasedChannel _tempCoordinatePuntiCanale = new MemoryBasedChannel(ReadRows);
                                CoordinatePuntiCanale[i] = _tempCoordinatePuntiCanale;
                                CanaleTempi[i] = new MemoryBasedChannel(ReadRows);
                            }
                            numericflag = new bool[Channels.Rows.Count];
                            for (int i = 0; i <= Channels.Rows.Count - 1; i++)
                            {
                                numericflag[i] = true;
                            }

                            legatimediverso = new bool[Channels.Rows.Count];
                            for (int i = 0; i <= Channels.Rows.Count - 1; i++)
                            {
                                legatimediverso[i] = false;
                            }

                            // From the next line on, rows are treated as data.
                            headerRead = true;
                        }
                        if (progressoParte.Visible)
                        {
                            if (progressstep > 0)
                            {
                                if (totalRowcounter % progressstep == 0)
                                {
                                    int i = System.Convert.ToInt32(Conversion.Fix(totalRowcounter / progressstep));
                                    if (i > 10)
                                        i = 10;
                                    int val = i * 10;
                                    if (val < progressoParte.Maximum)
                                        progressoParte.Value = val;
                                }
                            }
                        }
                    }
                }
            }

            if (progressoParte.Visible)
                progressoParte.Value = progressoParte.Maximum;

            double _freqmean = 0.0d;
            // With a time column, Duration is the last time minus the first, and the mean rate is
            // intervals over Duration. Without one, the times become row indexes, Duration is 0
            // and all three rates are 1.
            if (timeColumnIndex != -1)
            {
                Duration = endtime - starttime;
                if (Duration > 0.0d)
                    _freqmean = (atimeindex) / Duration;
            }
            else
            {
                // crea il canale tempo
                for (int i = 0; i < lstTiempo.Length; i++)
                {
                    lstTiempo[i] = i;
                }
                Duration = 0;
                timeFlag = false;
                _freqmean = 1.0d;
                _difftimemax = 1.0d;
                _difftimemin = 1.0d;
            }
            // Trims the times to the accepted rows.
            System.Array.Resize<double>(ref lstTiempo, atimeindex + 1);
            for (int i = 0; i <= Channels.Rows.Count - 1; i++)
            {

                Channels.Rows[i]["IsNumeric"] = numericflag[i];
                Channels.Rows[i]["DataRecordCount"] = atimeindex + 1;

                CoordinatePuntiCanale[i].SetArrayLength(atimeindex + 1);
                double[] tempddouble = new double[0];
                if (!(CoordinatePuntiCanale[i].ResizeArray(ref tempddouble)))
                {
                    string[] Mess = new string[0];
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, Mess);
                    CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
                    return false;
                }

                // SetValues receives the channel's temp-file writer, and the files are closed and
                // deleted only after this loop.
                CoordinatePuntiCanale[i].SetValues(lstTmpFileBIN[i]);
                CanaleTempi[i].SetArrayLength(atimeindex + 1);

                if (!(CanaleTempi[i].ResizeArray(ref lstTiempo)))
                {
                    string[] Mess = new string[0];
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.OkOnly, 63, Mess);
                    CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
                    return false;
                }
                CanaleTempi[i].SetValues(lstTiempo);

                Channels.Rows[i]["VariableSamplingRate"] = true; // file forzato a variabile

                Channels.Rows[i]["AverageSamplingRate"] = _freqmean;
                Channels.Rows[i]["MinimumSamplingRate"] = _difftimemax;
                Channels.Rows[i]["MaximumSamplingRate"] = _difftimemin;
                Channels.Rows[i]["SourceIndex"] = i;
                Channels.Rows[i]["Managed"] = true;
            }

            CloseAndDeleteTempFiles(lstTmpFileNames, lstTmpFileBIN);
            // The session end returned to the caller is this part's last time stamp.
            dataFineSessioneINOUT = DataFineParte;
            return true;
        }

        /// <summary>
        /// Completes Channels after a load. It adds absent columns, computes each channel's value
        /// range once, fills empty display ranges and formats, and resolves duplicate names.
        /// partindex and showpartindex only decide which duplicate question is asked.
        /// </summary>
        public void FixChannelFields(System.Windows.Forms.Form ownerform, int partindex, bool showpartindex)
        {
            // Absent columns are added with defaults, and existing rows take those defaults.
            if (!Channels.Columns.Contains("IsFloat"))
            {
                DataColumn newCol = new DataColumn()
                {
                    ColumnName = "IsFloat",
                    DataType = typeof(System.Boolean),
                    DefaultValue = false
                };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("InterfaceName"))
            {
                DataColumn newCol = new DataColumn()
                {
                    ColumnName = "InterfaceName",
                    DataType = typeof(System.String),
                    DefaultValue = ""
                };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("LinePenWidth"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "LinePenWidth", DataType = typeof(System.Int32), DefaultValue = 1 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("LineType"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "LineType", DataType = typeof(System.Int32), DefaultValue = 0 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("Format"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "Format", DataType = typeof(System.String), AllowDBNull = true, DefaultValue = "" };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("G3"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "G3", DataType = typeof(System.Double), DefaultValue = 1 };
                Channels.Columns.Add(newCol);
            }
            if (!Channels.Columns.Contains("O3"))
            {
                DataColumn newCol = new DataColumn() { ColumnName = "O3", DataType = typeof(System.Double), DefaultValue = 0 };
                Channels.Columns.Add(newCol);
            }

            // The range is computed only when MinimumValue is absent; a table that already has it
            // keeps its stored ranges. Samples for which MDFUtility.HasValue is false are skipped,
            // and a channel with no such samples gets 0 to 0.
            if (!Channels.Columns.Contains("MinimumValue"))
            {
                // informazione canale minimo e massimo
                DataColumn newCol = new DataColumn()
                {
                    ColumnName = "MinimumValue",
                    DataType = typeof(double),
                    DefaultValue = 0,
                };
                Channels.Columns.Add(newCol);
                newCol = new DataColumn()
                {
                    ColumnName = "MaximumValue",
                    DataType = typeof(double),
                    DefaultValue = 0,
                };
                Channels.Columns.Add(newCol);

                // calcolo
                for (int i = 0; i <= CoordinatePuntiCanale.Length - 1; i++)
                {
                    // min and max start at the opposite extremes, so the first sample that counts
                    // sets both.
                    double min = double.MaxValue;
                    double max = double.MinValue;
                    double[] values = new double[0];
                    CoordinatePuntiCanale[i].GetValues(ref values);
                    int tempi = 0;
                    Int32 etlk = 0;
                    {
                        var endValue = CoordinatePuntiCanale[i].GetArrayLength() - 1;
                        int stepValue = 1;
                        if (etlk <= endValue)
                        {
                            do
                            {
                                if (MDFUtility.HasValue(values[etlk]))
                                {
                                    tempi++;

                                    if (max < values[etlk])
                                        max = values[etlk];
                                    if (min > values[etlk])
                                        min = values[etlk];
                                }

                                etlk += stepValue;
                            }
                            while (etlk <= endValue);
                        }
                    }

                    if (tempi == 0)
                    {
                        min = 0;
                        max = 0;
                    }
                    Channels.Rows[i]["MinimumValue"] = min;
                    Channels.Rows[i]["MaximumValue"] = max;
                }
            }

            // imposta scala canali
            Int32 etlk1 = 0;
            {
                var endValue = CoordinatePuntiCanale.Length - 1;
                int stepValue = 1;
                if (etlk1 <= endValue)
                {
                    do
                    {
                        // A stored display range of exactly 0 to 0 is replaced by the measured
                        // range.
                        if (System.Convert.ToDouble(Channels.Rows[etlk1]["Minimum"]) == 0d && System.Convert.ToDouble(Channels.Rows[etlk1]["Maximum"]) == 0d)
                        {
                            Channels.Rows[etlk1]["Minimum"] = Channels.Rows[etlk1]["MinimumValue"];
                            Channels.Rows[etlk1]["Maximum"] = Channels.Rows[etlk1]["MaximumValue"];
                        }
                        if (Channels.Rows[etlk1]["Format"] == System.DBNull.Value || Channels.Rows[etlk1]["Format"] == null || (string)Channels.Rows[etlk1]["Format"] == "")
                        {
                            // A null, DBNull or empty Format gets a default. The casts need
                            // IsFloat, MinimumValue, MaximumValue and the four gains to hold
                            // non-null values of exactly these types.
                            Channels.Rows[etlk1]["Format"] = DefaultFormat(
                                (bool)Channels.Rows[etlk1]["IsFloat"],
                                (double)Channels.Rows[etlk1]["MinimumValue"],
                                (double)Channels.Rows[etlk1]["MaximumValue"],
                                (double)Channels.Rows[etlk1]["G1"],
                                (double)Channels.Rows[etlk1]["O1"],
                                (double)Channels.Rows[etlk1]["G2"],
                                (double)Channels.Rows[etlk1]["O2"]
                                );
                        }
                        // A display range narrower than 0.0001 is widened by 1 on each side of the
                        // measured values, e.g. a flat signal at 5 is shown from 4 to 6.
                        double reb = Math.Abs(System.Convert.ToDouble(Channels.Rows[etlk1]["Minimum"]) - System.Convert.ToDouble(Channels.Rows[etlk1]["Maximum"]));
                        if (reb < 0.0001)
                        {
                            Channels.Rows[etlk1]["Minimum"] = System.Convert.ToDouble(Channels.Rows[etlk1]["MinimumValue"]) - 1;
                            Channels.Rows[etlk1]["Maximum"] = System.Convert.ToDouble(Channels.Rows[etlk1]["MaximumValue"]) + 1;
                        }

                        etlk1 += stepValue;
                    }
                    while (etlk1 <= endValue);
                }
            }

            // NOMI CANALI

            bool flagSiDuplicatiNew = false;
            // Stops at the first pair of equal names, which is enough to know that renaming or
            // merging is needed.
            for (int i = 0; i <= CoordinatePuntiCanale.Length - 1; i++)
            {
                for (int j = i + 1; j <= CoordinatePuntiCanale.Length - 1; j++)
                {
                    if (Channels.Rows[i]["Name"].ToString() == Channels.Rows[j]["Name"].ToString())
                    {
                        flagSiDuplicatiNew = true;
                        break;
                    }
                }
                if (flagSiDuplicatiNew)
                    break;
            }
            if (flagSiDuplicatiNew)
            {
                bool msgCONCAT;
                // Merging is automatic when the setting allows it; otherwise the user is asked,
                // with the part number in the question when showpartindex is set.
                if (m_ConcatenaDuplicatedChannels)
                {
                    msgCONCAT = true;
                }
                else
                {
                    string[] strMsg5 = null;
                    MsgBoxResult outpk;
                    if (showpartindex)
                    {
                        Array.Resize(ref strMsg5, 1);
                        strMsg5[0] = partindex.ToString();
                        outpk = LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.YesNo, 68, strMsg5);
                    }
                    else
                    {
                        outpk = LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.YesNo, 61, strMsg5);
                    }
                    msgCONCAT = outpk == MsgBoxResult.Yes;
                }

                List<string> lstNomiDuplicati = new List<string>();
                List<Int32> lstIndex = new List<Int32>();

                string[] strResul = new string[0];
                Array.Resize<string>(ref strResul, CoordinatePuntiCanale.Length);

                for (int i = 0; i <= CoordinatePuntiCanale.Length - 1; i++)
                {
                    strResul[i] = "";
                }

                // Each name not yet assigned claims its own slot and then compares later
                // unassigned channels with the same name on G1 to O3. For example, three channels
                // named Speed with no merge become Speed_001, Speed_002 and Speed_003. With
                // merging and equal coefficients, the later ones keep the name and are set not
                // Managed.
                for (int i = 0; i <= CoordinatePuntiCanale.Length - 1; i++)
                {
                    if (strResul[i] == "")
                    {
                        int contatore = 1;
                        strResul[i] = Channels.Rows[i]["Name"].ToString();
                        for (int j = i + 1; j <= CoordinatePuntiCanale.Length - 1; j++)
                        {

                            if (strResul[j] == "")
                            {
                                bool ConUgualianza = true;
                                if (Channels.Rows[i]["Name"].ToString() != Channels.Rows[j]["Name"].ToString())
                                {
                                    ConUgualianza = false;
                                }
                                else
                                {
                                    lstNomiDuplicati.Add((string)Channels.Rows[j]["Name"]);
                                    lstIndex.Add(i);
                                    lstIndex.Add(j);
                                    Int32 etlk6 = 0;
                                    {
                                        var endValue = Channels.Columns.Count - 1;
                                        int stepValue = 1;
                                        if (etlk6 <= endValue)
                                        {
                                            do
                                            {
                                                string jhjh = Channels.Columns[etlk6].ColumnName;

                                                // il confronto vale per tutti i coefficienti di conversione
                                                if (jhjh == "G1" || jhjh == "O1" || jhjh == "G2" || jhjh == "O2" || jhjh == "G3" || jhjh == "O3")
                                                {
                                                    if (Channels.Rows[i][etlk6].ToString() != Channels.Rows[j][etlk6].ToString())
                                                    {

                                                        ConUgualianza = false;
                                                    }
                                                }
                                                etlk6 += stepValue;
                                                if (!ConUgualianza)
                                                {
                                                    break;
                                                }
                                            }
                                            while (etlk6 <= endValue);
                                        }
                                    }
                                    // Differing coefficients, or a refusal to merge, rename both
                                    // channels with a three-digit counter: the first always gets
                                    // _001 and each later one the next number.
                                    if (ConUgualianza == false | msgCONCAT == false)
                                    {
                                        strResul[i] = Channels.Rows[i]["Name"].ToString() + "_" + System.Convert.ToString(1).PadLeft(3, System.Convert.ToChar("0"));
                                        contatore++;
                                        strResul[j] = Channels.Rows[i]["Name"].ToString() + "_" + System.Convert.ToString(contatore).PadLeft(3, System.Convert.ToChar("0"));
                                    }
                                }
                                // A merged duplicate keeps an empty result slot, so the outer loop
                                // later gives it back its own name.
                                if (ConUgualianza == true & msgCONCAT == true)
                                {
                                    Channels.Rows[j]["Managed"] = false;
                                }
                            }
                        }
                    }
                }
                // The report runs while Name still holds the old names; only afterwards is every
                // row renamed from strResul.
                if (lstNomiDuplicati.Count > 0)
                {
                    lstIndex = (from a in lstIndex select a).Distinct().ToList();
                    ShowDuplicatedChannelsReport(ownerform, lstIndex, strResul);

                    // riassegno i nomi
                    for (int i = 0; i <= CoordinatePuntiCanale.Length - 1; i++)
                    {
                        Channels.Rows[i]["Name"] = strResul[i];
                    }
                }
            }
        }

        /// <summary>
        /// Shows a text report of the duplicated channels when the setting allows it and the user
        /// agrees. Rows are the indexes in etlidx, sorted by old name and then by index, with a
        /// blank line before each new name.
        /// </summary>
        private void ShowDuplicatedChannelsReport(System.Windows.Forms.Form ownerform, List<Int32> etlidx, string[] Newstr)
        {
            if (!m_ShowDuplicatedChannels)
                return;

            string[] strMsg = null;
            if (LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ownerform, MsgBoxStyle.YesNo, 67, strMsg) == MsgBoxResult.No)
                return;


            DataTable tabl = new DataTable();
            DataColumn newCol = new DataColumn() { ColumnName = "Index", DataType = typeof(System.Int32), DefaultValue = 0 };
            tabl.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "OldName", DataType = typeof(System.String), DefaultValue = "" };
            tabl.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "NewName", DataType = typeof(System.String), DefaultValue = "" };
            tabl.Columns.Add(newCol);
            newCol = new DataColumn() { ColumnName = "Managed", DataType = typeof(System.Boolean), DefaultValue = true };
            tabl.Columns.Add(newCol);

            for (int i = 0; i <= CoordinatePuntiCanale.Length - 1; i++)
            {
                if (etlidx.Contains(i))
                {

                    DataRow newR = tabl.NewRow();
                    newR["Index"] = i;
                    newR["OldName"] = Channels.Rows[i]["Name"].ToString();
                    newR["NewName"] = Newstr[i];
                    newR["Managed"] = (bool)Channels.Rows[i]["Managed"];
                    tabl.Rows.Add(newR);
                }
            }
            // Sorting by OldName and then Index groups each set of duplicates in channel order.
            DataView tempview = tabl.DefaultView;
            tempview.Sort = "OldName ASC, Index ASC";
            DataTable sortedTable = tempview.ToTable();

            string testo = "";
            string[] Mess = new string[0];
            testo += LanguageAndUIStaticClass.VoceDiDatabaseMenu("MsgBox", "MSG62", Mess);
            testo += "\n";

            string oldname = "";
            for (int i = 0; i <= sortedTable.Rows.Count - 1; i++)
            {
                int indic = (int)sortedTable.Rows[i]["Index"];
                string ocname = (string)sortedTable.Rows[i]["OldName"];
                string ncname = (string)sortedTable.Rows[i]["NewName"];
                bool flag = (bool)sortedTable.Rows[i]["Managed"];
                // A blank line separates each group of equal old names.
                if (ocname != oldname)
                {
                    testo += "\n";
                }
                string appnm;
                if (flag == true)
                {
                    appnm = " -> " + ncname;
                }
                else
                {
                    appnm = " X";
                }
                // Each line reads "(index) name (G1,O1,G2,O2) -> new name", e.g. "(3) Speed
                // (1,0,0,1) -> Speed_002", or ends in " X" for a channel set not Managed. G3 and
                // O3 are appended only when their text differs from "1" and "0".
                string etlcoef = " (" + Channels.Rows[indic]["G1"].ToString() + "," + Channels.Rows[indic]["O1"].ToString() + "," + Channels.Rows[indic]["G2"].ToString() + "," + Channels.Rows[indic]["O2"].ToString();
                if (Channels.Rows[indic]["G3"].ToString() != "1" || Channels.Rows[indic]["O3"].ToString() != "0")
                {
                    etlcoef = etlcoef + "  " + Channels.Rows[indic]["G3"].ToString() + "," + Channels.Rows[indic]["O3"].ToString();
                }
                etlcoef += ") ";

                testo += "(" + indic.ToString() + ") " + ocname + etlcoef + appnm + "\n";
                oldname = ocname;
            }
            EvneZa.ShowTemporaryTextContentInDefaultApplicationOrECTRTFEditorAndWaitForExit(testo);
        }

        /// <summary>
        /// Returns "0" for an integer channel whose O1 and G2 are 0 and whose G1 is a whole
        /// multiple of O2 and at least O2, e.g. G1=2 and O2=1. Otherwise the decimals shrink as the
        /// range grows: a span up to 1 gives "0.####", up to 10 "0.###", up to 100 "0.##", up to
        /// 1000 "0.#", and above that "0". With O2 equal to 0 the modulo is NaN, so the range rule
        /// applies.
        /// </summary>
        public string DefaultFormat(bool IsFloat, double minimum, double maximum, double g1, double o1, double g2, double o2)
        {
            if (!IsFloat && o1 == 0d && g2 == 0d && g1 >= o2 && (g1 % o2) == 0)
                return "0";

            double diffminmax = (maximum - minimum);
            if (diffminmax <= 1d)
                return "0.####";
            if (diffminmax <= 10d)
                return "0.###";
            if (diffminmax <= 100d)
                return "0.##";
            if (diffminmax <= 1000d)
                return "0.#";
            return "0";
        }

        /// <summary>
        /// Counts fields as the number of separators plus one, e.g. "a;b;c" gives 3, "a;" gives 2
        /// and an empty string gives 1; quoting is not recognized.
        /// </summary>
        public int RicavaNumeroPartiArrayDaSeparatore(string contenuto, char separatore)
        {
            int resul = 1;
            int indUltimo = 0;
            while (true)
            {
                indUltimo = contenuto.IndexOf(separatore, indUltimo);
                if (indUltimo == -1)
                    break;
                indUltimo++;
                resul++;
            }
            return resul;
        }

        /// <summary>
        /// Fills Stringarray with trimmed fields and stops after NumeroParti of them; the appended
        /// separator closes the last field. The array needs at least NumeroParti slots. Extra
        /// fields are ignored, and slots past the last field keep their previous content. For
        /// example, "a; b;c" with 3 parts gives "a", "b" and "c".
        /// </summary>
        public void RicavaArrayDaSeparatore(string contenuto, char separatore, int NumeroParti, ref string[] Stringarray)
        {
            contenuto = contenuto + separatore;
            int etlIndex = -1;
            int precedente_trovato = 0;
            int etlMaxparti = NumeroParti - 1;
            int etlLarghezza = contenuto.Length - 1;
            int etlRaffi = 0;
            while (etlRaffi <= etlLarghezza)
            {
                if (contenuto[etlRaffi] == separatore)
                {
                    etlIndex++;
                    Stringarray[etlIndex] = contenuto.Substring(precedente_trovato, etlRaffi - precedente_trovato).Trim();
                    precedente_trovato = etlRaffi + 1;
                    if (etlIndex == etlMaxparti)
                        break;
                }
                etlRaffi++;
            }
        }

        /// <summary>
        /// Replaces targetTable's rows with copies of the sourceTable rows that match filter; an
        /// empty filter selects every row. ItemArray copies values by column position, so both
        /// tables need compatible columns in the same order.
        /// </summary>
        public void CopyTables(DataTable sourceTable, DataTable targetTable, string filter = "")
        {
            targetTable.Rows.Clear();
            DataRow[] sourceRows = sourceTable.Select(filter);
            foreach (DataRow sourceRow in sourceRows)
            {
                DataRow newRow = targetTable.NewRow();
                newRow.ItemArray = sourceRow.ItemArray;
                targetTable.Rows.Add(newRow);
            }
        }

        // Salvare memoria
        public void Clean()
        {
            // Resets the shared time tolerance and asks every channel to release its data; the
            // part keeps its arrays and its Channels table.
            TimeAndFrequencyStaticClass.ResetTolleranzaTempi();
            foreach (MemoryBasedChannel ch in CanaleTempi)
            {
                ch.Clean();
            }
            foreach (MemoryBasedChannel ch in CoordinatePuntiCanale)
            {
                ch.Clean();
            }
        }

    }

}
