/*
 * Writes the measurement and calibration-value blocks of an A2L description into the shared output
 * builder, and collects problems in errors, counted by errorCount. WriteMeasurements and
 * writeParams walk their dictionaries and send each entry, by its DataKind or Type, to a block
 * writer; WriteInfoBlocks does the same for curves. Type 1 and Type 10 values go through
 * WriteCharacteristicBlock, which emits a COMPU_METHOD and then the CHARACTERISTIC that names it.
 * Optional IF_DATA sections follow, chosen by specialIfDataFlags. Types 6 and 50 go through
 * WriteAsciiCharacteristic instead. The TELLARO IF_DATA is built by WriteEctIfData from small
 * WriteEct helpers that each append one tagged line at the given indent, and it is written only
 * for EctVersion 1.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using IniParser.Model;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /*!
         * ECTS fields should be added after ASAP1B, 
         * this is done because ECTS editor check the MOD_PAR and IF_DATA from ASAP1B only.
         * 
         * expected ECTS tags order - MEASUREMENT, CHARACTERISTIC: 
         *  new compu_method - RAT_FUNC, 
         *  tags: FORMAT DISPLAY_IDENTIFIER, 
         *  IF_DATA ASAP1B_CCP, 
         *  IF_DATA TELLARO
         * */

        #region private_methods

        /// <summary>
        /// Generates A2L measurement data in destination file
        /// </summary>
        void WriteMeasurements()
        {
            Measurement measurement;

            foreach (var keyValueDao in measurements.Channels)
            {
                measurement = keyValueDao.Value;

                // DataKind 0, 1, 256 and 257 go to WriteMeasurement. DataKind 512, 768 and 1280 go
                // to PrepareMeasurement when ByteLength is 1, 2, 4 or 8, and to
                // WriteCharacteristic for any other length, such as 16 bytes. DataKind 1024 always
                // goes to WriteCharacteristic. Any other DataKind writes nothing for that channel.
                switch (measurement.DataKind)
                {
                    case 0:
                    case 1:
                    case 256:
                    case 257:
                        WriteMeasurement(measurement);
                        break;
                    case 512:
                    case 768:
                    case 1280:
                        switch (measurement.ByteLength)
                        {
                            case 1:
                            case 2:
                            case 4:
                            case 8:
                                PrepareMeasurement(measurement);
                                break;

                            default:
                                WriteCharacteristic(measurement);
                                break;
                        }
                        break;

                    case 1024:
                        WriteCharacteristic(measurement);
                        break;
                }

                // This blank line is appended after every channel, even one whose DataKind matched
                // no case, so such a channel still leaves an empty line in the output.
                output.Append(StaticClass.NewLine);
            }

            // One more blank line ends the section, so the last channel is followed by two.
            output.Append(StaticClass.NewLine);

        }

        void writeParams()
        {
            KeyValuePair<string, Characteristic2> keyValuePair;
            Characteristic2 paramMgrDao;

            // Entries are visited in the dictionary's enumeration order. Each written block gets a
            // blank line after it, and one extra blank line follows the loop.
            foreach (var keyValueDao in characteristics.CalibrationValues)  
            {
                keyValuePair = keyValueDao;
                paramMgrDao = keyValuePair.Value;

                // Only Type 1, 10, 6 and 50 are written. Other types are skipped silently.
                switch (paramMgrDao.Type)
                {
                    // Type 1 and Type 10 take the same call here. WriteCharacteristicBlock tells
                    // them apart itself: it lets Type 10 past its scaling check and uses fixed
                    // coefficients for it. Passing default(Measurement) keeps MAX_REFRESH out and
                    // sends WriteEctIfData down its characteristic branch.
                    case 1:
                        WriteCharacteristicBlock(paramMgrDao, false, default(Measurement));
                        output.Append(StaticClass.NewLine);
                        break;
                    
                    case 10:
                        WriteCharacteristicBlock(paramMgrDao, false, default(Measurement));
                        output.Append(StaticClass.NewLine);
                        break;

                    // Types 6 and 50 become ASCII blocks, which WriteEctType later labels
                    // CHARACTERISTIC_ASCII and CHARACTERISTIC_CALIBRATION_NAME respectively.
                    case 6:
                    case 50:
                        WriteAsciiCharacteristic(paramMgrDao);
                        output.Append(StaticClass.NewLine);
                        break;
                }
            }

            output.Append(StaticClass.NewLine);
        }


        void WriteMeasurementAsCharacteristic(Measurement pDao)
        {
            // Each field is copied into the calibration value field of the same meaning: ByteLength
            // into ByteSize, DisplayIdentifier into VarName, IsEcuCalib into IsExportable, and so on.
            // WriteCharacteristicBlock and WriteEctIfData read them back under the Characteristic2
            // names, so both sides must change together.
            Characteristic2 characteristic = new Characteristic2
            {
                ByteSize = pDao.ByteLength,
                Address = pDao.Address,
                Type = 1,
                IsSigned = pDao.IsSigned,
                IsFloat = pDao.IsFloat,
                IsExportable = pDao.IsEcuCalib,
                IsOpen = pDao.IsExternal,
                MinValue = pDao.ExtendedLowerLimit,
                MaxValue = pDao.ExtendedUpperLimit,
                MinEditValue = pDao.LowerLimit,
                MaxEditValue = pDao.UpperLimit,
                FactoryName = pDao.Name,
                VarUnit = pDao.NumberMask,
                VarName = pDao.DisplayIdentifier,
                Description = pDao.Description,
                VarFormat = pDao.FormatText,
                VarScalingId = pDao.ScalingName,
                VarFormulaId = "",
                GroupId = pDao.Target,
                ReferenceFactoryName = pDao.CalibSysCode,
                ReferenceVarName0 = pDao.EctDisplayMask,
                ReferenceVarName1 = pDao.UserDefineScalingId,
                ReferenceDescription0 = pDao.EctDescription,
                ReferenceDescription1 = pDao.EctLongDescription,
                ReferenceAsapName = pDao.Revision,
                IsArray = pDao.IsEnabled,
                UseMaxSize = pDao.IsValid,
                ElementSize = pDao.Timeout,
                Notes = pDao.Notes
            };

            // Passing true adds MAX_REFRESH. Passing the measurement itself makes the TELLARO
            // section take format, representation, display, tuning and logger data from pDao.
            // Because Type is fixed at 1, the scaling check applies in full: an unknown
            // ScalingName drops the whole block and leaves only an error line.
            WriteCharacteristicBlock(characteristic, true, pDao);
        }

        /// <summary>
        /// Generates A2L parameter data in destination file
        /// </summary>
        void WriteCharacteristicBlock(Characteristic2 pDao, bool isMeasurement, Measurement measurement)
        {
            // Three conditions gate this: a table-based scaling, an Type 10 entry (its scaling is
            // fixed below) or a known scaling name. Anything else is recorded as an error and
            // emits nothing, not even the COMPU_METHOD, so the output never references a
            // conversion that was not written.
            if (!compuTabNames.Contains(pDao.VarScalingId) && pDao.Type != 10u && !scalingList.Scalings.ContainsKey(pDao.VarScalingId))
            {
                // The message names both the scaling id and FactoryName so the missing entry can
                // be traced. After this return, writeParams still appends its blank line.
                errors.Append("Var_ScalingID >" + pDao.VarScalingId + "< not found!!! Variable name : " +
                    pDao.FactoryName).Append(StaticClass.NewLine);
                errorCount++;
                return;
            }

            //COMPU_METHOD
            output.Append(Indent(0)).Append("/begin COMPU_METHOD ");
            // The conversion is named FactoryName plus ".val.CONV". The CHARACTERISTIC below
            // refers to it by the same string, so both must change together; for FactoryName Speed
            // the name is Speed.val.CONV.
            output.Append(pDao.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);
            // The empty quoted string is the long identifier of the COMPU_METHOD.
            output.Append(Indent(0)).Append("\t").Append("\"\"").Append(StaticClass.NewLine);

            ScalingEntry scaling = default(ScalingEntry);
            ScalingEntry keyScaling = new ScalingEntry();
            string strFormat;
            // A name found in compuTabNames wins over a scaling of the same name. Such an entry
            // gets a TAB_VERB conversion that points to the table through COMPU_TAB_REF. Its fixed
            // %3.0 format is reused for the FORMAT tag below.
            if (compuTabNames.Contains(pDao.VarScalingId))
            {
                strFormat = "\"%3.0\"";
                output.Append(Indent(0)).Append("\t").Append("TAB_VERB ").Append("\"").Append("%3.0").Append("\"").Append(" ").Append("\"").Append("\"").Append(StaticClass.NewLine);

                output.Append(Indent(0)).Append("\t").Append("COMPU_TAB_REF ").Append(pDao.VarScalingId).Append(StaticClass.NewLine);

                keyScaling.Name = pDao.VarScalingId;
                // keyScaling only carries the name for this lookup. If no scaling has that name,
                // TryGetValue leaves scaling at its default before the fixed values are assigned.
                scalingList.Scalings.TryGetValue(keyScaling.Name, out scaling);

                // For table conversions these values overwrite whatever TryGetValue returned, so
                // the looked-up entry only matters for the lookup itself. Gain1 1.0 with Offset1
                // 0.0 is deliberate and matches the Type 10 case below.
                scaling.Gain1 = 1.0;
                scaling.Offset1 = 0.0;
                scaling.Gain2 = 0.0;
                scaling.Offset2 = 1.0;
            }
            else
            {
                // The result of Format(pDao.VarFormat) is written here after RAT_FUNC and again as
                // the FORMAT tag of the CHARACTERISTIC, so the conversion and the characteristic
                // always carry the same format.
                strFormat = Format(pDao.VarFormat);
                output.Append(Indent(0)).Append("\t").Append("RAT_FUNC ").Append(strFormat).Append(StaticClass.NewLine);
                // VarUnit becomes the unit string of the conversion; a block built by
                // WriteMeasurementAsCharacteristic supplies the measurement's NumberMask here.
                output.Append(Indent(0)).Append("\t").Append("\"").Append(pDao.VarUnit).Append("\"").Append(StaticClass.NewLine);
                // COEFFS takes six values a to f of the rational function (a·x² + b·x + c) / (d·x²
                // + e·x + f). Here a and d are the two fixed zeros written below, so only the
                // linear terms remain.
                output.Append(Indent(0)).Append("\t").Append("COEFFS").Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("0").Append(StaticClass.NewLine);

                keyScaling.Name = pDao.VarScalingId; //ScalingName
                // Checksum entries (Type 10) may have no scaling entry at all. The guard above
                // lets them through, and fixed values are used here instead of a lookup.
                if (pDao.Type == 10u)   
                {
                    scaling.Gain1 = 1.0;
                    scaling.Offset1 = 0.0;
                    scaling.Gain2 = 0.0;
                    scaling.Offset2 = 1.0;
                }
                else
                {
                    // For an entry that is neither a table nor Type 10, the guard at the top has
                    // already required this key to exist, so this lookup finds an entry.
                    scalingList.Scalings.TryGetValue(keyScaling.Name, out scaling);
                }

                // The five values after COEFFS 0 are written as -Offset2, Offset1, 0, Gain2,
                // -Gain1. For example, Offset2 0.5, Offset1 2, Gain2 0 and Gain1 10 give
                // -0.5, 2, 0, 0, -10. The sign flips and the order are part of the format and must
                // not be reordered.
                output.Append(Indent(0)).Append("\t").Append(FormatDouble(-1.0 * scaling.Offset2)).Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append(FormatDouble(scaling.Offset1)).Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("0").Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append(FormatDouble(scaling.Gain2)).Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append(FormatDouble(-1.0 * scaling.Gain1)).Append(StaticClass.NewLine);
            }
            output.Append(Indent(0)).Append("/end COMPU_METHOD").Append(StaticClass.NewLine);

            //CHARACTERISTIC
            output.Append(Indent(0)).Append("/begin CHARACTERISTIC ");
            output.Append(pDao.FactoryName).Append(StaticClass.NewLine);

            output.Append(Indent(0)).Append("\t").Append("\"").Append(pDao.Description).Append("\"").Append(StaticClass.NewLine);
            output.Append(Indent(0)).Append("\t").Append("VALUE").Append(StaticClass.NewLine);
            // ToString("X") gives uppercase hex without leading zeros, so address 4096 is written
            // 0x1000. The IF_DATA sections use the same form.
            output.Append(Indent(0)).Append("\t").Append("0x").Append(pDao.Address.ToString("X")).Append(StaticClass.NewLine);

            string DataType = "";
            // Floats are named by size only. A float that is not 4 or 8 bytes
            // gets an empty data type.
            if (pDao.IsFloat)
            {
                switch (pDao.ByteSize)
                {
                    case 4:
                        DataType = "ValueFLOAT32_IEEE";
                        break;
                    case 8:
                        DataType = "ValueFLOAT64_IEEE";
                        break;
                    default:
                        DataType = "";
                        break;
                }
            }
            else if (pDao.IsSigned)
                DataType = "ValueSigned";
            else
                DataType = "ValueUnsigned";
            // Only integers get a size suffix. A signed 2-byte value becomes ValueSignedWord and
            // an unsigned 4-byte one ValueUnsignedLong. An 8-byte integer keeps the bare
            // ValueSigned or ValueUnsigned, with no suffix.
            if (!pDao.IsFloat)
            {
                switch (pDao.ByteSize)
                {
                    case 1:
                        DataType += "Byte";
                        break;
                    case 2:
                        DataType += "Word";
                        break;
                    case 4:
                        DataType += "Long";
                        break;
                }
            }
            output.Append(Indent(0)).Append("\t").Append(DataType).Append(StaticClass.NewLine);
            // The 0 after the record layout is the MaxDiff field. The next line names the
            // conversion written above, and the two after it give the edit range as the lower and
            // upper limits.
            output.Append(Indent(0)).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(Indent(0)).Append("\t").Append(pDao.FactoryName).Append(".val.CONV").Append(StaticClass.NewLine);
            output.Append(Indent(0)).Append("\t").Append(FormatDouble(pDao.MinEditValue)).Append(StaticClass.NewLine);
            output.Append(Indent(0)).Append("\t").Append(FormatDouble(pDao.MaxEditValue)).Append(StaticClass.NewLine);

            // EXTENDED_LIMITS carries MinValue and MaxValue. For a block built from a measurement
            // these hold its ExtendedLowerLimit and ExtendedUpperLimit, while the plain limits
            // above use the edit range.
            output.Append(Indent(0)).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            output.Append(Indent(0)).Append("\t").Append(FormatDouble(pDao.MinValue)).Append(StaticClass.NewLine);
            output.Append(Indent(0)).Append("\t").Append(FormatDouble(pDao.MaxValue)).Append(StaticClass.NewLine);

            // Only blocks built from a measurement get MAX_REFRESH; writeParams always passes
            // false.
            if (isMeasurement)
                output.Append(Indent(0)).Append("\t").Append("MAX_REFRESH 3 250").Append(StaticClass.NewLine);
            output.Append(Indent(0)).Append("\t").Append("FORMAT ").Append(strFormat).Append(StaticClass.NewLine);

            // DISPLAY_IDENTIFIER is written only when VarName matches the identifier pattern.
            // Otherwise the tag is left out entirely.
            if (Regex.Match(pDao.VarName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                output.Append(Indent(0)).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(pDao.VarName).Append(StaticClass.NewLine);

            // IF_DATA order matters: ASAP1B_CCP must come before TELLARO, because the ECT editor
            // reads MOD_PAR and IF_DATA from ASAP1B only.
            if (specialIfDataFlags.hasASAP1B)
            {
                output.Append(Indent(0)).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(StaticClass.NewLine);
                // DP_BLOB repeats the address and gives the size through FormatPlain(ByteSize).
                output.Append(Indent(0)).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(pDao.Address.ToString("X")).Append(" ").Append(FormatPlain(pDao.ByteSize)).Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }

            if (specialIfDataFlags.hasCANAPE)
            {
                output.Append(Indent(0)).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("\t").Append("100").Append(StaticClass.NewLine);

                // LINK_MAP names keep no brackets: [ becomes ._ and ] becomes _, so FactoryName
                // arr[3] is linked as arr._3_.
                string msrID = pDao.FactoryName;
                msrID = msrID.Replace("[", "._");
                msrID = msrID.Replace("]", "_");

                output.Append(Indent(0)).Append("\t").Append("\t").Append("LINK_MAP ").Append(msrID).Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("\t").Append("0x").Append(pDao.Address.ToString("X")).Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("\t").Append("0").Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                output.Append(Indent(0)).Append("\t").Append("\t").Append("1").Append(StaticClass.NewLine);

                // Apart from the name and the address, the only per-entry value in these LINK_MAP
                // fields is the code that HexCode derives from ByteSize and IsSigned. The fields
                // around it are constants.
                output.Append(Indent(0)).Append("\t").Append("\t").Append(HexCode((int)pDao.ByteSize, pDao.IsSigned)).Append(StaticClass.NewLine);

                output.Append(Indent(0)).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);

                // The CANAPE_EXT display range repeats the edit limits used as the
                // characteristic's lower and upper limits.
                output.Append(Indent(0)).Append("\t").Append("\t").Append("DISPLAY 0 ").Append(FormatDouble(pDao.MinEditValue)).Append(" ").Append(FormatDouble(pDao.MaxEditValue)).Append(StaticClass.NewLine);

                output.Append(Indent(0)).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }

            // TELLARO is written last, after ASAP1B_CCP and CANAPE_EXT, at the same indent as
            // those sections.
            if (specialIfDataFlags.hasTELLARO)
                WriteEctIfData(pDao, measurement, false, Indent(0));

            output.Append(Indent(0)).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);
        }

        /// <summary>
        ///  Generates A2L IF_DATA_TELLARO section in destination file
        /// </summary>
        void WriteEctIfData(Characteristic2 pParamMgrDao, Measurement pMeasMgrDao, bool pIsString, string pOffset)
        {
            // Only EctVersion 1 produces a section. For any other version nothing is appended, not
            // even the begin and end tags.
            if (EctVersion == 1)
            {
                output.Append(pOffset).Append("\t").Append("/begin IF_DATA TELLARO").Append(StaticClass.NewLine);
                // The version number is the first line inside the section.
                output.Append(pOffset).Append("\t").Append("\t").Append(EctVersion.ToString()).Append(StaticClass.NewLine);

                WriteEctType(pParamMgrDao, pMeasMgrDao, pOffset);
                output.Append(pOffset).Append("\t").Append("\t").Append(pParamMgrDao.ReferenceFactoryName).Append(StaticClass.NewLine);

                // FormatFlags combines IsArray, UseMaxSize, ElementSize and ByteSize into the
                // structure line. For a block built from a measurement these fields hold
                // IsEnabled, IsValid, Timeout and ByteLength.
                string structure = FormatFlags(pParamMgrDao.IsArray, pParamMgrDao.UseMaxSize, pParamMgrDao.ElementSize, (int)pParamMgrDao.ByteSize);
                WriteEctStructure(structure, pOffset);

                WriteEctDisplayIdentifier(pParamMgrDao.ReferenceVarName0, pParamMgrDao.ReferenceVarName1, pOffset);

                WriteEctDescription(pParamMgrDao.ReferenceDescription0, pParamMgrDao.ReferenceDescription1, pParamMgrDao.ReferenceFactoryName, pOffset);

                WriteEctNotes(pParamMgrDao.Notes, pParamMgrDao.ReferenceFactoryName, pOffset);

                // A Measurement equal to default(Measurement) means the section describes a plain
                // calibration value. Any other value selects this branch, where format and
                // representation come from the measurement instead of pParamMgrDao.
                if (!pMeasMgrDao.Equals(default(Measurement)))
                {
                    // Characteristic has its measurement section
                    string measurementFormat = FormatQuotedArgs(pMeasMgrDao.FormatText, "", "");
                    WriteEctFormat(measurementFormat, pOffset);
                    WriteEctRepresentation(pMeasMgrDao, pOffset);

                    // Only DataKind 1024 skips the display line; every other measurement kind
                    // writes it.
                    if (pMeasMgrDao.DataKind != 1024u)
                        WriteEctDisplay(pMeasMgrDao, pOffset);

                    WriteEctTuning(pMeasMgrDao, pOffset);
                    WriteEctLogger(pMeasMgrDao, pOffset);
                }
                else
                {
                    string characteristicFormat = FormatQuotedArgs(pParamMgrDao.VarFormat, "", "");
                    WriteEctFormat(characteristicFormat, pOffset);

                    WriteEctRepresentation(pParamMgrDao, pOffset);
                }

                // pIsString is true only on the call from WriteAsciiCharacteristic, so only string
                // blocks get the unit name line.
                if (pIsString)
                    WriteEctUnitName(pParamMgrDao, pOffset);

                WriteEctExport(pParamMgrDao.IsExportable, pParamMgrDao.IsOpen, pOffset);
                // The scaling line is always written with VarScalingId as stored, including for
                // table conversions and Type 10 entries.
                WriteEctScaling(pParamMgrDao.VarScalingId, "", "", pOffset);

                // Formula and checksum lines appear only in the characteristic branch. The
                // checksum writer further limits itself to Type 10.
                if (pMeasMgrDao.Equals(default(Measurement)))
                    WriteEctFormula(pParamMgrDao.VarFormulaId, "", "", pOffset);

                WriteEctAsap(pParamMgrDao.ReferenceAsapName, pParamMgrDao.AsapUsesElfAddress, pOffset);

                if (pMeasMgrDao.Equals(default(Measurement)))
                    WriteEctCalibrationChecksum(pParamMgrDao, pOffset);

                output.Append(pOffset).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }
        }

        /// <summary>
        /// This overload reads RepresentationType from the calibration value; the measurement
        /// branch calls another overload that takes the Measurement.
        /// </summary>
        void WriteEctRepresentation(Characteristic2 pPmDao, string offset)
        {
            string representation;
            // Unlisted RepresentationType values fall back to unsigned decimal.
            switch (pPmDao.RepresentationType)
            {
                case 0:
                    representation = "UNSIGNED_INT_TO_DECIMAL";
                    break;

                case 256:
                    representation = "SIGNED_INT_TO_DECIMAL";
                    break;

                case 1024:
                    representation = "TEXT";
                    break;

                case 512:
                    representation = "HEXADECIMAL_WITHOUT_BYTE_ORDER";
                    break;

                case 1280:
                    representation = "HEXADECIMAL_WITH_BYTE_ORDER";
                    break;

                case 768:
                    representation = "BINARY";
                    break;

                default:
                    representation = "UNSIGNED_INT_TO_DECIMAL";
                    break;
            }

            output.Append(offset).Append("\t").Append("\t").Append("ECT_REPRESENTATION").Append(" ").Append(representation.Trim()).Append(StaticClass.NewLine);
        }

        void WriteEctType(Characteristic2 pPmDao, Measurement pMmDao, string offset)
        {
            string type;

            // When a measurement is attached, its DataKind decides the type, even though the block
            // was written as a CHARACTERISTIC; DataKind 257, for example, gives MEASUREMENT_TUNER.
            if (!pMmDao.Equals(default(Measurement)))
            {
                switch (pMmDao.DataKind)
                {
                    case 1:
                    case 257:
                        type = "MEASUREMENT_TUNER";
                        break;

                    case 1024:
                        type = "MEASUREMENT_ASCII";
                        break;

                    case 512:
                    case 768:
                    case 1280:
                        type = "MEASUREMENT_ASCII";
                        break;

                    default:
                        type = "MEASUREMENT_VALUE";
                        break;
                }
            }
            else
            {
                // Without a measurement, Type decides: 1 gives CHARACTERISTIC_VALUE, 10 gives
                // CHARACTERISTIC_CALIBRATION_CHECKSUM, and any unlisted type falls back to
                // CHARACTERISTIC_VALUE.
                switch (pPmDao.Type)
                {
                    case 1: 
                        type = "CHARACTERISTIC_VALUE";
                        break;

                    case 6:
                        type = "CHARACTERISTIC_ASCII";
                        break;

                    case 50:
                        type = "CHARACTERISTIC_CALIBRATION_NAME";
                        break;

                    case 10:
                        type = "CHARACTERISTIC_CALIBRATION_CHECKSUM";
                        break;
                
                    default:
                        type = "CHARACTERISTIC_VALUE";
                        break;
                }
            }

            output.Append(offset).Append("\t").Append("\t").Append(type.Trim()).Append(StaticClass.NewLine);
        }

        void WriteEctCalibrationChecksum(Characteristic2 pPmDao, string offset)
        {
            // Any type other than 10 writes nothing, so WriteEctIfData can call this for every
            // calibration value without checking first.
            if (pPmDao.Type == 10u)  
            {
                string mtype;
                switch (pPmDao.SubType) 
                {
                    // default shares the case 1 branch, so an unknown SubType gives the standard
                    // checksum.
                    default:
                    case 1:
                        mtype = "CHECKSUM_ELVENO_STANDARD";
                        break;

                    case 2:
                        mtype = "CHECKSUM_16_M1";
                        break;

                    case 3:
                        mtype = "CHECKSUM_16_CCITT_1021";
                        break;
                }

                output.Append(offset).Append("\t").Append("\t").Append("ECT_CALIBRATION_CHECKSUM").Append(" ").Append(mtype.Trim()).Append(StaticClass.NewLine);

            }
        }

        void WriteEctNotes(string notes, string name, string offset)
        {
            // Null or empty notes write no ECT_NOTES line at all.
            if (!string.IsNullOrEmpty(notes))
            {
                // Truncation runs on the raw text before line breaks are replaced. The
                // 256-character limit therefore counts each break as one or two characters, while
                // the written string turns each break into a four-character escape.
                notes = TruncateText(notes, name, TextKind.Notes);
                // Splitting on \r\n first keeps a Windows break from counting as two. Notes
                // "a\nb\r\nc" split into a, b and c, and every element but the last gets a literal
                // \r\n escape, giving ECT_NOTES "a\r\nb\r\nc" on one line. A trailing break leaves
                // an empty last element, so the escape ends the text.
                string[] lines = notes.Split(new string[] { "\r\n", "\r", "\n" }, StringSplitOptions.None);
                for (int i = 0; i < lines.Length; i++)
                {
                    if (i < lines.Length - 1)
                        lines[i] += "\\r\\n";
                }

                output.Append(offset).Append("\t").Append("\t").Append("ECT_NOTES ");
                output.Append("\"");
                for (int i = 0; i < lines.Length; i++)
                {
                    output.Append(lines[i]);
                }
                output.Append("\"");
                output.Append(StaticClass.NewLine);
            }
        }

        void WriteEctDisplayIdentifier(string NumberMask, string UDScalingID, string offset)
        {
            // Both strings are quoted as given, without truncation, so mask 0.00 and id S1 give
            // ECT_DISPLAY_IDENTIFIER "0.00" "S1".
            string tmp = "\"" + NumberMask + "\"" + " " + "\"" + UDScalingID + "\"";
            output.Append(offset).Append("\t").Append("\t").Append("ECT_DISPLAY_IDENTIFIER ").Append(tmp).Append(StaticClass.NewLine);
        }

        void WriteEctDescription(string descr, string long_descr, string name, string offset)
        {
            // The short and long descriptions are truncated separately, so one entry can add two
            // warnings; name only labels the warning text.
            string tmp = "\"" + TruncateText(descr, name, TextKind.Description) + "\"" + " " + "\"" + TruncateText(long_descr, name, TextKind.Description) + "\"";
            output.Append(offset).Append("\t").Append("\t").Append("ECT_DESCRIPTION ").Append(tmp).Append(StaticClass.NewLine);
        }

        /// <summary>
        /// Both ECT versions currently use the same 256-character limit. Each truncation adds one
        /// warning and increments errorCount. A null text would throw on Length.
        /// </summary>
        /// <summary>
        /// Which text TruncateText shortens, for its warning.
        /// </summary>
        enum TextKind { Description, Notes }

        string TruncateText(string notesOrDescr, string Msg, TextKind pWrings)
        {
            int iMaxNotesLength;
            if (EctVersion == 1)
            {
                iMaxNotesLength = 256;
            }
            else
            {
                iMaxNotesLength = 256;
            }

            // Texts of up to 256 characters come back unchanged. A 300-character text comes back
            // as its first 256 characters.
            if (notesOrDescr.Length > iMaxNotesLength)
            {
                notesOrDescr = notesOrDescr.Substring(0, iMaxNotesLength);

                string warning = "";
                // The warning goes to errors alongside the scaling errors, and errorCount counts
                // truncations the same way.
                switch (pWrings)
                {
                    case TextKind.Description:
                        warning = string.Format("Description of {0} truncated to {1} characters.", Msg, iMaxNotesLength);
                        errors.Append(warning).Append(StaticClass.NewLine);
                        break;

                    case TextKind.Notes:
                        warning = string.Format("Notes of {0} truncated to {1} characters.", Msg, iMaxNotesLength);
                        errors.Append(warning).Append(StaticClass.NewLine);
                        break;
                }

                errorCount++;

            }

            return notesOrDescr;
        }

        void WriteEctExport(bool IsEcuCalib, bool IsExternal, string offset)
        {
            string flags = "";

            // The two flags become 0 or 1 in fixed order, export first and open second, so true
            // and false give ECT_EXPORT 1 0. Each value carries its own leading space, which
            // separates it from the tag.
            if(IsEcuCalib)
                flags += " 1";
            else
                flags += " 0";

            if(IsExternal)
                flags += " 1";
            else
                flags += " 0";

            output.Append(offset).Append("\t").Append("\t").Append("ECT_EXPORT").Append(flags).Append(StaticClass.NewLine);

        }

        /// <summary>
        /// Generates A2L parameter data in destination file - for string parameters
        /// </summary>
        void WriteAsciiCharacteristic(Characteristic2 pDao)
        {

            string msrId;
            // Indent(0) is computed once and reused for every line, including the TELLARO section
            // passed below.
            string offset = Indent(0);

            output.Append(offset).Append("/begin CHARACTERISTIC ");
            output.Append(pDao.FactoryName).Append(StaticClass.NewLine);

            output.Append(offset).Append("\t").Append("\"").Append(pDao.Description).Append("\"").Append(StaticClass.NewLine);
            // String values use a fixed layout: ValueStringRecordLayout, MaxDiff 0,
            // ASCII_COMPU_METHOD, and limits 0 to 255 both plain and extended. Before the IF_DATA
            // sections, only the name, description, address, NUMBER and DISPLAY_IDENTIFIER vary
            // per entry.
            output.Append(offset).Append("\t").Append("ASCII").Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("0x").Append(pDao.Address.ToString("X")).Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("ValueStringRecordLayout").Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("ASCII_COMPU_METHOD").Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("255").Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("EXTENDED_LIMITS").Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("0").Append(StaticClass.NewLine);
            output.Append(offset).Append("\t").Append("255").Append(StaticClass.NewLine);
            // NUMBER is the string size taken from ByteSize; the same value goes into DP_BLOB
            // below.
            output.Append(offset).Append("\t").Append("NUMBER ").Append(FormatPlain(pDao.ByteSize)).Append(StaticClass.NewLine);
            if (Regex.Match(pDao.VarName, StaticClass.IdentifierPattern, RegexOptions.IgnoreCase).Success)
                output.Append(offset).Append("\t").Append("DISPLAY_IDENTIFIER ").Append(pDao.VarName).Append(StaticClass.NewLine);

            if (specialIfDataFlags.hasASAP1B)
            {
                output.Append(offset).Append("\t").Append("/begin IF_DATA ASAP1B_CCP").Append(StaticClass.NewLine);
                output.Append(offset).Append("\t").Append("\t").Append("DP_BLOB 0x0 0x").Append(pDao.Address.ToString("X")).Append(" ").Append(FormatPlain(pDao.ByteSize)).Append(StaticClass.NewLine);
                output.Append(offset).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }

            if (specialIfDataFlags.hasCANAPE)
            {
                output.Append(offset).Append("\t").Append("/begin IF_DATA CANAPE_EXT").Append(StaticClass.NewLine);
                output.Append(offset).Append("\t").Append("\t").Append("100").Append(StaticClass.NewLine);

                msrId = pDao.FactoryName;
                msrId = msrId.Replace("[", "._");
                msrId = msrId.Replace("]", "_");

                output.Append(offset).Append("\t").Append("\t").Append("LINK_MAP ").Append(msrId).Append(StaticClass.NewLine);
                output.Append(offset).Append("\t").Append("\t").Append("0x").Append(pDao.Address.ToString("X")).Append(StaticClass.NewLine);
                output.Append(offset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                output.Append(offset).Append("\t").Append("\t").Append("0").Append(StaticClass.NewLine);
                output.Append(offset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                output.Append(offset).Append("\t").Append("\t").Append("1").Append(StaticClass.NewLine);

                output.Append(offset).Append("\t").Append("\t").Append(HexCode((int)pDao.ByteSize, pDao.IsSigned)).Append(StaticClass.NewLine);

                output.Append(offset).Append("\t").Append("\t").Append("0x0").Append(StaticClass.NewLine);
                // Unlike the numeric block, the CANAPE_EXT display range here is fixed at 0 to 255
                // instead of the edit limits.
                output.Append(offset).Append("\t").Append("\t").Append("DISPLAY 0 0 255").Append(StaticClass.NewLine);

                output.Append(offset).Append("\t").Append("/end IF_DATA").Append(StaticClass.NewLine);
            }

            if (specialIfDataFlags.hasTELLARO)
                WriteEctIfData(pDao, new Measurement(), true, offset);


            output.Append(offset).Append("/end CHARACTERISTIC").Append(StaticClass.NewLine);
        }

        void WriteInfoBlocks(bool sharedAxisCurves, bool resolveInputVariable)
        {
            // Each curve written gets a blank line after it, and the pass ends with one more. A
            // call where no curve matches the flag still appends that final line.
            foreach (KeyValuePair<string, Axis> pair in CalibrationCurves.Curves)
            {
                Axis axis = pair.Value;

                // sharedAxisCurves chooses between two disjoint sets of Kind values, each handled by a
                // different WriteCharacteristic overload. Other kinds are skipped.
                if (!sharedAxisCurves && (axis.Kind == 2u || axis.Kind == 7u || axis.Kind == 4u))
                {
                    WriteCharacteristic(axis, resolveInputVariable);
                    output.Append(StaticClass.NewLine);
                }
                else if (sharedAxisCurves && (axis.Kind == 62u || axis.Kind == 67u || axis.Kind == 64u))
                {
                    // resolveInputVariable is not passed to this overload, so it has no effect on
                    // kinds 62, 67 and 64.
                    WriteCharacteristic(axis);
                    output.Append(StaticClass.NewLine);
                }
            }

            output.Append(StaticClass.NewLine);
        }

        #endregion
    }
}
