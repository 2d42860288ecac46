/*
 * Loads shared breakpoint axes from the "CalibrationSharedAxes" table into A2LGen.AxisInfo objects
 * in one pass. Each row's columns are copied by name into a fresh entry and exportable entries are
 * validated. Failures are reported to the caller's StringBuilder and clear the out flag, and the
 * first valid entry per factory name is kept. Each axis has a single breakpoint, read from the
 * BreakPoint1_* columns into unnumbered fields. Group ids are gathered as rows are read, and valid
 * entries are copied into Entries in ordinal name order at the end.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

using lib_a2lgen_DN;

namespace SharedAxisLoading
{
    /// <summary>
    /// The constructor fills both collections; nothing else in the class changes them.
    /// </summary>
    internal class SharedAxisLoader
    {
        /// <summary>
        /// Every ';'-separated group id read from GroupID, including those from non-exportable and
        /// rejected rows, plus the empty string for empty parts.
        /// </summary>
        internal readonly HashSet<string> GroupIds = new HashSet<string>();
        /// <summary>
        /// Valid exportable axes keyed by FactoryName, added in ordinal key order.
        /// </summary>
        internal readonly Dictionary<string, A2LGen.AxisInfo> Entries = new Dictionary<string, A2LGen.AxisInfo>();

        /// <summary>
        /// language selects VarNameL&lt;n&gt; and DescL&lt;n&gt;, so 1 gives VarNameL1 and DescL1.
        /// result ends true only if every exportable row passed. Each failure is appended to
        /// errors, and loading goes on.
        /// </summary>
        internal SharedAxisLoader(DataSet dataSet, int language, StringBuilder errors, out bool result)
        {
            result = true;
            // The first valid row per FactoryName, in the table's FactoryName sort order, is kept
            // here; later duplicates are dropped without a report.
            Dictionary<string, A2LGen.AxisInfo> validEntries = new Dictionary<string, A2LGen.AxisInfo>();

            string varNameColumn, descriptionColumn;

            string languageSuffix = language.ToString();
            varNameColumn = "VarNameL" + languageSuffix;
            descriptionColumn = "DescL" + languageSuffix;

            // The empty filter takes all rows, sorted by FactoryName with the table's locale and
            // case settings, which by default ignore case.
            foreach (DataRow row in dataSet.Tables["CalibrationSharedAxes"].Select("", "FactoryName"))
            {
                // Defaults for columns the table lacks. With IsExportable true, a table without an
                // Exportable column has every row validated and kept. Fields with no default, such
                // as CalibrationTypeId, stay null when their column is missing, and a null
                // CalibrationTypeId then fails the checks below.
                A2LGen.AxisInfo entry = new A2LGen.AxisInfo
                {
                    GroupIds = new List<string>(),
                    IsExportable = true,
                    Monotonicity = 0,
                    ReferenceFactoryName = "",
                    ReferenceVarName0 = "",
                    ReferenceVarName1 = "",
                    ReferenceDescription0 = "",
                    ReferenceDescription1 = "",
                    ReferenceAsapName = "",
                    AsapUsesElfAddress = false,
                    ReferenceVarChannel = "",
                    ReferenceBreakPointChannel = "",
                    IsArray = false,
                    UseMaxSize = false,
                    SingleValueSize = 0,
                    Notes = ""
                };
                // Columns are matched by exact name. Address is parsed as hex text, so "3F"
                // becomes 63. Type, NByte, NByteSingleValue, the count and the monotonicity go
                // through Convert, while the double, bool and string fields are cast directly and
                // throw on DBNull or on another cell type.
                foreach (DataColumn column in dataSet.Tables["CalibrationSharedAxes"].Columns)
                {
                    if (column.ColumnName == "FactoryName") entry.FactoryName = (string)row[column];
                    else
                    if (column.ColumnName == "Address") entry.Address = Convert.ToUInt32(Convert.ToString(row[column]), 16);
                    else
                    if (column.ColumnName == varNameColumn) entry.VarName = (string)row[column];
                    else
                    if (column.ColumnName == descriptionColumn)
                    {
                        // Quote escaping comes first, then line-break removal.
                        entry.Description = (string)row[column]; entry.Description = entry.Description.ReplaceDoubleQuoteWithEscapeSequence(); entry.Description = entry.Description.RemoveNewLine();
                    }
                    else
                    if (column.ColumnName == "Type") entry.Type = Convert.ToUInt32(row[column]);
                    else
                    if (column.ColumnName == "NByte") entry.Size = Convert.ToUInt32(row[column]);
                    else
                    if (column.ColumnName == "NByteSingleValue") entry.SingleValueSize = Convert.ToUInt32(row[column]);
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
                    if (column.ColumnName == "Signed") entry.IsSigned = (bool)row[column];
                    else
                    if (column.ColumnName == "ELFVarType") entry.IsElfVarType3 = Convert.ToUInt32(row[column]) == 3;
                    else
                    {
                        // The raw GroupID text is kept on the entry. Its parts go to both the
                        // entry's list, with duplicates kept in order, and the shared set, which
                        // holds each id once.
                        if (column.ColumnName == "GroupID")
                        {
                            entry.GroupId = (string)row[column];
                            List<string> groups = entry.GroupId.Split(';').ToList<string>();
                            entry.GroupIds.AddRange(groups);
                            foreach (string group in groups)
                                GroupIds.Add(group);
                        }
                        else
                        if (column.ColumnName == "CalibrationTypeID") entry.CalibrationTypeId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_ScalingID") entry.BreakPointScalingId = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Unit") entry.BreakPointUnit = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Format") entry.BreakPointFormat = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_ReferenceChannel") entry.BreakPointReferenceChannel = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Label") entry.BreakPointLabel = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_FactoryName") entry.BreakPointFactoryName = (string)row[column];
                        else
                        if (column.ColumnName == "BreakPoint1_Monotonicity") entry.Monotonicity = Convert.ToUInt32(row[column]);
                        else
                        if (column.ColumnName == "BreakPoint1_FormulaID") entry.BreakPointFormulaId = (string)row[column];
                        else
                        if (column.ColumnName == "Exportable") entry.IsExportable = (bool)row[column];
                        else
                        if (column.ColumnName == "Open") entry.IsOpen = (bool)row[column];
                        else
                        if (column.ColumnName == "Notes")
                        {
                            // Only quotes are escaped in Notes; line breaks stay.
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
                            // Reference descriptions get the same quote escaping and line-break
                            // removal as the localized description.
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
                        if (column.ColumnName == "ECT_Var_ReferenceChannel") entry.ReferenceVarChannel = (string)row[column];
                        else
                        if (column.ColumnName == "ECT_BreakPoint1_ReferenceChannel") entry.ReferenceBreakPointChannel = (string)row[column];
                        else
                        if (column.ColumnName == "IsArray") entry.IsArray = Convert.ToBoolean(row[column]);
                        else
                        if (column.ColumnName == "UseMaxSize") entry.UseMaxSize = Convert.ToBoolean(row[column]);
                    }
                }

                // Rows whose Exportable cell is false are neither checked nor kept, and they
                // produce no report.
                if (entry.IsExportable == true)
                {
                    // A row is rejected when the name fails StaticClass.IdentifierPattern (case
                    // ignored), NByte is 0, Type is neither 0x3C nor 0x3D, or CalibrationTypeID or
                    // BreakPoint1_ScalingID is empty. Since && binds tighter than ||, the two Type
                    // tests form one term without parentheses. Unlike calibration maps, there is
                    // no value scaling id check and no fallback to a breakpoint factory name.
                    if (!Regex.Match(entry.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success || entry.Size == 0 ||
                        entry.Type != 0x3C && entry.Type != 0x3D ||
                        String.IsNullOrEmpty(entry.CalibrationTypeId) || String.IsNullOrEmpty(entry.BreakPointScalingId)
                    )
                    {
                        // The report is a header line with name, type and size, then one indented
                        // line per failed check, then a blank line.
                        errors.Append("Sw Name: ").Append(entry.FactoryName).Append(" - Type: ").Append(entry.Type).Append(" - Size: ").Append(entry.Size).Append(StaticClass.NewLine);
                        if (!Regex.Match(entry.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                        {
                            errors.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.NewLine);
                        }
                        if (entry.Size == 0)
                        {
                            errors.Append("   Size is 0.").Append(StaticClass.NewLine);
                        }
                        if (entry.Type != 0x3C && entry.Type != 0x3D)
                        {
                            // The hex literals print in decimal, so the message reads "should be
                            // 60, 61".
                            errors.Append("   Incorrect type, should be ").AppendFormat("{0}, ", 0x3C).AppendFormat("{0}", 0x3D).Append(StaticClass.NewLine);
                        }
                        if (String.IsNullOrEmpty(entry.CalibrationTypeId))
                        {
                            errors.Append("   Empty CalibrationTypeID, should not be empty").Append(StaticClass.NewLine);
                        }
                        if (String.IsNullOrEmpty(entry.BreakPointScalingId))
                        {
                            errors.Append("   Empty BreakPoint1_ScalingID, should not be empty").Append(StaticClass.NewLine);
                        }
                        errors.Append(StaticClass.NewLine);
                        // Only a rejected exportable row sets this, and the loop still continues
                        // with the next row.
                        result = false;
                    }
                    else
                    {
                        // Repeated names are skipped with no report. The comparison is ordinal, so
                        // names that differ in case are both kept.
                        if (!validEntries.ContainsKey(entry.FactoryName))
                        {
                            validEntries.Add(entry.FactoryName, entry);
                        }
                    }
                }
            }
            // Keys are sorted ordinally, by UTF-16 code unit, which can reorder names that the
            // case-ignoring row sort placed differently: "Z" comes before "a" here.
            string[] keys = new string[validEntries.Count];
            int index = 0;
            foreach (KeyValuePair<string, A2LGen.AxisInfo> pair in validEntries)
            {
                keys[index++] = pair.Key;
            }
            Array.Sort(keys, StringComparer.Ordinal);
            index = 0;
            for (; index < keys.Length; index++)
            {
                // The lookup always succeeds, since each key came from validEntries.
                if (validEntries.TryGetValue(keys[index], out A2LGen.AxisInfo value)) Entries.Add(keys[index], value);
            }
        }
    }
}
