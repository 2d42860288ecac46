/*
 * Writes A2L text into the shared output builder for calibration curves and maps whose axes are
 * shared axes, and writes the axis point entries for every shared axis. Each curve or map first
 * gets a COMPU_METHOD named after it. That conversion is either a table reference, when its
 * scaling id is listed in compuTabNames, or a rational function built from coefficients in
 * scalingList. The CHARACTERISTIC that follows names that conversion, picks a record layout from
 * the type code and signedness, and adds one AXIS_DESCR per axis looked up in
 * CalibrationSharedAxes, then optional IF_DATA blocks chosen by specialIfDataFlags. Problems do
 * not throw; each one appends one line to errors and adds one to errorCount, so the two stay in
 * step.
 */
using System;
using System.Text.RegularExpressions;
using static System.Text.RegularExpressions.RegexOptions;
using static lib_a2lgen_DN.StaticClass;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Writes one curve as a conversion followed by a CHARACTERISTIC. The conversion name is
        /// built from Name plus .val.CONV here and again inside the CHARACTERISTIC, so both lines
        /// must use the same Name or the reference will not match.
        /// </summary>
        private void WriteCharacteristic(Axis curve)
        {
            // Stays empty unless DataType matches one of the codes below; in that case the
            // record-layout line is written blank.
            var fnc = "";
            string line;
            string tabs = Indent(0);
            // The header is split over two appends: the keyword here, then the curve's name with
            // the .val.CONV suffix on the next line.
            _ = output.Append(tabs).Append("/begin COMPU_METHOD ");

            _ = output.Append(curve.Name).Append(".val.CONV").Append(NewLine);
            // The conversion's long identifier is always written as an empty quoted string.
            _ = output.Append(tabs).Append("\t").Append("\"\"").Append(NewLine);

            string formatField;
            ScalingEntry scaling, scalingKey = default;
            // A scaling id found in compuTabNames selects a table conversion that refers to the
            // table by that same id, and no coefficients are written.
            if (compuTabNames.Contains(curve.ScalingId))
            {
                // Kept in formatField so the FORMAT line of the CHARACTERISTIC below repeats the
                // conversion's format exactly.
                formatField = "\"%3.0\"";

                _ = output.Append(tabs).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("COMPU_TAB_REF ").Append(curve.ScalingId).Append(NewLine);
                scalingKey.Name = curve.ScalingId;
                _ = scalingList.Scalings.TryGetValue(scalingKey.Name, out scaling);
                scaling.Gain1 = 1d;
                scaling.Offset1 = 0d;
                scaling.Gain2 = 0d;
                scaling.Offset2 = 1d;
            }
            else
            {
                // The rational function needs the scaling's coefficients. A missing scaling counts
                // one error and writes the identity coefficients, so the block is still closed.
                formatField = Format(curve.FormatSpec);
                // formatField comes from Format applied to FormatSpec, and the same string is
                // reused on the FORMAT line further down.
                _ = output.Append(tabs).Append("\t").Append("RAT_FUNC ").Append(formatField).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\"").Append(curve.Unit).Append("\"").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("COEFFS").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("0").Append(NewLine);
                scalingKey.Name = curve.ScalingId;
                if (!scalingList.Scalings.ContainsKey(scalingKey.Name))
                {
                    // The id is written between > and <, so for id S7 on curve c1 the line reads
                    // Var_ScalingID >S7< not found!!! Variable name : c1.
                    _ = errors.Append("Var_ScalingID >").Append(curve.ScalingId).Append("< not found!!! Variable name : ").Append(curve.Name).Append(NewLine);
                    errorCount += 1;
                    // With these values the six coefficient lines read 0, -1, 0, 0, 0, -1.
                    scaling = new ScalingEntry { Gain1 = 1d, Offset1 = 0d, Gain2 = 0d, Offset2 = 1d };
                }
                else
                {
                    scaling = scalingList.Scalings[scalingKey.Name];
                }

                // Coefficients are written in a fixed order as the six RAT_FUNC values: 0,
                // -Offset2, Offset1, 0, Gain2, -Gain1. For Offset2 2, Offset1 1, Gain2 0,
                // Gain1 3 the lines read 0, -2, 1, 0, 0, -3.
                _ = output.Append(tabs).Append("\t").Append(FormatDouble(-1 * scaling.Offset2)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append(FormatDouble(scaling.Offset1)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("0").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append(FormatDouble(scaling.Gain2)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append(FormatDouble(-1 * scaling.Gain1)).Append(NewLine);
            }
            // Both branches reach this line, so the conversion block is closed whether it is a
            // table or a rational function.
            _ = output.Append(tabs).Append("/end COMPU_METHOD").Append(NewLine);

            _ = output.Append(tabs).Append("/begin CHARACTERISTIC ");
            _ = output.Append(curve.Name).Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\"").Append(curve.LongIdentifier).Append("\"").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("CURVE").Append(NewLine);

            // The address is written as uppercase hex with no leading zeros; an address of 4096
            // gives 0x1000.
            _ = output.Append(tabs).Append("\t").Append("0x").Append(curve.Address.ToString("X")).Append(NewLine);

            // Codes 62 and 67 both select the byte layouts and 64 selects the word layouts, and
            // IsSigned picks the signed variant. For example, DataType 64 with IsSigned true
            // writes Curve_SignedWord_Com_Ax.
            if (curve.DataType == 62 || curve.DataType == 67)
            {
                fnc = !curve.IsSigned ? "Curve_Byte_Com_Ax" : "Curve_SignedByte_Com_Ax";
            }
            else if (curve.DataType == 64)
            {
                fnc = !curve.IsSigned ? "Curve_Word_Com_Ax" : "Curve_SignedWord_Com_Ax";
            }
            _ = output.Append(tabs).Append("\t").Append(fnc).Append(NewLine);

            // After the fixed 0 come the conversion reference, the normal limits, and then the
            // EXTENDED_LIMITS keyword with its own pair of limits.
            _ = output.Append(tabs).Append("\t").Append("0").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(curve.Name).Append(".val.CONV").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(FormatDouble(curve.LowerLimit)).Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(FormatDouble(curve.UpperLimit)).Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("EXTENDED_LIMITS").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(FormatDouble(curve.ExtendedLowerLimit)).Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(FormatDouble(curve.ExtendedUpperLimit)).Append(NewLine);

            _ = output.Append(tabs).Append("\t").Append("FORMAT ").Append(formatField).Append(NewLine);

            // A display identifier that does not match IdentifierPattern is dropped without an
            // error, so the line is simply absent.
            if (Regex.Match(curve.DisplayIdentifier, IdentifierPattern, IgnoreCase).Success)
            {
                _ = output.Append(tabs).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(curve.DisplayIdentifier).Append(NewLine);
            }

            AxisInfo xAxis, axisKey = default;

            // Only the Name of axisKey is set, because it serves solely as the lookup key.
            axisKey.Name = curve.SharedAxisName;
            // When the shared axis is missing, the method returns at once. Nothing after this
            // point is written for the curve: no AXIS_DESCR, no IF_DATA and no /end CHARACTERISTIC
            // line.
            if (!CalibrationSharedAxes.Entries.ContainsKey(axisKey.Name))
            {
                _ = errors.Append("Shared Axis >").Append(curve.SharedAxisName).Append("< not found!!!").Append(NewLine);
                errorCount += 1;
                return;
            }
            xAxis = CalibrationSharedAxes.Entries[axisKey.Name];

            _ = output.Append(tabs).Append("\t").Append("/begin AXIS_DESCR").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append("COM_AXIS").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append("NO_INPUT_QUANTITY").Append(NewLine);
            // The axis conversion name is built from the shared axis name plus .bkp.CONV, so it
            // must agree with the name used when that axis's conversion is written.
            _ = output.Append(tabs).Append("\t").Append("\t").Append(xAxis.Name).Append(".bkp.CONV").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append(xAxis.PointCount).Append(NewLine);//Number of AxisPoints. 
            _ = output.Append(tabs).Append("\t").Append("\t").Append(FormatDouble(xAxis.LowerLimit)).Append(NewLine);  //Lower axis limit.               
            _ = output.Append(tabs).Append("\t").Append("\t").Append(FormatDouble(xAxis.UpperLimit)).Append(NewLine); //Upper axis limit. 
            _ = output.Append(tabs).Append("\t").Append("\t").Append("AXIS_PTS_REF ").Append(xAxis.Name).Append(NewLine);  //Points to an AXIS_PTS containing the reference axis values. 

            // There are three outcomes: a non-empty keyword writes a MONOTONY line; an empty
            // keyword with code 0 writes nothing and logs nothing; an empty keyword with any other
            // code writes nothing and logs one error.
            var pNonEmpty = MonotonyText(xAxis.Monotonicity);
            if (!string.IsNullOrEmpty(pNonEmpty))
            {
                _ = output.Append(tabs).Append("\t").Append("\t").Append("MONOTONY ").Append(pNonEmpty).Append(NewLine);
            } //Monotonicy for fixed axis
            else if (xAxis.Monotonicity != 0)
            {
                _ = errors.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(xAxis.Name).Append(NewLine);
                errorCount += 1;
            }
            _ = output.Append(tabs).Append("\t").Append("/end AXIS_DESCR").Append(NewLine);

            // Vendor blocks are written independently in this order, ASAP1B, then CANAPE, then
            // TELLARO, each controlled by its own flag, so any combination including none is
            // valid.
            if (specialIfDataFlags.hasASAP1B)
            {
                // The DP_BLOB line holds a fixed 0x0, then the curve address in the same hex form
                // as the CHARACTERISTIC address, then Size formatted by FormatPlain.
                _ = output.Append(tabs).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(curve.Address.ToString("X")).Append(" ").Append(FormatPlain(curve.Size)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("/end IF_DATA").Append(NewLine);
            }

            if (specialIfDataFlags.hasCANAPE)
            {
                _ = output.Append(tabs).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("100").Append(NewLine);

                // LINK_MAP uses the curve name with each [ replaced by ._ and each ] by _; for
                // example, tbl[3] becomes tbl._3_.
                line = curve.Name;
                line = line.Replace("[", "._");
                line = line.Replace("]", "_");

                _ = output.Append(tabs).Append("\t").Append("\t").Append("LINK_MAP ").Append(line).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0x").Append(curve.Address.ToString("X")).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("1").Append(NewLine);
                // The type line is produced by HexCode from the size, cast to int, and the
                // signedness.
                _ = output.Append(tabs).Append("\t").Append("\t").Append(HexCode((int)curve.Size, curve.IsSigned)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                // DISPLAY repeats the normal limits written in the CHARACTERISTIC, not the
                // extended ones.
                _ = output.Append(tabs).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(FormatDouble(curve.LowerLimit)).Append(" ").Append(FormatDouble(curve.UpperLimit)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("/end IF_DATA").Append(NewLine);
            }

            if (specialIfDataFlags.hasTELLARO)
            {
                // The false argument is passed through as given; the TELLARO block sits inside the
                // CHARACTERISTIC, before its end keyword.
                WriteTellaRo(curve, false, tabs);
            }

            // This line is reached only when the shared axis was found.
            _ = output.Append(tabs).Append("/end CHARACTERISTIC").Append(NewLine);
        }

        /// <summary>
        /// Writes the TELLARO vendor block for one axis. Only version 1 has a layout; for any other
        /// EctVersion nothing at all is written, not even an empty block.
        /// </summary>
        private void WriteTellaRoData(AxisInfo axis, string tabs)
        {
            if (EctVersion == 1)
            {
                _ = output.Append(tabs).Append("\t").Append("/begin IF_DATA TELLARO").Append(NewLine);
                // The version is written as text, and because of the check above it is always 1
                // here.
                _ = output.Append(tabs).Append("\t").Append("\t").Append(EctVersion.ToString()).Append(NewLine);

                _ = output.Append(tabs).Append("\t").Append("\t").Append("CHARACTERISTIC_ARRAY").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append(axis.ArrayName).Append(NewLine);     //Array Name

                // FormatFlags merges the two structure flags, the structure value and the
                // structure kind, cast to int, into one string that WriteEctStructure writes.
                string flags = FormatFlags(axis.StructureFlagA, axis.StructureFlagB, axis.StructureValue, (int)axis.StructureKind);
                WriteEctStructure(flags, tabs);

                // FormatText is wrapped between two empty arguments before being handed to
                // WriteEctFormat.
                string formatArgs = FormatQuotedArgs("", axis.FormatText, "");
                WriteEctFormat(formatArgs, tabs);

                WriteEctDisplayIdentifier(axis.DisplayIdentifier, axis.DisplayIdentifierExtra, tabs);

                WriteEctDescription(axis.Description, axis.DescriptionDetail, axis.ArrayName, tabs);

                WriteEctExport(axis.ExportFlagA, axis.ExportFlagB, tabs);

                WriteEctScaling("", axis.ScalingName, "", tabs);

                WriteEctFormula("", axis.FormulaName, "", tabs);

                WriteEctAsap(axis.AsapName, axis.AsapFlag, tabs);

                // Each helper appends its own lines, so the call order above fixes the order of
                // the sections inside the block. The standard array part comes last before the
                // block is closed.
                WriteStandardArray(axis, tabs);

                _ = output.Append(tabs).Append("\t").Append("/end IF_DATA").Append(NewLine);
            }
        }

        /// <summary>
        /// Same layout as the curve writer but with MAP and two shared axes. The first axis name
        /// comes from BreakPoint1FactoryName and the second from BreakPoint2FactoryName, and the axis order in the output
        /// follows that order.
        /// </summary>
        private void WriteMapCharacteristic(Characteristic map)
        {
            var fnc = "";
            string line;
            string tabs = Indent(0);
            // The map's conversion is named from FactoryName, and that same name is referenced
            // inside the CHARACTERISTIC below.
            _ = output.Append(tabs).Append("/begin COMPU_METHOD ");

            _ = output.Append(map.FactoryName).Append(".val.CONV").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\"\"").Append(NewLine);

            string formatField;
            ScalingEntry scaling, scalingKey = default;
            // Uses the same table-or-rational-function choice as the curve writer, keyed here by
            // VarScalingId.
            if (compuTabNames.Contains(map.VarScalingId))
            {
                formatField = "\"%3.0\"";

                _ = output.Append(tabs).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("COMPU_TAB_REF ").Append(map.VarScalingId).Append(NewLine);
                scalingKey.Name = map.VarScalingId;
                _ = scalingList.Scalings.TryGetValue(scalingKey.Name, out scaling);
                scaling.Gain1 = 1d;
                scaling.Offset1 = 0d;
                scaling.Gain2 = 0d;
                scaling.Offset2 = 1d;
            }
            else
            {
                // VarFormat supplies the format for both the RAT_FUNC line and the later FORMAT
                // line.
                formatField = Format(map.VarFormat);
                _ = output.Append(tabs).Append("\t").Append("RAT_FUNC ").Append(formatField).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\"").Append(map.VarUnit).Append("\"").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("COEFFS").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("0").Append(NewLine);
                scalingKey.Name = map.VarScalingId;
                if (!scalingList.Scalings.ContainsKey(scalingKey.Name))
                {
                    // The message names the map by FactoryName, which is also the name written on
                    // the CHARACTERISTIC header.
                    _ = errors.Append("Var_ScalingID >").Append(map.VarScalingId).Append("< not found!!! Variable name : ").Append(map.FactoryName).Append(NewLine);
                    errorCount += 1;
                    scaling = new ScalingEntry { Gain1 = 1d, Offset1 = 0d, Gain2 = 0d, Offset2 = 1d };
                }
                else
                {
                    scaling = scalingList.Scalings[scalingKey.Name];
                }
                // These are the same coefficient lines in the same order as the curve writer
                // writes.
                _ = output.Append(tabs).Append("\t").Append(FormatDouble(-1 * scaling.Offset2)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append(FormatDouble(scaling.Offset1)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("0").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append(FormatDouble(scaling.Gain2)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append(FormatDouble(-1 * scaling.Gain1)).Append(NewLine);
            }
            _ = output.Append(tabs).Append("/end COMPU_METHOD").Append(NewLine);

            _ = output.Append(tabs).Append("/begin CHARACTERISTIC ");
            _ = output.Append(map.FactoryName).Append(NewLine);
            // The long identifier line of the MAP is taken from Description, while VarFormat supplies
            // the format in the conversion above; the two must not be swapped.
            _ = output.Append(tabs).Append("\t").Append("\"").Append(map.Description).Append("\"").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("MAP").Append(NewLine);

            // The address line is written from Address, and Address is used again for the ASAP1B
            // and CANAPE addresses below, so all three addresses in the entry come from the same
            // field.
            _ = output.Append(tabs).Append("\t").Append("0x").Append(map.Address.ToString("X")).Append(NewLine);
            // Maps use their own codes (63 and 68 for byte, 65 for word), each one higher than the
            // matching curve code; any other Type leaves fnc empty and writes a blank
            // record-layout line.
            if (map.Type == 63 || map.Type == 68)
            {
                fnc = !map.IsSigned ? "Map_Byte_Com_Ax" : "Map_SignedByte_Com_Ax";
            }
            else if (map.Type == 65)
            {
                fnc = !map.IsSigned ? "Map_Word_Com_Ax" : "Map_SignedWord_Com_Ax";
            }

            _ = output.Append(tabs).Append("\t").Append(fnc).Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("0").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(map.FactoryName).Append(".val.CONV").Append(NewLine);
            // MinEditValue and MaxEditValue are the normal limits here, and MinValue and MaxValue
            // follow as the extended limits.
            _ = output.Append(tabs).Append("\t").Append(FormatDouble(map.MinEditValue)).Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(FormatDouble(map.MaxEditValue)).Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("EXTENDED_LIMITS").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(FormatDouble(map.MinValue)).Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append(FormatDouble(map.MaxValue)).Append(NewLine);

            _ = output.Append(tabs).Append("\t").Append("FORMAT ").Append(formatField).Append(NewLine);

            // The display identifier is taken from VarName rather than FactoryName, and it is
            // written only when VarName matches the pattern.
            if (Regex.Match(map.VarName, IdentifierPattern, IgnoreCase).Success)
            {
                _ = output.Append(tabs).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(map.VarName).Append(NewLine);
            }

            AxisInfo axis, axisKey = default;

            // The first AXIS_DESCR is always the axis named by BreakPoint1FactoryName.
            axisKey.Name = map.BreakPoint1FactoryName;
            if (!CalibrationSharedAxes.Entries.ContainsKey(axisKey.Name))
            {
                _ = errors.Append("Shared Axis >").Append(map.BreakPoint1FactoryName).Append("< not found!!!").Append(NewLine);
                errorCount += 1;
                // Returning here leaves the CHARACTERISTIC with no axis description, no IF_DATA
                // and no end line.
                return;
            }
            axis = CalibrationSharedAxes.Entries[axisKey.Name];
            _ = output.Append(tabs).Append("\t").Append("/begin AXIS_DESCR /* bkp */").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append("COM_AXIS").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append("NO_INPUT_QUANTITY").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append(axis.Name).Append(".bkp.CONV").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append(axis.PointCount).Append(NewLine); //Number of AxisPoints. 
            _ = output.Append(tabs).Append("\t").Append("\t").Append(FormatDouble(axis.LowerLimit)).Append(NewLine); //Lower axis limit. 
            _ = output.Append(tabs).Append("\t").Append("\t").Append(FormatDouble(axis.UpperLimit)).Append(NewLine); //Upper axis limit. 
            _ = output.Append(tabs).Append("\t").Append("\t").Append("AXIS_PTS_REF ").Append(axis.Name).Append(NewLine); //Points to an AXIS_PTS containing the reference axis values. 
            var pNonEmpty = MonotonyText(axis.Monotonicity);
            if (!string.IsNullOrEmpty(pNonEmpty))
            {
                _ = output.Append(tabs).Append("\t").Append("\t").Append("MONOTONY ").Append(pNonEmpty).Append(NewLine);
            } //Monotonicy for fixed axis
            else if (axis.Monotonicity != 0)
            {
                _ = errors.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(axis.Name).Append(NewLine);
                errorCount += 1;
            }
            _ = output.Append(tabs).Append("\t").Append("/end AXIS_DESCR").Append(NewLine);
            // The second axis is looked up only after the first AXIS_DESCR has been written. If it
            // is missing, the output stops after that first axis block.
            axisKey.Name = map.BreakPoint2FactoryName;
            if (!CalibrationSharedAxes.Entries.ContainsKey(axisKey.Name))
            {
                _ = errors.Append("Shared Axis >").Append(map.BreakPoint2FactoryName).Append("< not found!!!").Append(NewLine);
                errorCount += 1;
                return;
            }
            axis = CalibrationSharedAxes.Entries[axisKey.Name];
            _ = output.Append(tabs).Append("\t").Append("/begin AXIS_DESCR /* bkp */").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append("COM_AXIS").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append("NO_INPUT_QUANTITY").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append(axis.Name).Append(".bkp.CONV").Append(NewLine);
            _ = output.Append(tabs).Append("\t").Append("\t").Append(axis.PointCount).Append(NewLine); //Number of AxisPoints. 
            _ = output.Append(tabs).Append("\t").Append("\t").Append(FormatDouble(axis.LowerLimit)).Append(NewLine); //Lower axis limit.          
            _ = output.Append(tabs).Append("\t").Append("\t").Append(FormatDouble(axis.UpperLimit)).Append(NewLine); //Upper axis limit. 
            _ = output.Append(tabs).Append("\t").Append("\t").Append("AXIS_PTS_REF ").Append(axis.Name).Append(NewLine); //Points to an AXIS_PTS containing the reference axis values. 
            // This repeats the three-way monotony check for the second axis, with its own result
            // variable.
            var pNonEmpty1 = MonotonyText(axis.Monotonicity);
            if (!string.IsNullOrEmpty(pNonEmpty1))
            {
                _ = output.Append(tabs).Append("\t").Append("\t").Append("MONOTONY ").Append(pNonEmpty1).Append(NewLine);
            } //Monotonicy for fixed axis
            else if (axis.Monotonicity != 0)
            {
                _ = errors.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(axis.Name).Append(NewLine);
                errorCount += 1;
            }
            _ = output.Append(tabs).Append("\t").Append("/end AXIS_DESCR").Append(NewLine);

            if (specialIfDataFlags.hasASAP1B)
            {
                _ = output.Append(tabs).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(NewLine);
                // Here the second DP_BLOB field comes from ByteSize, as in the
                // curve case where the address is hex and Size is plain.
                _ = output.Append(tabs).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(map.Address.ToString("X")).Append(" ").Append(FormatPlain(map.ByteSize)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("/end IF_DATA").Append(NewLine);
            }

            if (specialIfDataFlags.hasCANAPE)
            {
                _ = output.Append(tabs).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("100").Append(NewLine);

                // This is the same bracket rewriting as for curves, applied to FactoryName; m[0]
                // becomes m._0_.
                line = map.FactoryName;
                line = line.Replace("[", "._");
                line = line.Replace("]", "_");

                _ = output.Append(tabs).Append("\t").Append("\t").Append("LINK_MAP ").Append(line).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0x").Append(map.Address.ToString("X")).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("1").Append(NewLine);
                // ByteSize, cast to int, together with IsSigned feeds HexCode, matching the
                // DP_BLOB size above.
                _ = output.Append(tabs).Append("\t").Append("\t")
                    .Append(HexCode((int)map.ByteSize, map.IsSigned)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                // DISPLAY uses the edit limits, which are the map's normal limits in the
                // CHARACTERISTIC.
                _ = output.Append(tabs).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(FormatDouble(map.MinEditValue)).Append(" ").Append(FormatDouble(map.MaxEditValue)).Append(NewLine);
                _ = output.Append(tabs).Append("\t").Append("/end IF_DATA").Append(NewLine);
            }
            if (specialIfDataFlags.hasTELLARO)
            {
                // The TELLARO block is written before the end keyword, so it sits inside the
                // CHARACTERISTIC.
                WriteMapTellaRo(map, false, tabs);
            }

            _ = output.Append(tabs).Append("/end CHARACTERISTIC").Append(NewLine);
        }

        /// <summary>
        /// Writes the axis point entry for each shared axis in the order the Entries collection
        /// enumerates, passing resolveInputVariable through unchanged. A blank line follows each
        /// entry and one more closes the section, so with no entries only a single blank line is
        /// written.
        /// </summary>
        private void WriteAllAxes(bool resolveInputVariable)
        {
            foreach (var i in CalibrationSharedAxes.Entries)
            {
                WriteAxisPoints(i.Value, resolveInputVariable);

                _ = output.Append(NewLine);
            }

            _ = output.Append(NewLine);
        }
    }
}
