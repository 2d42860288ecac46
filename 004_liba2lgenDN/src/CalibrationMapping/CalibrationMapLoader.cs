/*
 * Loads calibration map rows from the "CalibrationMaps" table of a DataSet into
 * A2LGen.Characteristic objects, one per row. The constructor does all the work in a single pass.
 * Each row's columns are copied into a fresh entry by column name. An exportable entry is then
 * validated: a failure is written to the caller's StringBuilder and clears the out flag, and a
 * valid entry is collected by factory name. Group ids are gathered into GroupIds as rows are read.
 * After the pass, valid entries are copied into Entries in ordinal order of their factory names,
 * so both collections are complete once the constructor returns.
 */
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
    /// Holds the result of one load. Only the constructor fills it, and callers read its two
    /// readonly collections afterwards.
    /// </summary>
    internal class CalibrationMapLoader
    {
        /// <summary>
        /// Union of every group id seen in the GroupID column, split on ';'. It is filled while
        /// columns are read, before validation, so it also holds ids from rows that are not
        /// exportable or that fail the checks. Empty parts, as from "A;;B" or an empty cell, add
        /// the empty string.
        /// </summary>
        internal readonly HashSet<string> GroupIds = new HashSet<string>();
        /// <summary>
        /// Valid exportable characteristics keyed by FactoryName, one per distinct name, added in
        /// ordinal key order.
        /// </summary>
        internal readonly Dictionary<string, A2LGen.Characteristic> Entries = new Dictionary<string, A2LGen.Characteristic>();

        /// <summary>
        /// language picks the localized columns, so language 2 reads VarNameL2 and DescL2. errors
        /// is only appended to, never cleared. result is true on return only if no exportable row
        /// failed validation. Rejected rows are reported and skipped while loading goes on, so one
        /// call lists every failure.
        /// </summary>
        internal CalibrationMapLoader(DataSet dataSet, int language, StringBuilder errors, out bool result)
        {
            result = true;
            // Staging map for rows that pass validation, copied into Entries in sorted order at
            // the end. The first valid row seen for a FactoryName wins, and later rows with the
            // same name are dropped without an error.
            Dictionary<string, A2LGen.Characteristic> validEntries = new Dictionary<string, A2LGen.Characteristic>();

            string varNameColumn, descriptionColumn;

            string languageSuffix = language.ToString();
            varNameColumn = "VarNameL" + languageSuffix;
            descriptionColumn = "DescL" + languageSuffix;

            // An empty filter selects all rows, ordered by FactoryName using the table's own
            // comparison, which follows its locale and by default ignores case. That order decides
            // which row is kept when names repeat.
            foreach (DataRow row in dataSet.Tables["CalibrationMaps"].Select("", "FactoryName"))
            {
                // These defaults hold for any column the table lacks. IsExportable starts true, so a
                // row without an "Exportable" column is validated and kept.
                A2LGen.Characteristic entry = new A2LGen.Characteristic
                {
                    GroupIds = new List<string>(),
                    IsExportable = true,
                    BreakPoint1Monotonicity = 0,
                    BreakPoint2Monotonicity = 0,
                    ReferenceFactoryName = "",
                    ReferenceVarName0 = "",
                    ReferenceVarName1 = "",
                    ReferenceDescription0 = "",
                    ReferenceDescription1 = "",
                    ReferenceAsapName = "",
                    AsapUsesElfAddress = false,
                    ReferenceVarChannel = "",
                    ReferenceBreakPoint1Channel = "",
                    ReferenceBreakPoint2Channel = "",
                    IsArray = false,
                    UseMaxSize = false,
                    ElementSize = 0,
                    Notes = ""
                };
                // Address is read as hexadecimal text, so a cell "1A2B" becomes 6699. Type, NByte,
                // the counts and the monotonicity values go through Convert, so any numeric cell
                // type works, while the double, bool and string fields need a cell of exactly that
                // type.
                foreach (DataColumn column in dataSet.Tables["CalibrationMaps"].Columns)
                {
                    // Each column is matched by name and copied into the field named after it (the
                    // localized name and description columns into VarName and Description, GroupID into
                    // GroupId). A direct cast throws on DBNull or on a value of another type.
                    if (column.ColumnName == "FactoryName") entry.FactoryName = (string)row[column];
                    else
                    if (column.ColumnName == "Address") entry.Address = Convert.ToUInt32(Convert.ToString(row[column]), 16);
                    else
                    if (column.ColumnName == varNameColumn) entry.VarName = (string)row[column];
                    else
                    if (column.ColumnName == descriptionColumn)
                    {
                        // The localized description passes through
                        // ReplaceDoubleQuoteWithEscapeSequence and then RemoveNewLine, in that
                        // order, before it is stored.
                        entry.Description = (string)row[column]; entry.Description = entry.Description.ReplaceDoubleQuoteWithEscapeSequence(); entry.Description = entry.Description.RemoveNewLine();
                    }
                    else
                    if (column.ColumnName == "Type") entry.Type = Convert.ToUInt32(row[column]);
                    else
                    if (column.ColumnName == "Var_Unit") entry.VarUnit = (string)row[column];
                    else
                    if (column.ColumnName == "NByte") entry.ByteSize = Convert.ToUInt32(row[column]);
                    else
                    if (column.ColumnName == "NByteSingleValue") entry.ElementSize = Convert.ToUInt32(row[column]);
                    else
                    if (column.ColumnName == "Var_Min") entry.MinValue = (double)row[column];
                    else
                    if (column.ColumnName == "Var_Max") entry.MaxValue = (double)row[column];
                    else
                    if (column.ColumnName == "Var_MinEdit") entry.MinEditValue = (double)row[column];
                    else
                    if (column.ColumnName == "Var_MaxEdit") entry.MaxEditValue = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_Min") entry.BreakPoint1Min = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_Max") entry.BreakPoint1Max = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_MinEdit") entry.BreakPoint1MinEdit = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_MaxEdit") entry.BreakPoint1MaxEdit = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint1_Count") entry.BreakPoint1Count = Convert.ToInt32(row[column]);
                    else
                    if (column.ColumnName == "BreakPoint2_Min") entry.BreakPoint2Min = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint2_Max") entry.BreakPoint2Max = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint2_MinEdit") entry.BreakPoint2MinEdit = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint2_MaxEdit") entry.BreakPoint2MaxEdit = (double)row[column];
                    else
                    if (column.ColumnName == "BreakPoint2_Count") entry.BreakPoint2Count = Convert.ToInt32(row[column]);
                    else
                    if (column.ColumnName == "EquiSpaced") entry.IsEquiSpaced = (bool)row[column];
                    else
                    if (column.ColumnName == "Var_Format") entry.VarFormat = (string)row[column];
                    else
                    if (column.ColumnName == "Signed") entry.IsSigned = (bool)row[column];
                    else
                    if (column.ColumnName == "ELFVarType") entry.IsFloat = Convert.ToUInt32(row[column]) == 3;
                    else
                    {
                        // GroupID keeps the raw text and also its ';'-separated parts, so a cell
                        // "A;B" gives the entry GroupId "A;B" and GroupIds ["A", "B"].
                        if (column.ColumnName == "GroupID")
                        {
                            entry.GroupId = (string)row[column];
                            List<string> groups = entry.GroupId.Split(';').ToList<string>();
                            // The entry's list keeps duplicates in cell order, while the
                            // loader-wide set keeps each id once across all rows.
                            entry.GroupIds.AddRange(groups);
                            foreach (string group in groups)
                                GroupIds.Add(group);
                        }
                        else
                        if (column.ColumnName == "Var_ScalingID") entry.VarScalingId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_ScalingID") entry.BreakPoint1ScalingId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Unit") entry.BreakPoint1Unit = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Format") entry.BreakPoint1Format = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_ScalingID") entry.BreakPoint2ScalingId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_Unit") entry.BreakPoint2Unit = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_Format") entry.BreakPoint2Format = (string)row[column];
                        else
                        if (column.ColumnName == "Var_ReferenceChannel") entry.VarReferenceChannel = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_ReferenceChannel") entry.BreakPoint1ReferenceChannel = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Label") entry.BreakPoint1Label = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_ReferenceChannel") entry.BreakPoint2ReferenceChannel = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_Label") entry.BreakPoint2Label = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_FactoryName") entry.BreakPoint1FactoryName = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_FactoryName") entry.BreakPoint2FactoryName = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Monotonicity") entry.BreakPoint1Monotonicity = Convert.ToUInt32(row[column]);
                        else
                        if (column.ColumnName == "BreakPoint2_Monotonicity") entry.BreakPoint2Monotonicity = Convert.ToUInt32(row[column]);
                        else
                        if (column.ColumnName == "Var_FormulaID") entry.VarFormulaId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_FormulaID") entry.BreakPoint1FormulaId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint2_FormulaID") entry.BreakPoint2FormulaId = (string)row[column];
                        else
                        if (column.ColumnName == "Var_Label") entry.VarLabel = (string)row[column];
                        else
                        if (column.ColumnName == "Var_IncrementID") entry.VarIncrementId = (string)row[column];
                        else
                        if (column.ColumnName == "Exportable") entry.IsExportable = (bool)row[column];
                        else
                        if (column.ColumnName == "Open") entry.IsOpen = (bool)row[column];
                        else
                        if (column.ColumnName == "Notes")
                        {
                            // Notes get quote escaping only; unlike the descriptions, their line
                            // breaks are kept.
                            entry.Notes = (string)row[column]; entry.Notes = entry.Notes.ReplaceDoubleQuoteWithEscapeSequence();
                        }
                        else
                        if (column.ColumnName == "ECT_FactoryName") entry.ReferenceFactoryName = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_VarName_0") entry.ReferenceVarName0 = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_VarName_1") entry.ReferenceVarName1 = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_Description_0")
                        {
                            // Both reference descriptions get the same quote escaping and
                            // line-break removal as the localized description.
                            entry.ReferenceDescription0 = (string)row[column]; entry.ReferenceDescription0 = entry.ReferenceDescription0.ReplaceDoubleQuoteWithEscapeSequence(); entry.ReferenceDescription0 = entry.ReferenceDescription0.RemoveNewLine();
                        }
                        else
                        if (column.ColumnName == "ECT_Description_1")
                        {
                            entry.ReferenceDescription1 = (string)row[column]; entry.ReferenceDescription1 = entry.ReferenceDescription1.ReplaceDoubleQuoteWithEscapeSequence(); entry.ReferenceDescription1 = entry.ReferenceDescription1.RemoveNewLine();
                        }
                        else
                        if (column.ColumnName == "ECT_ASAPName") entry.ReferenceAsapName = (string)row[column];
                        else
                        if (column.ColumnName == "ASAP3UsesELFAddress") entry.AsapUsesElfAddress = (bool)row[column];
                        else
                        if (column.ColumnName == "IsArray") entry.IsArray = Convert.ToBoolean(row[column]);
                        else
                        if (column.ColumnName == "UseMaxSize") entry.UseMaxSize = Convert.ToBoolean(row[column]);
                        else
                        if (column.ColumnName == "ECT_Var_ReferenceChannel") entry.ReferenceVarChannel = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_BreakPoint1_ReferenceChannel") entry.ReferenceBreakPoint1Channel = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_BreakPoint2_ReferenceChannel") entry.ReferenceBreakPoint2Channel = (string)row[column];
                    }
                }

                // Only rows flagged by the "Exportable" column (stored in IsExportable) are checked
                // and kept. Other rows are dropped with no error report.
                if (entry.IsExportable == true)
                {
                    // An exportable row is rejected when any one check fails. The checks are: the
                    // factory name does not match StaticClass.IdentifierPattern (case ignored);
                    // NByte is 0; Type is outside the eight listed codes; Var_ScalingID is empty;
                    // or a breakpoint has neither a factory name nor a scaling id while
                    // ArrayHasNoAxis is false for the type. A breakpoint with either value set
                    // passes, and so does every breakpoint when ArrayHasNoAxis returns true.
                    if (!Regex.Match(entry.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success || entry.ByteSize == 0 ||
                        (entry.Type != 3 && entry.Type != 8 && entry.Type != 5 && entry.Type != 63 && entry.Type != 68 && entry.Type != 65 && entry.Type != 73 && entry.Type != 75) ||
                        string.IsNullOrEmpty(entry.VarScalingId) ||
                        (string.IsNullOrEmpty(entry.BreakPoint1FactoryName) && string.IsNullOrEmpty(entry.BreakPoint1ScalingId) && !GallaNor.ECTCalibrationMethods.ArrayHasNoAxis((int)entry.Type)) ||
                        (string.IsNullOrEmpty(entry.BreakPoint2FactoryName) && string.IsNullOrEmpty(entry.BreakPoint2ScalingId) && !GallaNor.ECTCalibrationMethods.ArrayHasNoAxis((int)entry.Type))
                    )
                    {
                        // A rejected row's report starts with a header line, then one indented
                        // line per failed check, re-tested below in the same order. For
                        // FactoryName "X1", Type 4 and NByte 2 the header reads "Sw Name: X1 -
                        // Type: 4 - Size: 2".
                        errors.Append("Sw Name: ").Append(entry.FactoryName).Append(" - Type: ").Append(entry.Type).Append(" - Size: ").Append(entry.ByteSize).Append(StaticClass.NewLine);
                        if (!Regex.Match(entry.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                        {
                            errors.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.NewLine);
                        }
                        if (entry.ByteSize == 0)
                        {
                            errors.Append("   Size is 0.").Append(StaticClass.NewLine);
                        }
                        if (entry.Type != 3 && entry.Type != 8 && entry.Type != 5 && entry.Type != 63 && entry.Type != 68 && entry.Type != 65 && entry.Type != 73 && entry.Type != 75)
                        {
                            // The allowed codes are listed in the order the check tests them, not
                            // in numeric order.
                            errors.Append("   Incorrect type, should be ").AppendFormat("{0}, ", 3).AppendFormat("{0}, ", 8).AppendFormat("{0}, ", 5).AppendFormat("{0}, ", 63).AppendFormat("{0}, ", 68).AppendFormat("{0}, ", 65).AppendFormat("{0}, ", 73).AppendFormat("{0}.", 75).Append(StaticClass.NewLine);
                        }
                        if (string.IsNullOrEmpty(entry.VarScalingId))
                        {
                            errors.Append("   Empty Var_ScalingID, should not be empty").Append(StaticClass.NewLine);
                        }
                        // These messages follow the rejection rule: each is written only when both
                        // the breakpoint factory name and its scaling id are empty.
                        if (string.IsNullOrEmpty(entry.BreakPoint1FactoryName) && string.IsNullOrEmpty(entry.BreakPoint1ScalingId) && !GallaNor.ECTCalibrationMethods.ArrayHasNoAxis((int)entry.Type))
                        {
                            errors.Append("   Empty BreakPoint1_ScalingID, should not be empty if BreakPoint1_FactoryName is empty").Append(StaticClass.NewLine);
                        }
                        if (string.IsNullOrEmpty(entry.BreakPoint2FactoryName) && string.IsNullOrEmpty(entry.BreakPoint2ScalingId) && !GallaNor.ECTCalibrationMethods.ArrayHasNoAxis((int)entry.Type))
                        {
                            errors.Append("   Empty BreakPoint2_ScalingID, should not be empty if BreakPoint2_FactoryName is empty").Append(StaticClass.NewLine);
                        }
                        // The blank line separates this row's block from the next row's report.
                        errors.Append(StaticClass.NewLine);
                        // Only this path sets result to false. Rows that are not exportable, or
                        // that repeat a name, leave it unchanged.
                        result = false;
                    }
                    else
                    {
                        // A repeated FactoryName is skipped here with no report. Names that differ
                        // only in case count as distinct keys, because the dictionary compares
                        // ordinally.
                        if (!validEntries.ContainsKey(entry.FactoryName))
                        {
                            validEntries.Add(entry.FactoryName, entry);
                        }
                    }
                }
            }
            // Keys are copied out and sorted ordinally, by UTF-16 code unit, which can differ from
            // the row order above. "B_y" sorts before "a_x" here, while the case-ignoring row sort
            // put "a_x" first.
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
                // Each key came from validEntries, so the lookup always succeeds, and Entries is
                // filled in ordinal key order.
                if (validEntries.TryGetValue(keys[index], out A2LGen.Characteristic value)) Entries.Add(keys[index], value);
            }
        }
    }
}
