/*
 * Builds an ASAP2 text description in a shared output builder and logs progress and problems to a
 * separate errors builder. ImportXMLDevice reads a device XML file into a DataSet, checks the
 * required tables one by one, and hands the DataSet to a series of loaders. SetParINIFile takes
 * the INI base folder and the source file names for each section. WriteHeader then writes the
 * banner and the PROJECT/HEADER/MODULE frame and copies the A2ML, MOD_PAR, MOD_COMMON and IF_DATA
 * files with fresh indentation. Along the way it collects calibration memory ranges and COMPU_VTAB
 * names, calls WriteSections, and closes the frame. Both import steps must run before WriteHeader,
 * and the single IndentLevel counter is shared by every text import.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using IniParser.Model;
using System.Data;
using System.Linq;
using System.Xml.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using AddressRanges;
using GroupLoading;
using ChannelsImport;
using CalibrationValuesImport;
using CurveLoading;
using CalibrationMapping;
using SharedAxisLoading;

namespace lib_a2lgen_DN
{
    public partial class A2LGen
    {
        /// <summary>
        /// Set by WriteHeader from the TELLARO schema check: 1 when the recognised schema was
        /// found, otherwise 0.
        /// </summary>
        private int EctVersion = 0;
        /// <summary>
        /// Filled by ReadMemorySegments with one range for each CALIBRATION_VARIABLES memory
        /// segment, and read by ContainsCalibrationRange.
        /// </summary>
        private readonly List<AddressRange> CalibrationRanges = new List<AddressRange>();
        /// <summary>
        /// Names of the COMPU_VTAB blocks found by ReadCompuVtabNames. If the list is not empty,
        /// WriteHeader appends the text-table file.
        /// </summary>
        private readonly List<string> compuTabNames = new List<string>();
        private SpecialIfDataFlagsStruct specialIfDataFlags;
        private CalibrationScalingList scalingList;
        private GroupLoader CalibrationGroups;
        private ChannelsReader measurements;
        private CalibrationValuesReader characteristics;
        private CalibrationCurveLoader CalibrationCurves;
        private CalibrationMapLoader CalibrationMaps;
        private SharedAxisLoader CalibrationSharedAxes;
        /// <summary>
        /// Both builders can be swapped for the caller's own through SetOutStringBuilder and
        /// SetErrorStringBuilder. Do this before importing so that every message lands in the
        /// caller's builders.
        /// </summary>
        private StringBuilder output = new StringBuilder();
        private StringBuilder errors = new StringBuilder();
        private int LanguageCode = 0;
        private string DeviceFilename = "";
        private readonly DataSet DeviceData = new DataSet();
        private string BasePath = "";
        private IniData IniConfig = null;
        /// <summary>
        /// Counts only the problems that are explicitly counted: INI problems, text-file failures
        /// and the missing shared-axes table. The other missing tables return -1 without counting.
        /// </summary>
        private int errorCount = 0;
        private string ModParSource = "";
        private string ModCommonSource = "";
        private string IfDataSource = "";
        private string A2mlSource = "";
        private string File_compu_vtab_txt;
        /// <summary>
        /// Current tab depth used by Indent. It never goes below zero and carries over from one
        /// imported file to the next.
        /// </summary>
        private int IndentLevel = 0;
        private ElfDataRecord ElfData;
        private ChannelHolder ProjectInfo;

        public A2LGen()
        {
        }

        /// <summary>
        /// Replaces the output target. Anything already written to the previous builder stays
        /// there.
        /// </summary>
        public void SetOutStringBuilder(StringBuilder _a2lsb)
        {
            output = _a2lsb;
        }
        public void SetErrorStringBuilder(StringBuilder _errorsb)
        {
            errors = _errorsb;
        }
        /// <summary>
        /// Stored and passed to every loader that ImportXMLDevice creates, so set it before that
        /// call.
        /// </summary>
        public void SetLangDescr(int _languageCode)
        {
            LanguageCode = _languageCode;
        }
        /// <summary>
        /// Returns 0 on success, 1 if the file does not exist, 2 if the DataSet cannot read it, and
        /// -1 at the first missing required table. Tables are checked in a fixed order, and each
        /// loader is built right after its table is confirmed. On a -1 return, the loaders built
        /// before the failing check stay assigned and the later ones do not.
        /// </summary>
        public int ImportXMLDevice(string _deviceFilename)
        {
            int retValue = 0;
            DeviceFilename = _deviceFilename;
            if (File.Exists(DeviceFilename))
            {
                try
                {
                    DeviceData.ReadXml(DeviceFilename);
                }
                catch
                {
                    retValue = 2;
                }
            }
            else
            {
                retValue = 1;
            }

            if (retValue == 0)
            {
                
                // The TabCan and ELFData checks each come before their loader, because
                // LoadProjectInfo and LoadElfData index those tables directly.
                if (DeviceData.Tables.Contains("TabCan") == false)
                {
                    errors.Append("Missing table : TabCan").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    return -1;
                }
                LoadProjectInfo();
                if (DeviceData.Tables.Contains("ELFData") == false)
                {
                    errors.Append("Missing table : ELFData").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    return -1;
                }
                LoadElfData();
                if (DeviceData.Tables.Contains("CalibrationScalings") == false)
                {
                    errors.Append("Missing table : CalibrationScalings").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    return -1;
                }

                // The same flag is reused as the out argument for every loader, and none of the
                // results is checked here.
                bool _isOk;
                scalingList = new CalibrationScalingList(DeviceData, errors, out _isOk);

                // Either table name satisfies this check. The error is reported only when both
                // Groups and CalibrationGroups are absent.
                if (DeviceData.Tables.Contains("Groups") == false)
                {
                    if (DeviceData.Tables.Contains("CalibrationGroups") == false)
                    {
                        errors.Append("Missing table : CalibrationGroups").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                        return -1;
                    }
                }

                CalibrationGroups = new GroupLoader(DeviceData, LanguageCode, errors, out _isOk);


                if (DeviceData.Tables.Contains("Channels") == false)
                {
                    errors.Append("Missing table : Channels").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    return -1;
                }
                measurements = new ChannelsReader(DeviceData, LanguageCode, errors, out _isOk);
                if (DeviceData.Tables.Contains("CalibrationValues") == false)
                {
                    errors.Append("Missing table : CalibrationValues").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    return -1;
                }
                characteristics = new CalibrationValuesReader(DeviceData, LanguageCode, errors, out _isOk);
                if (DeviceData.Tables.Contains("CalibrationCurves") == false)
                {
                    errors.Append("Missing table : CalibrationCurves").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    return -1;
                }
                CalibrationCurves = new CalibrationCurveLoader(DeviceData, LanguageCode, errors, out _isOk);
                if (DeviceData.Tables.Contains("CalibrationMaps") == false)
                {
                    errors.Append("Missing table : CalibrationMaps").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    return -1;
                }
                CalibrationMaps = new CalibrationMapLoader(DeviceData, LanguageCode, errors, out _isOk);
                // Although its message says "warning", this table still stops the import with -1,
                // and it is the only missing table that also raises errorCount.
                if (DeviceData.Tables.Contains("CalibrationSharedAxes") == false)
                {
                    errors.Append("Missing table : CalibrationSharedAxes (warning)").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    errorCount++;
                    return -1;
                }
                CalibrationSharedAxes = new SharedAxisLoader(DeviceData, LanguageCode, errors, out _isOk);
            }
            return retValue;
        }

        /// <summary>
        /// Only the first row is used. ELFName becomes ElfData.Value, which WriteHeader uses as the
        /// MODULE name. ELFIDStringValue becomes ElfData.Key, which is used as the HEADER VERSION
        /// and the MODULE description. An empty table leaves both untouched.
        /// </summary>
        private void LoadElfData()
        {
            if (DeviceData.Tables["ELFData"].Rows.Count>0)
            {
                DataRow currentRow = DeviceData.Tables["ELFData"].Rows[0];
                foreach (DataColumn col in DeviceData.Tables["ELFData"].Columns)
                {
                    if (col.ColumnName == "ELFName")
                    {
                        ElfData.Value = (string)currentRow[col];
                    }
                    else if (col.ColumnName == "ELFIDStringValue")
                    {
                        ElfData.Key = (string)currentRow[col];
                    }
                }
            }
        }
        /// <summary>
        /// Takes the Descrizione column of the first TabCan row as the text written after the
        /// PROJECT name in WriteHeader. Other columns are ignored.
        /// </summary>
        private void LoadProjectInfo()
        {
            if (DeviceData.Tables["TabCan"].Rows.Count > 0)
            {
                DataRow currentRow = DeviceData.Tables["TabCan"].Rows[0];
                foreach (DataColumn col in DeviceData.Tables["TabCan"].Columns)
                {
                    if (col.ColumnName == "Descrizione")
                    {
                        ProjectInfo.ChannelName = (string)currentRow[col];
                    }
                }
            }
        }

        /// <summary>
        /// Every SOURCE value may list several files separated by ';'. Those names are later
        /// resolved against the INI file's folder kept in BasePath.
        /// </summary>
        public void SetParINIFile(string inifilename, IniData _inidata)
        {
            BasePath = Path.GetDirectoryName(inifilename);

            IniConfig = _inidata;

            if (IniConfig["MOD_PAR"].ContainsKey("SOURCE"))
            {
                ModParSource = IniConfig["MOD_PAR"]["SOURCE"] ;
            }
            else
            {
                errors.Append("Missing SOURCE key in MOD_PAR section in INI file!!!").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                errorCount++;
            }

            if (IniConfig["MOD_COMMON"].ContainsKey("SOURCE"))
            {
                ModCommonSource = IniConfig["MOD_COMMON"]["SOURCE"];
            }
            else
            {
                errors.Append("Missing SOURCE key in MOD_COMMON section in INI file!!!").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                errorCount++;
            }

            // IF_DATA has priority. ASAP1B_CCP is consulted only when IF_DATA has no entries.
            if (IniConfig["IF_DATA"].Count > 0)
            {
                if (IniConfig["IF_DATA"].ContainsKey("SOURCE"))
                {
                    IfDataSource = IniConfig["IF_DATA"]["SOURCE"];
                }
            }
            else if (IniConfig["ASAP1B_CCP"].Count > 0)
            {
                if (IniConfig["ASAP1B_CCP"].ContainsKey("SOURCE"))
                {
                    IfDataSource = IniConfig["ASAP1B_CCP"]["SOURCE"];
                }
            }
            else
            {
                errors.Append("Missing ASAP1B_CCP (old INI file) or IF_DATA(new INI file) section in the ini file!!!").Append(StaticClass.NewLine);
                errorCount++;
            }
           
            // This also fires when a section exists but has no SOURCE key. A file with neither
            // section therefore raises errorCount by two.
            if (IfDataSource == "")
            {
                errors.Append("Missing SOURCE key in ASAP1B_CCP section or ASAP1B_CCP section in INI file!!!").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                errorCount++;
            }

            if (IniConfig["A2ML"].Count > 0)
            {
                if (IniConfig["A2ML"].ContainsKey("SOURCE"))
                {
                    A2mlSource = IniConfig["A2ML"]["SOURCE"];
                }
            }
            else
            {
                errors.Append("Missing A2ML section in the ini file!!!").Append(StaticClass.NewLine);
                errorCount++;
            }

            // COMPU_VTAB is optional and logs nothing when absent. The file name then stays null,
            // and ReadCompuVtabNames returns false without reading anything.
            if (IniConfig["COMPU_VTAB"].ContainsKey("SOURCE"))
            {
                File_compu_vtab_txt = IniConfig["COMPU_VTAB"]["SOURCE"] ;
            }
        }

        public int GetErrCount()
        {
            return errorCount;
        }

        /// <summary>
        /// Moves IndentLevel by tabdadd, clamps it at zero, and returns that many tab characters.
        /// Indent(0) just reads the current depth. For example, at level 1, Indent(-3) sets the
        /// level to 0 and returns "".
        /// </summary>
        string Indent(int tabdadd)
        {
            string strToRet = "";
            if (tabdadd != 0)
            {
                if (IndentLevel + tabdadd >= 0)
                {
                    IndentLevel += tabdadd;
                }
                else
                {
                    IndentLevel = 0;
                }
            }

            for (int i = 0; i < IndentLevel; i++)
            {
                strToRet += "\t";
            }
            return strToRet;
        }


        /// <summary>
        /// Starts from the fixed base 0x0087, puts size - 1 into bits 3 to 5, and sets bit 6 when
        /// signed. For example, size 4 and signed gives 0x87 | (3 &lt;&lt; 3) = 0x9F, then | 0x40 =
        /// 0xDF, returned as "0xDF".
        /// </summary>
        public string HexCode(int size, bool signedFlag)
        {
            int flag = 0x0087;
            flag |= (size - 1) << 3;
            if (signedFlag) flag |= 64;
            String formattedFlag = "0x" + flag.ToString("X");
            return formattedFlag;
        }

        /// <summary>
        /// Looks at each ';'-separated name that exists under basepath. It sets a flag when the
        /// name contains CANAPE_EXT.aml, ASAP1B_CCP.aml or TELLARO.aml, ignoring case. Only the
        /// TELLARO file is opened, so that its content can be validated.
        /// </summary>
        public void CheckForCanapeAndAsapAndTELLARO(string basepath, string filenames, out bool foundCANAPE_EXT, out bool foundASAP1B_CCP,out bool foundTELLARO, out int foundTELLARO_Version)
        {
            foundCANAPE_EXT = false;
            foundASAP1B_CCP = false;
            foundTELLARO = false;
            foundTELLARO_Version = 0;
            foreach (string filename in filenames.Split(new char[] { ';' }).ToList())
            {
                string filetoread = Path.Combine(basepath, filename);
                if (File.Exists(filetoread))
                {
                    if (filename.IndexOf("CANAPE_EXT.aml", StringComparison.OrdinalIgnoreCase) >= 0)
                        foundCANAPE_EXT = true;
                    if (filename.IndexOf("ASAP1B_CCP.aml", StringComparison.OrdinalIgnoreCase) >= 0)
                        foundASAP1B_CCP = true;
                    if (filename.IndexOf("TELLARO.aml", StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        foundTELLARO = true;
                        string textfile = File.ReadAllText(filetoread);
                        foundTELLARO_Version = ValidateTellaRoSchema(textfile);
                        if (foundTELLARO_Version == 0)
                        {
                            foundTELLARO = false;
                        }
                    }
                    // Stops early only when all three markers are found. If TELLARO is found but
                    // fails the schema check, the scan goes on through the whole list.
                    if (foundCANAPE_EXT && foundASAP1B_CCP && foundTELLARO)
                        break;
                }
            }
        }

        private int ValidateTellaRoSchema(string tellaroTextFile)
        {
            Regex blockComments = new Regex(@"/\*((?!\*/).)*\*/", RegexOptions.Singleline);
            string textToCheck = blockComments.Replace(tellaroTextFile, "").Replace("\t", "").Replace(" ", "").Replace(Environment.NewLine, "").Replace("\r", "").Replace("\n", "");
            string elveno_AmlText = "\"TELLARO\"struct{int;enum{\"MEASUREMENT_VALUE\"=0,\"MEASUREMENT_ASCII\"=1,\"MEASUREMENT_TUNER\"=2,\"CHARACTERISTIC_VALUE\"=10,\"CHARACTERISTIC_ASCII\"=11,\"CHARACTERISTIC_CALIBRATION_NAME\"=12,\"CHARACTERISTIC_CALIBRATION_CHECKSUM\"=13,\"CHARACTERISTIC_ARRAY\"=14,\"GROUP\"=100};char[256];taggedstruct{\"ECT_STRUCTURE\"struct{int;int;int;int;};};taggedstruct{\"ECT_FORMAT\"struct{char[256];char[256];char[256];};};taggedstruct{\"ECT_DISPLAY_IDENTIFIER\"struct{char[256];char[256];};};taggedstruct{\"ECT_DESCRIPTION\"struct{char[256];char[256];};};taggedstruct{\"ECT_EXPORT\"struct{int;int;};};taggedstruct{\"ECT_SCALING\"struct{char[256];char[256];char[256];};};taggedstruct{\"ECT_FORMULA\"struct{char[256];char[256];char[256];};};taggedstruct{\"ECT_NOTES\"struct{char[256];};};taggedstruct{\"ECT_UNIT\"struct{char[256];};};taggedstruct{\"ECT_REPRESENTATION\"struct{enum{\"UNSIGNED_INT_TO_DECIMAL\"=0,\"SIGNED_INT_TO_DECIMAL\"=1,\"TEXT\"=2,\"HEXADECIMAL_WITHOUT_BYTE_ORDER\"=3,\"HEXADECIMAL_WITH_BYTE_ORDER\"=4,\"BINARY\"=5};};};taggedstruct{\"ECT_DISPLAY\"struct{double;double;};};taggedstruct{\"ECT_TUNING\"struct{enum{\"DISABLED\"=0,\"SIGNED_SUM\"=1,\"SIGNED_PERCENTAGE_SUM\"=2,\"ASSIGNMENT\"=3};double;int;};};taggedstruct{\"ECT_ASAP\"struct{enum{\"VARIABLE_ADDRESS\"=0,\"DESCRIPTOR_ADDRESS\"=1};char[256];};};taggedstruct{\"ECT_CALIBRATION_CHECKSUM\"struct{enum{\"CHECKSUM_ELVENO_STANDARD\"=0,\"CHECKSUM_16_M1\"=1,\"CHECKSUM_16_CCITT_1021\"=2};};};taggedstruct{\"ECT_ARRAY\"struct{enum{\"STANDARD_ARRAY\"=0,\"EQUISPACED_ARRAY\"=1};enum{\"LINEAR\"=0,\"THRESHOLD\"=1};char[256];char[256];char[256];char[256];char[256];char[256];char[256];};};taggedstruct{\"ECT_ARRAY_EXTRA_PARAMETERS\"struct{char[256];double;double;char[256];double;double;};};taggedstruct{\"ECT_LOGGER\"struct{int;int;int;};};taggedstruct{\"ECT_GROUP_VISIBILITY\"struct{int;};};};";
            // Only one schema is recognised, so the version returned is 1 or 0. 0 makes the caller
            // treat TELLARO as not found.
            if (textToCheck == elveno_AmlText)
                return 1;
            return 0;
        }

        /// <summary>
        /// Copies each listed file line by line into output, trimmed and re-indented. An empty line
        /// stays empty. If a file cannot be read, the method returns false at once, and text
        /// already appended from earlier files stays in output.
        /// </summary>
        public bool ImportTxtFile(string basepath, string filename)
        {
            // The starting depth is whatever IndentLevel holds now, so WriteHeader's Indent(2)
            // places copied text two tabs in.
            string localTab = Indent(0);
            if (string.IsNullOrEmpty(filename))
            {
                errors.Append("Empty filename!!!").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                errorCount++;
                return false;
            }
            foreach (string filename1 in filename.Split(new char[] { ';' }).ToList())
            {
                string[] txtfile = new string[] { };
                try
                {
                    txtfile = File.ReadAllLines(Path.Combine(basepath, filename1));
                }
                catch
                {
                    errors.Append("Error while opening file : ").Append(filename1).Append(StaticClass.NewLine).Append(StaticClass.NewLine);
                    errorCount++;
                    return false;
                }

                foreach (string line in txtfile)
                {
                    string newline = line.Trim();

                    if (string.IsNullOrEmpty(newline))
                    {
                        output.Append(StaticClass.NewLine);
                    }
                    else
                    {
                        // Opening lines are written at the current depth and then deepen it.
                        // Closing lines first reduce the depth and then are written. For example,
                        // at level 2, "/begin X" goes out with two tabs and the level becomes 3.
                        // The matching "/end X" returns to 2 and also gets two tabs. A line with
                        // both an opener and a closer gets no change.
                        if (((newline.StartsWith("/begin")) || newline.Contains("{")) && (!newline.Contains("/end")) && !newline.Contains("}"))
                        {
                            output.Append(localTab).Append(newline).Append(StaticClass.NewLine);
                            localTab = Indent(1);
                        }
                        else if ((newline.StartsWith("/end")) || (newline.Contains("}") && !newline.Contains("{")))
                        {
                            localTab = Indent(-1);
                            output.Append(localTab).Append(newline).Append(StaticClass.NewLine);
                        }
                        else
                        {
                            output.Append(localTab).Append(newline).Append(StaticClass.NewLine);
                        }

                    }
                }
            }
            // On success, this completes the "Import ... file : " label that WriteHeader wrote
            // just before the call.
            errors.Append("Import ok!!!").Append(StaticClass.NewLine).Append(StaticClass.NewLine);
            return true;
        }

        /// <summary>
        /// Returns true as soon as any stored range accepts the address and size under
        /// AddressRange.Contains. It returns false when the list is empty, which is the case until
        /// ReadMemorySegments has run in WriteHeader.
        /// </summary>
        private bool ContainsCalibrationRange(uint addrr, uint size)
        {
            foreach (AddressRange ranger in CalibrationRanges)
            {
                if (ranger.Contains(addrr, size))
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Collects COMPU_VTAB names without writing output. Failures are silent: the method
        /// returns false and logs nothing.
        /// </summary>
        private bool ReadCompuVtabNames(string basepath, string filename)
        {
            if (string.IsNullOrEmpty(filename))
            {
                return false;
            }
            foreach (string filename1 in filename.Split(new char[] { ';' }).ToList())
            {
                string[] txtfile = new string[] { };
                try
                {
                    txtfile = File.ReadAllLines(Path.Combine(basepath, filename1));
                }
                catch
                {
                    return false;
                }
                bool analizeCompuVtab = false;
                string tempLine = "";
                foreach (string line in txtfile)
                {
                    string newline = line.Trim();

                    if (!string.IsNullOrEmpty(newline))
                    {
                        // Text after the COMPU_VTAB keyword on the opening line starts the buffer.
                        // Inner lines are then appended with a space between them until a closing
                        // line that also contains COMPU_VTAB. A block opened and closed on one
                        // line matches neither branch, so it yields no name.
                        if (((newline.StartsWith("/begin")) || newline.Contains("{")) && (!newline.Contains("/end")) && !newline.Contains("}") && newline.Contains("COMPU_VTAB"))
                        {
                            analizeCompuVtab = true;
                            string[] trailcoma = newline.Split(new string[] { "COMPU_VTAB" }, StringSplitOptions.None);
                            if (trailcoma.Length > 1)
                            {
                                tempLine = trailcoma[1];
                            }
                            else
                            {
                                tempLine = "";
                            }
                        }
                        else if (((newline.StartsWith("/end")) || (newline.Contains("}") && !newline.Contains("{"))) && newline.Contains("COMPU_VTAB"))
                        {
                            // Only the text before "/end" is kept. For a plain "/end COMPU_VTAB"
                            // line that part is empty.
                            string[] trailcoma = newline.Split(new string[] { "/end" }, StringSplitOptions.None);
                            if (trailcoma.Length > 1)
                            {
                                tempLine = tempLine+ " "+ trailcoma[0];
                            }

                            string[] lineSplitted = SplitTokens(tempLine);
                            // The first token is taken as the name, but only if the block had at
                            // least two tokens. For example, "/begin COMPU_VTAB CM_Gear \"text\"
                            // TAB_VERB 3 ..." yields CM_Gear.
                            if (lineSplitted.Length > 1)
                            {
                                compuTabNames.Add(lineSplitted[0]);
                            }
                            analizeCompuVtab = false;
                        }
                        else
                        {
                            if(analizeCompuVtab)
                                tempLine = tempLine + " " + newline;
                        }

                    }
                }
            }
            return true;
        }



        /// <summary>
        /// Uses the same block-gathering scheme as ReadCompuVtabNames, here for MEMORY_SEGMENT
        /// blocks. It reads the third token as the segment class and the sixth and seventh as
        /// address and size. Read failures return false silently.
        /// </summary>
        private bool ReadMemorySegments(string basepath, string filename)
        {
            if (string.IsNullOrEmpty(filename))
            {
                return false;
            }
            foreach (string filename1 in filename.Split(new char[] { ';' }).ToList())
            {
                string[] txtfile = new string[] { };
                try
                {
                    txtfile = File.ReadAllLines(Path.Combine(basepath, filename1));
                }
                catch
                {
                    return false;
                }
                bool analizeMemorySegment = false;
                string tempLine = "";
                foreach (string line in txtfile)
                {
                    string newline = line.Trim();

                    if (!string.IsNullOrEmpty(newline))
                    {
                        if (((newline.StartsWith("/begin")) || newline.Contains("{")) && (!newline.Contains("/end")) && !newline.Contains("}") && newline.Contains("MEMORY_SEGMENT"))
                        {
                            analizeMemorySegment = true;
                            string[] trailcoma = newline.Split(new string[] { "MEMORY_SEGMENT" }, StringSplitOptions.None);
                            if (trailcoma.Length > 1)
                            {
                                tempLine = trailcoma[1];
                            }
                            else
                            {
                                tempLine = "";
                            }
                        }
                        else if (((newline.StartsWith("/end")) || (newline.Contains("}") && !newline.Contains("{"))) && newline.Contains("MEMORY_SEGMENT"))
                        {
                            string[] trailcoma = newline.Split(new string[] { "/end" }, StringSplitOptions.None);
                            if (trailcoma.Length > 1)
                            {
                                tempLine =  tempLine + trailcoma[0] + " ";
                            }

                            string[] lineSplitted = SplitTokens(tempLine);
                            if (lineSplitted.Length >= 3)
                            {
                                // Only segments of this class become calibration ranges. Every
                                // other memory segment is read and then dropped.
                                if (lineSplitted[2] == "CALIBRATION_VARIABLES")
                                {
                                    uint RngOutAddr = 0;
                                    uint RngOutAddrSize = 0;

                                    // This check guarantees the 7 tokens read below. Convert also
                                    // throws on text that is not numeric or does not fit in 32
                                    // bits.
                                    if (lineSplitted.Length >= 7)
                                    {

                                        // A "0x" prefix selects base 16, and Convert accepts the
                                        // prefix itself. For example, tokens [Cal, "",
                                        // CALIBRATION_VARIABLES, FLASH, INTERN, 0x80000, 0x4000,
                                        // ...] give a range at 0x80000 of size 0x4000. Without the
                                        // prefix, the text is parsed as decimal.
                                        if (lineSplitted[5].Trim().ToLower().StartsWith("0x"))
                                        {
                                            RngOutAddr = System.Convert.ToUInt32(lineSplitted[5], 16);

                                        }
                                        else
                                        {
                                            RngOutAddr = System.Convert.ToUInt32(lineSplitted[5]);
                                        }

                                        if (lineSplitted[6].Trim().ToLower().StartsWith("0x"))
                                        {
                                            RngOutAddrSize = System.Convert.ToUInt32(lineSplitted[6], 16);

                                        }
                                        else
                                        {
                                            RngOutAddrSize = System.Convert.ToUInt32(lineSplitted[6]);
                                        }

                                        AddressRange rng = new AddressRange(RngOutAddr, RngOutAddrSize);
                                        CalibrationRanges.Add(rng);
                                    }
                                }
                            }
                            analizeMemorySegment = false;
                        }
                        else
                        {
                            if(analizeMemorySegment)
                                tempLine = tempLine + newline + " ";
                        }

                    }
                }
            }
            return true;
        }


        private static string StripComments(string line)
        {
            string pattern = @"(@(?:""[^""]*"")+|""(?:[^""\n\\]+|\\.)*""|'(?:[^'\n\\]+|\\.)*')|//.*|/\*(?s:.*?)\*/";
            return Regex.Replace(line, pattern, "$1");
        }
        /// <summary>
        /// Splits on spaces that are outside double or single quotes and keeps the quote marks in
        /// the tokens. For example, Cal "my seg" 0x10 gives [Cal, "my seg", 0x10]. Comments are
        /// stripped and tabs become spaces first. Input that is empty or only whitespace yields an
        /// empty array.
        /// </summary>
        private string[] SplitTokens(string x)
        {
            x = StripComments(x);
            x = x.Replace('\t', ' ');
            List<string> oList = new List<string>();
            if (string.IsNullOrWhiteSpace(x))
            {
                return oList.ToArray();
            }
            int index = 0;
            string xloop = "";
            bool inQuote = false;
            bool inQuote1 = false;
            while (index < x.Length)
            {
                if (x[index] == ' ' && !inQuote && !inQuote1)
                {
                    if (!string.IsNullOrWhiteSpace(xloop.Trim()))
                    {
                        oList.Add(xloop.Trim());
                    }
                    xloop = "";
                }
                if (x[index] == '"')
                {
                    inQuote = !inQuote;
                }
                if (x[index] == '\'')
                {
                    inQuote1 = !inQuote1;
                }
                // The separating space is added to the new token too, which is why every token is
                // trimmed before it is stored.
                xloop = xloop + x[index];
                index++;
            }
            if (!string.IsNullOrWhiteSpace(xloop.Trim()))
            {
                oList.Add(xloop.Trim());
            }
            return oList.ToArray();
        }


        /// <summary>
        /// Writes the whole file frame in a fixed order, so the text appears exactly in the order
        /// below. The memory ranges and COMPU_VTAB names are gathered before WriteSections is
        /// called. The text tables are appended only after it.
        /// </summary>
        internal void WriteHeader(bool labelCanReplaceReferenceChannel)
        {
            FileVersionInfo fvi = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);

            int totalCharacters = 80;
            string s1 = $"/* ASAP2 file created with {fvi.FileDescription} V. {fvi.FileVersion}".PadRight(totalCharacters - 2) + "*/";
            string copyr = fvi.LegalCopyright.Replace("©", "(C)");
            string s2 = $"/* {copyr}".PadRight(totalCharacters - 2) + "*/";
            string s3 = $"/* {"www.toolmaker.example"}".PadRight(totalCharacters - 2) + "*/";

            output.Append("/*" + new string('-', totalCharacters - 4) + "*/").Append(StaticClass.NewLine);
            output.Append(s1).Append(StaticClass.NewLine);
            string lastL = " Date : " + DateTime.Now.ToString("yyyy.MM.dd  -  HH:mm:ss");
            output.Append("/*").Append(lastL).Append(new string(' ', totalCharacters - lastL.Length - 4)).Append("*/").Append(StaticClass.NewLine);
            output.Append(s2).Append(StaticClass.NewLine);
            output.Append(s3).Append(StaticClass.NewLine);
            output.Append("/*" + new string('-', totalCharacters - 4) + "*/").Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine);

            output.Append("ASAP2_VERSION 1 60").Append(StaticClass.NewLine);
            string projectName;
            // The XML root element's name is preferred. If loading fails, the file name is used up
            // to its first dot, so "Dev.v2.xml" becomes "Dev".
            try
            {
                projectName = XDocument.Load(DeviceFilename).Root.Name.ToString();
            }
            catch
            {
                projectName = Path.GetFileNameWithoutExtension(DeviceFilename);
                string[] split = projectName.Split(new char[] { '.' });
                if (split.Length > 1)
                {
                    projectName = split[0];
                }
            }

            output.Append("/begin PROJECT ").Append(projectName).Append(" \"").Append(ProjectInfo.ChannelName).Append("\"").Append(StaticClass.NewLine);
            output.Append("\t").Append("/begin HEADER ").Append("\"").Append("\"").Append(StaticClass.NewLine);
            output.Append("\t").Append("\t").Append("VERSION \"").Append(ElfData.Key).Append("\"").Append(StaticClass.NewLine);
            output.Append("\t").Append("/end HEADER").Append(StaticClass.NewLine);
            output.Append("\t").Append("/begin MODULE ").Append(ElfData.Value).Append(" \"").Append(ElfData.Key).Append("\"").Append(StaticClass.NewLine);
            output.Append(StaticClass.NewLine);

            // Two levels match the PROJECT and MODULE blocks opened above. Indent(-2) at the end
            // undoes this.
            Indent(2);


            errors.Append("Import A2ML file : ");
            // The A2ML check runs before the copy, so EctVersion is already known. The copy itself
            // does not depend on the result.
            CheckForCanapeAndAsapAndTELLARO(BasePath, A2mlSource, out specialIfDataFlags.hasCANAPE, out specialIfDataFlags.hasASAP1B, out specialIfDataFlags.hasTELLARO, out specialIfDataFlags.foundTELLARO_Version);
            EctVersion = specialIfDataFlags.foundTELLARO_Version;
            ImportTxtFile(BasePath, A2mlSource);
            output.Append(StaticClass.NewLine);


            errors.Append("Import MOD_PAR file : ");
            ImportTxtFile(BasePath, ModParSource);
            output.Append(StaticClass.NewLine);
            // MOD_PAR is read a second time, this time only to collect the CALIBRATION_VARIABLES
            // ranges.
            ReadMemorySegments(BasePath, ModParSource);


            errors.Append("Import MOD_COMMON file : ");
            ImportTxtFile(BasePath, ModCommonSource);
            output.Append(StaticClass.NewLine);

            errors.Append("Import IF_DATA file : ");
            ImportTxtFile(BasePath, IfDataSource);
            output.Append(StaticClass.NewLine);

            ReadCompuVtabNames(BasePath, File_compu_vtab_txt);

            WriteSections(labelCanReplaceReferenceChannel);


            // The COMPU_VTAB file is copied only if at least one name was parsed from it. The same
            // file is therefore read twice: once for names and once for output.
            if (compuTabNames.Count > 0)
            {
                errors.Append("Import COMPU_VTAB file : ");
                output.Append("/* Start Text Tables */");
                output.Append(StaticClass.NewLine);
                output.Append(StaticClass.NewLine);
                ImportTxtFile(BasePath, File_compu_vtab_txt);
                output.Append(StaticClass.NewLine);
                output.Append("/* End Text Tables */");
                output.Append(StaticClass.NewLine);
                output.Append(StaticClass.NewLine);
            }

            Indent(-2);

            output.Append("\t").Append("/end MODULE ").Append(StaticClass.NewLine);
            output.Append("/end PROJECT").Append(StaticClass.NewLine);
        }

    }
}
