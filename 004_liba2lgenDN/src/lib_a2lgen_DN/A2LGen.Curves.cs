/*
 * Writes ASAP2 text for calibration curves into the shared `output` builder. For each curve it
 * writes two COMPU_METHOD blocks, then a CHARACTERISTIC of type CURVE with one AXIS_DESCR and
 * optional IF_DATA sections chosen by `specialIfDataFlags`. WriteCharacteristic must call the two
 * compu method writers first, because it uses the scaling and format they return, and its
 * conversion lines name the blocks they open. Lookup and range problems are appended to the shared
 * `errors` builder and counted in `errorCount`, and writing carries on. The TELLARO helpers build
 * one line each from quoted fields and serve both curves (`Axis`) and maps (`Characteristic`).
 */
using LandaVik;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Emits the `.val.CONV` and `.bkp.CONV` COMPU_METHOD blocks and then the full
        /// CHARACTERISTIC block for one curve. The positional lines follow ASAP2 CHARACTERISTIC
        /// order, so moving a line changes which field a tool reads it as. resolveInputVariable
        /// only matters when AxisInputQuantity is empty: it decides whether AxisInputVariable is
        /// mapped through ResolveInputQuantity or replaced by NO_INPUT_QUANTITY.
        /// </summary>
        private void WriteCharacteristic(Axis curve, bool resolveInputVariable)
        {
            // Reused for three different strings in turn: the record layout name, the axis input
            // quantity, and the CANAPE LINK_MAP name.
            string text = "";
            string monotony = "";
            string indent = Indent(0);
            int i;
            // These are used only by the FIX_AXIS_PAR_LIST loop. z holds the span first and the
            // step after that, x holds the breakpoint count, v holds a physical breakpoint, and w
            // holds the raw value written.
            double v, w, x, z;
            ScalingEntry valueScaling;
            string valueFormat;
            // valueFormat feeds the FORMAT line of the value. The COMPU_METHOD text goes into
            // output ahead of the CHARACTERISTIC that refers to it by name.
            WriteValCompuMethod(curve, indent, out valueScaling, out valueFormat);
            ScalingEntry axisScaling;
            string axisFormat;
            // Writing the breakpoint method second leaves axisScaling holding the breakpoint scaling that
            // the FIX_AXIS_PAR_LIST values are computed from.
            WriteCompuMethod(curve, indent, out axisScaling, out axisFormat); //Compu Method of the parmeter

            // The header lines are, in order: the name, the quoted long identifier, the type
            // keyword CURVE, and the hex address.
            output.Append(indent).Append("/begin CHARACTERISTIC ");
            output.Append(curve.CharacteristicName).Append(StaticClass.NewLine);
            output.Append(indent).Append("	\"").Append(curve.CharacteristicLongIdentifier).Append("\"").Append(StaticClass.NewLine);
            output.Append(indent).Append("	CURVE").Append(StaticClass.NewLine);
            // ToString("X") gives uppercase hex with no padding, so address 4096 is written as
            // 0x1000.
            output.Append(indent).Append("	0x").Append(curve.CharacteristicAddress.ToString("X")).Append(StaticClass.NewLine); //Address

            // Codes 2 and 7 pick byte layouts and 4 picks word layouts; any other code leaves text
            // empty, so the RECORD_LAYOUT line is written blank.
            if ((curve.CurveTypeCode == 2) || (curve.CurveTypeCode == 7))
            {
                // An equispaced byte curve uses a single layout whatever its sign. A
                // non-equispaced byte curve picks the signed or unsigned layout from
                // IsSignedValue.
                if (curve.IsEquiSpacedAxis)
                {
                    text = "CurveByteEqui";
                }
                else
                {
                    text = curve.IsSignedValue ? "CurveSignedByte" : "CurveByte";
                }
            }
            else if (curve.CurveTypeCode == 4)
            {
                text = curve.IsSignedValue ? "CurveSignedWord" : "CurveWord";
            }
            
            output.Append(indent).Append("	").Append(text).Append(StaticClass.NewLine);//Record_Layout
            // The maximum difference field is always written as 0.
            output.Append(indent).Append("	0").Append(StaticClass.NewLine);//Max_Diff
            // This name must match exactly the COMPU_METHOD name written by WriteValCompuMethod,
            // so the tool can link the two.
            output.Append(indent).Append("	").Append(curve.CharacteristicName).Append(".val.CONV").Append(StaticClass.NewLine);//Conversion method  val                    
            output.Append(indent).Append("	").Append(FormatDouble(curve.ValueLowerLimit)).Append(StaticClass.NewLine);//Lower_Limit
            output.Append(indent).Append("	").Append(FormatDouble(curve.ValueUpperLimit)).Append(StaticClass.NewLine); //Upper_Limit

            // The keyword is followed by the extended lower and upper value limits, each on its
            // own line.
            output.Append(indent).Append("	EXTENDED_LIMITS").Append(StaticClass.NewLine);//Extended_Limits
            output.Append(indent).Append("	").Append(FormatDouble(curve.ValueExtendedLowerLimit)).Append(StaticClass.NewLine);
            output.Append(indent).Append("	").Append(FormatDouble(curve.ValueExtendedUpperLimit)).Append(StaticClass.NewLine);
            output.Append(indent).Append("	FORMAT ").Append(valueFormat).Append(StaticClass.NewLine);//Format

            // The DISPLAY_IDENTIFIER line is written only when the name matches IdentifierPattern,
            // ignoring case. Otherwise the optional line is left out altogether.
            if (Regex.Match(curve.ValueDisplayIdentifier, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(indent).Append("	DISPLAY_IDENTIFIER ").Append(curve.ValueDisplayIdentifier).Append(StaticClass.NewLine);
            }
            // This block is closed at the `/end AXIS_DESCR` line below. Every axis line in between
            // belongs to the single axis of the curve.
            output.Append(indent).Append("	/begin AXIS_DESCR").Append(StaticClass.NewLine);
                      
            // Choice of input quantity: an explicit name comes first, then a mapped name only when
            // resolveInputVariable is set, and NO_INPUT_QUANTITY when neither applies.
            if (!string.IsNullOrEmpty(curve.AxisInputQuantity))
            {
                text = curve.AxisInputQuantity;
            }
            else if ((!string.IsNullOrEmpty(curve.AxisInputVariable)) & (resolveInputVariable))
            {
                // ResolveInputQuantity maps the variable name to the quantity name that is written
                // after the axis type keyword.
                text = ResolveInputQuantity(curve.AxisInputVariable);
            }
            else
            {
                text = "NO_INPUT_QUANTITY";
            }

            // Only equispaced curves with code 2 or 7 get FIX_AXIS, whose breakpoints are listed
            // in FIX_AXIS_PAR_LIST further down. Word curves, other codes and non-equispaced byte
            // curves all get STD_AXIS.
            if ((curve.CurveTypeCode == 2) || (curve.CurveTypeCode == 7))
            {
                if (curve.IsEquiSpacedAxis)
                {
                    output.Append(indent).Append("		FIX_AXIS ").Append(text).Append(StaticClass.NewLine);
                }
                else
                {
                    output.Append(indent).Append("		STD_AXIS ").Append(text).Append(StaticClass.NewLine);
                }
            }
            else
            {
                output.Append(indent).Append("		STD_AXIS ").Append(text).Append(StaticClass.NewLine);
            }
            // This must match the name written by WriteCompuMethod for the breakpoint conversion.
            output.Append(indent).Append("		").Append(curve.CharacteristicName).Append(".bkp.CONV").Append(StaticClass.NewLine);//Conversion method bkp
            // This is the breakpoint count. The same value sets how many FIX_AXIS_PAR_LIST entries
            // the loop writes.
            output.Append(indent).Append("		").Append(curve.AxisMaxPoints).Append(StaticClass.NewLine);//Max
            output.Append(indent).Append("		").Append(FormatDouble(curve.AxisLowerLimit)).Append(StaticClass.NewLine);//Lower_Limit
            output.Append(indent).Append("		").Append(FormatDouble(curve.AxisUpperLimit)).Append(StaticClass.NewLine); //Upper_Limit

            output.Append(indent).Append("		EXTENDED_LIMITS").Append(StaticClass.NewLine);//Extended_Limits           
            output.Append(indent).Append("		").Append(FormatDouble(curve.AxisExtendedLowerLimit)).Append(StaticClass.NewLine);
            output.Append(indent).Append("		").Append(FormatDouble(curve.AxisExtendedUpperLimit)).Append(StaticClass.NewLine);

            output.Append(indent).Append("		FORMAT ").Append(axisFormat).Append(StaticClass.NewLine);//Format

            // The same condition as the FIX_AXIS choice above, so a parameter list is written only
            // for an axis declared as FIX_AXIS.
            if ((curve.CurveTypeCode == 2) || (curve.CurveTypeCode == 7))
            {
                if (curve.IsEquiSpacedAxis)
                {
                    output.Append(indent).Append("		/begin FIX_AXIS_PAR_LIST").Append(StaticClass.NewLine);//Fix_Axis_Par_List
                    double ul, ll;
                    // Fills ll and ul from the element byte count and signedness. The loop uses
                    // them as clamp limits for the raw breakpoint values.
                    StaticClass.GetIntegerBounds((int)curve.SingleValueByteCount, curve.IsSignedValue, out ll, out ul);

                    // This is the full extended span. On the next lines it is split into x - 1
                    // equal steps.
                    z = curve.AxisExtendedUpperLimit - curve.AxisExtendedLowerLimit;
                    x = curve.AxisMaxPoints;
                    // A breakpoint count of 1 leaves a zero step, so the single value written is
                    // the lower extended limit.
                    z = (x > 1) ? z / (x - 1) : 0;
                    // Example: extended limits 0 to 100 with 5 points give a step of 25, so v runs
                    // 0, 25, 50, 75, 100.
                    for (i = 0; i < curve.AxisMaxPoints; i++)
                    {
                        v = curve.AxisExtendedLowerLimit + z * i;
                        // Inverts the RAT_FUNC written by WriteCompuMethod (-Offset2*x +
                        // Offset1)/(Gain2*x - Gain1) to turn a physical breakpoint v into a raw
                        // value. Example: Offset2 -2, Offset1 0, Gain2 0, Gain1 -1 gives w =
                        // 2*v, so v = 5 becomes 10.
                        w = (-1 * axisScaling.Offset2 * v + axisScaling.Offset1) / (axisScaling.Gain2 * v - axisScaling.Gain1);

                        // Raw values outside [ll, ul] are clamped to the nearer bound. For
                        // example, with ul 255 a computed 300 is written as 255. A zero
                        // denominator gives an infinity, which this clamp folds onto a bound.
                        if (w > ul)
                        {
                            w = ul;
                        }
                        else if (w < ll)
                        {
                            w = ll;
                        }

                        output.Append(indent).Append("			").Append(FormatDouble(w)).Append(StaticClass.NewLine);
                    }
                    output.Append(indent).Append("		/end FIX_AXIS_PAR_LIST").Append(StaticClass.NewLine);
                }
            }

            // Only codes 1 and 2 give a keyword. Code 0 and every other value come back as empty.
            monotony = MonotonyText(curve.AxisMonotonicity);

            // An empty keyword with code 0 leaves the optional MONOTONY line out without any
            // message. Any other unmapped code is reported as an error instead.
            if (!String.IsNullOrEmpty(monotony))
            {
                output.Append(indent).Append("		MONOTONY ").Append(monotony).Append(StaticClass.NewLine);
            }
            else if (curve.AxisMonotonicity != 0)
            {
                errors.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(curve.CharacteristicName).Append(StaticClass.NewLine);
                errorCount++;
            }

            output.Append(indent).Append("	/end AXIS_DESCR").Append(StaticClass.NewLine);//Axis descr

            // The CCP block writes a DP_BLOB with the address and the total byte count of the
            // curve.
            if (specialIfDataFlags.hasASAP1B)
            {
                output.Append(indent).Append("	/begin IF_DATA ASAP1B_CCP").Append(StaticClass.NewLine);
                output.Append(indent).Append("		DP_BLOB 0x0 0x").Append(curve.CharacteristicAddress.ToString("X")).Append(" ").Append(FormatPlain(curve.TotalByteCount)).Append(StaticClass.NewLine);
                output.Append(indent).Append("	/end IF_DATA").Append(StaticClass.NewLine);
            }
            // The CANAPE_EXT block writes fixed fields around the LINK_MAP name, the address, a
            // bitmask and the display range.
            if (specialIfDataFlags.hasCANAPE)
            {
                output.Append(indent).Append("	/begin IF_DATA CANAPE_EXT").Append(StaticClass.NewLine);
                output.Append(indent).Append("		100").Append(StaticClass.NewLine);
                text = curve.CharacteristicName;
                // Bracketed names are rewritten for LINK_MAP. For example, `tab[3]` becomes
                // `tab._3_`.
                text = text.Replace("[", "._");
                text = text.Replace("]", "_");
                output.Append(indent).Append("		LINK_MAP ").Append(text).Append(StaticClass.NewLine);
                output.Append(indent).Append("		0x").Append(curve.CharacteristicAddress.ToString("X")).Append(StaticClass.NewLine);//address
                output.Append(indent).Append("		0x0").Append(StaticClass.NewLine);
                output.Append(indent).Append("		0").Append(StaticClass.NewLine);
                output.Append(indent).Append("		0x0").Append(StaticClass.NewLine);
                output.Append(indent).Append("		1").Append(StaticClass.NewLine);//size
                // HexCode turns the total byte count and the signedness into the text written in
                // the bitmask field.
                output.Append(indent).Append("		").Append(HexCode((int)curve.TotalByteCount, curve.IsSignedValue)).Append(StaticClass.NewLine);//bitmask
                output.Append(indent).Append("		0x0").Append(StaticClass.NewLine);
                // The DISPLAY range reuses the value limits written in the CHARACTERISTIC header.
                output.Append(indent).Append("		DISPLAY 0 ").Append(FormatDouble(curve.ValueLowerLimit)).Append(" ").Append(FormatDouble(curve.ValueUpperLimit)).Append(StaticClass.NewLine);
                output.Append(indent).Append("	/end IF_DATA").Append(StaticClass.NewLine);
            }
            if (specialIfDataFlags.hasTELLARO)
            {
                // The flag is passed as false, so curves written through this method never get an
                // ECT_ARRAY_EXTRA_PARAMETERS line.
                WriteTellaRo(curve, false, indent);
            }
            output.Append(indent).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Maps a monotonicity code to its ASAP2 keyword: 1 gives MON_INCREASE and 2 gives
        /// STRICT_INCREASE. Every other code returns an empty string, which callers treat as "no
        /// keyword".
        /// </summary>
        private static string MonotonyText(uint monotonicity)
        {
            string text;

            switch (monotonicity)
            {
                case 1:
                    text = "MON_INCREASE";
                    break;

                case 2:
                    text = "STRICT_INCREASE";
                    break;

                default:
                    text = "";
                    break;
            }

            return text;
        }

        /// <summary>
        /// Writes the `&lt;name&gt;.bkp.CONV` COMPU_METHOD for the breakpoints and returns the
        /// scaling and format used. A scaling ID listed in compuTabNames produces a TAB_VERB that
        /// refers to a table. Any other ID produces a RAT_FUNC whose coefficients come from
        /// scalingList.
        /// </summary>
        private void WriteCompuMethod(Axis curve, string indent, out ScalingEntry scaling, out string format)
        {
            // Defaults Gain1 1, Offset1 0, Gain2 0, Offset2 1 make the inverse in
            // WriteCharacteristic reduce to w = -v / -1 = v, so breakpoints pass through unscaled
            // when no scaling applies.
            scaling = new ScalingEntry
            {
                Gain1 = 1,
                Offset1 = 0,
                Gain2 = 0,
                Offset2 = 1
            };
            output.Append(indent).Append("/begin COMPU_METHOD ");
            output.Append(curve.CharacteristicName).Append(".bkp.CONV").Append(StaticClass.NewLine);
            // The long identifier of the conversion is written as an empty quoted string.
            output.Append(indent).Append("	\"\"").Append(StaticClass.NewLine);
            ScalingEntry scalingKey = default;
            // Membership in compuTabNames alone decides between the table branch and the rational
            // function branch.
            if (compuTabNames.Contains(curve.AxisScalingId))
            {
                // The returned format carries its own quotes, because the caller appends it
                // directly after FORMAT.
                format = "\"%3.0\"";
                // Writes the conversion type, the quoted format `%3.0` and an empty quoted unit,
                // then the COMPU_TAB_REF line naming the table.
                output.Append(indent).Append("	TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(StaticClass.NewLine);
                output.Append(indent).Append("	COMPU_TAB_REF ").Append(curve.AxisScalingId).Append(StaticClass.NewLine);



                scalingKey.Name = curve.AxisScalingId;
                // The dictionary indexer throws KeyNotFoundException when the name is absent.
                // WriteValCompuMethod uses TryGetValue for the same step instead.
                scaling = scalingList.Scalings[scalingKey.Name];
                // The identity values are forced onto the returned scaling. As a result, a
                // table-based equispaced axis writes its FIX_AXIS_PAR_LIST breakpoints unscaled.
                scaling.Gain1 = 1;
                scaling.Offset1 = 0;
                scaling.Gain2 = 0;
                scaling.Offset2 = 1;
            }
            else
            {
                // Format converts AxisFormat into the format string. That string is written after
                // RAT_FUNC and also returned to the caller.
                format = Format(curve.AxisFormat);
                output.Append(indent).Append("	RAT_FUNC ").Append(format).Append(StaticClass.NewLine);
                output.Append(indent).Append("	\"").Append(curve.AxisUnit).Append("\"").Append(StaticClass.NewLine);
                output.Append(indent).Append("	COEFFS").Append(StaticClass.NewLine);
                output.Append(indent).Append("	0").Append(StaticClass.NewLine);

                scalingKey.Name = curve.AxisScalingId;
                // If the ID is not found, the error is logged and the default identity scaling
                // stays in place.
                if (!scalingList.Scalings.ContainsKey(scalingKey.Name))
                {
                    errors.Append("BreakPoint1_ScalingID >").Append(curve.AxisScalingId).Append("< not found!!! Variable name : ").Append(curve.CharacteristicName).Append(StaticClass.NewLine);
                    errorCount++;
                    // scaling keeps the identity defaults, so identity coefficients are written and the
                    // COMPU_METHOD block is still closed. format is the format already written.
                }
                else
                {
                    scaling = scalingList.Scalings[scalingKey.Name];
                }
                // Coefficient order is a b c d e f for (a*x^2 + b*x + c)/(d*x^2 + e*x + f). The
                // leading 0 sets the square term on top, the next three give -Offset2*x +
                // Offset1, the line after 0 gives Gain2*x, and the one after that gives -Gain1.
                output.Append(indent).Append("	").Append(FormatDouble(-1 * scaling.Offset2)).Append(StaticClass.NewLine);
                output.Append(indent).Append("	").Append(FormatDouble(scaling.Offset1)).Append(StaticClass.NewLine);
                output.Append(indent).Append("	").Append("0").Append(StaticClass.NewLine);
                output.Append(indent).Append("	").Append(FormatDouble(scaling.Gain2)).Append(StaticClass.NewLine);
                output.Append(indent).Append("	").Append(FormatDouble(-1 * scaling.Gain1)).Append(StaticClass.NewLine);
            }
            // Both branches reach this line, so the block is always closed.
            output.Append(indent).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Same layout as WriteCompuMethod, but for the curve values. It writes
        /// `&lt;name&gt;.val.CONV` using ValueScalingId, ValueFormat and ValueUnit.
        /// </summary>
        private void WriteValCompuMethod(Axis curve, string indent, out ScalingEntry scaling, out string format)
        {
            scaling = new ScalingEntry
            {
                Gain1 = 1,
                Offset1 = 0,
                Gain2 = 0,
                Offset2 = 1
            };
            output.Append(indent).Append("/begin COMPU_METHOD ");
            output.Append(curve.CharacteristicName).Append(".val.CONV").Append(StaticClass.NewLine);
            output.Append(indent).Append("	\"\"").Append(StaticClass.NewLine);
            ScalingEntry scalingKey = default;
            if (compuTabNames.Contains(curve.ValueScalingId))
            {
                // As in the breakpoint method, the format string includes its quotes.
                format = "\"%3.0\"";

                output.Append(indent).Append("	TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(StaticClass.NewLine);                
                output.Append(indent).Append("	COMPU_TAB_REF ").Append(curve.ValueScalingId).Append(StaticClass.NewLine);
                scalingKey.Name = curve.ValueScalingId;
                // When the name is absent, TryGetValue sets scaling to default, and the identity values
                // are then assigned onto it.
                scalingList.Scalings.TryGetValue(scalingKey.Name, out scaling);
                scaling.Gain1 = 1;
                scaling.Offset1 = 0;
                scaling.Gain2 = 0;
                scaling.Offset2 = 1;
            }
            else
            {
                // Only this branch uses ValueFormat. The table branch always returns `%3.0`.
                format = Format(curve.ValueFormat);
                output.Append(indent).Append("	RAT_FUNC ").Append(format).Append(StaticClass.NewLine);
                output.Append(indent).Append("	\"").Append(curve.ValueUnit).Append("\"").Append(StaticClass.NewLine);
                output.Append(indent).Append("	COEFFS").Append(StaticClass.NewLine);
                output.Append(indent).Append("	0").Append(StaticClass.NewLine);

                scalingKey.Name = curve.ValueScalingId;
                if (!scalingList.Scalings.ContainsKey(scalingKey.Name))
                {
                    errors.Append("Var_ScalingID >").Append(curve.ValueScalingId).Append("< not found!!! Variable name : ").Append(curve.CharacteristicName).Append(StaticClass.NewLine);
                    errorCount++;
                    // As in the breakpoint method, identity coefficients are written and the block
                    // is still closed, and the error is counted.
                }
                else
                {
                    scaling = scalingList.Scalings[scalingKey.Name];
                }
                // Worked example: Offset2 -0.5, Offset1 10, Gain2 0, Gain1 -1 write the six
                // coefficient lines as 0, 0.5, 10, 0, 0, 1.
                output.Append(indent).Append("	").Append(FormatDouble(-1 * scaling.Offset2)).Append(StaticClass.NewLine);
                output.Append(indent).Append("	").Append(FormatDouble(scaling.Offset1)).Append(StaticClass.NewLine);
                output.Append(indent).Append("	").Append("0").Append(StaticClass.NewLine);
                output.Append(indent).Append("	").Append(FormatDouble(scaling.Gain2)).Append(StaticClass.NewLine);
                output.Append(indent).Append("	").Append(FormatDouble(-1 * scaling.Gain1)).Append(StaticClass.NewLine);

                
            }
            // The block is closed whichever branch ran.
            output.Append(indent).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Writes the TELLARO IF_DATA block for a curve. The block opens with the version,
        /// CHARACTERISTIC_ARRAY and the array name, and the Ect helper writers then fill it in a
        /// fixed order. The third slots of the format, scaling and formula lines are passed as
        /// empty, because a curve has only one breakpoint axis.
        /// </summary>
        private void WriteTellaRo(Axis curve, bool writeExtraParameters, string indent)
        {
            string text = "";

            // Only version 1 writes anything. Any other version produces no TELLARO block at all.
            if (EctVersion == 1)
            {
                output.Append(indent).Append("	/begin IF_DATA TELLARO").Append(StaticClass.NewLine);// begin IF_DATA TELLARO
                output.Append(indent).Append("		").Append(EctVersion.ToString()).Append(StaticClass.NewLine);//Version
                output.Append(indent).Append("		CHARACTERISTIC_ARRAY").Append(StaticClass.NewLine);//characteristic array
                output.Append(indent).Append("		").Append(curve.EctArrayName).Append(StaticClass.NewLine);
                // Example: array true, max size false, element size 2 and total 8 give " 1 0 2 8".
                text = FormatFlags(curve.EctStructureIsArray, curve.EctStructureUseMaxSize, curve.SingleValueByteCount, (int)curve.TotalByteCount);
                WriteEctStructure(text, indent);
                // Produces three quoted fields. The third is empty because a curve has no second
                // breakpoint.
                text = FormatQuotedArgs(curve.ValueFormat, curve.AxisFormat, "");
                WriteEctFormat(text, indent);
                WriteEctDisplayIdentifier(curve.EctVarName0, curve.EctVarName1, indent);
                WriteEctDescription(curve.EctDescription0, curve.EctDescription1, curve.EctArrayName, indent);
                WriteEctNotes(curve.EctNotes, curve.EctArrayName, indent);
                WriteEctExport(curve.EctIsEcuCalib, curve.EctIsExternal, indent);
                // The trailing empty field stands for the second breakpoint scaling, which a curve
                // does not have.
                WriteEctScaling(curve.ValueScalingId, curve.AxisScalingId, "", indent);//Var_ScalingID / BreakPoint1_ScalingID / BreakPoint2_ScalingID
                WriteEctFormula(curve.EctValueFormulaId, curve.EctBreakPointFormulaId, "", indent);
                WriteEctAsap(curve.EctAsapName, curve.EctIsAsapDescriptor, indent);
                WriteEctArray(curve, indent);//Ect_array_x

                if (writeExtraParameters)
                {
                    WriteEctExtraParameters(curve, indent);//Ect_array_extra_parameters
                }
                output.Append(indent).Append("	/end IF_DATA").Append(StaticClass.NewLine);//end IF_DATA TELLARO
            }
        }

        /// <summary>
        /// Writes ECT_FORMULA only when at least one of the three IDs is non-empty. Empty or null
        /// IDs still appear as `""`, because C# concatenation treats null as an empty string.
        /// Example: ("F1", null, "") gives `"F1" "" ""`.
        /// </summary>
        private void WriteEctFormula(string valueFormula, string breakPoint1Formula, string breakPoint2Formula, string indent)
        {
            string text;
            if (!(string.IsNullOrEmpty(valueFormula)) || !(string.IsNullOrEmpty(breakPoint1Formula)) || !(string.IsNullOrEmpty(breakPoint2Formula)))
            {
                text = "\"" + valueFormula + "\" \"" + breakPoint1Formula + "\" \"" + breakPoint2Formula + "\"";
                // The indent and two tabs put this line at the same depth as the other lines
                // inside the TELLARO block.
                output.Append(indent).Append("	").Append("	ECT_FORMULA ").Append(text).Append(StaticClass.NewLine);
            }
        }

        /// <summary>
        /// Same rule as WriteEctFormula, applied to the three scaling IDs written on the
        /// ECT_SCALING line.
        /// </summary>
        private void WriteEctScaling(string valueScaling, string breakPoint1Scaling, string breakPoint2Scaling, string indent)
        {
            string text;
            if (!(string.IsNullOrEmpty(valueScaling)) || !(string.IsNullOrEmpty(breakPoint1Scaling)) || !(string.IsNullOrEmpty(breakPoint2Scaling)))
            {
                text = "\"" + valueScaling + "\" \"" + breakPoint1Scaling + "\" \"" + breakPoint2Scaling + "\"";
                output.Append(indent).Append("	").Append("	ECT_SCALING ").Append(text).Append(StaticClass.NewLine);
            }
        }

        /// <summary>
        /// Map counterpart of WriteTellaRo. It follows the same version-1 gate and the same call
        /// order, but fills all three slots from the map's value, first breakpoint and second
        /// breakpoint fields.
        /// </summary>
        private void WriteMapTellaRo(Characteristic map, bool writeExtraParameters, string indent)
        {
            string text = "";

            if (EctVersion == 1)
            {
                output.Append(indent).Append("	/begin IF_DATA TELLARO").Append(StaticClass.NewLine);// begin IF_DATA TELLARO
                output.Append(indent).Append("		").Append(EctVersion.ToString()).Append(StaticClass.NewLine);//Version
                output.Append(indent).Append("		CHARACTERISTIC_ARRAY").Append(StaticClass.NewLine);//characteristic array
                output.Append(indent).Append("		").Append(map.ReferenceFactoryName).Append(StaticClass.NewLine);
                // The flags come from the map's array and max-size settings, its element size and
                // its byte size.
                text = FormatFlags(map.IsArray, map.UseMaxSize, map.ElementSize, (int)map.ByteSize);
                WriteEctStructure(text, indent);
                text = FormatQuotedArgs(map.VarFormat, map.BreakPoint1Format, map.BreakPoint2Format);
                WriteEctFormat(text, indent);
                WriteEctDisplayIdentifier(map.ReferenceVarName0, map.ReferenceVarName1, indent);
                WriteEctDescription(map.ReferenceDescription0, map.ReferenceDescription1, map.ReferenceFactoryName, indent);
                WriteEctNotes(map.EctNotes, map.ReferenceFactoryName, indent);
                WriteEctExport(map.IsExportable, map.IsOpen, indent);
                WriteEctScaling(map.VarScalingId, map.BreakPoint1ScalingId, map.BreakPoint2ScalingId, indent);//Var_ScalingID / BreakPoint1_ScalingID / BreakPoint2_ScalingID
                WriteEctFormula(map.VarFormulaId, map.EctBreakPoint1FormulaId, map.BreakPoint2FormulaId, indent);
                WriteEctAsap(map.ReferenceAsapName, map.AsapUsesElfAddress, indent);
                // Uses the map version of the ECT_ARRAY writer, which fills both breakpoint
                // channel and label pairs.
                WriteMapEctArray(map, indent);//Ect_array_x

                if (writeExtraParameters)
                {
                    WriteMapEctExtraParameters(map, indent);//Ect_array_extra_parameters
                }
                output.Append(indent).Append("	/end IF_DATA").Append(StaticClass.NewLine);//end IF_DATA TELLARO
            }
        }

        /// <summary>
        /// Returns three quoted fields, each preceded by a space, with the values inserted as they
        /// are. Example: ("%5.2", "%3.0", "") gives ` "%5.2" "%3.0" ""`.
        /// </summary>
        private string FormatQuotedArgs(string first, string second, string third)
        {
            return "" + " \"" + first + "\"" + " \"" + second + "\"" + " \"" + third + "\"";
        }

        /// <summary>
        /// Builds four fields, each preceded by a space: the two booleans written as 1 or 0, then
        /// commandBits and bitMask in decimal. The caller passes the result straight to
        /// WriteEctStructure.
        /// </summary>
        private static string FormatFlags(bool calcDependency, bool dataStatusBits, uint commandBits, int bitMask)//Calc_dependency / Data status bits / command bits / bit mask
        {
            string text = "";

            if (calcDependency)
            {
                text = text + " 1";
            }
            else
            {
                text = text + " 0";
            }
            if (dataStatusBits)
            {
                text = text + " 1";
            }
            else
            {
                text = text + " 0";
            }
            text = text + " " + commandBits.ToString();
            text = text + " " + bitMask.ToString();
            return text;
        }

        /// <summary>
        /// Writes an ECT_ARRAY line that is always STANDARD_ARRAY LINEAR, taking only the
        /// breakpoint channel and label from the axis.
        /// </summary>
        private void WriteStandardArray(AxisInfo axis, string indent)
        {
            string text = " STANDARD_ARRAY";
            text += " LINEAR";
            // Seven quoted fields in the same order as WriteEctArray. Only the third and fourth
            // fields are filled.
            text = text + " \"\" \"\" \"" + axis.EctBreakPointReferenceChannel + "\" \"" + axis.EctBreakPointLabel + "\" \"\" \"\" \"\"";
            output.Append(indent).Append("	").Append("	ECT_ARRAY").Append(text).Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Writes the ECT_ARRAY line for a curve. The first word follows IsEquiSpacedAxis, and the
        /// second is THRESHOLD for codes 7 and 67 and LINEAR for every other code.
        /// </summary>
        private void WriteEctArray(Axis curve, string indent)
        {
            string text = "";

            if (curve.IsEquiSpacedAxis)
            {
                text += " EQUISPACED_ARRAY";
            }
            else
            {
                text += " STANDARD_ARRAY";
            }

            if ((curve.CurveTypeCode == 7) || (curve.CurveTypeCode == 67))
            {
                text += " THRESHOLD";
            }
            else
            {
                text += " LINEAR";
            }

            // The seven quoted fields are: value channel, value label, breakpoint channel, the
            // axis input variable as the breakpoint label, two empty fields for a second axis, and
            // the value increment ID.
            text = text + " \"" + curve.EctValueReferenceChannel + "\" \"" + curve.EctValueLabel + "\" \"" + curve.EctBreakPointReferenceChannel + "\" \"" + curve.AxisInputVariable + "\" \"\" \"\" \"" + curve.EctValueIncrementId + "\"";
            output.Append(indent).Append("	").Append("	ECT_ARRAY").Append(text).Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Map counterpart of WriteEctArray. Here THRESHOLD is chosen by Type 8 or 68, and both
        /// breakpoint axes fill their own channel and label fields.
        /// </summary>
        private void WriteMapEctArray(Characteristic map, string indent)
        {
            string text = "";

            if (map.IsEquiSpaced)
            {
                text += " EQUISPACED_ARRAY";
            }
            else
            {
                text += " STANDARD_ARRAY";
            }

            if ((map.Type == 8) || (map.Type == 68))
            {
                text += " THRESHOLD";
            }
            else
            {
                text += " LINEAR";
            }

            text = text + " \"" + map.ReferenceVarChannel + "\" \"" + map.VarLabel + "\" \"" + map.ReferenceBreakPoint1Channel + "\" \"" + map.BreakPoint1Label + "\" \"" + map.ReferenceBreakPoint2Channel + "\" \"" + map.BreakPoint2Label + "\" \"" + map.VarIncrementId + "\"";
            output.Append(indent).Append("	").Append("	ECT_ARRAY").Append(text).Append(StaticClass.NewLine);
        }
        
        /// <summary>
        /// Writes the unit, the minimum edit value and the maximum edit value for each of the two
        /// map breakpoint axes. The numbers are formatted with StringModule.NUM_to_STRINGA_formato
        /// using "R".
        /// </summary>
        private void WriteMapEctExtraParameters(Characteristic map, string indent)
        {
            string text = "";

            text = text + " \"" + map.BreakPoint1Unit + "\" " + StringModule.NUM_to_STRINGA_formato(map.BreakPoint1MinEdit, "R") + "  " + StringModule.NUM_to_STRINGA_formato(map.BreakPoint1MaxEdit, "R") + "  \"" + map.BreakPoint2Unit + "\" " + StringModule.NUM_to_STRINGA_formato(map.EctBreakPoint2MinEdit, "R") + "  " + StringModule.NUM_to_STRINGA_formato(map.BreakPoint2MaxEdit, "R") + " ";
            
            output.Append(indent).Append("	").Append("	ECT_ARRAY_EXTRA_PARAMETERS").Append(text).Append(StaticClass.NewLine);
        }

        /// <summary>
        /// The curve version of the extra parameters line. The first axis gets its unit and limits,
        /// and the second-axis slots are written as an empty unit with 0 and 0.
        /// </summary>
        private void WriteEctExtraParameters(Axis curve, string indent)
        {
            string text = "";

            text = text + " \"" + curve.AxisUnit + "\" " + StringModule.NUM_to_STRINGA_formato(curve.AxisLowerLimit, "R") + "  " + StringModule.NUM_to_STRINGA_formato(curve.AxisUpperLimit, "R") + "  \"\" " + "0" + "  " + "0" + " ";

            output.Append(indent).Append("	").Append("	ECT_ARRAY_EXTRA_PARAMETERS").Append(text).Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Walks every entry in CalibrationCurves.Curves, but passes only codes 72 and 74 to
        /// WriteMeasurement, each followed by a blank line. All other codes are skipped here, and
        /// one blank line ends the section.
        /// </summary>
        private void WriteAllCharacteristics()
        {
            foreach (KeyValuePair<string, Axis> kvp in CalibrationCurves.Curves)
            {//characteristic
                Axis curve = kvp.Value;

                if ((curve.CurveTypeCode == 72) || (curve.CurveTypeCode == 74))
                {
                    WriteMeasurement(curve);
                    output.Append(StaticClass.NewLine);
                }                    
            }
            output.Append(StaticClass.NewLine);
        }
    }
}
