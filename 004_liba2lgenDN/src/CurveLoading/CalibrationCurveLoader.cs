/*
 * Builds the exportable curve table from the CalibrationCurves table of a DataSet. The constructor
 * reads the rows in FactoryName order and copies each known column into a fresh A2LGen.Axis,
 * choosing the name and description columns by language. It also collects every group ID it meets
 * into GroupIds. Exportable rows are then checked: a failing row is written to the caller's log
 * and clears isValid, and a passing row is kept under its factory name, with the first row for a
 * name winning. Finally the kept curves are copied into Curves in ordinal order of their names.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using lib_a2lgen_DN;
using GallaNor;

namespace CurveLoading
{
    /// <summary>
    /// All work happens in the constructor; callers read the two fields afterwards.
    /// </summary>
    internal class CalibrationCurveLoader
    {
        /// <summary>
        /// Every group ID named by any row, including rows that are not exportable or fail
        /// validation, because IDs are added while columns are read.
        /// </summary>
        internal readonly HashSet<string> GroupIds;
        /// <summary>
        /// Valid exportable curves keyed by FactoryName, added in ordinal order of the keys.
        /// </summary>
        internal readonly Dictionary<string, A2LGen.Axis> Curves;

        /// <summary>
        /// language picks the column suffix, e.g. 1 selects VarNameL1 and DescL1. isValid starts
        /// true and can only turn false. log gets one block per rejected curve and is appended to,
        /// never cleared.
        /// </summary>
        internal CalibrationCurveLoader(DataSet dataSet, int language, StringBuilder log, out bool isValid)
        {
            GroupIds = new HashSet<string>();
            Curves = new Dictionary<string, A2LGen.Axis>();
            isValid = true;
            // Staging map where repeated names are dropped before the ordered copy into Curves.
            Dictionary<string, A2LGen.Axis> curvesByName = new Dictionary<string, A2LGen.Axis>();
            string varNameColumn;
            string descriptionColumn;
            string languageSuffix = language.ToString();
            varNameColumn = "VarNameL" + languageSuffix;
            descriptionColumn = "DescL" + languageSuffix;
            string[] names;
            int index;
            // The empty filter takes every row. Sorting by FactoryName decides which row wins when
            // names repeat, because the first stored name is kept. If the table is missing, the
            // indexer gives null and Select fails.
            DataRow[] rows = dataSet.Tables["CalibrationCurves"].Select("", "FactoryName");
            foreach (DataRow row in rows)
            {
                // Defaults for fields that a missing column would otherwise leave unset.
                // IsExportable defaults to true, so a table without an Exportable column exports
                // every row.
                A2LGen.Axis curve = new A2LGen.Axis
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
                    ElementSize = 0,
                    Notes = ""
                };
                // Columns are matched by exact, case-sensitive name. Unknown columns, and VarName
                // or Desc columns for other languages, are ignored. The direct casts expect the
                // column's stored type, so a DBNull cell throws.
                foreach (DataColumn column in dataSet.Tables["CalibrationCurves"].Columns)
                {
                    if (column.ColumnName == "FactoryName")
                    {
                        curve.FactoryName = (string)row[column];
                    }
                    else if (column.ColumnName == "Address")
                    {
                        // Address is stored as hex text, e.g. "1A2B" becomes 6699.
                        curve.Address = Convert.ToUInt32(Convert.ToString(row[column]), 16);
                    }
                    else if (column.ColumnName == varNameColumn)
                    {
                        curve.VarName = (string)row[column];
                    }
                    else if (column.ColumnName == descriptionColumn)
                    {
                        // Quotes are escaped and line breaks turned into spaces, so the text fits
                        // on one quoted line.
                        curve.Description = (string)row[column];
                        curve.Description = StringExtensions.ReplaceDoubleQuoteWithEscapeSequence(curve.Description);
                        curve.Description = StringExtensions.RemoveNewLine(curve.Description);
                    }
                    else if (column.ColumnName == "Type")
                    {
                        curve.Type = Convert.ToUInt32(row[column]);
                    }
                    else if (column.ColumnName == "Var_Unit")
                    {
                        curve.VarUnit = (string)row[column];
                    }
                    else if (column.ColumnName == "NByte")
                    {
                        curve.ByteSize = Convert.ToUInt32(row[column]);
                    }
                    else if (column.ColumnName == "NByteSingleValue")
                    {
                        curve.ElementSize = Convert.ToUInt32(row[column]);
                    }
                    else if (column.ColumnName == "Var_Min")
                    {
                        curve.MinValue = (double)row[column];
                    }
                    else if (column.ColumnName == "Var_Max")
                    {
                        curve.MaxValue = (double)row[column];
                    }
                    else if (column.ColumnName == "Var_MinEdit")
                    {
                        curve.MinEditValue = (double)row[column];
                    }
                    else if (column.ColumnName == "Var_MaxEdit")
                    {
                        curve.MaxEditValue = (double)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_Min")
                    {
                        curve.BreakPointMin = (double)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_Max")
                    {
                        curve.BreakPointMax = (double)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_MinEdit")
                    {
                        curve.BreakPointMinEdit = (double)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_MaxEdit")
                    {
                        curve.BreakPointMaxEdit = (double)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_Count")
                    {
                        curve.BreakPointCount = Convert.ToInt32(row[column]);
                    }
                    else if (column.ColumnName == "EquiSpaced")
                    {
                        curve.IsEquiSpaced = (bool)row[column];
                    }
                    else if (column.ColumnName == "Var_Format")
                    {
                        curve.VarFormat = (string)row[column];
                    }
                    else if (column.ColumnName == "Signed")
                    {
                        curve.IsSigned = (bool)row[column];
                    }
                    else if (column.ColumnName == "ELFVarType")
                    {
                        // IsFloat is true only when ELFVarType converts to 3; any other value
                        // gives false.
                        curve.IsFloat = Convert.ToInt32(row[column]) == 3;
                    }
                    else if (column.ColumnName == "GroupID")
                    {
                        // A cell may list several IDs separated by ';', e.g. "G1;G2" yields G1 and
                        // G2. An empty cell or a doubled separator contributes an empty ID. Each
                        // ID goes both into the curve's own list and into the shared GroupIds set,
                        // which drops repeats.
                        curve.GroupId = (string)row[column];
                        List<string> groupIds = curve.GroupId.Split(';').ToList();
                        curve.GroupIds.AddRange(groupIds);
                        foreach (string groupId in groupIds)
                        {
                            GroupIds.Add(groupId);
                        }
                    }
                    else if (column.ColumnName == "Var_ScalingID")
                    {
                        curve.VarScalingId = (string)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_ScalingID")
                    {
                        curve.BreakPointScalingId = (string)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_Unit")
                    {
                        curve.BreakPointUnit = (string)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_Format")
                    {
                        curve.BreakPointFormat = (string)row[column];
                    }
                    else if (column.ColumnName == "Var_ReferenceChannel")
                    {
                        curve.VarReferenceChannel = (string)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_ReferenceChannel")
                    {
                        curve.BreakPointReferenceChannel = (string)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_Label")
                    {
                        curve.BreakPointLabel = (string)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_FactoryName")
                    {
                        curve.BreakPointFactoryName = (string)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_Monotonicity")
                    {
                        curve.Monotonicity = Convert.ToUInt32(row[column]);
                    }
                    else if (column.ColumnName == "Var_FormulaID")
                    {
                        curve.VarFormulaId = (string)row[column];
                    }
                    else if (column.ColumnName == "BreakPoint1_FormulaID")
                    {
                        curve.BreakPointFormulaId = (string)row[column];
                    }
                    else if (column.ColumnName == "Var_Label")
                    {
                        curve.VarLabel = (string)row[column];
                    }
                    else if (column.ColumnName == "Var_IncrementID")
                    {
                        curve.VarIncrementId = (string)row[column];
                    }
                    else if (column.ColumnName == "Exportable")
                    {
                        curve.IsExportable = (bool)row[column];
                    }
                    else if (column.ColumnName == "Open")
                    {
                        curve.IsOpen = (bool)row[column];
                    }
                    else if (column.ColumnName == "Notes")
                    {
                        // Notes keep their line breaks; only quotes are escaped.
                        curve.Notes = (string)row[column];
                        curve.Notes = StringExtensions.ReplaceDoubleQuoteWithEscapeSequence(curve.Notes);
                    }
                    else if (column.ColumnName == "ECT_FactoryName")
                    {
                        curve.ReferenceFactoryName = (string)row[column];
                    }
                    else if (column.ColumnName == "ECT_VarName_0")
                    {
                        curve.ReferenceVarName0 = (string)row[column];
                    }
                    else if (column.ColumnName == "ECT_VarName_1")
                    {
                        curve.ReferenceVarName1 = (string)row[column];
                    }
                    else if (column.ColumnName == "ECT_Description_0")
                    {
                        curve.ReferenceDescription0 = (string)row[column];
                        curve.ReferenceDescription0 = StringExtensions.ReplaceDoubleQuoteWithEscapeSequence(curve.ReferenceDescription0);
                        curve.ReferenceDescription0 = StringExtensions.RemoveNewLine(curve.ReferenceDescription0);
                    }
                    else if (column.ColumnName == "ECT_Description_1")
                    {
                        curve.ReferenceDescription1 = (string)row[column];
                        curve.ReferenceDescription1 = StringExtensions.ReplaceDoubleQuoteWithEscapeSequence(curve.ReferenceDescription1);
                        curve.ReferenceDescription1 = StringExtensions.RemoveNewLine(curve.ReferenceDescription1);
                    }
                    else if (column.ColumnName == "ECT_ASAPName")
                    {
                        curve.ReferenceAsapName = (string)row[column];
                    }
                    else if (column.ColumnName == "ASAP3UsesELFAddress")
                    {
                        curve.AsapUsesElfAddress = (bool)row[column];
                    }
                    else if (column.ColumnName == "IsArray")
                    {
                        // Convert.ToBoolean also accepts numeric cells, unlike the direct bool
                        // casts used elsewhere.
                        curve.IsArray = Convert.ToBoolean(row[column]);
                    }
                    else if (column.ColumnName == "UseMaxSize")
                    {
                        curve.UseMaxSize = Convert.ToBoolean(row[column]);
                    }
                    else if (column.ColumnName == "ECT_Var_ReferenceChannel")
                    {
                        curve.ReferenceVarChannel = (string)row[column];
                    }
                    else if (column.ColumnName == "ECT_BreakPoint1_ReferenceChannel")
                    {
                        curve.ReferenceBreakPointChannel = (string)row[column];
                    }
                }
                // Non-exportable rows are neither validated nor kept.
                if (curve.IsExportable)
                {
                    // A curve is rejected when any of these holds: the factory name does not match
                    // the identifier pattern, its size is 0, its type is not one of 2, 7, 4, 62,
                    // 67, 64, 72 or 74, Var_ScalingID is empty, or both the breakpoint factory
                    // name and the breakpoint scaling ID are empty while ArrayHasNoAxis returns
                    // false for the type.
                    if (!Regex.Match(curve.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success || curve.ByteSize == 0 || (curve.Type != 2 && curve.Type != 7 && curve.Type != 4 && curve.Type != 62 && curve.Type != 67 && curve.Type != 64 && curve.Type != 72 && curve.Type != 74) || (string.IsNullOrEmpty(curve.VarScalingId) || (string.IsNullOrEmpty(curve.BreakPointFactoryName) && string.IsNullOrEmpty(curve.BreakPointScalingId) && !ECTCalibrationMethods.ArrayHasNoAxis((int)curve.Type))))
                    {
                        // Each rejected curve gets a header line, then one indented line per
                        // failed check, then a blank line. For example, type 5 with size 0 logs
                        // both the size message and the type message.
                        log.Append("Sw Name: ").Append(curve.FactoryName).Append(" - Type: ").Append(curve.Type).Append(" - Size: ").Append(curve.ByteSize)
                            .Append(StaticClass.NewLine);
                        // The checks below repeat the clauses of the condition one by one, so
                        // every failing reason is reported and not only the first.
                        if (!Regex.Match(curve.FactoryName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                        {
                            log.Append("   Factory name is not compliant to ANSI C rule").Append(StaticClass.NewLine);
                        }
                        if (curve.ByteSize == 0)
                        {
                            log.Append("   Size is 0.").Append(StaticClass.NewLine);
                        }
                        if (curve.Type != 2 && curve.Type != 7 && curve.Type != 4 && curve.Type != 62 &&
                            curve.Type != 67 && curve.Type != 64 && curve.Type != 72 &&
                            curve.Type != 74)
                        {
                            log.Append("   Incorrect type, should be " + string.Format("{0}, ", 2) +
                                     string.Format("{0}, ", 7) + string.Format("{0}, ", 4) +
                                     string.Format("{0}, ", 62) + string.Format("{0}, ", 67) + string.Format("{0}, ", 64) +
                                     string.Format("{0}, ", 72) +
                                     string.Format("{0}", 74)).Append(StaticClass.NewLine);
                        }
                        if (string.IsNullOrEmpty(curve.VarScalingId))
                        {
                            log.Append("   Empty Var_ScalingID, should not be empty").Append(StaticClass.NewLine);
                        }
                        // Mirrors the last clause of the condition, including the ArrayHasNoAxis
                        // exemption.
                        if (string.IsNullOrEmpty(curve.BreakPointFactoryName) && string.IsNullOrEmpty(curve.BreakPointScalingId) &&
                            !ECTCalibrationMethods.ArrayHasNoAxis((int)curve.Type))
                        {
                            log.Append("   Empty BreakPoint1_ScalingID, should not be empty if BreakPoint1_FactoryName is empty")
                                .Append(StaticClass.NewLine);
                        }
                        log.Append(StaticClass.NewLine);
                        // A rejection clears isValid but loading goes on, so the log collects
                        // every bad row in one pass.
                        isValid = false;
                    }
                    else if (!curvesByName.ContainsKey(curve.FactoryName))
                    {
                        // A repeated factory name is skipped silently, keeping the first row in
                        // FactoryName sort order.
                        curvesByName.Add(curve.FactoryName, curve);
                    }
                }
            }
            // Keys are copied out and sorted by ordinal comparison. This order can differ from the
            // table's FactoryName sort, which follows the DataTable's locale and case settings.
            names = new string[curvesByName.Count];
            index = 0;
            foreach (KeyValuePair<string, A2LGen.Axis> pair in curvesByName)
            {
                names[index++] = pair.Key;
            }
            Array.Sort(names, StringComparer.Ordinal);
            index = 0;
            while (index < names.Length)
            {
                A2LGen.Axis found;
                // TryGetValue succeeds for every name, since each one came from the staging map's
                // keys.
                if (curvesByName.TryGetValue(names[index], out found))
                {
                    Curves.Add(names[index], found);
                }
                index++;
            }
        }
    }
}
