/*
 * Builds small C programs with gcc into ELF files, loads them with the ELF reader and checks the
 * DWARF analyzer's variable list and addresses against the file's own symbol table. Each build
 * goes to a new random temp folder. The last test checks that a plain text file is refused.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using TALDARIO.ELF;
using TALDARIO.ELF.Sections;
using TorriRix;
using Xunit;

public class ElfTests
{
    /// <summary>
    /// Builds data/ecu.c (or another source there) with gcc (DWARF 3, as ECU tool chains write it) into a temp folder.
    /// </summary>
    internal static string CompileEcu(string source = "ecu.c", int dwarfVersion = 3)
    {
        var dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(dir);
        var elf = Path.Combine(dir, "ecu.elf");
        var src = Path.Combine(Path.GetDirectoryName(typeof(ElfTests).Assembly.Location), "data", source);
        // -O0 keeps every variable in the output and -no-pie links at fixed addresses, so symbol
        // values can be compared directly with the analyzer's addresses. gcc's exit code is never
        // read; a failed build is caught by the file check below.
        using (var p = Process.Start(new ProcessStartInfo("gcc", $"-g -gdwarf-{dwarfVersion} -O0 -no-pie -o \"{elf}\" \"{src}\"") { UseShellExecute = false }))
            p.WaitForExit();
        Assert.True(File.Exists(elf), "gcc did not build the test ELF");
        return elf;
    }

    [Fact]
    public void Dwarf_Analysis_Lists_Variables_With_Their_Addresses()
    {
        var file = CompileEcu();
        Assert.Equal(Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS, ELFReader.Load2(file, out IELF elf));
        // Only object symbols are kept. A name that occurs more than once keeps its first entry,
        // and values are cut to 32 bits to match how addresses are compared below.
        var symbols = ((ISymbolTable)elf.GetSection(".symtab")).Entries.Where(s => s.Type == SymbolType.Object)
            .GroupBy(s => s.Name).ToDictionary(g => g.Key, g => (uint)g.First().Value);

        long idAddress = 0;
        string idValue = null, error = null;
        ECTSharedEnumAndTypes.ElfObjectType_ECT[] items = null;
        var analyzer = new Dwarf_analyzer(file, elf, new List<string>(), false, null);
        // Asking for the first element of the ID array gives back the array's address, its text
        // and the full variable list in one call.
        Assert.Equal(Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS, analyzer.Analyze("ecu_id[0]", ref idAddress, ref idValue, ref error, ref items, false));

        // the ID symbol's address and its string
        Assert.Equal(symbols["ecu_id"], (uint)idAddress);
        Assert.Equal("ECU-1.0", idValue);

        var byName = items.ToDictionary(i => i.DaDll.Name, i => i.DaDll);
        // struct members (the bit fields are not listed), arrays expanded, statics named by unit and function
        Assert.Equal(new[] { "engine.rpm", "engine.temp", "table[0]", "table[1]", "table[2]" }, byName.Keys.Take(5));
        Assert.Equal(symbols["engine"], byName["engine.rpm"].Address);
        // temp sits 2 bytes past the struct's start, after rpm. Table elements are 2 bytes each
        // (byteSize 2), so table[2] lies 2 × 2 = 4 bytes past table.
        Assert.Equal(symbols["engine"] + 2, byName["engine.temp"].Address);
        Assert.Equal(symbols["table"] + 4, byName["table[2]"].Address);
        Assert.Equal(2u, byName["table[2]"].byteSize);
        Assert.Equal(8, byName.Keys.Count(n => n.StartsWith("ecu_id[")));
        // A file-level static is listed under a unit prefix with flagStatic 1; a function-level
        // static also carries its function name.
        Assert.Equal(symbols["gain"], byName["STATIC_ecu_c.gain"].Address);
        Assert.Equal(1, byName["STATIC_ecu_c.gain"].flagStatic);
        Assert.Equal("main", byName["STATIC_ecu_c.main.counter"].functionName);
        Assert.DoesNotContain(byName.Keys, n => n.Contains("flags") || n.Contains("mode"));
    }

    [Fact]
    public void Dwarf_4_Unit_Line_Table_Offset_Takes_Four_Bytes_On_A_64_Bit_Target()
    {
        // DWARF 4 gives the unit its line table as a DW_FORM_sec_offset (4 bytes, the address size is 8);
        // the variable right after the unit's attributes is found only when they are skipped exactly.
        var file = CompileEcu("speed.c", 4);
        Assert.Equal(Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS, ELFReader.Load2(file, out IELF elf));
        var speed = ((ISymbolTable)elf.GetSection(".symtab")).Entries.First(s => s.Name == "speed");
        long address = 0;
        string value = null, error = null;
        ECTSharedEnumAndTypes.ElfObjectType_ECT[] items = null;
        var analyzer = new Dwarf_analyzer(file, elf, new List<string>(), false, null);
        Assert.Equal(Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS, analyzer.Analyze("speed", ref address, ref value, ref error, ref items, false));
        Assert.Equal((uint)speed.Value, (uint)address);
    }

    [Fact]
    public void A_File_That_Is_Not_ELF_Is_Refused()
    {
        var file = Path.GetTempFileName();
        File.WriteAllText(file, "not an ELF file at all");
        // The quick type check and the full load agree on a non-ELF file, and the full load leaves
        // its out value null.
        Assert.Equal(ELFClass.NotELF, ELFReader.CheckELFType(file));
        Assert.Equal(Consts.DWARF_ANALYSIS_RESULTCODE.FORMAT_NOTELF_ERROR, ELFReader.Load2(file, out IELF elf));
        Assert.Null(elf);
    }
}
