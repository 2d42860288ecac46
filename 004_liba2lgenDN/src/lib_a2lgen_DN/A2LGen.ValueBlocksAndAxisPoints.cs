/*
 * Writes A2L text into the shared output buffer for calibration value blocks and for break point
 * axes. Each writer first appends a COMPU_METHOD, then the CHARACTERISTIC or AXIS_PTS block that
 * names it by the same base name plus ".val.CONV" or ".bkp.CONV", so the two names must be built
 * from the same field. A scaling id listed in compuTabNames produces a verbal table reference with
 * the fixed format "%3.0". Any other id is looked up in scalingList and written as RAT_FUNC
 * coefficients; when the lookup fails, identity values are written and a line is added to errors
 * and errorCount. Optional IF_DATA sections are added according to specialIfDataFlags, and
 * WriteByteWordCharacteristics runs WriteCharacteristic over the calibration map entries of types
 * 73 and 75.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace lib_a2lgen_DN
{
    /// <summary>
    /// A2L generation library
    /// </summary>
    public partial class A2LGen
    {
        /// <summary>
        /// Writes an axis as a VAL_BLK characteristic together with its own COMPU_METHOD named
        /// FactoryName + ".val.CONV". The name written in the CHARACTERISTIC must match that
        /// COMPU_METHOD name exactly. When the scaling id is missing, the error is logged and
        /// counted and the identity conversion is written for this axis.
        /// </summary>
        private void WriteMeasurement(A2LGen.Axis axis)
        {
            // Starts as the signedness prefix and may gain a size suffix; the result is written as
            // the record layout name of the CHARACTERISTIC.
            string dataType;

            string newFieldName = string.Empty;
            // Every line of both blocks starts with this prefix, and nested lines add one or two
            // tabs after it.
            string indent = this.Indent(0);

            this.output.Append(indent).Append("/begin COMPU_METHOD ");
            this.output.Append(axis.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);
            // The second line of the COMPU_METHOD is an empty quoted long identifier.
            this.output.Append(indent).Append("\t").Append("\"\"").Append(StaticClass.NewLine);

            string Compu_Method_Format;
            A2LGen.ScalingEntry scalingKey = new A2LGen.ScalingEntry();

            // Membership of the scaling id in compuTabNames decides between a verbal table
            // conversion and a rational function with coefficients.
            if (compuTabNames.Contains(axis.VarScalingId))
            {
                // The quotes are kept inside the string because the value is appended unchanged
                // after FORMAT in the CHARACTERISTIC, giving FORMAT "%3.0".
                Compu_Method_Format = "\"%3.0\"";
                // '"' + "\"" joins a char and a string into two quote characters, so the written
                // line reads TAB_VERB "%3.0" "".
                this.output.Append(indent).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append('"' + "\"").Append(StaticClass.NewLine);
                // The table is referenced by the raw scaling id, not by a derived name.
                this.output.Append(indent).Append("\t").Append("COMPU_TAB_REF ").Append(axis.VarScalingId).Append(StaticClass.NewLine);
                scalingKey.Name = axis.VarScalingId;
                // The entry fetched here only has its four coefficients overwritten with identity
                // values, and nothing from it is written in this branch.
                scalingList.Scalings.TryGetValue(scalingKey.Name, out A2LGen.ScalingEntry ScalingTabRef);
                ScalingTabRef.Gain1 = 1;
                ScalingTabRef.Offset1 = 0;
                ScalingTabRef.Gain2 = 0;
                ScalingTabRef.Offset2 = 1;
            }
            else
            {
                // The format comes from VarLabel through Format and is reused after FORMAT in the
                // CHARACTERISTIC, so both blocks show the same display format.
                Compu_Method_Format = this.Format(axis.VarLabel);
                this.output.Append(indent).Append("\t").Append("RAT_FUNC ").Append(Compu_Method_Format).Append(StaticClass.NewLine);
                // The quoted unit of the conversion is taken from VarName.
                this.output.Append(indent).Append("\t").Append("\"").Append(axis.VarName).Append("\"").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("COEFFS").Append(StaticClass.NewLine);
                // The first of the six coefficients is always the literal 0.
                this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);

                scalingKey.Name = axis.VarScalingId;
                // A missing scaling is logged and counted, and the identity coefficients are
                // written, so the COEFFS list and the block are still complete.
                A2LGen.ScalingEntry Linear_map = new A2LGen.ScalingEntry() { Offset2 = 1, Offset1 = 0, Gain2 = 0, Gain1 = 1 };
                if (!scalingList.Scalings.ContainsKey(scalingKey.Name))
                {
                    errors.Append("Var_ScalingID >").Append(axis.VarScalingId).Append("< not found!!! Variable name : ").Append(axis.FactoryName).Append(StaticClass.NewLine);
                    errorCount++;
                }
                else
                {
                    // When the id exists, TryGetValue replaces the identity entry with the stored
                    // scaling, so the coefficients below come from the table.
                    scalingList.Scalings.TryGetValue(scalingKey.Name, out Linear_map);
                }
                // The six coefficients follow COEFFS in this order: 0, -Offset2, Offset1, 0,
                // Gain2, -Gain1. For example, Offset2 2, Offset1 10 and Gain2 1 give the lines
                // 0, -2, 10, 0, 1, followed by the negated Gain1.
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(-1 * Linear_map.Offset2)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(Linear_map.Offset1)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(Linear_map.Gain2)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(-1 * Linear_map.Gain1)).Append(StaticClass.NewLine);
            }

            // The COMPU_METHOD is closed before the CHARACTERISTIC starts, so the blocks are
            // siblings and not nested.
            this.output.Append(indent).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);
            // Compu Method End
            
            // Characteristic Begin
            this.output.Append(indent).Append("/begin CHARACTERISTIC ");
            // The CHARACTERISTIC name is FactoryName unchanged, the same base used for the
            // COMPU_METHOD name above.
            this.output.Append(axis.FactoryName).Append(StaticClass.NewLine);
            // The quoted long identifier of this block is VarFormat.
            this.output.Append(indent).Append("\t").Append("\"").Append(axis.VarFormat).Append("\"").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("VAL_BLK").Append(StaticClass.NewLine);
            // The address slot is filled with ByteSize in upper-case hex; for example, ByteSize 32
            // is written as 0x20.
            this.output.Append(indent).Append("\t").Append("0x").Append(axis.ByteSize.ToString("X")).Append(StaticClass.NewLine);

            if (axis.IsSigned)
            {
                dataType = "ValueSigned";
            }
            else
            {
                dataType = "ValueUnsigned";
            }

            // ElementSize 72 adds Byte and 74 adds Word; any other size leaves the bare prefix,
            // such as ValueSigned, as the layout name.
            switch (axis.ElementSize)
            {
                case 72: dataType += "Byte"; break;
                case 74: dataType += "Word"; break;
            }

            this.output.Append(indent).Append("\t").Append(dataType).Append(StaticClass.NewLine);
            // This fills the MaxDiff slot of the CHARACTERISTIC with 0.
            this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
            // COMPU_METHOD name : varName.val.CONV
            this.output.Append(indent).Append("\t").Append(axis.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);
            // The normal limits come from MinEditValue and MaxEditValue, while the EXTENDED_LIMITS
            // below use MinValue and MaxValue.
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(axis.MinEditValue)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(axis.MaxEditValue)).Append(StaticClass.NewLine);
            // The block is one-dimensional: a BreakPointCount of 16 gives "MATRIX_DIM 16 1 1 ",
            // with a trailing space.
            this.output.Append(indent).Append("\t").Append("MATRIX_DIM ").Append(this.FormatPlain(axis.BreakPointCount)).Append(" 1 1 ").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(axis.MinValue)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(axis.MaxValue)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("FORMAT ").Append(Compu_Method_Format).Append(StaticClass.NewLine);


            // DISPLAY_IDENTIFIER is written only when VarUnit matches IdentifierPattern, ignoring
            // case; otherwise it is left out and no error is recorded.
            if (Regex.Match(axis.VarUnit, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                this.output.Append(indent).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(axis.VarUnit).Append(StaticClass.NewLine);
            }

            // The three IF_DATA flags are checked independently, so any combination can be
            // written, always in the order ASAP1B, CANAPE, TELLARO.
            if (this.specialIfDataFlags.hasASAP1B)
            {
                this.output.Append(indent).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(StaticClass.NewLine);
                // The DP_BLOB line holds 0x0, then ByteSize in hex, then StartAddress in plain
                // form.
                this.output.Append(indent).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(axis.ByteSize.ToString("X")).Append(" ").Append(this.FormatPlain(axis.StartAddress)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }
            if (this.specialIfDataFlags.hasCANAPE)
            {
                this.output.Append(indent).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("100").Append(StaticClass.NewLine);
                // The link name replaces "[" with "._" and "]" with "_", so "Tab[2]" becomes
                // "Tab._2_".
                newFieldName = axis.FactoryName;
                newFieldName = newFieldName.Replace("[", "._");
                newFieldName = newFieldName.Replace("]", "_");
                this.output.Append(indent).Append("\t").Append("\t").Append("LINK_MAP ").Append(newFieldName).Append(StaticClass.NewLine); // name
                // This slot also repeats ByteSize in hex, the same value written as the address of
                // the CHARACTERISTIC.
                this.output.Append(indent).Append("\t").Append("\t").Append("0x").Append(axis.ByteSize.ToString("X")).Append(StaticClass.NewLine); // address
                this.output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("1").Append(StaticClass.NewLine);
                // StartAddress is cast to int before HexCode formats it together with the
                // signedness.
                this.output.Append(indent).Append("\t").Append("\t").Append(this.HexCode((int)axis.StartAddress, axis.IsSigned)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                // The DISPLAY range repeats the edit limits used as the lower and upper limits of
                // the CHARACTERISTIC.
                this.output.Append(indent).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(this.FormatDouble(axis.MinEditValue)).Append(" ").Append(this.FormatDouble(axis.MaxEditValue)).Append(StaticClass.NewLine);

                this.output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }
            if (this.specialIfDataFlags.hasTELLARO)
            {
                // The TELLARO data is written before the closing line, so it nests inside this
                // CHARACTERISTIC.
                this.WriteTellaRo(axis, true, indent);
            }

            this.output.Append(indent).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);
        }
        



        /// <summary>
        /// Appends each CalibrationMaps entry whose Type is 73 or 75 through WriteCharacteristic,
        /// in the enumeration order of Entries, with a blank line after each and one more blank
        /// line at the end, even when no entry matched.
        /// </summary>
        private void WriteByteWordCharacteristics()
        {
            foreach (KeyValuePair<string, A2LGen.Characteristic> b in CalibrationMaps.Entries)
            {
                A2LGen.Characteristic CharNode = b.Value;
                // These are the same two values that select the Byte or Word suffix in
                // WriteCharacteristic, so every block written from here gets a sized layout name.
                if (CharNode.Type == 73u || CharNode.Type == 75u)
                {
                    this.WriteCharacteristic(CharNode);
                    this.output.Append(StaticClass.NewLine);
                }
            }
            this.output.Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Writes the COMPU_METHOD named FactoryName + ".val.CONV" and then the CHARACTERISTIC that
        /// refers to it by that same name, so the two names must stay in step. When the scaling id
        /// is missing, the error is logged and counted and the identity conversion is written.
        /// </summary>
        private void WriteCharacteristic(A2LGen.Characteristic characteristic)
        {
            string dataType;

            string newFieldName = string.Empty;
            // Every line starts with this prefix, and nested lines add tabs after it, as in
            // WriteMeasurement.
            string indent = this.Indent(0);

            this.output.Append(indent).Append("/begin COMPU_METHOD ");
            this.output.Append(characteristic.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("\"\"").Append(StaticClass.NewLine);

            string Compu_Method_Format;
            A2LGen.ScalingEntry scalingKey = new A2LGen.ScalingEntry();

            // As for axes, an id listed in compuTabNames selects the table conversion with the
            // fixed "%3.0" format.
            if (compuTabNames.Contains(characteristic.VarScalingId))
            {
                Compu_Method_Format = "\"%3.0\"";
                // The written line reads TAB_VERB "%3.0" "": the char and the string join into two
                // quote characters.
                this.output.Append(indent).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append('"' + "\"").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("COMPU_TAB_REF ").Append(characteristic.VarScalingId).Append(StaticClass.NewLine);
                scalingKey.Name = characteristic.VarScalingId;
                // The fetched entry only has its coefficients set to identity values, and nothing
                // from it is written.
                scalingList.Scalings.TryGetValue(scalingKey.Name, out A2LGen.ScalingEntry ScalingTabRef);
                ScalingTabRef.Gain1 = 1;
                ScalingTabRef.Offset1 = 0;
                ScalingTabRef.Gain2 = 0;
                ScalingTabRef.Offset2 = 1;
            }
            else
            {
                // Here the format comes from VarFormat, and the unit on the next line comes from
                // VarUnit.
                Compu_Method_Format = this.Format(characteristic.VarFormat);
                this.output.Append(indent).Append("\t").Append("RAT_FUNC ").Append(Compu_Method_Format).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\"").Append(characteristic.VarUnit).Append("\"").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("COEFFS").Append(StaticClass.NewLine);
                // The first coefficient is always the literal 0.
                this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);

                scalingKey.Name = characteristic.VarScalingId;
                // These identity values stay in place when the id is missing, so the COEFFS list
                // is still complete.
                A2LGen.ScalingEntry Linear_map = new A2LGen.ScalingEntry() { Offset2 = 1, Offset1 = 0, Gain2 = 0, Gain1 = 1 };
                if (!scalingList.Scalings.ContainsKey(scalingKey.Name))
                {
                    errors.Append("Var_ScalingID >").Append(characteristic.VarScalingId).Append("< not found!!! Variable name : ").Append(characteristic.FactoryName).Append(StaticClass.NewLine);
                    errorCount++;
                }
                else
                {
                    // A found entry replaces the identity values before the coefficients are
                    // written.
                    scalingList.Scalings.TryGetValue(scalingKey.Name, out Linear_map);
                }
                // The coefficients follow the order 0, -Offset2, Offset1, 0, Gain2, -Gain1; for
                // example, Gain1 0.5 is written as its negation, -0.5.
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(-1 * Linear_map.Offset2)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(Linear_map.Offset1)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(Linear_map.Gain2)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(-1 * Linear_map.Gain1)).Append(StaticClass.NewLine);
            }

            this.output.Append(indent).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);
            // Compu Method End

            // Characteristic Begin
            this.output.Append(indent).Append("/begin CHARACTERISTIC ");
            this.output.Append(characteristic.FactoryName).Append(StaticClass.NewLine);
            // The quoted long identifier comes from Description.
            this.output.Append(indent).Append("\t").Append("\"").Append(characteristic.Description).Append("\"").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("VAL_BLK").Append(StaticClass.NewLine);
            // The address is written in upper-case hex; for example, Address 8000 becomes 0x1F40.
            this.output.Append(indent).Append("\t").Append("0x").Append(characteristic.Address.ToString("X")).Append(StaticClass.NewLine);

            if (characteristic.IsSigned)
            {
                dataType = "ValueSigned";
            }
            else
            {
                dataType = "ValueUnsigned";
            }

            // Type 73 adds Byte and 75 adds Word, matching the two types selected by
            // WriteByteWordCharacteristics.
            switch (characteristic.Type)
            {
                case 73: dataType += "Byte"; break;
                case 75: dataType += "Word"; break;
            }

            this.output.Append(indent).Append("\t").Append(dataType).Append(StaticClass.NewLine);
            // This fills the MaxDiff slot with 0.
            this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
            // COMPU_METHOD name : varName.val.CONV
            this.output.Append(indent).Append("\t").Append(characteristic.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(characteristic.MinEditValue)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(characteristic.MaxEditValue)).Append(StaticClass.NewLine);
            // The second dimension comes from BreakPoint2Count, while the third is always 1.
            this.output.Append(indent).Append("\t").Append("MATRIX_DIM ").Append(this.FormatPlain(characteristic.BreakPoint1Count)).Append(" ").Append(this.FormatPlain(characteristic.BreakPoint2Count)).Append(" 1 ").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(characteristic.MinValue)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(characteristic.MaxValue)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("FORMAT ").Append(Compu_Method_Format).Append(StaticClass.NewLine);


            // DISPLAY_IDENTIFIER uses VarName and is written only when it matches
            // IdentifierPattern, ignoring case.
            if (Regex.Match(characteristic.VarName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                this.output.Append(indent).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(characteristic.VarName).Append(StaticClass.NewLine);
            }
            if (this.specialIfDataFlags.hasASAP1B)
            {
                this.output.Append(indent).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(StaticClass.NewLine);
                // In this block the DP_BLOB line holds the address in hex, then ByteSize in plain
                // form.
                this.output.Append(indent).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(characteristic.Address.ToString("X")).Append(" ").Append(this.FormatPlain(characteristic.ByteSize)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }
            if (this.specialIfDataFlags.hasCANAPE)
            {
                this.output.Append(indent).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("100").Append(StaticClass.NewLine);
                newFieldName = characteristic.FactoryName;
                // The brackets are rewritten the same way as for axes: "Map[1]" becomes "Map._1_".
                newFieldName = newFieldName.Replace("[", "._");
                newFieldName = newFieldName.Replace("]", "_");
                this.output.Append(indent).Append("\t").Append("\t").Append("LINK_MAP ").Append(newFieldName).Append(StaticClass.NewLine); // name
                this.output.Append(indent).Append("\t").Append("\t").Append("0x").Append(characteristic.Address.ToString("X")).Append(StaticClass.NewLine); // address
                this.output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("1").Append(StaticClass.NewLine);
                // ByteSize, cast to int, is passed to HexCode together with the signedness.
                this.output.Append(indent).Append("\t").Append("\t").Append(this.HexCode((int)characteristic.ByteSize, characteristic.IsSigned)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(this.FormatDouble(characteristic.MinEditValue)).Append(" ").Append(this.FormatDouble(characteristic.MaxEditValue)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }
            if (this.specialIfDataFlags.hasTELLARO)
            {
                // The map TELLARO data is written before the closing line, so it sits inside this
                // CHARACTERISTIC.
                this.WriteMapTellaRo(characteristic, true, indent);
            }

            this.output.Append(indent).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);

        }

        /// <summary>
        /// Writes an axis COMPU_METHOD through WriteCompuMethod, then the AXIS_PTS block that names
        /// it as Name + ".bkp.CONV" and reuses its format; resolveInputVariable decides whether
        /// InputVariable may be resolved into an input quantity.
        /// </summary>
        private void WriteAxisPoints(A2LGen.AxisInfo axisInfo, bool resolveInputVariable)
        {

            string indent = this.Indent(0);
            // This must run before /begin AXIS_PTS, because it appends its own complete block to
            // the same output and supplies ConvRef for the FORMAT line.
            this.WriteCompuMethod(axisInfo, indent, out A2LGen.ScalingEntry Linear_bkp, out string ConvRef);

            this.output.Append(indent).Append("/begin AXIS_PTS").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(axisInfo.Name).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("\"").Append(axisInfo.LongIdentifier).Append("\"").Append(StaticClass.NewLine);
            // The axis address is written in upper-case hex with a 0x prefix.
            this.output.Append(indent).Append("\t").Append("0x").Append(axisInfo.Address.ToString("X")).Append(StaticClass.NewLine);

            string inputQuantity;
            // An explicit InputQuantity wins; InputVariable is resolved only when
            // resolveInputVariable is true.
            if (!string.IsNullOrEmpty(axisInfo.InputQuantity))
            {
                inputQuantity = axisInfo.InputQuantity;
            }
            else if (!string.IsNullOrEmpty(axisInfo.InputVariable) && resolveInputVariable == true)
            {
                inputQuantity = this.ResolveInputQuantity(axisInfo.InputVariable);
            }
            else
            {
                // This placeholder is written when both fields are empty, or when only
                // InputVariable is set and resolution is disabled.
                inputQuantity = "NO_INPUT_QUANTITY";
            }
            this.output.Append(indent).Append("\t").Append(inputQuantity).Append(StaticClass.NewLine);

            // The same variable is reused for the record layout name: ElementSize 60 selects a
            // Byte layout and 61 a Word layout, each signed or unsigned. For any other size it
            // keeps the input quantity text, and that text is written a second time.
            if (axisInfo.ElementSize == 60)
            {
                inputQuantity = (axisInfo.IsSigned == false) ? "Com_Axis_Byte" : "Com_Axis_SignedByte";
            }
            else if (axisInfo.ElementSize == 61)
            {
                inputQuantity = (axisInfo.IsSigned == false) ? "Com_Axis_Word" : "Com_Axis_SignedWord";
            }
            this.output.Append(indent).Append("\t").Append(inputQuantity).Append(StaticClass.NewLine);

            // This fills the MaxDiff slot of the AXIS_PTS with 0.
            this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
            // The conversion name must equal the one built in WriteCompuMethod from the same Name.
            this.output.Append(indent).Append("\t").Append(axisInfo.Name).Append(".bkp.CONV").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(axisInfo.MaxAxisPoints).Append(StaticClass.NewLine);
            // The normal limits come from LowerLimit and UpperLimit, and the extended ones from
            // the Extended fields.
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(axisInfo.LowerLimit)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(axisInfo.UpperLimit)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(axisInfo.ExtendedLowerLimit)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append(this.FormatDouble(axisInfo.ExtendedUpperLimit)).Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("FORMAT ").Append(ConvRef).Append(StaticClass.NewLine);
            // The deposit mode is always ABSOLUTE.
            this.output.Append(indent).Append("\t").Append("DEPOSIT ABSOLUTE").Append(StaticClass.NewLine);

            // MonotonyText maps the code to a keyword. When it returns empty text, Monotonicity 0
            // is skipped silently, and any other value is logged and counted as out of range.
            string Monotony = MonotonyText(axisInfo.Monotonicity);
            if (!string.IsNullOrEmpty(Monotony))
            {
                this.output.Append(indent).Append("\t").Append("MONOTONY ").Append(Monotony).Append(StaticClass.NewLine);
            }
            else if (axisInfo.Monotonicity != 0)
            {
                errors.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(axisInfo.Name).Append(StaticClass.NewLine);
                errorCount++;
            }

            if (this.specialIfDataFlags.hasTELLARO)
            {
                // The TELLARO data is written before /end AXIS_PTS, so it nests inside the axis
                // block.
                this.WriteTellaRoData(axisInfo, indent);
            }
            this.output.Append(indent).Append("/end AXIS_PTS").Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Writes the COMPU_METHOD of a break point axis and returns its scaling and format
        /// </summary>
        private void WriteCompuMethod(A2LGen.AxisInfo axisInfo, string indent, out A2LGen.ScalingEntry Linear_bkp, out string ConvRef)
        {

            // Set before any early return so the caller always gets a value. The defaults are
            // Offset2 1, Offset1 0, Gain2 0 and Gain1 1.
            Linear_bkp = new A2LGen.ScalingEntry() { Offset2 = 1, Offset1 = 0, Gain2 = 0, Gain1 = 1 };
            // The name built here is the one that WriteAxisPoints repeats as the AXIS_PTS
            // conversion reference.
            this.output.Append(indent).Append("/begin COMPU_METHOD ");
            this.output.Append(axisInfo.Name).Append(".bkp.CONV").Append(StaticClass.NewLine);
            this.output.Append(indent).Append("\t").Append("\"\"").Append(StaticClass.NewLine);

     
            // This entry only carries the id used as the lookup key.
            A2LGen.ScalingEntry compuScaling = default(A2LGen.ScalingEntry);

            if (compuTabNames.Contains(axisInfo.ScalingId))
            {
                // The quoted "%3.0" becomes ConvRef, which the caller writes after FORMAT.
                ConvRef = "\"%3.0\"";

                this.output.Append(indent).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append('"' + "\"").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("COMPU_TAB_REF ").Append(axisInfo.ScalingId).Append(StaticClass.NewLine);
                compuScaling.Name = axisInfo.ScalingId;
                // The looked-up entry replaces the default, then its four coefficients are reset
                // to identity values, so a table axis returns Offset2 1, Offset1 0, Gain2 0, Gain1
                // 1.
                scalingList.Scalings.TryGetValue(compuScaling.Name, out Linear_bkp);
                Linear_bkp.Offset2 = 1;
                Linear_bkp.Offset1 = 0;
                Linear_bkp.Gain2 = 0;
                Linear_bkp.Gain1 = 1;
            }
            else
            {
                // ConvRef is derived from Label and written both here and after FORMAT in the
                // AXIS_PTS.
                ConvRef = this.Format(axisInfo.Label);
                this.output.Append(indent).Append("\t").Append("RAT_FUNC ").Append(ConvRef).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("\"").Append(axisInfo.Unit).Append("\"").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("COEFFS").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);

                compuScaling.Name = axisInfo.ScalingId;
                // On a missing id the error is logged and counted, and the default scaling is
                // written and returned while ConvRef is already set from the label.
                if (!scalingList.Scalings.ContainsKey(compuScaling.Name))
                {
                    errors.Append("BreakPoint1_ScalingID >").Append(axisInfo.ScalingId).Append("< not found!!! Variable name : ").Append(axisInfo.Name).Append(StaticClass.NewLine);
                    errorCount++;
                }
                else
                {
                    // When the id exists, the stored scaling replaces the default and is both
                    // written and returned.
                    scalingList.Scalings.TryGetValue(compuScaling.Name, out Linear_bkp);
                }
                // The coefficient order matches the value conversions above: 0, -Offset2,
                // Offset1, 0, Gain2, -Gain1.
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(-1 * Linear_bkp.Offset2)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(Linear_bkp.Offset1)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(Linear_bkp.Gain2)).Append(StaticClass.NewLine);
                this.output.Append(indent).Append("\t").Append(this.FormatDouble(-1 * Linear_bkp.Gain1)).Append(StaticClass.NewLine);
            }
            // The block is closed here, so the caller can open AXIS_PTS right after this method
            // returns.
            this.output.Append(indent).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);
        }

    }
}
