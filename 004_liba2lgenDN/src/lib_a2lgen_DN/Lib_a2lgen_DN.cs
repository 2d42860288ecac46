/*
 * Runs one A2L generation. It checks the device file and optionally loads an INI file after
 * stripping blank and '#' lines. It then checks that the output and log files can be opened for
 * writing, and lets A2LGen import the device XML and write the result. The A2L text and, when
 * requested, the collected messages are written out, and an A2lgenEECode value is returned.
 * A2lgenGetError turns such a code into text cut to a length the caller gives.
 */
using System;
using System.IO;
using System.Text;
using System.Linq;
using System.Text;
using FensaVo;
using IniParser;
using IniParser.Model;

//A2L Generator

namespace lib_a2lgen_DN
{
#pragma warning disable CA1401
#pragma warning disable IDE1006
    public class Lib_a2lgen_DN
    {
        /// <summary>
        /// Returns early with EmptyFilename or DevFileNotExist before touching any file, and with
        /// A2LFileNotExist or LogFileNotExist if an open check fails. A missing INI path gives no
        /// error code by itself: iniData stays null and a warning goes to the log. A bad INI gives
        /// INIFileNotExist, which is returned unless a later generation error replaces it.
        /// </summary>
        public int A2lgenDoA2L(string iniFilename, string deviceFilename, string outFilename, byte flagErrorLog, byte idLangDescr, bool labelCanBeAReplacementForReferenceChannel)
        {
            A2LGen a2lGen;
            StringBuilder a2LStringBuilder = new StringBuilder();
            StringBuilder messageStringBuilder = new StringBuilder();
            FileIniDataParser iniFileDataParser = null;
            IniData iniData = null;
            string errorFilename = "";
            int errorCode = (int)A2lgenEECode.OK;
            string parsingError = "";

            if (String.IsNullOrEmpty(deviceFilename))
            {
                errorCode = (int)A2lgenEECode.EmptyFilename;
                return errorCode;
            }
            else if (!File.Exists(deviceFilename))
            {
                errorCode = (int)A2lgenEECode.DevFileNotExist;
                return errorCode;
            }
            if (!String.IsNullOrEmpty(iniFilename) && File.Exists(iniFilename))
            {
                iniFileDataParser = new FileIniDataParser();
                // GetTempFileName creates an empty temp file. The filtered INI text is written
                // there and parsed, and the delete after the catch removes the file on both the
                // success and the failure path.
                string temp2 = Path.GetTempFileName();
                try
                {
                string[] str1 = File.ReadAllLines(iniFilename);
                StringBuilder strB1 = new StringBuilder();
                foreach (var s in str1)
                {
                    // A line is dropped if it is blank or its trimmed text starts with '#', e.g. "
                    // # note"; "key=1 # x" is kept whole.
                    if (s.Trim().Length > 0 && !s.Trim().StartsWith("#"))
                        strB1.AppendLine(s);
                }
                File.WriteAllText(temp2, strB1.ToString(), Encoding.UTF8);
                    iniData = iniFileDataParser.ReadFile(temp2);
                    // Both MOD_PAR and MOD_COMMON must have entries; otherwise the INI counts as
                    // invalid and iniData is cleared so it is not applied further down.
                    if (iniFileDataParser == null || iniData["MOD_PAR"].Count == 0 || iniData["MOD_COMMON"].Count == 0)
                    {
                        iniFileDataParser = null;
                        iniData = null;
                        errorCode = (int)A2lgenEECode.INIFileNotExist;
                    }
                }
                catch (Exception e)
                {
                    // The exception text is kept so the log can show why parsing failed.
                    parsingError = e.Message;

                    //Set error code
                    iniFileDataParser = null;
                    iniData = null;
                    errorCode = (int)A2lgenEECode.INIFileNotExist;
                }
                File.Delete(temp2);
            }

            string fileF;
            // Without an output name the A2L goes beside the device file, e.g. "dev.xml" becomes
            // "dev.a2l".
            if (String.IsNullOrEmpty(outFilename))
                fileF = Path.ChangeExtension(deviceFilename, ".a2l");
            else
                fileF = outFilename;

            try
            {
                // File.OpenWrite creates the file if needed; opening and closing it at once only
                // checks that it can be written before any work is done.
                var outFile = File.OpenWrite(fileF);
                outFile.Close();
            }
            catch (Exception)
            {
                errorCode = (int)A2lgenEECode.A2LFileNotExist;
                return errorCode;
            }

            if (flagErrorLog != 0)
            {
                // The log goes beside the A2L with "_error" added, e.g. "out\dev.a2l" gives
                // "out\dev_error.log".
                errorFilename = Path.Combine(Path.GetDirectoryName(fileF), Path.GetFileNameWithoutExtension(fileF)) + "_error.log";
                try
                {
                    var outFile = File.OpenWrite(errorFilename);
                    outFile.Close();
                }
                catch (Exception)
                {
                    errorCode = (int)A2lgenEECode.LogFileNotExist;
                    return errorCode;
                }
            }

            a2lGen = new A2LGen();
            a2lGen.SetOutStringBuilder(a2LStringBuilder);
            if (flagErrorLog != 0)
                a2lGen.SetErrorStringBuilder(messageStringBuilder);
            // Any nonzero idLangDescr selects description language 1.
            if (idLangDescr != 0)
                a2lGen.SetLangDescr(1);
            else
                a2lGen.SetLangDescr(0);

            // The result picks one of the three cases below; any other value matches no case and
            // leaves errorCode as set above.
            int a2lGenCode = a2lGen.ImportXMLDevice(deviceFilename);
            switch (a2lGenCode)
            {
                //Open the device database file XML, and it's not wrong (contains all required tags)
                case (int)A2LGen.Code.Success:
                    if (iniData != null)
                        a2lGen.SetParINIFile(iniFilename, iniData);
                    else
                    {
                        // This warning is collected even when flagErrorLog is 0, but it reaches a
                        // file only when logging is on.
                        messageStringBuilder.Append("Missing or wrong or incomplete INI file!!!").Append(Environment.NewLine).Append(Environment.NewLine);
                        if (parsingError != "")
                        {
                            messageStringBuilder.Append("Error encountered while parsing INI file: " + parsingError).Append(Environment.NewLine).Append(Environment.NewLine);
                        }
                    }

                    a2lGen.WriteHeader(labelCanBeAReplacementForReferenceChannel);//Create
                    // Any error counted while writing turns the result into ErrorCheckErrLog,
                    // replacing an earlier INI warning.
                    if (a2lGen.GetErrCount() != 0)
                        errorCode = (int)A2lgenEECode.ErrorCheckErrLog;
                    break;
                //The device database file XML does not exist
                case (int)A2LGen.Code.DeviceFileNotExist:
                    messageStringBuilder.Append("The device database does not exist!!!").Append(Environment.NewLine).Append(Environment.NewLine);
                    errorCode = (int)A2lgenEECode.ErrorCheckErrLog;
                    break;
                //The device database file XML is wrong (a tag is missing) or can't be parsed
                case (int)A2LGen.Code.ParsingError:
                    messageStringBuilder.Append("Unable to parse device database!!!").Append(Environment.NewLine).Append(Environment.NewLine);
                    errorCode = (int)A2lgenEECode.ParsingError;
                    break;
            }

            // Save A2L file
            File.WriteAllText(fileF, a2LStringBuilder.ToString(), Encoding.UTF8);
            // The A2L file above is written even after a failed import, holding whatever A2LGen
            // put into its builder.
            if (flagErrorLog != 0)
            {
                // Save error/warning log file
                File.WriteAllText(errorFilename, messageStringBuilder.ToString(), Encoding.UTF8);
            }

            if (iniFileDataParser != null)
                return errorCode;
            else
                return errorCode;
        }

