/*
 * Writes the A2L text for two-dimensional calibration maps and for the groups that list them. For
 * each map, WriteCharacteristic first emits three COMPU_METHOD blocks: value, X axis and Y axis.
 * It then emits a CHARACTERISTIC block with two AXIS_DESCR blocks and optional IF_DATA blocks, and
 * these name the conversion blocks as FactoryName plus .val.CONV, .bkpX.CONV and .bkpY.CONV. All
 * text goes to the shared output buffer. Problems go to the shared errors buffer and raise
 * errorCount, and generation carries on. WriteValueCompuMethod ends by opening the X-axis block,
 * so WriteBreakPoint1CompuMethod must run right after it.
 */
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using static lib_a2lgen_DN.StaticClass;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// A2Lのテキスト(Characteristick)を作成する
        /// </summary>
        private void WriteCharacteristic(Characteristic map, bool resolveInputVariable)
        {
            // Starts empty, so a map Type that none of the branches below handles gets a line
            // holding only a tab where the record layout belongs.
            string recordLayout = "";
            // Every block here starts at this base indent, and nested lines add their own tab
            // characters.
            string indent = Indent(0);
            // The scalings returned here feed the fixed-axis point calculation below. When the
            // unit is found in compuTabNames, the scaling is the identity (Gain1 1, Offset1 0,
            // Gain2 0, Offset2 1), so each point is emitted unchanged.
            WriteValueCompuMethod(map, indent, out ScalingEntry valueScaling, out string valueFormat);
            // The header of the .bkpX.CONV block was already written at the end of
            // WriteValueCompuMethod, so this call writes only that block's body and its end.
            // Moving or dropping the call above would leave the X-axis block without a header or
            // without an end.
            WriteBreakPoint1CompuMethod(map, indent, out ScalingEntry xScaling, out string xFormat);
            // This method writes its own header, unlike the X-axis method, so its block is
            // complete on its own.
            WriteBreakPoint2CompuMethod(map, indent, out ScalingEntry yScaling, out string yFormat);

            // The header order that follows is name, quoted description, object type, address,
            // record layout, a 0, conversion name, and then the lower and upper limits.
            output.Append(indent).Append("/begin CHARACTERISTIC ");
            output.Append(map.FactoryName).Append(NewLine);
            output.Append(indent).Append("\t").Append("\"").Append(map.Description).Append("\"").Append(NewLine);
            output.Append(indent).Append("\t").Append("MAP").Append(NewLine);
            // The address is written as uppercase hex without padding. For example, 4096 becomes
            // 0x1000.
            output.Append(indent).Append("\t").Append("0x").Append(map.Address.ToString("X")).Append(NewLine);

            // The record layout depends only on Type and IsEquiSpaced. Size 3 and 8 arrays use the
            // equidistant byte layout, size 3 and 8 scalars use byte or signed byte, and size 5 uses
            // word or signed word. Any other size leaves the layout empty.
            if ((map.Type == 3 || map.Type == 8) && map.IsEquiSpaced)
            {
                recordLayout = "MapByteEqui";
            }
            else if ((map.Type == 3 || map.Type == 8) && !map.IsEquiSpaced)
            {
                // The signed variant is chosen only by IsSigned. The element size has already
                // picked the byte family.
                recordLayout = !map.IsSigned ? "MapByte" : "MapSignedByte";
            }
            else if (map.Type == 5)
            {
                recordLayout = !map.IsSigned ? "MapWord" : "MapSignedWord";
            }

            // For a Type outside 3, 5 and 8, recordLayout is still empty here.
            output.Append(indent).Append("\t").Append(recordLayout).Append(NewLine);
            // This fixed 0 fills the maximum-difference position of the ASAP2 CHARACTERISTIC
            // header.
            output.Append(indent).Append("\t").Append("0").Append(NewLine);
            // This name has to match the COMPU_METHOD header written by WriteValueCompuMethod for
            // the same FactoryName.
            output.Append(indent).Append("\t").Append(map.FactoryName).Append(".val.CONV").Append(NewLine);
            // The edit limits go into the plain limit slots, while MinValue and MaxValue below go
            // into EXTENDED_LIMITS.
            output.Append(indent).Append("\t").Append(FormatDouble(map.MinEditValue)).Append(NewLine);
            output.Append(indent).Append("\t").Append(FormatDouble(map.MaxEditValue)).Append(NewLine);


            output.Append(indent).Append("\t").Append("EXTENDED_LIMITS").Append(NewLine);
            output.Append(indent).Append("\t").Append(FormatDouble(map.MinValue)).Append(NewLine);
            output.Append(indent).Append("\t").Append(FormatDouble(map.MaxValue)).Append(NewLine);
            output.Append(indent).Append("\t").Append("FORMAT ").Append(valueFormat).Append(NewLine);

            // DISPLAY_IDENTIFIER is written only when VarName matches IdentifierPattern, ignoring
            // case. Otherwise the keyword is omitted entirely.
            Regex r = new Regex(IdentifierPattern, RegexOptions.IgnoreCase);
            // Regex.Match looks for a match anywhere in VarName, so the whole name must match only
            // if IdentifierPattern itself is anchored.
            if (r.Match(map.VarName).Success)
            {
                output.Append(indent).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(map.VarName).Append(NewLine);
            }

            output.Append(indent).Append("\t").Append("/begin AXIS_DESCR /* bkpX */").Append(NewLine);
            // The variable is assigned again for the Y axis further down, so each axis sets it
            // before writing.
            string strFormerAXis;
            // The input quantity for the X axis is chosen in this order: an explicit
            // ReferenceChannel, then the global value looked up from BreakPoint1Label (only when
            // resolveInputVariable is set), then NO_INPUT_QUANTITY. The single & evaluates both
            // operands, which has no side effect here.
            if (!string.IsNullOrEmpty(map.ReferenceChannel))
            {
                strFormerAXis = map.ReferenceChannel;
            }
            else if ((!string.IsNullOrEmpty(map.BreakPoint1Label)) & resolveInputVariable)
            {
                // Whatever ResolveInputQuantity returns is written as the input quantity without
                // further checks.
                strFormerAXis = ResolveInputQuantity(map.BreakPoint1Label);
            }
            else
            {
                strFormerAXis = "NO_INPUT_QUANTITY";
            }

            // The size 3 and 8 array case uses FIX_AXIS so it matches the MapByteEqui layout chosen
            // above. Its axis points are then listed in FIX_AXIS_PAR_LIST instead of being read
            // from memory.
            if ((map.Type == 3 || map.Type == 8) && map.IsEquiSpaced)
            {
                output.Append(indent).Append("\t").Append("\t").Append("FIX_AXIS ").Append(strFormerAXis).Append(NewLine);
            }
            else
            {
                output.Append(indent).Append("\t").Append("\t").Append("STD_AXIS ").Append(strFormerAXis).Append(NewLine);
            }

            //ここから軸の処理
            output.Append(indent).Append("\t").Append("\t").Append(map.FactoryName).Append(".bkpX.CONV").Append(NewLine);
            // The point count goes straight into the maximum number of axis points, and the same
            // count drives the FIX_AXIS_PAR_LIST loop below.
            output.Append(indent).Append("\t").Append("\t").Append(map.BreakPoint1Count).Append(NewLine);
            // As in the CHARACTERISTIC header, the edit limits come first and the BreakPoint1Min
            // and BreakPoint1Max range follows under EXTENDED_LIMITS.
            output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.BreakPoint1MinEdit)).Append(NewLine);
            output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.BreakPoint1MaxEdit)).Append(NewLine);

            output.Append(indent).Append("\t").Append("\t").Append("EXTENDED_LIMITS").Append(NewLine);
            output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.BreakPoint1Min)).Append(NewLine);
            output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.BreakPoint1Max)).Append(NewLine);

            // xFormat comes from WriteBreakPoint1CompuMethod. In the table-reference case it is
            // the quoted %3.0 set there.
            output.Append(indent).Append("\t").Append("\t").Append("FORMAT ").Append(xFormat).Append(NewLine);
            if ((map.Type == 3 || map.Type == 8) && map.IsEquiSpaced)
            {
                output.Append(indent).Append("\t").Append("\t").Append("/begin FIX_AXIS_PAR_LIST").Append(NewLine);
                // The points are clamped to the integer range that GetIntegerBounds derives from
                // ElementSize and IsSigned, so an out-of-range value is written at the limit.
                GetIntegerBounds((int)map.ElementSize, map.IsSigned, out double lowerBound, out double upperBound);
                // The axis points are evenly spaced from BreakPoint1Min to BreakPoint1Max. For
                // example, min 0, max 100 and 5 points give a spacing of 25 and the points 0, 25,
                // 50, 75, 100. With a count of 1, the spacing is 0 and the single point is
                // BreakPoint1Min.
                double distance = (map.BreakPoint1Count > 1) ? (map.BreakPoint1Max - map.BreakPoint1Min) / (map.BreakPoint1Count - 1) : 0;
                for (int i = 0; i < map.BreakPoint1Count; i++)
                {
                    // fy is the physical axis point, and the next line turns it into an internal
                    // value with the X-axis scaling.
                    double fy = map.BreakPoint1Min + distance * i;
                    // This applies the same rational function written as COEFFS: internal =
                    // (-Offset2*phys + Offset1) / (Gain2*phys - Gain1). With the identity
                    // scaling it becomes (-fy + 0) / (0 - 1) = fy. With Offset2 1, Offset1 0,
                    // Gain2 0 and Gain1 -0.5, the physical value 10 gives 20.
                    double bkpY = (-xScaling.Offset2 * fy + xScaling.Offset1) / (xScaling.Gain2 * fy - xScaling.Gain1);
                    // Only one bound can apply per point. If GetIntegerBounds gave 0 and 255, a
                    // computed 300 would be written as 255 and a computed -4 as 0.
                    if (bkpY > upperBound)
                    {
                        bkpY = upperBound;
                    }
                    else if (bkpY < lowerBound)
                    {
                        bkpY = lowerBound;
                    }
                    // The clamped value is written with FormatDouble. This loop does not round it
                    // to an integer.
                    output.Append(indent).Append("\t").Append("\t").Append("\t").Append(FormatDouble(bkpY)).Append(NewLine);
                }
                output.Append(indent).Append("\t").Append("\t").Append("/end FIX_AXIS_PAR_LIST").Append(NewLine);
            }

            // A BreakPoint1Monotonicity value of 0 simply means no MONOTONY entry is written. Only a non-zero value
            // with no text mapping is counted as an error.
            string monotony = MonotonyText(map.BreakPoint1Monotonicity);
            if (!string.IsNullOrEmpty(monotony))
            {
                output.Append(indent).Append("\t").Append("\t").Append("MONOTONY ").Append(monotony).Append(NewLine);
            }
            else if (map.BreakPoint1Monotonicity != 0)
            {
                // The message names the map by FactoryName. The AXIS_DESCR block is still closed
                // on the next line, so the output keeps its structure.
                errors.Append("BreakPoint1_Monotonicity out of range! Variable name : ").Append(map.FactoryName).Append(NewLine);
                errorCount++;
            }
            // The X-axis block closes here, after any FIX_AXIS_PAR_LIST and MONOTONY lines.
            output.Append(indent).Append("\t").Append("/end AXIS_DESCR").Append(NewLine);

            // The Y axis repeats the X-axis layout line for line, using the BreakPoint2 fields and
            // yScaling.
            output.Append(indent).Append("\t").Append("/begin AXIS_DESCR /* bkpY */").Append(NewLine);
            // The Y axis uses the same fallback order as X, with BreakPoint2ReferenceChannel first
            // and then BreakPoint2Label.
            if (!string.IsNullOrEmpty(map.BreakPoint2ReferenceChannel))
            {
                // The Y axis overwrites the input quantity left over from the X axis.
                strFormerAXis = map.BreakPoint2ReferenceChannel;
            }
            else if (!string.IsNullOrEmpty(map.BreakPoint2Label) & resolveInputVariable)
            {
                // Like the X axis, this lookup runs only when resolveInputVariable is true.
                strFormerAXis = ResolveInputQuantity(map.BreakPoint2Label);
            }
            else
            {
                strFormerAXis = "NO_INPUT_QUANTITY";
            }

            if ((map.Type == 3 || map.Type == 8) && map.IsEquiSpaced)
            {
                // FIX_AXIS versus STD_AXIS uses the same condition as the X axis, so both axes
                // always get the same axis kind.
                output.Append(indent).Append("\t").Append("\t").Append("FIX_AXIS ").Append(strFormerAXis).Append(NewLine);
            }
            else
            {
                output.Append(indent).Append("\t").Append("\t").Append("STD_AXIS ").Append(strFormerAXis).Append(NewLine);
            }

            // This name has to match the header written by WriteBreakPoint2CompuMethod.
            output.Append(indent).Append("\t").Append("\t").Append(map.FactoryName).Append(".bkpY.CONV").Append(NewLine);
            // For the Y axis, BreakPoint2Count is the point count. BreakPoint2MinEdit and BreakPoint2MaxEdit are the edit
            // limits, and BreakPoint2Min and BreakPoint2Max are the extended limits. The fixed-point list
            // below spans BreakPoint2Min to BreakPoint2Max.
            output.Append(indent).Append("\t").Append("\t").Append(map.BreakPoint2Count).Append(NewLine);

            output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.BreakPoint2MinEdit)).Append(NewLine);
            output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.BreakPoint2MaxEdit)).Append(NewLine);

            output.Append(indent).Append("\t").Append("\t").Append("EXTENDED_LIMITS").Append(NewLine);
            output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.BreakPoint2Min)).Append(NewLine);
            output.Append(indent).Append("\t").Append("\t").Append(FormatDouble(map.BreakPoint2Max)).Append(NewLine);

            output.Append(indent).Append("\t").Append("\t").Append("FORMAT ").Append(yFormat).Append(NewLine);
            if ((map.Type == 3 || map.Type == 8) && map.IsEquiSpaced)
            {
                output.Append(indent).Append("\t").Append("\t").Append("/begin FIX_AXIS_PAR_LIST").Append(NewLine);
                // The bounds are the same as for the X axis, because both axes use ElementSize and
                // IsSigned of the map.
                GetIntegerBounds((int)map.ElementSize, map.IsSigned, out double lowerBound, out double upperBound);
                // The spacing is computed as for X but over BreakPoint2Min to BreakPoint2Max with BreakPoint2Count
                // points. For example, 10 to 40 with 4 points gives 10, 20, 30, 40.
                double distance = (map.BreakPoint2Count > 1) ? (map.BreakPoint2Max - map.BreakPoint2Min) / (map.BreakPoint2Count - 1) : 0;
                for (int i = 0; i < map.BreakPoint2Count; i++)
                {
                    double fy = map.BreakPoint2Min + distance * i;
                    // This uses yScaling, the scaling returned by WriteBreakPoint2CompuMethod, so
                    // the Y points follow that axis's own COEFFS.
                    double bkpY = (-yScaling.Offset2 * fy + yScaling.Offset1) / (yScaling.Gain2 * fy - yScaling.Gain1);
                    if (bkpY > upperBound)
                    {
                        bkpY = upperBound;
                    }
                    else if (bkpY < lowerBound)
                    {
                        bkpY = lowerBound;
                    }
                    output.Append(indent).Append("\t").Append("\t").Append("\t").Append(FormatDouble(bkpY)).Append(NewLine);
                }
                output.Append(indent).Append("\t").Append("\t").Append("/end FIX_AXIS_PAR_LIST").Append(NewLine);
            }

            // The monotony variable is reused. A Y value of 0 writes nothing, as on the X axis.
            monotony = MonotonyText(map.BreakPoint2Monotonicity);
            if (!string.IsNullOrEmpty(monotony))
            {
                output.Append(indent).Append("\t").Append("\t").Append("MONOTONY ").Append(monotony).Append(NewLine);
            }
            else if (map.BreakPoint2Monotonicity != 0)
            {
                // This is logged and counted separately from the X-axis error, so one map can add
                // two to errorCount.
                errors.Append("BreakPoint2_Monotonicity out of range! Variable name : ").Append(map.FactoryName).Append(NewLine);
                errorCount++;
            }
            output.Append(indent).Append("\t").Append("/end AXIS_DESCR").Append(NewLine);

            // The IF_DATA blocks are written in this fixed order, ASAP1B_CCP, then CANAPE_EXT,
            // then TELLARO, each only when its flag is set.
            if (specialIfDataFlags.hasASAP1B == true)
            {
                output.Append(indent).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(NewLine);
                // The blob gives the map's hex address followed by its ByteSize, written through
                // FormatPlain.
                output.Append(indent).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(map.Address.ToString("X")).Append(" ").Append(FormatPlain(map.ByteSize)).Append(NewLine);
                output.Append(indent).Append("\t").Append("/end IF_DATA").Append(NewLine);
            }

            if (specialIfDataFlags.hasCANAPE == true)
            {
                output.Append(indent).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("100").Append(NewLine);
                // Brackets in the name are rewritten for the LINK_MAP entry. For example, tbl[2]
                // becomes tbl._2_.
                string linkName = map.FactoryName;
                linkName = linkName.Replace("[", "._");
                linkName = linkName.Replace("]", "_");
                output.Append(indent).Append("\t").Append("\t").Append("LINK_MAP ").Append(linkName).Append(NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0x").Append(map.Address.ToString("X")).Append(NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0").Append(NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("1").Append(NewLine);
                // HexCode gets ByteSize and IsSigned, so this entry changes with both the element
                // width and the sign.
                output.Append(indent).Append("\t").Append("\t").Append(HexCode((int)map.ByteSize, map.IsSigned)).Append(NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(NewLine);
                // The DISPLAY range reuses the edit limits, not the extended limits.
                output.Append(indent).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(FormatDouble(map.MinEditValue)).Append(" ").Append(FormatDouble(map.MaxEditValue)).Append(NewLine);
                output.Append(indent).Append("\t").Append("/end IF_DATA").Append(NewLine);
            }

            // The false argument selects which of the two TELLARO extension variants
            // WriteMapTellaRo emits for this map.
            if (specialIfDataFlags.hasTELLARO == true)
            {
                //TELLARO拡張は入りの場合と入らないケースがある
                WriteMapTellaRo(map, false, indent);
            }


            // The CHARACTERISTIC ends after all optional IF_DATA blocks. WriteCharacteristics adds
            // the blank line that follows.
            output.Append(indent).Append("/end CHARACTERISTIC").Append(NewLine);
        }
        /// <summary>
        /// 出力因子情報を作成する
        /// </summary>
        private void WriteBreakPoint2CompuMethod(Characteristic map, string indent, out ScalingEntry valScal, out string format)
        {
            // This identity scaling is the result whenever BreakPoint2ScalingId is not found in
            // scalingList.Scalings.
            valScal = new ScalingEntry { Gain1 = 1, Offset1 = 0, Gain2 = 0, Offset2 = 1 };

            output.Append(indent).Append("/begin COMPU_METHOD ");
            output.Append(map.FactoryName).Append(".bkpY.CONV").Append(NewLine);
            output.Append(indent).Append("\t").Append("\"\"").Append(NewLine);

            ScalingEntry sc;
            if (compuTabNames.Contains(map.BreakPoint2ScalingId))
            {
                // The quotes are part of the string, so the caller's FORMAT line writes "%3.0"
                // with its quotes.
                format = "\"%3.0\"";
                //固定軸
                output.Append(indent).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(NewLine);
                // The table is referenced by the scaling id itself.
                output.Append(indent).Append("\t").Append("COMPU_TAB_REF ").Append(map.BreakPoint2ScalingId).Append(NewLine);
                sc = new ScalingEntry { Name = map.BreakPoint2ScalingId };
                // This lookup uses the indexer with no ContainsKey check, unlike the RAT_FUNC
                // branch. The four factors are then overwritten, so the caller gets the identity
                // coefficients whatever the entry held.
                valScal = scalingList.Scalings[sc.Name];
                valScal.Gain1 = 1;
                valScal.Offset1 = 0;
                valScal.Gain2 = 0;
                valScal.Offset2 = 1;

            }
            else
            {
                //他はすべてLinにする
                format = Format(map.BreakPoint2Format);
                // The six COEFFS written below are 0, -Offset2, Offset1, 0, Gain2 and -Gain1.
                // These are the same terms used to compute the fixed-axis points in
                // WriteCharacteristic.
                output.Append(indent).Append("\t").Append("RAT_FUNC ").Append(format).Append(NewLine);
                output.Append(indent).Append("\t").Append("\"").Append(map.BreakPoint2Unit).Append("\"").Append(NewLine);
                output.Append(indent).Append("\t").Append("COEFFS").Append(NewLine);
                // This first 0 is the squared-term coefficient of the numerator, so the rational
                // function stays linear over linear.
                output.Append(indent).Append("\t").Append("0").Append(NewLine);

                // sc is only used to carry the name for the lookups below.
                sc = new ScalingEntry { Name = map.BreakPoint2ScalingId };
                // A missing scaling is logged and counted. The identity default is then written, so
                // the block still gets its coefficients and its end.
                if (!scalingList.Scalings.ContainsKey(sc.Name))
                {
                    // For example, a scaling id S1 on map M1 gives the message
                    // "BreakPoint2_ScalingID >S1< not found!!! Variable name : M1".
                    errors.Append("BreakPoint2_ScalingID >").Append(map.BreakPoint2ScalingId).Append("< not found!!! Variable name : ").Append(map.FactoryName).Append(NewLine);
                    errorCount++;
                }
                else
                {
                    valScal = scalingList.Scalings[sc.Name];
                }
                // The remaining five coefficients come from valScal, in the order -Offset2,
                // Offset1, 0, Gain2, -Gain1. With Gain1 2, Offset1 0, Gain2 0 and Offset2 1, they
                // are -1, 0, 0, 0, -2, which gives internal = phys / 2.
                output.Append(indent).Append("\t").Append(FormatDouble(-1.0 * valScal.Offset2)).Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(valScal.Offset1)).Append(NewLine);
                // This 0 is the squared-term coefficient of the denominator.
                output.Append(indent).Append("\t").Append("0").Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(valScal.Gain2)).Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(-1.0 * valScal.Gain1)).Append(NewLine);
            }
            // Both branches reach this line, so the block is always closed.
            output.Append(indent).Append("/end COMPU_METHOD").Append(NewLine);
        }
        /// <summary>
        /// 出力因子情報を作成する
        /// </summary>
        private void WriteBreakPoint1CompuMethod(Characteristic map, string indent, out ScalingEntry valScal, out string format)
        {
            // There is no header here, because WriteValueCompuMethod has already written "/begin
            // COMPU_METHOD FactoryName.bkpX.CONV" and its empty description.
            valScal = new ScalingEntry { Gain1 = 1, Offset1 = 0, Gain2 = 0, Offset2 = 1 };

            ScalingEntry sc;
            if (compuTabNames.Contains(map.BreakPoint1ScalingId))
            {
                // The table-reference branch gives the X axis the same quoted %3.0 format as the
                // other two conversions.
                format = "\"%3.0\"";
                //固定軸
                output.Append(indent).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(NewLine);
                output.Append(indent).Append("\t").Append("COMPU_TAB_REF ").Append(map.BreakPoint1ScalingId).Append(NewLine);
                sc = new ScalingEntry { Name = map.BreakPoint1ScalingId };
                // As for the Y axis, the entry is fetched with the indexer and its factors are
                // then reset to the identity.
                valScal = scalingList.Scalings[sc.Name];
                valScal.Gain1 = 1;
                valScal.Offset1 = 0;
                valScal.Gain2 = 0;
                valScal.Offset2 = 1;

            }
            else
            {
                //他はすべてLinにする
                format = Format(map.BreakPoint1Format);
                // The format from Format(BreakPoint1Format) is written here and also handed back
                // as xFormat for the AXIS_DESCR.
                output.Append(indent).Append("\t").Append("RAT_FUNC ").Append(format).Append(NewLine);
                output.Append(indent).Append("\t").Append("\"").Append(map.BreakPoint1Unit).Append("\"").Append(NewLine);
                output.Append(indent).Append("\t").Append("COEFFS").Append(NewLine);
                output.Append(indent).Append("\t").Append("0").Append(NewLine);

                sc = new ScalingEntry { Name = map.BreakPoint1ScalingId };
                // A missing id keeps the identity default, so the coefficients below come out as
                // 0, -1, 0, 0, 0, -1.
                if (!scalingList.Scalings.ContainsKey(sc.Name))
                {
                    errors.Append("BreakPoint1_ScalingID >").Append(map.BreakPoint1ScalingId).Append("< not found!!! Variable name : ").Append(map.FactoryName).Append(NewLine);
                    errorCount++;
                }
                else
                {
                    valScal = scalingList.Scalings[sc.Name];
                }
                output.Append(indent).Append("\t").Append(FormatDouble(-1.0 * valScal.Offset2)).Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(valScal.Offset1)).Append(NewLine);
                output.Append(indent).Append("\t").Append("0").Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(valScal.Gain2)).Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(-1.0 * valScal.Gain1)).Append(NewLine);
            }
            // This closes the .bkpX.CONV block that was opened at the end of
            // WriteValueCompuMethod.
            output.Append(indent).Append("/end COMPU_METHOD").Append(NewLine);
        }

        /// <summary>
        /// 入出力因子情報を作成する
        /// </summary>
        private void WriteValueCompuMethod(Characteristic map, string indent, out ScalingEntry valScal, out string format)
        {
            // The identity default is also what the caller uses when VarScalingId is missing from
            // the RAT_FUNC branch.
            valScal = new ScalingEntry { Gain1 = 1, Offset1 = 0, Gain2 = 0, Offset2 = 1 };

            output.Append(indent).Append("/begin COMPU_METHOD ");
            output.Append(map.FactoryName).Append(".val.CONV").Append(NewLine);
            // The long identifier of the conversion is always the empty quoted string.
            output.Append(indent).Append("\t").Append("\"\"").Append(NewLine);

            ScalingEntry sVBw5;
            if (compuTabNames.Contains(map.VarScalingId))
            {
                //固定軸
                format = "\"%3.0\"";
                output.Append(indent).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(NewLine);
                output.Append(indent).Append("\t").Append("COMPU_TAB_REF ").Append(map.VarScalingId).Append(NewLine);
                sVBw5 = new ScalingEntry { Name = map.VarScalingId };
                // The result of TryGetValue is not checked here. The factors are set to the
                // identity right after, as in the axis methods.
                scalingList.Scalings.TryGetValue(sVBw5.Name, out valScal);
                valScal.Gain1 = 1;
                valScal.Offset1 = 0;
                valScal.Gain2 = 0;
                valScal.Offset2 = 1;

            }
            else
            {
                //他はすべてLinにする
                format = Format(map.VarFormat);
                // Format(VarFormat) is written here and also handed back for the FORMAT line of
                // the CHARACTERISTIC.
                output.Append(indent).Append("\t").Append("RAT_FUNC ").Append(format).Append(NewLine);
                output.Append(indent).Append("\t").Append("\"").Append(map.VarUnit).Append("\"").Append(NewLine);
                output.Append(indent).Append("\t").Append("COEFFS").Append(NewLine);
                output.Append(indent).Append("\t").Append("0").Append(NewLine);

                sVBw5 = new ScalingEntry { Name = map.VarScalingId };
                if (!scalingList.Scalings.ContainsKey(sVBw5.Name))
                {
                    // The error is logged, but the COEFFS are still written from the identity
                    // default on the lines below.
                    errors.Append("Var_ScalingID >").Append(map.VarScalingId).Append("< not found!!! Variable name : ").Append(map.FactoryName).Append(NewLine);
                    errorCount++;
                }
                else
                {
                    valScal = scalingList.Scalings[sVBw5.Name];
                }


                // These are the same coefficient positions as in the axis methods, and the value
                // conversion gets its internal values from them.
                output.Append(indent).Append("\t").Append(FormatDouble(-1.0 * valScal.Offset2)).Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(valScal.Offset1)).Append(NewLine);
                output.Append(indent).Append("\t").Append("0").Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(valScal.Gain2)).Append(NewLine);
                output.Append(indent).Append("\t").Append(FormatDouble(-1.0 * valScal.Gain1)).Append(NewLine);
            }
            // The value conversion ends here. The next lines open the X-axis conversion, whose
            // body and end come from WriteBreakPoint1CompuMethod.
            output.Append(indent).Append("/end COMPU_METHOD").Append(NewLine);
            // This header belongs to the X-axis conversion, not to the value conversion. Any other
            // caller of this method has to follow it with WriteBreakPoint1CompuMethod.
            output.Append(indent).Append("/begin COMPU_METHOD ");
            output.Append(map.FactoryName).Append(".bkpX.CONV").Append(NewLine);
            output.Append(indent).Append("\t").Append("\"\"").Append(NewLine);
        }
        /// <summary>
        /// この情報を作成する
        /// </summary>
        private void WriteCharacteristics(bool sharedAxisMaps, bool resolveInputVariable)
        {
            // Each map is written through exactly one of two paths. Without sharedAxisMaps,
            // element sizes 3, 5 and 8 go through WriteCharacteristic. With it, sizes 63, 65 and
            // 68 go through WriteMapCharacteristic.
            foreach (var keyValue in CalibrationMaps.Entries)
            {
                // Maps are written in the order CalibrationMaps.Entries enumerates them, with no
                // sorting here.
                Characteristic map = keyValue.Value;
                // This test and the one below are opposites, so for each map at most one of the
                // two switches runs. A Type that neither switch lists is skipped without an error.
                if (!sharedAxisMaps)
                {
                    switch (map.Type)
                    {
                        case 3:
                        case 8:
                        case 5:
                            //２次元Char
                            WriteCharacteristic(map, resolveInputVariable);
                            // Each written map is followed by a blank line, and one more blank
                            // line is added after the loop.
                            output.Append(NewLine);
                            break;
                        default:
                            break;
                    };
                }
                if (sharedAxisMaps)
                {
                    switch (map.Type)
                    {
                        case 63:
                        case 68:
                        case 65:
                            // This path does not take resolveInputVariable, so that flag affects
                            // only the WriteCharacteristic path.
                            WriteMapCharacteristic(map);
                            output.Append(NewLine);
                            break;
                        default:
                            break;
                    };
                }
            }
            // One extra blank line closes the whole section, even when no map was written.
            output.Append(NewLine);
        }

        /// <summary>
        /// A2Lのデータをグループ文型に変換する
        /// </summary>
        private void WriteGroups()
        {
            // The group hierarchy is set up before the loop, because the HasChildGroups and
            // WriteSubGroups calls below rely on it.
            EnsureGroupHierarchy();
            string indent = Indent(0);
            // This list records the group names already written, so a second group with the same
            // final name is skipped.
            List<string> valstr = new List<string>();
            foreach (var keyValue in CalibrationGroups.Groups)
            {
                //すでにデータリストに載ってるものにアクセスする
                Group axisSetInfo = keyValue.Value;
                string groupName;
                // A group is written only when some characteristic, curve, map, shared axis or
                // measurement lists its Id, or when it has child groups.
                if (characteristics.GroupIds.Contains(axisSetInfo.Id)
                    || CalibrationCurves.GroupIds.Contains(axisSetInfo.Id)
                    || CalibrationMaps.GroupIds.Contains(axisSetInfo.Id)
                    || CalibrationSharedAxes.GroupIds.Contains(axisSetInfo.Id)
                    || measurements.GroupIds.Contains(axisSetInfo.Id)
                    || HasChildGroups(axisSetInfo.Id))
                {
                    if (!axisSetInfo.Id.Contains("."))
                    {
                        //.を含まない
                        groupName = axisSetInfo.Id;
                    }
                    else
                    {
                        var sspl = axisSetInfo.Id.Split('.').ToList();
                        // Only the last dot-separated segment is used as the name. For example,
                        // A.B.C becomes C.
                        groupName = sspl[sspl.Count - 1];
                    }
                    //別名のリストを作ります
                    if (!valstr.Contains(groupName))
                    {
                        // The group's SelectedLabel becomes the quoted long identifier.
                        output.Append(indent).Append("/begin GROUP ").Append(groupName).Append(" \"").Append(axisSetInfo.SelectedLabel).Append("\"").Append(NewLine);
                        if (!axisSetInfo.Id.Contains("."))
                        {
                            // Only top-level ids, those without a dot, are marked ROOT.
                            output.Append(indent).Append("\t").Append("ROOT").Append(NewLine);
                        }
                        valstr.Add(groupName);
                        //グループ情報を出力する
                        WriteSubGroups(axisSetInfo.Id, output, indent, 0);
                        WriteRefCharacteristics(indent, axisSetInfo);
                        WriteRefMeasurements(indent, axisSetInfo);
                        if (specialIfDataFlags.hasTELLARO == true)
                        {
                            // The TELLARO IF_DATA for a group is written after its references and
                            // before its end.
                            WriteIfData(axisSetInfo, indent);
                        }
                        // Each group block is followed by a blank line.
                        output.Append(indent).Append("/end GROUP").Append(NewLine);
                        output.Append(NewLine);
                    }
                }
            }
        }
    }
}
