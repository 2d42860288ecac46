/*
 * Turns each row of the "CalibrationValues" table into a Characteristic2, checks the exportable
 * ones and publishes the accepted ones in CalibrationValues, keyed by factory name. Rows are
 * visited in FactoryName order. Each cell is copied by matching its column name, then
 * RepresentationType is defaulted from Type and the row is checked. Every problem adds a "Sw Name"
 * block to the shared messages builder and clears success, but reading carries on, so one pass
 * reports all bad rows. GroupIds gathers the group ids of every row read, including rows later
 * dropped or rejected.
 */
using lib_a2lgen_DN;
using static lib_a2lgen_DN.A2LGen;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace CalibrationValuesImport
{
    class CalibrationValuesReader
    {
        /// <summary>
        /// Union of all group ids seen in the GroupID column, filled while rows are read, so it
        /// also holds ids of non-exportable and rejected rows.
        /// </summary>
        internal readonly HashSet<string> GroupIds;
        /// <summary>
        /// Accepted exportable items keyed by factory name, filled only at the end of the
        /// constructor from validItems, in ordinal name order.
        /// </summary>
        internal readonly Dictionary<string,Characteristic2> CalibrationValues;
        /// <summary>
        /// languageIndex selects which localized name and description columns are read. messages is
        /// appended to and never cleared. success ends false if any exportable row was rejected or
        /// duplicated.
        /// </summary>
        internal CalibrationValuesReader(DataSet dataSet, int languageIndex, StringBuilder messages, out bool success)
        {
            GroupIds = new HashSet<string>();
            CalibrationValues = new Dictionary<string, Characteristic2>();
            success = true;
            // Staging map for rows that pass the checks; a later exportable row with the same
            // factory name is reported instead of replacing the first.
            var validItems = new Dictionary<string, Characteristic2>();
            // With languageIndex 1 this reads "VarNameL1" and "DescL1"; columns for other
            // languages match no branch and are ignored.
            var varNameColumn = "VarNameL" + languageIndex;
            var descriptionColumn = "DescL" + languageIndex;
            // The table must exist, since a missing name gives null here. Select with an empty
            // filter returns all rows sorted by FactoryName, and this order decides which of two
            // rows with the same name is kept, as the first one reached wins.
            foreach (var row in dataSet.Tables["CalibrationValues"].Select("", "FactoryName"))
            {
                // Defaults apply when the table lacks a column; IsExportable starts true, so a table
                // without "Exportable" treats every row as exportable, and RepresentationType starts null so
                // the type-based default below can tell it was not supplied.
                Characteristic2 item = new Characteristic2()
                {
                    GroupIds = new List<string>(),
                    IsExportable = true,
                    ReferenceFactoryName = "",
                    ReferenceVarName0 = "",
                    ReferenceVarName1 = "",
                    ReferenceDescription0 = "",
                    ReferenceDescription1 = "",
                    ReferenceAsapName = "",
                    AsapUsesElfAddress = false,
                    IsArray = false,
                    UseMaxSize = false,
                    ElementSize = 0,
                    Notes = "",
                    RepresentationType = null
                };
                // Every column is tested against each known name and unknown columns are skipped.
                // The direct casts such as (string) or (double) throw when a cell holds DBNull, so
                // those columns need a value in every row.
                foreach (DataColumn column in dataSet.Tables["CalibrationValues"].Columns)
                {
                    // Address is read as hex text, e.g. "1F00" gives 7936.
                    if (column.ColumnName == "FactoryName")
                        item.FactoryName = (string)row[column];
                    else if (column.ColumnName == "Address")
                        item.Address = Convert.ToUInt32(Convert.ToString(row[column]), 16);
                    else if (column.ColumnName == varNameColumn)
                        item.VarName = (string)row[column];
                    else if (column.ColumnName == descriptionColumn)
                    {
                        // Descriptions have double quotes escaped and line breaks removed, while
                        // Notes further down only get quotes escaped and keep their line breaks.
                        item.Description = (string)row[column];
                        item.Description = item.Description.ReplaceDoubleQuoteWithEscapeSequence().RemoveNewLine();
                    }
                    else if (column.ColumnName == "Type")
                        item.Type = Convert.ToUInt32(row[column]);
                    else if (column.ColumnName == "Var_Unit")
                        item.VarUnit = (string)row[column];
                    else if (column.ColumnName == "NByte")
                        item.ByteSize = Convert.ToUInt32(row[column]);
                    else if (column.ColumnName == "Var_Min")
                        item.MinValue = (double)row[column];
                    else if (column.ColumnName == "Var_Max")
                        item.MaxValue = (double)row[column];
                    else if (column.ColumnName == "Var_MinEdit")
                        item.MinEditValue = (double)row[column];
                    else if (column.ColumnName == "Var_MaxEdit")
                        item.MaxEditValue = (double)row[column];
                    else if (column.ColumnName == "Var_Format")
                        item.VarFormat = (string)row[column];
                    else if (column.ColumnName == "Signed")
                        item.IsSigned = (bool)row[column];
                    else if (column.ColumnName == "ELFVarType")
                        item.IsFloat = Convert.ToUInt32(row[column]) == 3;
                    else if (column.ColumnName == "GroupID")
                    {
                        // Group ids are separated by ';', so "A;B" gives group ids A and B; an empty
                        // cell adds one empty id.
                        item.GroupId = (string)row[column];
                        var groups = item.GroupId.Split(';').ToList();
                        // Ids go both to the item and to the reader-wide set, so "A;A" adds A
                        // twice to the item but only once to GroupIds.
                        item.GroupIds.AddRange(groups);
                        foreach (var group in groups)
                            GroupIds.Add(group);
                    }
                    else if (column.ColumnName == "Var_ScalingID")
                        item.VarScalingId = (string)row[column];
                    else if (column.ColumnName == "Var_FormulaID")
                        item.VarFormulaId = (string)row[column];
                    else if (column.ColumnName == "Exportable")
                        item.IsExportable = (bool)row[column];
                    else if (column.ColumnName == "Open")
                        item.IsOpen = (bool)row[column];
                    else if (column.ColumnName == "SubType")
                        item.SubType = Convert.ToInt32(row[column]);
                    else if (column.ColumnName == "Notes")
                    {
                        item.Notes = (string)row[column];
                        item.Notes = item.Notes.ReplaceDoubleQuoteWithEscapeSequence();
                    }
                    else if (column.ColumnName == "ECT_FactoryName")
                        item.ReferenceFactoryName = (string)row[column];
                    else if (column.ColumnName == "ECT_VarName_0")
                        item.ReferenceVarName0 = (string)row[column];
                    else if (column.ColumnName == "ECT_VarName_1")
                        item.ReferenceVarName1 = (string)row[column];
                    else if (column.ColumnName == "ECT_Description_0")
                    {
                        // Reference descriptions get the same quote escaping and line break
                        // removal as Description.
                        item.ReferenceDescription0 = (string)row[column];
                        item.ReferenceDescription0 = item.ReferenceDescription0.ReplaceDoubleQuoteWithEscapeSequence().RemoveNewLine();
                    }
                    else if (column.ColumnName == "ECT_Description_1")
                    {
                        item.ReferenceDescription1 = (string)row[column];
                        item.ReferenceDescription1 = item.ReferenceDescription1.ReplaceDoubleQuoteWithEscapeSequence().RemoveNewLine();
                    }
                    else if (column.ColumnName == "ECT_ASAPName")
                        item.ReferenceAsapName = (string)row[column];
                    else if (column.ColumnName == "ASAP3UsesELFAddress")
                        item.AsapUsesElfAddress = (bool)row[column];
                    else if (column.ColumnName == "IsArray")
                        item.IsArray = Convert.ToBoolean(row[column]);
                    else if (column.ColumnName == "UseMaxSize")
                        item.UseMaxSize = Convert.ToBoolean(row[column]);
                    else if (column.ColumnName == "NByteSingleValue")
                        item.ElementSize = Convert.ToUInt32(row[column]);
                    else if (column.ColumnName == "Var_RepresentationType")
                        item.RepresentationType = Convert.ToUInt32(row[column]);
                }
                // Runs after the column loop, so an explicit Var_RepresentationType always wins
                // and IsSigned is already read whatever the column order.
                if (item.RepresentationType == null)
                {
                    switch (item.Type)
                    {
                        // Types 1 and 10 get 256 when IsSigned is set, otherwise 0; types 6 and 50
                        // always get 1024; any other type keeps a null RepresentationType.
                        case 10:
                        case 1:                            
                            item.RepresentationType = item.IsSigned ? 256u : 0u;                            
                            break;
                        case 6:
                        case 50:
                            item.RepresentationType = 1024u;                            
                            break;
                    }
                } 
                // Non-exportable rows are dropped silently: no message, no entry in
                // CalibrationValues, and success is left as it is.
                if (item.IsExportable)
                {
                    var match = Regex.Match(item.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase);
                    // Rejects the row if the name fails StaticClass.IdentifierPattern, the size is
                    // 0, the type is not 1, 6, 10 or 50, or a type 1 row has no scaling id; e.g.
                    // Type 3 with NByte 0 fails two checks.
                    if (!match.Success || item.ByteSize == 0 || (item.Type != 1 && item.Type != 6 && item.Type != 10 && item.Type != 50) || (item.Type == 1 && string.IsNullOrEmpty(item.VarScalingId)))
                    {
                        // The report is a header line with name, type and size, then one indented
                        // line per failed check and a closing blank line. A Type 3, size 0 row
                        // gets both "Size is 0." and the incorrect type line.
                        messages.Append("Sw Name: ").Append(item.FactoryName).Append(" - Type: ").Append(item.Type).Append(" - Size: ").Append(item.ByteSize).Append(StaticClass.NewLine);
                        if (!Regex.Match(item.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                            messages.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.NewLine);
                        if (item.ByteSize == 0)
                            messages.Append("   Size is 0.").Append(StaticClass.NewLine);
                        // A type 1 row with an empty scaling id is rejected, and the last line
                        // below names that reason.
                        if (item.Type != 1 && item.Type != 6 && item.Type != 10 && item.Type != 50)
                            messages.Append($"   Incorrect type, should be {1}, {6}, {10}, {50}.").Append(StaticClass.NewLine);
                        if (item.Type == 1 && string.IsNullOrEmpty(item.VarScalingId))
                            messages.Append("   Scaling id is empty.").Append(StaticClass.NewLine);
                        messages.Append(StaticClass.NewLine);
                        success = false;
                    }
                    else if (!validItems.ContainsKey(item.FactoryName))
                        validItems.Add(item.FactoryName, item);
                    else
                    {
                        // A repeated name gets a shorter block naming only the row, and the first
                        // row with that name stays in validItems.
                        messages.Append("Sw Name: ").Append(item.FactoryName).Append(StaticClass.NewLine);
                        messages.Append("   Factory name is used more than once.").Append(StaticClass.NewLine);
                        messages.Append(StaticClass.NewLine);
                        success = false;
                    }
                }
            }
            // Copies the keys out and sorts them with an ordinal comparer, so uppercase sorts
            // before lowercase, e.g. "Zeta" before "alpha".
            string[] names = new string[validItems.Count];
            int i = 0;
            foreach (var entry in validItems)
                names[i++] = entry.Key;
            Array.Sort(names, StringComparer.Ordinal);
            for (i = 0; i < names.Length; i++)
                if (validItems.TryGetValue(names[i], out var value))
                    CalibrationValues.Add(names[i], value);
        }
    }
}
