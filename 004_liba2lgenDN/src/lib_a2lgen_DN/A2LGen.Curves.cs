using LandaVik;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        private void WriteCharacteristic(Axis f, bool o)
        {
            string s = "";
            string t = "";
            string u = Indent(0);
            int i;
            double v, w, x, z;
            ScalingEntry aa;
            string ab;
            // Both COMPU_METHOD blocks are written before the CHARACTERISTIC opens, so they sit
            // beside it at the same level rather than inside it. The out parameters carry the
            // scaling and FORMAT string used further down.
            WriteValCompuMethod(f, u, out aa, out ab);
            ScalingEntry ac;
            string ad;
            // Writing the breakpoint method second leaves ac holding the breakpoint scaling that
            // the FIX_AXIS_PAR_LIST values are computed from.
            WriteCompuMethod(f, u, out ac, out ad); //Compu Method of the parmeter

            output.Append(u).Append("/begin CHARACTERISTIC ");
            output.Append(f.CharacteristicName).Append(StaticClass.NewLine);
            output.Append(u).Append("	\"").Append(f.CharacteristicLongIdentifier).Append("\"").Append(StaticClass.NewLine);
            output.Append(u).Append("	CURVE").Append(StaticClass.NewLine);
            output.Append(u).Append("	0x").Append(f.CharacteristicAddress.ToString("X")).Append(StaticClass.NewLine); //Address

            // Codes 2 and 7 pick byte layouts and 4 picks word layouts; any other code leaves s
            // empty, so the RECORD_LAYOUT line is written blank.
            if ((f.CurveTypeCode == 2) || (f.CurveTypeCode == 7))
            {
                if (f.IsEquiSpacedAxis)
                {
                    s = "CurveByteEqui";
                }
                else
                {
                    s = f.IsSignedValue ? "CurveSignedByte" : "CurveByte";
                }
            }
            else if (f.CurveTypeCode == 4)
            {
                s = f.IsSignedValue ? "CurveSignedWord" : "CurveWord";
            }
            
            output.Append(u).Append("	").Append(s).Append(StaticClass.NewLine);//Record_Layout
            output.Append(u).Append("	0").Append(StaticClass.NewLine);//Max_Diff
            output.Append(u).Append("	").Append(f.CharacteristicName).Append(".val.CONV").Append(StaticClass.NewLine);//Conversion method  val                    
            output.Append(u).Append("	").Append(FormatDouble(f.ValueLowerLimit)).Append(StaticClass.NewLine);//Lower_Limit
            output.Append(u).Append("	").Append(FormatDouble(f.ValueUpperLimit)).Append(StaticClass.NewLine); //Upper_Limit

            output.Append(u).Append("	EXTENDED_LIMITS").Append(StaticClass.NewLine);//Extended_Limits
            output.Append(u).Append("	").Append(FormatDouble(f.ValueExtendedLowerLimit)).Append(StaticClass.NewLine);
            output.Append(u).Append("	").Append(FormatDouble(f.ValueExtendedUpperLimit)).Append(StaticClass.NewLine);
            output.Append(u).Append("	FORMAT ").Append(ab).Append(StaticClass.NewLine);//Format

            // DISPLAY_IDENTIFIER is written only when the text matches the identifier pattern,
            // because a free-text value would not parse there.
            if (Regex.Match(f.ValueDisplayIdentifier, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(u).Append("	DISPLAY_IDENTIFIER ").Append(f.ValueDisplayIdentifier).Append(StaticClass.NewLine);
            }
            output.Append(u).Append("	/begin AXIS_DESCR").Append(StaticClass.NewLine);
                      
            // Choice of input quantity: an explicit name comes first, then a mapped name only when
            // o is set, and NO_INPUT_QUANTITY when neither applies.
            if (!string.IsNullOrEmpty(f.AxisInputQuantity))
            {
                s = f.AxisInputQuantity;
            }
            else if ((!string.IsNullOrEmpty(f.AxisInputVariable)) & (o))
            {
                s = ResolveInputQuantity(f.AxisInputVariable);
            }
            else
            {
                s = "NO_INPUT_QUANTITY";
            }

            // For byte codes, the equispaced flag turns the axis into FIX_AXIS, and its values are
            // then listed by FIX_AXIS_PAR_LIST below. Every other axis is STD_AXIS.
            if ((f.CurveTypeCode == 2) || (f.CurveTypeCode == 7))
            {
                if (f.IsEquiSpacedAxis)
                {
                    output.Append(u).Append("		FIX_AXIS ").Append(s).Append(StaticClass.NewLine);
                }
                else
                {
                    output.Append(u).Append("		STD_AXIS ").Append(s).Append(StaticClass.NewLine);
                }
            }
            else
            {
                output.Append(u).Append("		STD_AXIS ").Append(s).Append(StaticClass.NewLine);
            }
            output.Append(u).Append("		").Append(f.CharacteristicName).Append(".bkp.CONV").Append(StaticClass.NewLine);//Conversion method bkp
            output.Append(u).Append("		").Append(f.AxisMaxPoints).Append(StaticClass.NewLine);//Max
            output.Append(u).Append("		").Append(FormatDouble(f.AxisLowerLimit)).Append(StaticClass.NewLine);//Lower_Limit
            output.Append(u).Append("		").Append(FormatDouble(f.AxisUpperLimit)).Append(StaticClass.NewLine); //Upper_Limit

            output.Append(u).Append("		EXTENDED_LIMITS").Append(StaticClass.NewLine);//Extended_Limits           
            output.Append(u).Append("		").Append(FormatDouble(f.AxisExtendedLowerLimit)).Append(StaticClass.NewLine);
            output.Append(u).Append("		").Append(FormatDouble(f.AxisExtendedUpperLimit)).Append(StaticClass.NewLine);

            output.Append(u).Append("		FORMAT ").Append(ad).Append(StaticClass.NewLine);//Format

            if ((f.CurveTypeCode == 2) || (f.CurveTypeCode == 7))
            {
                if (f.IsEquiSpacedAxis)
                {
                    output.Append(u).Append("		/begin FIX_AXIS_PAR_LIST").Append(StaticClass.NewLine);//Fix_Axis_Par_List
                    double ul, ll;
                    // Bounds of the raw integer type taken from the element size and signedness;
                    // computed raw breakpoints are clamped into them so each value fits the stored
                    // type.
                    StaticClass.GetIntegerBounds((int)f.SingleValueByteCount, f.IsSignedValue, out ll, out ul);

                    // Equal spacing across the extended axis range: with limits 0 and 100 and 11
                    // breakpoints, the step is 100 / 10 = 10, giving 0, 10, ..., 100.
                    z = f.AxisExtendedUpperLimit - f.AxisExtendedLowerLimit;
                    x = f.AxisMaxPoints;
                    // A breakpoint count of 1 leaves a zero step, so the single value written is
                    // the lower extended limit.
                    z = (x > 1) ? z / (x - 1) : 0;
                    for (i = 0; i < f.AxisMaxPoints; i++)
                    {
                        v = f.AxisExtendedLowerLimit + z * i;
                        // Inverts the RAT_FUNC written by WriteCompuMethod (-Resolution*x +
                        // Maximum)/(Step*x - Minimum) to turn a physical breakpoint v into a raw
                        // value. Example: Resolution -2, Maximum 0, Step 0, Minimum -1 gives w =
                        // 2*v, so v = 5 becomes 10.
                        w = (-1 * ac.Resolution * v + ac.Maximum) / (ac.Step * v - ac.Minimum);

                        if (w > ul)
                        {
                            w = ul;
                        }
                        else if (w < ll)
                        {
                            w = ll;
                        }

                        output.Append(u).Append("			").Append(FormatDouble(w)).Append(StaticClass.NewLine);
                    }
                    output.Append(u).Append("		/end FIX_AXIS_PAR_LIST").Append(StaticClass.NewLine);
                }
            }

            t = MonotonyText(f.AxisMonotonicity);

            // Codes 1 and 2 write a MONOTONY line, and 0 writes nothing. Any other code writes no
            // MONOTONY line and is logged as an error.
            if (!String.IsNullOrEmpty(t))
            {
                output.Append(u).Append("		MONOTONY ").Append(t).Append(StaticClass.NewLine);
            }
            else if (f.AxisMonotonicity != 0)
            {
                errors.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(f.CharacteristicName).Append(StaticClass.NewLine);
                errorCount++;
            }

            output.Append(u).Append("	/end AXIS_DESCR").Append(StaticClass.NewLine);//Axis descr

            if (specialIfDataFlags.hasASAP1B)
            {
                output.Append(u).Append("	/begin IF_DATA ASAP1B_CCP").Append(StaticClass.NewLine);
                output.Append(u).Append("		DP_BLOB 0x0 0x").Append(f.CharacteristicAddress.ToString("X")).Append(" ").Append(FormatPlain(f.TotalByteCount)).Append(StaticClass.NewLine);
                output.Append(u).Append("	/end IF_DATA").Append(StaticClass.NewLine);
            }
            if (specialIfDataFlags.hasCANAPE)
            {
                output.Append(u).Append("	/begin IF_DATA CANAPE_EXT").Append(StaticClass.NewLine);
                output.Append(u).Append("		100").Append(StaticClass.NewLine);
                s = f.CharacteristicName;
                // Brackets are rewritten so that a name such as a[3] becomes a._3_ for LINK_MAP.
                s = s.Replace("[", "._");
                s = s.Replace("]", "_");
                output.Append(u).Append("		LINK_MAP ").Append(s).Append(StaticClass.NewLine);
                output.Append(u).Append("		0x").Append(f.CharacteristicAddress.ToString("X")).Append(StaticClass.NewLine);//address
                output.Append(u).Append("		0x0").Append(StaticClass.NewLine);
                output.Append(u).Append("		0").Append(StaticClass.NewLine);
                output.Append(u).Append("		0x0").Append(StaticClass.NewLine);
                output.Append(u).Append("		1").Append(StaticClass.NewLine);//size
                // The bitmask is built from the same value that DP_BLOB writes as its size.
                output.Append(u).Append("		").Append(HexCode((int)f.TotalByteCount, f.IsSignedValue)).Append(StaticClass.NewLine);//bitmask
                output.Append(u).Append("		0x0").Append(StaticClass.NewLine);
                output.Append(u).Append("		DISPLAY 0 ").Append(FormatDouble(f.ValueLowerLimit)).Append(" ").Append(FormatDouble(f.ValueUpperLimit)).Append(StaticClass.NewLine);
                output.Append(u).Append("	/end IF_DATA").Append(StaticClass.NewLine);
            }
            if (specialIfDataFlags.hasTELLARO)
            {
                // false skips ECT_ARRAY_EXTRA_PARAMETERS for curves.
                WriteTellaRo(f, false, u);
            }
            output.Append(u).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Returns an empty string for any code other than 1 or 2, and the caller treats that as
        /// "no MONOTONY line".
        /// </summary>
        private static string MonotonyText(uint f)
        {
            string o;

            switch (f)
            {
                case 1:
                    o = "MON_INCREASE";
                    break;

                case 2:
                    o = "STRICT_INCREASE";
                    break;

                default:
                    o = "";
                    break;
            }

            return o;
        }

        private void WriteCompuMethod(Axis f, string o, out ScalingEntry r, out string s)
        {
            // Defaults Minimum 1, Maximum 0, Step 0, Resolution 1 make the inverse in
            // WriteCharacteristic reduce to w = -v / -1 = v, so breakpoints pass through unscaled
            // when no scaling applies.
            r = new ScalingEntry
            {
                Minimum = 1,
                Maximum = 0,
                Step = 0,
                Resolution = 1
            };
            output.Append(o).Append("/begin COMPU_METHOD ");
            output.Append(f.CharacteristicName).Append(".bkp.CONV").Append(StaticClass.NewLine);
            output.Append(o).Append("	\"\"").Append(StaticClass.NewLine);
            ScalingEntry t = default;
            if (compuTabNames.Contains(f.AxisScalingId))
            {
                s = "\"%3.0\"";
                output.Append(o).Append("	TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(StaticClass.NewLine);
                output.Append(o).Append("	COMPU_TAB_REF ").Append(f.AxisScalingId).Append(StaticClass.NewLine);



                t.Name = f.AxisScalingId;
                // The indexer throws KeyNotFoundException when the table name is in compuTabNames
                // but missing from the scaling list; the value method uses TryGetValue at this
                // point instead.
                r = scalingList.Scalings[t.Name];
                // Table-based conversions are overwritten with the identity defaults, so
                // fixed-axis breakpoints are written as plain values.
                r.Minimum = 1;
                r.Maximum = 0;
                r.Step = 0;
                r.Resolution = 1;
            }
            else
            {
                s = Format(f.AxisFormat);
                output.Append(o).Append("	RAT_FUNC ").Append(s).Append(StaticClass.NewLine);
                output.Append(o).Append("	\"").Append(f.AxisUnit).Append("\"").Append(StaticClass.NewLine);
                output.Append(o).Append("	COEFFS").Append(StaticClass.NewLine);
                output.Append(o).Append("	0").Append(StaticClass.NewLine);

                t.Name = f.AxisScalingId;
                if (!scalingList.Scalings.ContainsKey(t.Name))
                {
                    errors.Append("BreakPoint1_ScalingID >").Append(f.AxisScalingId).Append("< not found!!! Variable name : ").Append(f.CharacteristicName).Append(StaticClass.NewLine);
                    errorCount++;
                    // r keeps the identity defaults, so identity coefficients are written and the
                    // COMPU_METHOD block is still closed. s is the format already written.
                }
                else
                {
                    r = scalingList.Scalings[t.Name];
                }
                // Coefficient order is a b c d e f for (a*x^2 + b*x + c)/(d*x^2 + e*x + f). The
                // leading 0 sets the square term on top, the next three give -Resolution*x +
                // Maximum, the line after 0 gives Step*x, and the one after that gives -Minimum.
                output.Append(o).Append("	").Append(FormatDouble(-1 * r.Resolution)).Append(StaticClass.NewLine);
                output.Append(o).Append("	").Append(FormatDouble(r.Maximum)).Append(StaticClass.NewLine);
                output.Append(o).Append("	").Append("0").Append(StaticClass.NewLine);
                output.Append(o).Append("	").Append(FormatDouble(r.Step)).Append(StaticClass.NewLine);
                output.Append(o).Append("	").Append(FormatDouble(-1 * r.Minimum)).Append(StaticClass.NewLine);
            }
            output.Append(o).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);
        }

        private void WriteValCompuMethod(Axis f, string o, out ScalingEntry r, out string s)
        {
            r = new ScalingEntry
            {
                Minimum = 1,
                Maximum = 0,
                Step = 0,
                Resolution = 1
            };
            output.Append(o).Append("/begin COMPU_METHOD ");
            output.Append(f.CharacteristicName).Append(".val.CONV").Append(StaticClass.NewLine);
            output.Append(o).Append("	\"\"").Append(StaticClass.NewLine);
            ScalingEntry t = default;
            if (compuTabNames.Contains(f.ValueScalingId))
            {
                s = "\"%3.0\"";

                output.Append(o).Append("	TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(StaticClass.NewLine);                
                output.Append(o).Append("	COMPU_TAB_REF ").Append(f.ValueScalingId).Append(StaticClass.NewLine);
                t.Name = f.ValueScalingId;
                // When the name is absent, TryGetValue sets r to default, and the identity values
                // are then assigned onto it.
                scalingList.Scalings.TryGetValue(t.Name, out r);
                r.Minimum = 1;
                r.Maximum = 0;
                r.Step = 0;
                r.Resolution = 1;
            }
            else
            {
                s = Format(f.ValueFormat);
                output.Append(o).Append("	RAT_FUNC ").Append(s).Append(StaticClass.NewLine);
                output.Append(o).Append("	\"").Append(f.ValueUnit).Append("\"").Append(StaticClass.NewLine);
                output.Append(o).Append("	COEFFS").Append(StaticClass.NewLine);
                output.Append(o).Append("	0").Append(StaticClass.NewLine);

                t.Name = f.ValueScalingId;
                if (!scalingList.Scalings.ContainsKey(t.Name))
                {
                    errors.Append("Var_ScalingID >").Append(f.ValueScalingId).Append("< not found!!! Variable name : ").Append(f.CharacteristicName).Append(StaticClass.NewLine);
                    errorCount++;
                    // As in the breakpoint method, identity coefficients are written and the block
                    // is still closed, and the error is counted.
                }
                else
                {
                    r = scalingList.Scalings[t.Name];
                }
                output.Append(o).Append("	").Append(FormatDouble(-1 * r.Resolution)).Append(StaticClass.NewLine);
                output.Append(o).Append("	").Append(FormatDouble(r.Maximum)).Append(StaticClass.NewLine);
                output.Append(o).Append("	").Append("0").Append(StaticClass.NewLine);
                output.Append(o).Append("	").Append(FormatDouble(r.Step)).Append(StaticClass.NewLine);
                output.Append(o).Append("	").Append(FormatDouble(-1 * r.Minimum)).Append(StaticClass.NewLine);

                
            }
            output.Append(o).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);
        }

        private void WriteTellaRo(Axis f, bool o, string r)
        {
            string s = "";

            // Only version 1 writes anything. Any other version produces no TELLARO block at all.
            if (EctVersion == 1)
            {
                output.Append(r).Append("	/begin IF_DATA TELLARO").Append(StaticClass.NewLine);// begin IF_DATA TELLARO
                output.Append(r).Append("		").Append(EctVersion.ToString()).Append(StaticClass.NewLine);//Version
                output.Append(r).Append("		CHARACTERISTIC_ARRAY").Append(StaticClass.NewLine);//characteristic array
                output.Append(r).Append("		").Append(f.EctArrayName).Append(StaticClass.NewLine);
                s = FormatFlags(f.EctStructureIsArray, f.EctStructureUseMaxSize, f.SingleValueByteCount, (int)f.TotalByteCount);
                WriteEctStructure(s, r);
                s = FormatQuotedArgs(f.ValueFormat, f.AxisFormat, "");
                WriteEctFormat(s, r);
                WriteEctDisplayIdentifier(f.EctVarName0, f.EctVarName1, r);
                WriteEctDescription(f.EctDescription0, f.EctDescription1, f.EctArrayName, r);
                WriteEctNotes(f.EctNotes, f.EctArrayName, r);
                WriteEctExport(f.EctIsEcuCalib, f.EctIsExternal, r);
                WriteEctScaling(f.ValueScalingId, f.AxisScalingId, "", r);//Var_ScalingID / BreakPoint1_ScalingID / BreakPoint2_ScalingID
                WriteEctFormula(f.EctValueFormulaId, f.EctBreakPointFormulaId, "", r);
                WriteEctAsap(f.EctAsapName, f.EctIsAsapDescriptor, r);
                WriteEctArray(f, r);//Ect_array_x

                if (o)
                {
                    WriteEctExtraParameters(f, r);//Ect_array_extra_parameters
                }
                output.Append(r).Append("	/end IF_DATA").Append(StaticClass.NewLine);//end IF_DATA TELLARO
            }
        }

        private void WriteEctFormula(string f, string o, string r, string s)
        {
            string t;
            // The line is left out only when all three fields are null or empty. Otherwise, empty
            // fields are still written as "" so the positions stay fixed.
            if (!(string.IsNullOrEmpty(f)) || !(string.IsNullOrEmpty(o)) || !(string.IsNullOrEmpty(r)))
            {
                t = "\"" + f + "\" \"" + o + "\" \"" + r + "\"";
                output.Append(s).Append("	").Append("	ECT_FORMULA ").Append(t).Append(StaticClass.NewLine);
            }
        }

        private void WriteEctScaling(string f, string o, string r, string s)
        {
            string t;
            if (!(string.IsNullOrEmpty(f)) || !(string.IsNullOrEmpty(o)) || !(string.IsNullOrEmpty(r)))
            {
                t = "\"" + f + "\" \"" + o + "\" \"" + r + "\"";
                output.Append(s).Append("	").Append("	ECT_SCALING ").Append(t).Append(StaticClass.NewLine);
            }
        }

        private void WriteMapTellaRo(Characteristic f, bool o, string r)
        {
            string s = "";

            if (EctVersion == 1)
            {
                output.Append(r).Append("	/begin IF_DATA TELLARO").Append(StaticClass.NewLine);// begin IF_DATA TELLARO
                output.Append(r).Append("		").Append(EctVersion.ToString()).Append(StaticClass.NewLine);//Version
                output.Append(r).Append("		CHARACTERISTIC_ARRAY").Append(StaticClass.NewLine);//characteristic array
                output.Append(r).Append("		").Append(f.ReferenceScalingId).Append(StaticClass.NewLine);
                s = FormatFlags(f.IsGrouped, f.IsVisible, f.EndAddress, (int)f.StartAddress);
                WriteEctStructure(s, r);
                s = FormatQuotedArgs(f.VarLabel, f.BreakPointScalingId, f.BreakPointFormulaId);
                WriteEctFormat(s, r);
                WriteEctDisplayIdentifier(f.ReferenceFormulaId, f.ReferenceIncrementId, r);
                WriteEctDescription(f.ReferenceVarName, f.ReferenceDescription, f.ReferenceScalingId, r);
                WriteEctNotes(f.EctNotes, f.ReferenceScalingId, r);
                WriteEctExport(f.IsMonotone, f.IsExportable, r);
                WriteEctScaling(f.VarScalingId, f.BreakPointLabel, f.BreakPointUnit, r);//Var_ScalingID / BreakPoint1_ScalingID / BreakPoint2_ScalingID
                WriteEctFormula(f.ReferenceUnit, f.EctBreakPoint1FormulaId, f.ReferenceLabel, r);
                WriteEctAsap(f.ReferenceNotes, f.IsOpen, r);
                WriteMapEctArray(f, r);//Ect_array_x

                if (o)
                {
                    WriteMapEctExtraParameters(f, r);//Ect_array_extra_parameters
                }
                output.Append(r).Append("	/end IF_DATA").Append(StaticClass.NewLine);//end IF_DATA TELLARO
            }
        }

        private string FormatQuotedArgs(string f, string o, string r)
        {
            // Leading space included, so the result can be appended directly after a keyword. Null
            // arguments are written as empty quotes.
            return "" + " \"" + f + "\"" + " \"" + o + "\"" + " \"" + r + "\"";
        }

        /// <summary>
        /// Writes four space-prefixed fields: the two flags as 1 or 0, then the two numbers in
        /// decimal, as in " 1 0 4 2".
        /// </summary>
        private static string FormatFlags(bool f, bool o, uint r, int s)//Calc_dependency / Data status bits / command bits / bit mask
        {
            string t = "";

            if (f)
            {
                t = t + " 1";
            }
            else
            {
                t = t + " 0";
            }
            if (o)
            {
                t = t + " 1";
            }
            else
            {
                t = t + " 0";
            }
            t = t + " " + r.ToString();
            t = t + " " + s.ToString();
            return t;
        }

        private void WriteStandardArray(AxisInfo f, string o)
        {
            string r = " STANDARD_ARRAY";
            r += " LINEAR";
            r = r + " \"\" \"\" \"" + f.EctBreakPointReferenceChannel + "\" \"" + f.EctBreakPointLabel + "\" \"\" \"\" \"\"";
            output.Append(o).Append("	").Append("	ECT_ARRAY").Append(r).Append(StaticClass.NewLine);
        }

        private void WriteEctArray(Axis f, string o)
        {
            string r = "";

            if (f.IsEquiSpacedAxis)
            {
                r += " EQUISPACED_ARRAY";
            }
            else
            {
                r += " STANDARD_ARRAY";
            }

            // Codes 7 and 67 mark threshold arrays; every other code is linear.
            if ((f.CurveTypeCode == 7) || (f.CurveTypeCode == 67))
            {
                r += " THRESHOLD";
            }
            else
            {
                r += " LINEAR";
            }

            // Seven quoted fields in a fixed order. Positions five and six are always empty for
            // curves.
            r = r + " \"" + f.EctValueReferenceChannel + "\" \"" + f.EctValueLabel + "\" \"" + f.EctBreakPointReferenceChannel + "\" \"" + f.AxisInputVariable + "\" \"\" \"\" \"" + f.EctValueIncrementId + "\"";
            output.Append(o).Append("	").Append("	ECT_ARRAY").Append(r).Append(StaticClass.NewLine);
        }

        private void WriteMapEctArray(Characteristic f, string o)
        {
            string r = "";

            if (f.IsArray)
            {
                r += " EQUISPACED_ARRAY";
            }
            else
            {
                r += " STANDARD_ARRAY";
            }

            if ((f.ElementSize == 8) || (f.ElementSize == 68))
            {
                r += " THRESHOLD";
            }
            else
            {
                r += " LINEAR";
            }

            r = r + " \"" + f.GroupName + "\" \"" + f.Comment + "\" \"" + f.GroupLabel + "\" \"" + f.AsapName + "\" \"" + f.GroupNotes + "\" \"" + f.ElfAddressName + "\" \"" + f.ReferenceName + "\"";
            output.Append(o).Append("	").Append("	ECT_ARRAY").Append(r).Append(StaticClass.NewLine);
        }
        
        private void WriteMapEctExtraParameters(Characteristic f, string o)
        {
            string r = "";

            r = r + " \"" + f.BreakPointFormat + "\" " + StringModule.NUM_to_STRINGA_formato(f.BreakPointMinEdit, "R") + "  " + StringModule.NUM_to_STRINGA_formato(f.BreakPointMaxEdit, "R") + "  \"" + f.BreakPointFactoryName + "\" " + StringModule.NUM_to_STRINGA_formato(f.EctBreakPoint2MinEdit, "R") + "  " + StringModule.NUM_to_STRINGA_formato(f.Scale, "R") + " ";
            
            output.Append(o).Append("	").Append("	ECT_ARRAY_EXTRA_PARAMETERS").Append(r).Append(StaticClass.NewLine);
        }

        private void WriteEctExtraParameters(Axis f, string o)
        {
            string r = "";

            // Only the breakpoint format and limits are filled for curves. The name stays empty
            // and the last two numbers stay 0.
            r = r + " \"" + f.AxisUnit + "\" " + StringModule.NUM_to_STRINGA_formato(f.AxisLowerLimit, "R") + "  " + StringModule.NUM_to_STRINGA_formato(f.AxisUpperLimit, "R") + "  \"\" " + "0" + "  " + "0" + " ";

            output.Append(o).Append("	").Append("	ECT_ARRAY_EXTRA_PARAMETERS").Append(r).Append(StaticClass.NewLine);
        }

        private void WriteAllCharacteristics()
        {
            foreach (KeyValuePair<string, Axis> kvp in CalibrationCurves.Curves)
            {//characteristic
                Axis f = kvp.Value;

                // Only curves with codes 72 or 74 are written here, and they are written as
                // measurements. Every other curve is skipped by this loop.
                if ((f.CurveTypeCode == 72) || (f.CurveTypeCode == 74))
                {
                    WriteMeasurement(f);
                    output.Append(StaticClass.NewLine);
                }                    
            }
            output.Append(StaticClass.NewLine);
        }
    }
}
