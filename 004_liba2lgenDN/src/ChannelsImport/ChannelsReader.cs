/*
 * Turns each row of the "Channels" table into a Measurement, checks the exportable ones and
 * publishes the accepted ones in Channels, keyed by factory name. Rows come in FactoryName order,
 * and each cell is copied by matching its column name; the Type column also sets IsSigned and a
 * validity flag. After JoinReaderFields the row's name, size and type are checked. Every failure
 * adds a "Sw Name" block to the shared messages builder and clears success, while reading
 * continues so all bad rows are reported. GroupIds gathers the group ids of every row read,
 * whether or not it is accepted.
 */
using lib_a2lgen_DN;
using static lib_a2lgen_DN.A2LGen;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace ChannelsImport
{
    class ChannelsReader
    {
        /// <summary>
        /// Accepted exportable measurements keyed by factory name, added in ordinal name order at
        /// the end of the constructor.
        /// </summary>
        internal readonly Dictionary<string,Measurement> Channels;
        /// <summary>
        /// Union of ids from every row's GroupID cell, including rows later dropped or rejected.
        /// </summary>
        internal readonly HashSet<string> GroupIds;
        /// <summary>
        /// languageIndex chooses the name and description columns, e.g. 0 reads "VarNameL0" and
        /// "DescL0". messages is only appended to. success ends false if any exportable row fails a
        /// check or repeats a name.
        /// </summary>
        internal ChannelsReader(DataSet dataSet, int languageIndex, StringBuilder messages, out bool success)
        {
            Channels = new Dictionary<string, Measurement>();
            GroupIds = new HashSet<string>();
            success = true;
            // Staging map of rows that passed; a later exportable row with an existing name is
            // reported rather than stored.
            var validItems = new Dictionary<string, Measurement>
                ();
            var varNameColumn = "VarNameL" + Convert.ToString(languageIndex);
            var descriptionColumn = "DescL" + Convert.ToString(languageIndex);
            // The "Channels" table must exist. All rows are returned sorted by FactoryName, and
            // that order decides which of two rows with the same name is kept.
            foreach (var row in dataSet.Tables["Channels"].Select("", "FactoryName"))
            {
                // Stays true when the table has no Type column, so only a present but unknown type
                // value rejects the row on this ground.
                bool isTypeValid = true;
                // Rows count as exportable unless an Exportable column says otherwise.
                Measurement measurement = new Measurement()
                {
                    Groups = new List<string>(),
                    IsExportable = true
                };                
                // Unknown columns are ignored. The direct casts throw on DBNull cells, so cast
                // columns need a value in every row.
                foreach (DataColumn column in dataSet.Tables["Channels"].Columns)
                {
                    // Address is hex text, e.g. "2A" gives 42.
                    if (column.ColumnName == "FactoryName")
                        measurement.FactoryName = (string)row[column];
                    else if (column.ColumnName == "Address")
                        measurement.Address = Convert.ToUInt32(Convert.ToString(row[column]), 16);
                    else if (column.ColumnName == varNameColumn)
                        measurement.VarName = (string)row[column];
                    else if (column.ColumnName == descriptionColumn)
                    {
                        measurement.Description = (string)row[column];
                        measurement.Description = measurement.Description.ReplaceDoubleQuoteWithEscapeSequence().RemoveNewLine();
                    }                        
                    else if (column.ColumnName == "Type")
                    {
                        // Type sets IsSigned: 256 and 257 are signed, while 0, 1, 512, 768, 1024
                        // and 1280 are unsigned, and any other value marks the row invalid. If the
                        // table also has a Signed column, whichever of the two comes later in
                        // column order sets IsSigned last.
                        measurement.DataType = Convert.ToUInt32(row[column]);
                        switch (measurement.DataType)
                        {
                            case 256:
                            case 257:
                                measurement.IsSigned = true;
                                break;

                            case 0:
                            case 1:
                            case 512:
                            case 768:
                            case 1024:
                            case 1280:
                                measurement.IsSigned = false;
                                break;

                            default:
                                isTypeValid = false;
                                break;
                        }
                    }
                    else if (column.ColumnName == "Unit")
                        measurement.Unit = (string)row[column];
                    else if (column.ColumnName == "NByte")
                        measurement.ByteCount = Convert.ToUInt32(row[column]);
                    else if (column.ColumnName == "O1")
                        measurement.Offset1 = (double)row[column];
                    else if (column.ColumnName == "G1")
                        measurement.Gain1 = (double)row[column];
                    else if (column.ColumnName == "O2")
                        measurement.Offset2 = (double)row[column];
                    else if (column.ColumnName == "G2")
                        measurement.Gain2 = (double)row[column];
                    else if (column.ColumnName == "Channel_ScalingID")
                        measurement.ScalingId = (string)row[column];
                    else if (column.ColumnName == "GroupID")
                    {
                        measurement.GroupId = (string)row[column];
                        // Split on ';', so "X;Y" gives X and Y and an empty cell gives one empty
                        // id; the reader-wide set keeps each id once.
                        var groups = measurement.GroupId.Split(';').ToList();
                        measurement.Groups.AddRange(groups);
                        foreach (var group in groups)
                            GroupIds.Add(group);
                    }
                    else if (column.ColumnName == "Min")
                    {
                        // HasMin is set true only here, when the table has a Min column; HasMax
                        // works the same way for Max.
                        measurement.Min = (double)row[column];
                        measurement.HasMin = true;
                    }
                    else if (column.ColumnName == "Max")
                    {
                        measurement.Max = (double)row[column];
                        measurement.HasMax = true;
                    }
                    else if (column.ColumnName == "MinGraph")
                        measurement.MinGraph = (double)row[column];
                    else if (column.ColumnName == "MaxGraph")
                        measurement.MaxGraph = (double)row[column];
                    else if (column.ColumnName == "Format")
                        measurement.Format = (string)row[column];
                    else if (column.ColumnName == "Signed")
                        measurement.IsSigned = (bool)row[column];
                    else if (column.ColumnName == "ELFVarType")
                        measurement.IsElfVarType3 = Convert.ToUInt32(row[column]) == 3;
                    else if (column.ColumnName == "Exportable")
                        measurement.IsExportable = (bool)row[column];
                    else if (column.ColumnName == "Open")
                        measurement.IsOpen = (bool)row[column];
                    else if (column.ColumnName == "Notes")
                    {
                        // Notes only get quotes escaped and keep line breaks, whereas descriptions
                        // also have line breaks removed.
                        measurement.Notes = (string)row[column];
                        measurement.Notes = measurement.Notes.ReplaceDoubleQuoteWithEscapeSequence();
                    }
                    else if (column.ColumnName == "ECT_FactoryName")
                        measurement.EctFactoryName = (string)row[column];
                    else if (column.ColumnName == "ECT_VarName_0")
                        measurement.EctVarName0 = (string)row[column];
                    else if (column.ColumnName == "ECT_VarName_1")
                        measurement.EctVarName1 = (string)row[column];
                    else if (column.ColumnName == "ECT_Description_0")
                    {
                        // ECT descriptions get the same quote escaping and line break removal as
                        // Description.
                        measurement.EctDescription0 = (string)row[column];
                        measurement.EctDescription0 = measurement.EctDescription0.ReplaceDoubleQuoteWithEscapeSequence().RemoveNewLine();
                    }
                    else if (column.ColumnName == "ECT_Description_1")
                    {
                        measurement.EctDescription1 = (string)row[column];
                        measurement.EctDescription1 = measurement.EctDescription1.ReplaceDoubleQuoteWithEscapeSequence().RemoveNewLine();
                    }
                    else if (column.ColumnName == "ECT_ASAPName")
                        measurement.EctAsapName = (string)row[column];
                    else if (column.ColumnName == "CorrectionType")
                        measurement.CorrectionType = Convert.ToInt32(row[column]);
                    else if (column.ColumnName == "Default")
                        measurement.DefaultValue = Convert.ToDouble(row[column]);
                    else if (column.ColumnName == "WriteDefaultValueIfDisabled")
                        measurement.WriteDefaultValueIfDisabled = (bool)row[column];
                    else if (column.ColumnName == "Logger")
                        measurement.Logger = (bool)row[column];
                    else if (column.ColumnName == "LoggerNBytes")
                        measurement.LoggerByteCount = Convert.ToInt32(row[column]);
                    else if (column.ColumnName == "LoggerMaxPer")
                        measurement.LoggerMaxPeriod = Convert.ToInt32(row[column]);
                    else if (column.ColumnName == "IsArray")
                        measurement.IsArray = Convert.ToBoolean(row[column]);
                    else if (column.ColumnName == "UseMaxSize")
                        measurement.UseMaxSize = Convert.ToBoolean(row[column]);
                    else if (column.ColumnName == "NByteSingleValue")
                        measurement.SingleValueByteCount = Convert.ToUInt32(row[column]);
                }
                // Called once all columns are copied, before the exportable check and the
                // validation read the measurement.
                measurement.JoinReaderFields();
                // Non-exportable rows are dropped without a message and leave success unchanged.
                if (measurement.IsExportable)
                {
                    var match = Regex.Match(measurement.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase);
                    // Sizes 1, 2, 4 and 8 pass for any type, while other nonzero sizes pass only
                    // with type 512, 768, 1024 or 1280. E.g. size 16 with type 1024 passes, size 3
                    // with type 0 fails, and size 0 or an invalid type fails regardless.
                    if (!match.Success || measurement.ByteCount == 0 || (measurement.ByteCount != 1 && measurement.ByteCount != 2 && measurement.ByteCount != 4 && measurement.ByteCount != 8 && measurement.DataType != 0x400 && measurement.DataType != 0x300 && measurement.DataType != 0x200 && measurement.DataType != 0x500) || !isTypeValid)
                    {
                        // Header line with name, type and size, then one indented line per failed
                        // check, then a blank line.
                        messages.Append("Sw Name: ").Append(measurement.FactoryName).Append(" - Type: ").Append(measurement.DataType).Append(" - Size: ").Append(measurement.ByteCount).Append(StaticClass.NewLine);
                        if (!Regex.Match(measurement.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                            messages.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.NewLine);
                        if (measurement.ByteCount == 0)
                            messages.Append("   Size is 0.").Append(StaticClass.NewLine);
                        if (measurement.ByteCount != 1 && measurement.ByteCount != 2 && measurement.ByteCount != 4 && measurement.ByteCount != 8 && measurement.DataType != 0x400 && measurement.DataType != 0x300 && measurement.DataType != 0x200 && measurement.DataType != 0x500)
                            messages.Append($"   Incorrect type for size > 8, should be {0x400} or " + $"{0x300} or " + $"{0x200} or " + $"{0x500},. Or incorrect size for type.").Append(StaticClass.NewLine);
                        if (!isTypeValid)
                            messages.Append($"   Incorrect type, should be {0}, " + $"{1}," + $"{0x100}, " + $"{0x101}, " + $"{0x200}, " + $"{0x300}, " + $"{0x400}, " + $"{0x500}.").Append(StaticClass.NewLine);
                        messages.Append(StaticClass.NewLine);
                        success = false;
                    }
                    else if (!validItems.Keys.Contains(measurement.FactoryName))
                        validItems.Add(measurement.FactoryName, measurement);
                    else
                    {
                        // A repeated name gets a short block naming only the row, and the first
                        // accepted row stays.
                        messages.Append("Sw Name: ").Append(measurement.FactoryName).Append(StaticClass.NewLine);
                        messages.Append("   Factory name is used more than once.").Append(StaticClass.NewLine);
                        messages.Append(StaticClass.NewLine);
                        success = false;
                    }
                }
            }
            // Keys are copied and sorted ordinally, so uppercase sorts before lowercase ("Zeta"
            // before "alpha"), and each one is added back to Channels in that order.
            string[] names = new string[validItems.Count];
            int i = 0;
            foreach (var entry in validItems) names[i++] = entry.Key;
            Array.Sort(names, StringComparer.Ordinal);
            for (i = 0; i < names.Length; i++)
                if (validItems.TryGetValue(names[i], out var value))
                    Channels.Add(names[i], value);
        }
    }
}
