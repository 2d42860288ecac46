/*
 * Runs as a helper process that exchanges data with its caller through a named memory-mapped file,
 * "_elfxml_" plus the -m name plus "_". Main reads a length-prefixed UTF-8 XML DataSet from offset
 * 0, takes the ELF file name, symbol name, excluded prefixes and address ranges from it, loads the
 * ELF and runs the DWARF analysis. On success it writes the updated MainData XML back over the
 * same area, then the serialized object list at offset xmlAreaSize. The process exit code carries
 * the analysis result code, 102 for bad arguments or 255 for any exception.
 */
using TALDARIO.ELF;
using TorriRix;
using NetSerializer;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.IO.MemoryMappedFiles;
using System.Reflection.Emit;
using System.Runtime.Serialization;
using System.Text;
using System.Windows.Forms;

namespace DwarfSymbolExport
{
static class ElfExportProgram
{   [STAThread]
    private static void Main()
    {
        // Stays 255 unless a later step sets another code, so early exits and exceptions report
        // failure.
        Environment.ExitCode = 255;
        string[] args = Environment.GetCommandLineArgs();
        // GetCommandLineArgs includes the executable path, so 4 means exactly three user
        // arguments.
        if (args.Length != 4)
        {
            Application.Exit();
            return;
        }

        string mapName = "";
        int mapSize = 0;
        int xmlAreaSize = 0;
        foreach (String arg in args)
        {
            var targ = arg.Trim();
            if (targ.StartsWith("-m"))
            {
                // For example "-mFoo" gives mapName "Foo"; a repeated switch keeps the last value.
                if(targ.Length > 2) mapName = targ.Substring(2, targ.Length - 2);
            }
            else if (targ.StartsWith("-s"))
            {
                if(targ.Length > 2) 
                {
                    try
                    {
                        // A non-numeric value leaves mapSize at 0, which the check below turns
                        // into exit code 102.
                        mapSize = Convert.ToInt32(targ.Substring(2, targ.Length - 2));
                    }
                    catch { }
                }
            }
            else if (targ.StartsWith("-h"))
            {
                if (targ.Length > 2)
                {
                    try
                    {
                        xmlAreaSize = Convert.ToInt32(targ.Substring(2, targ.Length - 2));
                    }
                    catch { }
                }
            }

        }

        if (mapName == "" || mapSize == 0 || xmlAreaSize == 0)
        {
            Environment.ExitCode = 102;
            return;
        }
        try
        {
            byte[] xmlBytes = new byte[0];

            // OpenExisting throws if the caller has not created the map yet; the catch then leaves
            // exit code 255.
            using (MemoryMappedFile mappedFile = MemoryMappedFile.OpenExisting("_elfxml_" + mapName + "_"))
            {
                using (MemoryMappedViewAccessor reader = mappedFile.CreateViewAccessor())
                {

                    // The first 4 bytes hold the XML byte count, and the text follows at offset 4.
                    int length = reader.ReadInt32(0);            
                    xmlBytes = new byte[length];
                    reader.ReadArray(4, xmlBytes, 0, xmlBytes.Length);
                }

            }
            var xmlText = Encoding.GetEncoding(65001).GetString(xmlBytes, 0, xmlBytes.Length);
            TextReader textReader = new StringReader(xmlText);
            DataSet dataSet = new DataSet();
            dataSet.ReadXml(textReader);
            DataTable mainData = dataSet.Tables["MainData"];
            DataRow mainRow = mainData.Rows[0];
            string fileName = (string)mainRow["fileName"];
            string idSymbolName = (string)mainRow["idSymbolName"];
            long idSymbolAddress = 0;
            string idSymbolValue = "";
            string idSymbolInfo = "";
            bool use_incl_ranges = (bool)mainRow["useIncludedAddressRangesList"];
            bool show_progress = (bool)mainRow["showProgress"];
            var excludedPrefixes = new List<string>();
            DataTable prefixTable = dataSet.Tables["ExcludedPrefix"];
            foreach (System.Data.DataRow prefixRow in prefixTable.Rows)
            {
                excludedPrefixes.Add((string)prefixRow["prefix"]);
            }
            var includedRanges = new List<Dwarf_analyzer.AddressRange>();
            DataTable rangeTable = dataSet.Tables["IncludedRange"];
            foreach (System.Data.DataRow rangeRow in rangeTable.Rows)
            {
                Dwarf_analyzer.AddressRange range;
                // The unboxing cast only succeeds if the column is typed UInt32, for example
                // through an inline schema in the input XML; otherwise the exception reaches the
                // catch.
                range.startAddress = (uint)rangeRow["startAddress"];
                range.endAddress = (uint)rangeRow["endAddress"];
                includedRanges.Add(range);
            }

            TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE resultCode = new TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE();

            IELF elf = null;
            // A failed load passes its result code straight out as the exit code.
            resultCode = ELFReader.Load2(fileName, out elf);
            if (resultCode != TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS)
            {
                Environment.ExitCode = (int)resultCode;
                return; 
            }
            var analyzer = new Dwarf_analyzer(fileName, elf, excludedPrefixes, use_incl_ranges, includedRanges);
            // Starts empty; Analyze fills it through the ref parameter.
            ECTSharedEnumAndTypes.ElfObjectType_ECT[] initLst = new ECTSharedEnumAndTypes.ElfObjectType_ECT[0];
            resultCode = analyzer.Analyze(idSymbolName, ref idSymbolAddress, ref idSymbolValue, ref idSymbolInfo, ref initLst, show_progress);
            if (resultCode == TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS)
            { 
                dataSet = new DataSet();
                DataTable mainData2 = new DataTable();
                // A DataTable can belong to only one DataSet, so the table still owned by the
                // input set is copied before being added to the new one.
                mainData2 = mainData.Copy();
                mainData2.Rows[0]["idSymbolAddress"] = idSymbolAddress;
                mainData2.Rows[0]["idSymbolValue"] = idSymbolValue;
                dataSet.Tables.Add(mainData2);
                StringWriter writer = new StringWriter();
                // The inline schema lets the reader restore the column types, not just strings.
                dataSet.WriteXml(writer, System.Data.XmlWriteMode.WriteSchema);
                string outputXml = writer.ToString();
                byte[] outputBytes = Encoding.GetEncoding(65001).GetBytes(outputXml);
                // The 4-byte length prefix also sits inside the XML area, so it is counted
                // along with the data bytes.
                if (outputBytes.Length > xmlAreaSize - 4)
                {
                    resultCode = TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE.ERROR_OFFSET_INFO_sizex;
                }
                else
                {
                    using (MemoryMappedFile mappedFile = MemoryMappedFile.OpenExisting("_elfxml_" + mapName + "_"))
                    {
                        using (MemoryMappedViewAccessor accessor = mappedFile.CreateViewAccessor())
                        {
                            // Overwrites the input XML in place with the same layout: length at 0,
                            // bytes from 4.
                            accessor.Write(0, outputBytes.Length);
                            accessor.WriteArray(4, outputBytes, 0, outputBytes.Length);
                            byte[] initListBytes;
                            SerializeToBytes(out initListBytes, initLst);
                            // The list area runs from xmlAreaSize to mapSize and also needs its
                            // own 4-byte prefix; with mapSize 1000 and xmlAreaSize 400, at most
                            // 596 bytes fit.
                            if (initListBytes.Length > (mapSize - xmlAreaSize - 4))
                            {
                                resultCode = TALDARIO.ELF.Consts.DWARF_ANALYSIS_RESULTCODE.ERROR_INIT_LST_sizex;
                            }
                            else
                            {
                                accessor.Write(xmlAreaSize, initListBytes.Length);
                                accessor.WriteArray(xmlAreaSize + 4, initListBytes, 0, initListBytes.Length);
                            }
                        }
                    }
                }
            }
            Environment.ExitCode = (int)resultCode;

        }
        catch
        { Environment.ExitCode = 255; }
     

        Application.Exit();

    }
    /// <summary>
    /// Writes an object with DataContractSerializer, appending to the file or replacing it.
    /// </summary>
    public static void SerializeToFile<T>(string filename, T objectToSerialize, bool Append = false)
    {
        using (Stream stream = File.Open(filename, Append ? FileMode.Append : FileMode.Create))
        {
            var serializer = new DataContractSerializer(typeof(T));
            serializer.WriteObject(stream, objectToSerialize);
        }
    }
    public static T DeserializeFromFile<T>(string filename)
    {
        // FileMode.Open throws if the file does not exist.
        using (Stream stream = File.Open(filename, FileMode.Open))
        {
            var serializer = new DataContractSerializer(typeof(T));
            return (T)serializer.ReadObject(stream);
        }
    }
    /// <summary>
    /// NetSerializer only handles types registered up front, so the element type and the runtime
    /// type of value are listed before serializing into a memory buffer.
    /// </summary>
    public static void SerializeToBytes<T>(out byte[] ser, T value)
    {
        var knownTypes = new List<Type>();
        knownTypes.Add(typeof(ECTSharedEnumAndTypes.ElfObjectType));
        knownTypes.Add(value.GetType());
        var sr = new NetSerializer.Serializer(knownTypes);
        using (var stream = new MemoryStream())
        {
            sr.Serialize(stream, value);
            ser = stream.ToArray();
        }
    }

}
}