        /// <summary>
        /// Maps a result code to fixed English text and cuts it to errorStringMaxLen characters,
        /// e.g. a limit of 10 turns the OK text into "A2L has be". The limit must not be negative,
        /// as Substring would then throw.
        /// </summary>
        public void A2lgenGetError(int errorCode, ref string errorString, int errorStringMaxLen)
        {
            string err;
            switch (errorCode)
            {
                case (int)A2lgenEECode.OK:
                    err = "A2L has been successfully created!!!";
                    break;

                case (int)A2lgenEECode.INIFileNotExist:
                    err = "Warning: A2L created, but missing or wrong INI file!!!";
                    break;

                case (int)A2lgenEECode.V0Inversion:
                    err = "Warning: inversion flag unused in this version.";
                    break;

                case (int)A2lgenEECode.EmptyFilename:
                    err = "Error: Empty INI filename or empty device filename!!!";
                    break;

                case (int)A2lgenEECode.INIFileNotExist2:
                    err = "Error: INI file does not exist!!!";
                    break;

                case (int)A2lgenEECode.DevFileNotExist:
                    err = "Error: Device file does not exist!!!";
                    break;

                case (int)A2lgenEECode.A2LFileNotExist:
                    err = "Error while opening A2L file!!!";
                    break;

                case (int)A2lgenEECode.LogFileNotExist:
                    err = "Error while opening Log Error file!!!";
                    break;

                case (int)A2lgenEECode.ParsingError:
                    err = "Error: Wrong XML device file or wrong data in XML device file!!!";
                    break;

                case (int)A2lgenEECode.ErrorCheckErrLog:
                    err = "Check error log file for details!!!";
                    break;

                // Codes without a case, including values outside the enum, get the unknown-code
                // text.
                default:
                    err = "Unknown error code!!!";
                    break;
            }

            if (err.Length > errorStringMaxLen)
                err = err.Substring(0, errorStringMaxLen);

            errorString = err;
        }
    }
#pragma warning restore IDE1006
#pragma warning restore CA1401
}
