namespace CalibrationMapping
{
    using lib_a2lgen_DN;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;

    /// <summary>
    /// Loads the "CalibrationMaps" table into Entries, keyed by FactoryName in ordinal order, and
    /// collects every group id seen in GroupIds, including ids from rows that later fail
    /// validation.
    /// </summary>
    internal class CalibrationMapLoader
    {
        internal readonly HashSet<string> GroupIds = new HashSet<string>();
        internal readonly Dictionary<string, A2LGen.Characteristic> Entries = new Dictionary<string, A2LGen.Characteristic>();

        /// <summary>
        /// The language number picks which localized name and description columns are read; result
        /// starts true and is set false once any exportable row fails a check, and each failure
        /// appends a block to errors.
        /// </summary>
        internal CalibrationMapLoader(DataSet dataSet, int language, StringBuilder errors, out bool result)
        {
            result = true;
            Dictionary<string, A2LGen.Characteristic> validEntries = new Dictionary<string, A2LGen.Characteristic>();

            string varNameColumn, descriptionColumn;

            string languageSuffix = language.ToString();
            varNameColumn = "VarNameL" + languageSuffix;
            descriptionColumn = "DescL" + languageSuffix;

            // Rows are read sorted by FactoryName, so when two rows share a name, the first in
            // that order is the one kept.
            foreach (DataRow row in dataSet.Tables["CalibrationMaps"].Select("", "FactoryName"))
            {
                // These defaults hold for any column the table lacks. IsMonotone starts true, so a
                // row without an "Exportable" column is validated and kept.
                A2LGen.Characteristic entry = new A2LGen.Characteristic
                {
                    GroupIds = new List<string>(),
                    IsMonotone = true,
                    Flags = 0,
                    Monotonicity = 0,
                    ReferenceScalingId = "",
                    ReferenceFormulaId = "",
                    ReferenceIncrementId = "",
                    ReferenceVarName = "",
                    ReferenceDescription = "",
                    ReferenceNotes = "",
                    IsOpen = false,
                    GroupName = "",
                    GroupLabel = "",
                    GroupNotes = "",
                    IsGrouped = false,
                    IsVisible = false,
                    EndAddress = 0,
                    NotesText = ""
                };
                foreach (DataColumn column in dataSet.Tables["CalibrationMaps"].Columns)
                {
                    // Each column is matched by name and copied into a field whose name often
                    // differs from the column's, so the pairing below is the only place that ties
                    // them together. A direct cast throws on DBNull or on a value of another type.
                    if (column.ColumnName == "FactoryName") entry.FactoryName = (string)row[column];
                    else
                    if (column.ColumnName == "Address") entry.ByteSize = Convert.ToUInt32(Convert.ToString(row[column]), 16);
                    else
                    if (column.ColumnName == varNameColumn) entry.VarUnit = (string)row[column];
                    else
                    if (column.ColumnName == descriptionColumn)
                    {
                        // Quotes are escaped and line breaks removed so the text can sit inside a
                        // single quoted string.
                        entry.VarFormat = (string)row[column]; entry.VarFormat = entry.VarFormat.ReplaceDoubleQuoteWithEscapeSequence(); entry.VarFormat = entry.VarFormat.RemoveNewLine();
                    }
                    else
                    if (column.ColumnName == "Type") entry.ElementSize = Convert.ToUInt32(row[column]);
                    else
                    if (column.ColumnName == "Var_Unit") entry.VarName = (string)row[column];
                    else
                    if (column.ColumnName == "NByte") entry.StartAddress = Convert.ToUInt32(row[column]);
                    else
                    if (column.ColumnName == "NByteSingleValue") entry.EndAddress = Convert.ToUInt32(row[column]);
                    else
                    if (column.ColumnName == "Var_Min") entry.MinValue = (double)row[column];
                    else
                    if (column.ColumnName == "Var_Max") entry.MaxValue = (double)row[column];
                    else
                    if (column.ColumnName == "Var_MinEdit") entry.MinEditValue = (double)row[column];
                    else
                    if (column.ColumnName == "Var_MaxEdit") entry.MaxEditValue = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_Min") entry.BreakPointMin = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_Max") entry.BreakPointMax = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_MinEdit") entry.BreakPointMinEdit = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_MaxEdit") entry.BreakPointMaxEdit = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_Count") entry.BreakPointCount = Convert.ToInt32(row[column]);
                    else
                    if (column.ColumnName == "BreakPoint2_Min") entry.Resolution = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint2_Max") entry.Offset = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint2_MinEdit") entry.BreakPoint2MinEdit = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint2_MaxEdit") entry.Scale = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint2_Count") entry.Layout = Convert.ToInt32(row[column]);
                    else
                    if (column.ColumnName == "EquiSpaced") entry.IsArray = (bool)row[column];
                    else
                    if (column.ColumnName == "Var_Format") entry.VarLabel = (string)row[column];
                    else
                    if (column.ColumnName == "Signed") entry.IsSigned = (bool)row[column];
                    else
                    if (column.ColumnName == "ELFVarType") entry.IsEquiSpaced = Convert.ToUInt32(row[column]) == 3;
                    else
                    {
                        // Splitting on ';' keeps empty pieces, so a value such as "a;;b" or an
                        // empty string also adds "" as a group id.
                        if (column.ColumnName == "GroupID")
                        {
                            entry.VarFormulaId = (string)row[column];
                            List<string> groups = entry.VarFormulaId.Split(';').ToList<string>();
                            entry.GroupIds.AddRange(groups);
                            foreach (string group in groups)
                                GroupIds.Add(group);
                        }
                        else
                        if (column.ColumnName == "Var_ScalingID") entry.VarScalingId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_ScalingID") entry.BreakPointLabel = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Unit") entry.BreakPointFormat = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Format") entry.BreakPointScalingId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_ScalingID") entry.BreakPointUnit = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_Unit") entry.BreakPointFactoryName = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_Format") entry.BreakPointFormulaId = (string)row[column];
                        else
                        if (column.ColumnName == "Var_ReferenceChannel") entry.VarIncrementId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_ReferenceChannel") entry.BreakPoint1ReferenceChannel = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Label") entry.AsapName = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_ReferenceChannel") entry.BreakPointReferenceChannel = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_Label") entry.ElfAddressName = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_FactoryName") entry.Description = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_FactoryName") entry.Notes = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Monotonicity") entry.Flags = Convert.ToUInt32(row[column]);
                        else
                        if (column.ColumnName == "BreakPoint2_Monotonicity") entry.Monotonicity = Convert.ToUInt32(row[column]);
                        else
                        if (column.ColumnName == "Var_FormulaID") entry.ReferenceUnit = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_FormulaID") entry.BreakPoint1FormulaId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_FormulaID") entry.ReferenceLabel = (string)row[column];
                        else
                        if (column.ColumnName == "Var_Label") entry.Comment = (string)row[column];
                        else
                        if (column.ColumnName == "Var_IncrementID") entry.ReferenceName = (string)row[column];
                        else
                        if (column.ColumnName == "Exportable") entry.IsMonotone = (bool)row[column];
                        else
                        if (column.ColumnName == "Open") entry.IsExportable = (bool)row[column];
                        else
                        if (column.ColumnName == "Notes")
                        {
                            // Notes keep their line breaks; only the quotes are escaped.
                            entry.NotesText = (string)row[column]; entry.NotesText = entry.NotesText.ReplaceDoubleQuoteWithEscapeSequence();
                        }
                        else
                        if (column.ColumnName == "ECT_FactoryName") entry.ReferenceScalingId = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_VarName_0") entry.ReferenceFormulaId = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_VarName_1") entry.ReferenceIncrementId = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_Description_0")
                        {
                            entry.ReferenceVarName = (string)row[column]; entry.ReferenceVarName = entry.ReferenceVarName.ReplaceDoubleQuoteWithEscapeSequence(); entry.ReferenceVarName = entry.ReferenceVarName.RemoveNewLine();
                        }
                        else
                        if (column.ColumnName == "ECT_Description_1")
                        {
                            entry.ReferenceDescription = (string)row[column]; entry.ReferenceDescription = entry.ReferenceDescription.ReplaceDoubleQuoteWithEscapeSequence(); entry.ReferenceDescription = entry.ReferenceDescription.RemoveNewLine();
                        }
                        else
                        if (column.ColumnName == "ECT_ASAPName") entry.ReferenceNotes = (string)row[column];
                        else
                        if (column.ColumnName == "ASAP3UsesELFAddress") entry.IsOpen = (bool)row[column];
                        else
                        if (column.ColumnName == "IsArray") entry.IsGrouped = Convert.ToBoolean(row[column]);
                        else
                        if (column.ColumnName == "UseMaxSize") entry.IsVisible = Convert.ToBoolean(row[column]);
                        else
                        if (column.ColumnName == "ECT_Var_ReferenceChannel") entry.GroupName = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_BreakPoint1_ReferenceChannel") entry.GroupLabel = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_BreakPoint2_ReferenceChannel") entry.GroupNotes = (string)row[column];
                    }
                }

                // Only rows flagged by the "Exportable" column (stored in IsMonotone) are checked
                // and kept. Other rows are dropped with no error report.
                if (entry.IsMonotone == true)
                {
                    // A row is rejected if its name fails the identifier pattern, its size from
                    // "NByte" is 0, its type is not one of the allowed codes, its Var_ScalingID is
                    // empty, or a type that has axes lacks both the factory name and the scaling
                    // id for either breakpoint.
                    if (!Regex.Match(entry.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success || entry.StartAddress == 0 ||
                        (entry.ElementSize != 3 && entry.ElementSize != 8 && entry.ElementSize != 5 && entry.ElementSize != 63 && entry.ElementSize != 68 && entry.ElementSize != 65 && entry.ElementSize != 73 && entry.ElementSize != 75) ||
                        string.IsNullOrEmpty(entry.VarScalingId) ||
                        (string.IsNullOrEmpty(entry.Description) && string.IsNullOrEmpty(entry.BreakPointLabel) && !GallaNor.ECTCalibrationMethods.ArrayHasNoAxis((int)entry.ElementSize)) ||
                        (string.IsNullOrEmpty(entry.Notes) && string.IsNullOrEmpty(entry.BreakPointUnit) && !GallaNor.ECTCalibrationMethods.ArrayHasNoAxis((int)entry.ElementSize))
                    )
                    {
                        // The header lists name, type and size, followed by one indented line for
                        // each reason found.
                        errors.Append("Sw Name: ").Append(entry.FactoryName).Append(" - Type: ").Append(entry.ElementSize).Append(" - Size: ").Append(entry.StartAddress).Append(StaticClass.NewLine);
                        if (!Regex.Match(entry.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                        {
                            errors.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.NewLine);
                        }
                        if (entry.StartAddress == 0)
                        {
                            errors.Append("   Size is 0.").Append(StaticClass.NewLine);
                        }
                        if (entry.ElementSize != 3 && entry.ElementSize != 8 && entry.ElementSize != 5 && entry.ElementSize != 63 && entry.ElementSize != 68 && entry.ElementSize != 65 && entry.ElementSize != 73 && entry.ElementSize != 75)
                        {
                            errors.Append("   Incorrect type, should be ").AppendFormat("{0}, ", 3).AppendFormat("{0}, ", 8).AppendFormat("{0}, ", 5).AppendFormat("{0}, ", 63).AppendFormat("{0}, ", 68).AppendFormat("{0}, ", 65).AppendFormat("{0}, ", 73).AppendFormat("{0}.", 75).Append(StaticClass.NewLine);
                        }
                        if (string.IsNullOrEmpty(entry.VarScalingId))
                        {
                            errors.Append("   Empty Var_ScalingID, should not be empty").Append(StaticClass.NewLine);
                        }
                        // These messages follow the rejection rule: each is written only when both
                        // the breakpoint factory name and its scaling id are empty.
                        if (string.IsNullOrEmpty(entry.Description) && string.IsNullOrEmpty(entry.BreakPointLabel) && !GallaNor.ECTCalibrationMethods.ArrayHasNoAxis((int)entry.ElementSize))
                        {
                            errors.Append("   Empty BreakPoint1_ScalingID, should not be empty if BreakPoint1_FactoryName is empty").Append(StaticClass.NewLine);
                        }
                        if (string.IsNullOrEmpty(entry.Notes) && string.IsNullOrEmpty(entry.BreakPointUnit) && !GallaNor.ECTCalibrationMethods.ArrayHasNoAxis((int)entry.ElementSize))
                        {
                            errors.Append("   Empty BreakPoint2_ScalingID, should not be empty if BreakPoint2_FactoryName is empty").Append(StaticClass.NewLine);
                        }
                        errors.Append(StaticClass.NewLine);
                        // Rejected rows are left out of Entries but do not stop the load.
                        result = false;
                    }
                    else
                    {
                        // A later row with a name already kept is dropped silently.
                        if (!validEntries.ContainsKey(entry.FactoryName))
                        {
                            validEntries.Add(entry.FactoryName, entry);
                        }
                    }
                }
            }
            // The names are sorted with an ordinal comparer and Entries is filled in that order,
            // so any later code that enumerates it sees ordinal name order. Example: "Zeta" comes
            // before "alpha" because 'Z' (0x5A) is less than 'a' (0x61).
            string[] keys = new string[validEntries.Count];
            int index = 0;
            foreach (KeyValuePair<string, A2LGen.Characteristic> pair in validEntries)
            {
                keys[index++] = pair.Key;
            }
            Array.Sort(keys, StringComparer.Ordinal);
            index = 0;
            for (; index < keys.Length; index++)
            {
                if (validEntries.TryGetValue(keys[index], out A2LGen.Characteristic value)) Entries.Add(keys[index], value);
            }
        }
    }
}
