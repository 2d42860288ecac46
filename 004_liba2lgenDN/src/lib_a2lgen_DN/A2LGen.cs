/*
 * Writes ASAP2 (A2L) description text into the shared `output` builder and records problems in
 * `errors`, incrementing `errorCount` for each one. `WriteSections` sets the order of the emitted
 * blocks. `PrepareMeasurement` resolves a measurement's scaling, fills in its scale, physical and
 * display limits and default format string, then hands it to `WriteMeasurement`.
 * `WriteMeasurement` emits a COMPU_METHOD followed by a MEASUREMENT that refers to it by
 * `<Name>.CONV`, unless the address falls in a calibration range. The IF_DATA blocks are gated by
 * `specialIfDataFlags`. The TELLARO block is built by a fixed sequence of the `WriteEct*` helpers.
 */
using System;
using System.Data;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Text.RegularExpressions;
using GallaNor;
using LandaVik;
using IniParser.Model;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Emits every section in a fixed order, each preceded by a C-style comment header and a
        /// blank line. Reordering the calls changes the layout of the generated file.
        /// `WriteInfoBlocks` and `WriteCharacteristics` each run twice: first with `false`, under
        /// the plain Curves/Maps headers, then with `true`, under the Shared Axes headers. The
        /// shared axes themselves follow after both passes.
        /// </summary>
        private void WriteSections(bool labelCanReplaceReferenceChannel)
        {
            output.Append("/* Start Values */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.writeParams();
            output.Append("/* Start Curves - VAL_BLK */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteAllCharacteristics();
            output.Append("/* Start Maps - VAL_BLK */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteByteWordCharacteristics();
            output.Append("/* Start Curves */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            // `labelCanReplaceReferenceChannel` is passed unchanged to both `WriteInfoBlocks`
            // passes, both `WriteCharacteristics` passes and `WriteAllAxes`. It is used nowhere
            // else in this method.
            this.WriteInfoBlocks(false, labelCanReplaceReferenceChannel);
            output.Append("/* Start Maps */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteCharacteristics(false, labelCanReplaceReferenceChannel);
            output.Append("/* Start Curves - Shared Axes*/").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteInfoBlocks(true, labelCanReplaceReferenceChannel);
            output.Append("/* Start Maps - Shared Axes*/").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteCharacteristics(true, labelCanReplaceReferenceChannel);
            output.Append("/* Start Shared Axes */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteAllAxes(labelCanReplaceReferenceChannel);
            output.Append("/* Start Measurements */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteMeasurements();
            output.Append("/* Start Calibration Groups */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteGroups();
            output.Append("/* Start Records Layouts */").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            this.WriteRecordLayouts();
        }

        /// <summary>
        /// Builds a quoted printf-style format from a digit pattern. The width is the whole pattern
        /// length, dots included, and the precision is the length of the part after the first dot.
        /// Example: "0.00" splits into "0" and "00", giving "%4.2". A pattern with no dot gets
        /// precision 0. A pattern with several dots counts only the segment between the first and
        /// second dot. The argument must not be null, since `Split` is called on it.
        /// </summary>
        private string Format(string formatString)
        {
            int cn = 0;
            string[] strings = formatString.Split('.');
            if (strings.Length > 1)
            {
                cn = strings[1].Length;
            }

            // Examples from the defaults set in `PrepareMeasurement`: "00." has length 3 and an
            // empty fraction, giving "%3.0". "0000." gives "%5.0", "000000000." gives "%10.0" and
            // the 20-character 8-byte pattern gives "%20.0".
            return "\"%" + formatString.Length + "." + cn + "\"";
        }

        /// <summary>
        /// Every coefficient and limit written as a double goes through this single helper with the
        /// format name "R". Changing it changes every numeric field written by `FormatDouble` at
        /// once.
        /// </summary>
        private string FormatDouble(double d)
        {
            return StringModule.NUM_to_STRINGA_formato(d, "R");
        }

        /// <summary>
        /// Uses `double.ToString()` with the current culture. It is used for the byte size in the
        /// BLOB lines and in `NUMBER`, where a whole size such as 4 prints as "4".
        /// </summary>
        private string FormatPlain(double value)
        {
            return value.ToString();
        }

        /// <summary>
        /// Maps a byte size and flags to an ASAP2 data type keyword. `isFloat` takes precedence
        /// over `isSigned`. Floats only know sizes 4 and 8. Every unmatched combination returns the
        /// empty string, and that string is written as-is into the MEASUREMENT type position.
        /// </summary>
        private string GetDataTypeName(int size, bool isSigned, bool isFloat)
        {
            string empty = "";
            if (isFloat)
            {
                switch (size)
                {
                    case 4:
                        empty = "FLOAT32_IEEE";
                        break;
                    case 8:
                        empty = "FLOAT64_IEEE";
                        break;
                    default:
                        empty = "";
                        break;
                }
            }
            else
            {
                // Integer example: size 2 with `isSigned` true gives "SWORD", and size 4 unsigned
                // gives "ULONG". Sizes outside 1, 2, 4 and 8 fall through with the result still
                // "".
                switch (size)
                {
                    case 1:
                        if (isSigned)
                        {
                            empty = "SBYTE";
                        }
                        else
                        {
                            empty = "UBYTE";
                        }

                        break;
                    case 2:
                        if (isSigned)
                        {
                            empty = "SWORD";
                        }
                        else
                        {
                            empty = "UWORD";
                        }

                        break;
                    // Size 3 has no integer keyword, so it deliberately leaves the result empty.
                    // This matches `PrepareMeasurement`, where size 3 also leaves `FormatString`
                    // unchanged.
                    case 3:
                        break;
                    case 4:
                        if (isSigned)
                        {
                            empty = "SLONG";
                        }
                        else
                        {
                            empty = "ULONG";
                        }

                        break;
                    case 8:
                        if (isSigned)
                        {
                            empty = "A_INT64";
                        }
                        else
                        {
                            empty = "A_UINT64";
                        }

                        break;
                }
            }

            return empty;
        }

        /// <summary>
        /// Writes one measurement. If its address and size fall in a calibration range, the whole
        /// output is delegated to `WriteMeasurementAsCharacteristic` and no COMPU_METHOD is written
        /// here. Otherwise it writes a COMPU_METHOD and then a MEASUREMENT. The limits computed
        /// while writing the COMPU_METHOD are reused for the MEASUREMENT's lower and upper limits,
        /// and the chosen format text is reused for FORMAT.
        /// </summary>
        private void WriteMeasurement(A2LGen.Measurement measurement)
        {
            if (this.ContainsCalibrationRange(measurement.Address, measurement.Size))
            {
                this.WriteMeasurementAsCharacteristic(measurement);
            }
            else
            {
                string linkName;
                string indent = this.Indent(0);
                // The conversion is named `<Name>.CONV`. The MEASUREMENT below must refer to it by
                // exactly this name, so both places have to change together.
                output.Append(indent).Append("/begin COMPU_METHOD ");
                output.Append(measurement.Name).Append(".CONV").Append(StaticClass.NewLine);
                // The COMPU_METHOD long identifier is always written as an empty quoted string.
                output.Append(indent).Append("\t").Append("\"\"").Append(StaticClass.NewLine);

                A2LGen.ScalingEntry scaling;
                double maximum, resolution, minimum, step;
                string text;
                // Scalings registered as conversion tables are written as TAB_VERB with a
                // COMPU_TAB_REF. Limits are then forced to the 1:1 identity values (Gain1 1,
                // Offset1 0, Gain2 0, Offset2 1). Any stored scaling data is overwritten before
                // use.
                if (this.compuTabNames.Contains(measurement.ScalingId))
                {
                    // This quoted format is kept in `text` and appears again later as the
                    // MEASUREMENT's FORMAT value. Table-based measurements therefore always show
                    // "%3.0".
                    text = "\"%3.0\"";
                    output.Append(indent).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(
                        " ").Append("\"").Append("\"").Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("COMPU_TAB_REF ").Append(measurement.ScalingId).Append(
                        StaticClass.NewLine);
                    A2LGen.ScalingEntry scalingKey = default;
                    scalingKey.Name = measurement.ScalingId;
                    this.scalingList.Scalings.TryGetValue(scalingKey.Name, out scaling);
                    scaling.Gain1 = 1.0;
                    scaling.Offset1 = 0.0;
                    scaling.Gain2 = 0.0;
                    scaling.Offset2 = 1.0;
                    maximum = scaling.Offset1;
                    resolution = scaling.Offset2;
                    minimum = scaling.Gain1;
                    step = scaling.Gain2;
                }
                else
                {
                    // For a RAT_FUNC conversion, the format is derived from the measurement's
                    // digit pattern through `Format`, for example "0000." becomes "%5.0". The same
                    // text is reused for FORMAT below.
                    text = this.Format(measurement.FormatString);
                    output.Append(indent).Append("\t").Append("RAT_FUNC ").Append(text).Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\"").Append(measurement.Unit).Append("\"").Append(
                        StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("COEFFS").Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
                    // With a scaling id, the limits come from the registered scaling entry.
                    // Without one, they come from the measurement's own `Scale*` fields, which
                    // `PrepareMeasurement` fills with the identity values when there is no id.
                    if (!string.IsNullOrEmpty(measurement.ScalingId))
                    {
                        A2LGen.ScalingEntry scalingBuffer = default;
                        scalingBuffer.Name = measurement.ScalingId;
                        if (!this.scalingList.Scalings.ContainsKey(scalingBuffer.Name))
                        {
                            errors.Append("Var_ScalingID >").Append(measurement.ScalingId).Append("< not found!!! Variable name : ").Append(measurement.Name).Append(StaticClass.NewLine);
                            this.errorCount += 1;
                            // Returning here stops this measurement after the COMPU_METHOD header,
                            // long identifier, RAT_FUNC, unit, COEFFS and first "0" lines have
                            // already been appended. The error text and `errorCount` record the
                            // missing id, and no MEASUREMENT block is written for it.
                            return;
                        }

                        this.scalingList.Scalings.TryGetValue(scalingBuffer.Name, out scaling);
                        maximum = scaling.Offset1;
                        resolution = scaling.Offset2;
                        minimum = scaling.Gain1;
                        step = scaling.Gain2;
                    }
                    else
                    {
                        // These fields mirror the scaling mapping used above: `ScaleMaximum` holds
                        // Offset1, `ScaleResolution` holds Offset2, `ScaleMinimum` holds Gain1 and
                        // `ScaleStep` holds Gain2, as `PrepareMeasurement` assigns them.
                        maximum = measurement.ScaleMaximum;
                        resolution = measurement.ScaleResolution;
                        minimum = measurement.ScaleMinimum;
                        step = measurement.ScaleStep;
                    }

                    // The six RAT_FUNC coefficients are written in the order 0, -Offset2,
                    // Offset1, 0, Gain2, -Gain1. With the identity scaling (1, 0, 0, 1) this
                    // gives 0, -1, 0, 0, 0, -1. The order matters, since each position is a fixed
                    // coefficient slot.
                    output.Append(indent).Append("\t").Append(this.FormatDouble(-1.0 * resolution)).Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append(this.FormatDouble(maximum)).Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append(this.FormatDouble(step)).Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append(this.FormatDouble(-1.0 * minimum)).Append(StaticClass.NewLine);
                }

                output.Append(indent).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);

                // The MEASUREMENT fields follow the ASAP2 positional layout: long identifier, data
                // type, conversion, resolution, accuracy, lower limit, then upper limit. Each
                // value must stay on its own line in this order.
                output.Append(indent).Append("/begin MEASUREMENT ");
                output.Append(measurement.Name).Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\"").Append(measurement.Description).Append("\"").Append(
                    StaticClass.NewLine);
                // If `GetDataTypeName` returns "" (for example for size 3), this line is written
                // with only the indent and tab.
                output.Append(indent).Append("\t").Append(this.GetDataTypeName((int) measurement.Size, measurement.IsSigned,
                    measurement.IsFloat)).Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append(measurement.Name).Append(".CONV").Append(StaticClass.NewLine);
                // These two zeros fill the resolution and accuracy positions of the ASAP2
                // MEASUREMENT.
                output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
                // The lower and upper limits come from the same call, differing only in the
                // boolean flag: `true` for the lower limit and `false` for the upper one. Both use
                // the size, the signedness and the four scaling values chosen above.
                output.Append(indent).Append("\t")
                    .Append(this.FormatDouble(StaticClass.ComputeBoundedRatio((int) measurement.Size, measurement.IsSigned, true, minimum,
                        maximum, step, resolution))).Append(StaticClass.NewLine);
                output.Append(indent).Append("\t")
                    .Append(this.FormatDouble(StaticClass.ComputeBoundedRatio((int) measurement.Size, measurement.IsSigned, false, minimum, maximum,
                        step, resolution))).Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("FORMAT ").Append(text).Append(StaticClass.NewLine);
                // `ToString("X")` writes uppercase hex with no padding, so address 4096 becomes
                // "ECU_ADDRESS 0x1000".
                output.Append(indent).Append("\t").Append("ECU_ADDRESS 0x").Append(measurement.Address.ToString("X"))
                    .Append(StaticClass.NewLine);
                // DISPLAY_IDENTIFIER is written only when the identifier matches
                // `IdentifierPattern`, ignoring case. `Regex.Match` throws on a null input, so
                // `DisplayIdentifier` must not be null.
                if (Regex.Match(measurement.DisplayIdentifier, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                {
                    output.Append(indent).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(measurement.DisplayIdentifier)
                        .Append(StaticClass.NewLine);
                }

                // Measurements written here are always marked READ_WRITE, whatever the calibration
                // range result. That result only decides whether this branch is taken at all.
                output.Append(indent).Append("\t").Append("READ_WRITE").Append(StaticClass.NewLine);
                // The KP_BLOB line carries the extension 0x0, the hex address and the byte size.
                // For example, address 0x200 with size 2 gives "KP_BLOB 0x0 0x200 2".
                if (this.specialIfDataFlags.hasASAP1B)
                {
                    output.Append(indent).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(
                        StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t").Append("KP_BLOB 0x0 0x")
                        .Append(measurement.Address.ToString("X")).Append(" ").Append(this.FormatPlain(measurement.Size))
                        .Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
                }

                if (this.specialIfDataFlags.hasCANAPE)
                {
                    output.Append(indent).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(
                        StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t").Append("100").Append(StaticClass.NewLine);
                    linkName = measurement.Name;
                    // The link name replaces "[" with "._" and "]" with "_", so "arr[3]" becomes
                    // "arr._3_". Other characters are kept unchanged.
                    linkName = linkName.Replace("[", "._");
                    linkName = linkName.Replace("]", "_");
                    output.Append(indent).Append("\t").Append("\t").Append("LINK_MAP ").Append(linkName)
                        .Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t").Append("0x")
                        .Append(measurement.Address.ToString("X")).Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t").Append("0").Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t").Append("1").Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t")
                        .Append(this.HexCode((int) measurement.Size, measurement.IsSigned)).Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                    // The CANAPE DISPLAY range uses the measurement's display limits.
                    // `PrepareMeasurement` copies these from the physical limits when both start
                    // at 0.
                    output.Append(indent).Append("\t").Append("\t").Append("DISPLAY 0 ")
                        .Append(this.FormatDouble(measurement.DisplayMinimum)).Append(" ").Append(this.FormatDouble(measurement.DisplayMaximum))
                        .Append(StaticClass.NewLine);
                    output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
                }

                // Measurements pass `false` to `WriteTellaRo`, which leaves out ECT_UNIT.
                // `WriteCharacteristic` passes `true`.
                if (this.specialIfDataFlags.hasTELLARO)
                {
                    this.WriteTellaRo(measurement, false, indent);
                }

                output.Append(indent).Append("/end MEASUREMENT").Append(StaticClass.NewLine);
            }
        }

        /// <summary>
        /// The TELLARO block is only written for ECT version 1. For any other version this writes
        /// nothing. The order of the ECT_ entries below is fixed and is the order they appear in
        /// the block.
        /// </summary>
        private void WriteTellaRo(A2LGen.Measurement measurement, bool isCharacteristic, string indent)
        {
            if (this.EctVersion == 1)
            {
                output.Append(indent).Append("\t").Append("/begin IF_DATA TELLARO").Append(StaticClass.NewLine);
                // The version number written on the line after the header is always 1 here, since
                // the enclosing check only allows that value.
                output.Append(indent).Append("\t").Append("\t").Append(this.EctVersion.ToString())
                    .Append(StaticClass.NewLine);
                // The measurement type comes from `RepresentationType` and must come before the
                // label line, following the order of the TELLARO block.
                this.WriteMeasurementType(measurement, indent);
                output.Append(indent).Append("\t").Append("\t").Append(measurement.EctLabel).Append(StaticClass.NewLine);
                string text = FormatFlags(measurement.StructureFlag, measurement.StructureOption, measurement.StructureCount,
                    (int) measurement.Size);
                this.WriteEctStructure(text, indent);
                // Only the measurement's format string is passed to `FormatQuotedArgs`. The two
                // other arguments are empty strings.
                string formato1 = this.FormatQuotedArgs(measurement.FormatString, "", "");
                this.WriteEctFormat(formato1, indent);
                this.WriteEctDisplayIdentifier(measurement.EctDisplayName, measurement.EctDisplayGroup, indent);
                this.WriteEctDescription(measurement.EctDescription, measurement.EctLongDescription, measurement.EctLabel, indent);
                this.WriteEctNotes(measurement.EctNotes, measurement.EctLabel, indent);
                // ECT_UNIT appears only for characteristics, and it sits between ECT_NOTES and
                // ECT_EXPORT.
                if (isCharacteristic)
                {
                    this.WriteEctUnit(measurement, indent);
                }

                this.WriteEctExport(measurement.ExportPrimary, measurement.ExportSecondary, indent);
                // The scaling entry passes just the scaling id with two empty strings, and
                // ECT_FORMULA is written with three empty arguments for every measurement.
                this.WriteEctScaling(measurement.ScalingId, "", "", indent);
                this.WriteEctFormula("", "", "", indent);
                // Called with `isDescriptor` false, so an ECT_ASAP line appears only when
                // `AsapVariable` is non-empty.
                this.WriteEctAsap(measurement.AsapVariable, false, indent);
                this.WriteEctRepresentation(measurement, indent);
                // ECT_DISPLAY is skipped for `RepresentationType` 1024, the value that
                // `WriteEctRepresentation` maps to TEXT. Every other type gets the display range
                // line.
                if (measurement.RepresentationType != 1024u)
                {
                    this.WriteEctDisplay(measurement, indent);
                }

                this.WriteEctTuning(measurement, indent);
                this.WriteEctLogger(measurement, indent);
                output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }
        }

        /// <summary>
        /// Maps `RepresentationType` to the TELLARO measurement kind. 1 and 257 give
        /// MEASUREMENT_TUNER. 512, 768, 1280 and 1024 give MEASUREMENT_ASCII. Any other value,
        /// including 0 and 256, gives MEASUREMENT_VALUE. The tuner values 1 and 257 are the same
        /// ones that make `WriteEctTuning` emit a line.
        /// </summary>
        private void WriteMeasurementType(A2LGen.Measurement measurement, string indent)
        {
            string text;
            switch (measurement.RepresentationType)
            {
                case 1:
                case 257:
                    text = "MEASUREMENT_TUNER";
                    break;
                case 512:
                case 768:
                case 1280:
                    text = "MEASUREMENT_ASCII";
                    break;
                case 1024:
                    text = "MEASUREMENT_ASCII";
                    break;
                default:
                    text = "MEASUREMENT_VALUE";
                    break;
            }

            output.Append(indent).Append("\t").Append("\t").Append(text).Append(StaticClass.NewLine);
        }

        private void WriteEctFormat(string formato1, string indent)
        {
            // `Trim` removes surrounding whitespace from the value `FormatQuotedArgs` returns, so
            // the line is always "ECT_FORMAT" followed by a single space and the value.
            output.Append(indent).Append("\t").Append("\t").Append("ECT_FORMAT").Append(" ")
                .Append(formato1.Trim()).Append(StaticClass.NewLine);
        }

        private void WriteEctStructure(string structure, string indent)
        {
            // The structure text comes from `FormatFlags` and is trimmed the same way as the
            // format.
            output.Append(indent).Append("\t").Append("\t").Append("ECT_STRUCTURE").Append(" ")
                .Append(structure.Trim()).Append(StaticClass.NewLine);
        }

        private void WriteEctDisplay(A2LGen.Measurement measurement, string indent)
        {
            // Writes the display minimum and maximum, each formatted with `FormatDouble` and
            // trimmed, separated by one space.
            output.Append(indent).Append("\t").Append("\t").Append("ECT_DISPLAY").Append(" ")
                .Append(this.FormatDouble(measurement.DisplayMinimum).Trim()).Append(" ")
                .Append(this.FormatDouble(measurement.DisplayMaximum).Trim()).Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Writes an ECT_ASAP line when an address is given, or always when `isDescriptor` is true.
        /// For example, a descriptor with an empty address still writes `ECT_ASAP
        /// DESCRIPTOR_ADDRESS ""`.
        /// </summary>
        private void WriteEctAsap(string address, bool isDescriptor, string indent)
        {
            if (!string.IsNullOrEmpty(address) || isDescriptor)
            {
                string text = "";
                if (isDescriptor)
                {
                    text += "DESCRIPTOR_ADDRESS";
                }
                else
                {
                    text += "VARIABLE_ADDRESS";
                }

                // Example: address "var1" with `isDescriptor` false gives `VARIABLE_ADDRESS
                // "var1"`. A null address concatenates as empty text.
                text = text + " \"" + address + "\"";
                output.Append(indent).Append("\t").Append("\t").Append("ECT_ASAP").Append(" ").Append(text.Trim())
                    .Append(StaticClass.NewLine);
            }
        }

        /// <summary>
        /// Builds "enabled rate priority" and trims the leading space. For example, logging enabled
        /// with rate 10 and priority 2 gives "ECT_LOGGER 1 10 2".
        /// </summary>
        private void WriteEctLogger(A2LGen.Measurement measurement, string indent)
        {
            string text = "";
            if (measurement.LoggerEnabled)
            {
                text += " 1";
            }
            else
            {
                text += " 0";
            }

            text = text + " " + measurement.LoggerRate;
            text = text + " " + measurement.LoggerPriority;
            output.Append(indent).Append("\t").Append("\t").Append("ECT_LOGGER").Append(" ").Append(text.Trim())
                .Append(StaticClass.NewLine);
        }

        private void WriteEctTuning(A2LGen.Measurement measurement, string indent)
        {
            // Only the tuner representation types 1 and 257 get an ECT_TUNING line. For every
            // other type this method writes nothing.
            if (measurement.RepresentationType == 1u || measurement.RepresentationType == 257u)
            {
                string text = "";
                // Modes 0 to 3 map to named tuning modes, and any other value falls back to
                // DISABLED, the same as mode 0.
                switch (measurement.TuningMode)
                {
                    case 0:
                        text += " DISABLED";
                        break;
                    case 1:
                        text += " SIGNED_SUM";
                        break;
                    case 2:
                        text += " SIGNED_PERCENTAGE_SUM";
                        break;
                    case 3:
                        text += " ASSIGNMENT";
                        break;
                    default:
                        text += " DISABLED";
                        break;
                }

                // The tuning step is converted with `NUM_to_STRINGA_decimali_significativi`, using
                // 10 and "." as arguments. It is followed by 1 or 0 for `TuningEnabled`. For
                // example, mode 1 with tuning enabled gives "ECT_TUNING SIGNED_SUM <step> 1".
                text = text + " " + StringModule.NUM_to_STRINGA_decimali_significativi(measurement.TuningStep,
                    (short) 10, ".");
                if (measurement.TuningEnabled)
                {
                    text += " 1";
                }
                else
                {
                    text += " 0";
                }

                output.Append(indent).Append("\t").Append("\t").Append("ECT_TUNING").Append(" ")
                    .Append(text.Trim()).Append(StaticClass.NewLine);
            }
        }

        /// <summary>
        /// Same line shape as `WriteEctUnit`, but the unit comes from a `Characteristic2`'s
        /// `VarUnit`. The unit is written inside quotes with no escaping.
        /// </summary>
        private void WriteEctUnitName(A2LGen.Characteristic2 characteristic, string indent)
        {
            output.Append(indent).Append("\t").Append("\t").Append("ECT_UNIT").Append(" ").Append("\"")
                .Append(characteristic.VarUnit).Append("\"").Append(StaticClass.NewLine);
        }

        private void WriteEctUnit(A2LGen.Measurement measurement, string indent)
        {
            output.Append(indent).Append("\t").Append("\t").Append("ECT_UNIT").Append(" ").Append("\"")
                .Append(measurement.Unit).Append("\"").Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Maps `RepresentationType` to the ECT_REPRESENTATION keyword. 0 and 1 are unsigned, and
        /// 256 and 257 are signed. 1024 is TEXT, 512 and 1280 are hexadecimal without and with byte
        /// order, and 768 is BINARY. Unlisted values default to UNSIGNED_INT_TO_DECIMAL.
        /// </summary>
        private void WriteEctRepresentation(A2LGen.Measurement measurement, string indent)
        {
            string text;
            switch (measurement.RepresentationType)
            {
                case 0:
                case 1:
                    text = "UNSIGNED_INT_TO_DECIMAL";
                    break;
                case 256:
                case 257:
                    text = "SIGNED_INT_TO_DECIMAL";
                    break;
                case 1024:
                    text = "TEXT";
                    break;
                case 512:
                    text = "HEXADECIMAL_WITHOUT_BYTE_ORDER";
                    break;
                case 1280:
                    text = "HEXADECIMAL_WITH_BYTE_ORDER";
                    break;
                case 768:
                    text = "BINARY";
                    break;
                default:
                    text = "UNSIGNED_INT_TO_DECIMAL";
                    break;
            }

            output.Append(indent).Append("\t").Append("\t").Append("ECT_REPRESENTATION").Append(" ")
                .Append(text.Trim()).Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Writes the measurement as an ASCII CHARACTERISTIC that holds `Size` characters. The
        /// calibration range check decides only between READ_WRITE and READ_ONLY. Unlike
        /// `WriteMeasurement`, no COMPU_METHOD of its own is written here.
        /// </summary>
        private void WriteCharacteristic(A2LGen.Measurement measurement)
        {
            string text;
            string indent = this.Indent(0);
            bool inRange = this.ContainsCalibrationRange(measurement.Address, measurement.Size);

            output.Append(indent).Append("/begin CHARACTERISTIC ");
            output.Append(measurement.Name).Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("\"").Append(measurement.Description).Append("\"").Append(
                StaticClass.NewLine);
            // The fields follow the ASAP2 CHARACTERISTIC layout: type ASCII, hex address, record
            // layout, max diff 0, conversion, then lower and upper limits of 0 and 255. The record
            // layout and conversion are referenced by name.
            output.Append(indent).Append("\t").Append("ASCII").Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("0x").Append(measurement.Address.ToString("X")).Append(
                StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("ValueStringRecordLayout").Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("ASCII_COMPU_METHOD").Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("255").Append(StaticClass.NewLine);
            // EXTENDED_LIMITS repeats the same 0 to 255 range as the normal limits.
            output.Append(indent).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(indent).Append("\t").Append("255").Append(StaticClass.NewLine);
            // NUMBER carries the byte size, so a 16-byte string area gives "NUMBER 16".
            output.Append(indent).Append("\t").Append("NUMBER ")
                .Append(this.FormatPlain(measurement.Size)).Append(StaticClass.NewLine);
            // Both branches write the same MAX_REFRESH. Only the access keyword differs:
            // READ_WRITE inside a calibration range and READ_ONLY outside it.
            if (inRange)
            {
                output.Append(indent).Append("\t").Append("MAX_REFRESH 6 1").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("READ_WRITE").Append(StaticClass.NewLine);
            }
            else
            {
                output.Append(indent).Append("\t").Append("MAX_REFRESH 6 1").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("READ_ONLY").Append(StaticClass.NewLine);
            }

            if (Regex.Match(measurement.DisplayIdentifier, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
            {
                output.Append(indent).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(measurement.DisplayIdentifier)
                    .Append(StaticClass.NewLine);
            }

            if (this.specialIfDataFlags.hasASAP1B)
            {
                output.Append(indent).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(
                    StaticClass.NewLine);
                // Characteristics use DP_BLOB, where measurements use KP_BLOB. The fields are
                // otherwise the same: extension 0x0, hex address and byte size.
                output.Append(indent).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x")
                    .Append(measurement.Address.ToString("X")).Append(" ").Append(this.FormatPlain(measurement.Size))
                    .Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }

            if (this.specialIfDataFlags.hasCANAPE)
            {
                output.Append(indent).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(
                    StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("100").Append(StaticClass.NewLine);
                // The link name gets the same bracket rewriting as in `WriteMeasurement`, so
                // "txt[0]" becomes "txt._0_".
                text = measurement.Name;
                text = text.Replace("[", "._");
                text = text.Replace("]", "_");
                output.Append(indent).Append("\t").Append("\t").Append("LINK_MAP ").Append(text)
                    .Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0x").Append(measurement.Address.ToString("X"))
                    .Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("1").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t")
                    .Append(this.HexCode((int) measurement.Size, measurement.IsSigned)).Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                // The CANAPE display range is fixed at 0 to 255 here, rather than taken from the
                // measurement's display limits.
                output.Append(indent).Append("\t").Append("\t").Append("DISPLAY 0 0 255").Append(StaticClass.NewLine);
                output.Append(indent).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }

            if (this.specialIfDataFlags.hasTELLARO)
            {
                this.WriteTellaRo(measurement, true, indent);
            }

            output.Append(indent).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Fills in the derived fields of a measurement and then writes it. It resolves the scaling
        /// into the `Scale*` fields and computes the physical limits. It defaults the display
        /// limits and sets the format pattern from the size before calling `WriteMeasurement`. A
        /// missing scaling id returns early with an error, and nothing is written.
        /// </summary>
        private void PrepareMeasurement(A2LGen.Measurement measurement)
        {
            A2LGen.ScalingEntry scaling;
            if (!string.IsNullOrEmpty(measurement.ScalingId))
            {
                A2LGen.ScalingEntry scalingBuffer = default;
                scalingBuffer.Name = measurement.ScalingId;
                if (!this.scalingList.Scalings.ContainsKey(scalingBuffer.Name))
                {
                    errors.Append("Var_ScalingID >").Append(measurement.ScalingId)
                        .Append("< not found!!! Variable name : ").Append(measurement.Name)
                        .Append(StaticClass.NewLine);
                    this.errorCount += 1;
                    return;
                }

                this.scalingList.Scalings.TryGetValue(scalingBuffer.Name, out scaling);
                // Only the 1:1 identity scaling is accepted (Gain1 1, Offset1 0, Gain2 0,
                // Offset2 1). A different scaling is reported as an error but is still copied
                // and used.
                if (scaling.Offset1 != 0.0 || scaling.Offset2 != 1.0 || scaling.Gain1 != 1.0 ||
                    scaling.Gain2 != 0.0)
                {
                    errors.Append("Wrong calibration scaling Var_ScalingID >")
                        .Append(measurement.ScalingId).Append("< for variable name : ").Append(measurement.Name)
                        .Append(", should be 1:1").Append(StaticClass.NewLine);
                    this.errorCount += 1;
                }

                // Field mapping: `ScaleMinimum` takes Gain1, `ScaleMaximum` takes Offset1,
                // `ScaleStep` takes Gain2 and `ScaleResolution` takes Offset2. `WriteMeasurement`
                // reads them back with the same pairing.
                measurement.ScaleMinimum = scaling.Gain1;
                measurement.ScaleMaximum = scaling.Offset1;
                measurement.ScaleStep = scaling.Gain2;
                measurement.ScaleResolution = scaling.Offset2;
            }
            else
            {
                // Without a scaling id, the identity values Gain1 1, Offset1 0, Gain2 0 and
                // Offset2 1 are used, through the same field mapping.
                measurement.ScaleMinimum = 1.0;
                measurement.ScaleMaximum = 0.0;
                measurement.ScaleStep = 0.0;
                measurement.ScaleResolution = 1.0;
            }

            // The physical limits use the same computation that `WriteMeasurement` writes as the
            // MEASUREMENT lower and upper limits. Here the results are stored on the measurement
            // instead.
            measurement.PhysicalMinimum = StaticClass.ComputeBoundedRatio((int) measurement.Size, measurement.IsSigned, true,
                measurement.ScaleMinimum, measurement.ScaleMaximum, measurement.ScaleStep, measurement.ScaleResolution);
            measurement.PhysicalMaximum = StaticClass.ComputeBoundedRatio((int) measurement.Size, measurement.IsSigned, false,
                measurement.ScaleMinimum, measurement.ScaleMaximum, measurement.ScaleStep, measurement.ScaleResolution);
            // Display limits are replaced only when both are exactly 0.0. A range such as 0 to 100
            // is kept unchanged, and so is a range where only one end is 0.
            if (measurement.DisplayMinimum == 0.0 && measurement.DisplayMaximum == 0.0)
            {
                measurement.DisplayMinimum = measurement.PhysicalMinimum;
                measurement.DisplayMaximum = measurement.PhysicalMaximum;
            }

            // Sets the digit pattern that `Format` turns into the printf format. Size 1 becomes
            // "%3.0", size 2 "%5.0", size 4 "%10.0" and size 8 "%20.0". Size 3 and any other size
            // keep the existing `FormatString`.
            switch (measurement.Size)
            {
                case 1:
                    measurement.FormatString = "00.";
                    break;
                case 2:
                    measurement.FormatString = "0000.";
                    break;
                case 3:
                    break;
                case 4:
                    measurement.FormatString = "000000000.";
                    break;
                case 8:
                    measurement.FormatString = "0000000000000000000.";
                    break;
            }

            // Writing happens last, so `WriteMeasurement` sees the scale fields, limits and format
            // string set above. When a scaling id is present, it looks the scaling up again
            // itself.
            this.WriteMeasurement(measurement);
        }
    }
}
