/*
 * Compiles small C and assembler sources with gcc into ELF files and checks what the ELF and DWARF
 * reader gets from them. It covers three cases: A2L measurement addresses taken from ELF symbols,
 * a type reached through a section-offset reference, and struct-array members placed at their
 * elements' addresses. DataFile finds inputs in the data folder beside the test assembly, and
 * Build compiles a temporary source and opens the result.
 */
using System.Diagnostics;
using System.IO;
using System.Linq;
using bravelia.ASAP2;
using bravelia.Symbols;
using bravelia.Symbols.ELF;
using Xunit;

public class SymbolTests
{
    static string DataFile(string name) => Path.Combine(Path.GetDirectoryName(typeof(SymbolTests).Assembly.Location), "data", name);

    [Fact]
    public void A2L_Addresses_Are_Updated_From_The_ELF()
    {
        var elfFile = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        // -no-pie links at fixed addresses, so the symbol values read back are the ones the A2L
        // must hold. -O0 and DWARF 3 debug info keep the variables described for the reader.
        using (var p = Process.Start(new ProcessStartInfo("gcc", $"-g -gdwarf-3 -O0 -no-pie -o \"{elfFile}\" \"{DataFile("ecu.c")}\"") { UseShellExecute = false }))
            p.WaitForExit();
        var elf = ELFFile.open(elfFile);
        var table = (uint)elf.Symbols["table"].Symbol.Value;
        var engine = (uint)elf.Symbols["engine"].Symbol.Value;

        var parser = new A2LParser();
        Assert.True(parser.parse(DataFile("ecu.a2l")));
        // Each A2L measurement is paired with its ELF symbol; unknown_var has none, so its record
        // is NotMatched.
        var records = elf.getValuesToSynchronize(parser, out _, out _);
        Assert.Equal(UpdateType.NotMatched, records.Single(r => r.AddressRef.Name == "unknown_var").Type);

        var target = Path.GetTempFileName();
        elf.updateAndWriteA2L(records, target, parser);
        var updated = new A2LParser();
        Assert.True(updated.parse(target));
        Assert.Equal(table, updated.Project.MeasDict["table"].Address);
        // A struct member's address is its variable's symbol plus the member's offset, two bytes
        // here.
        Assert.Equal(engine + 2, updated.Project.MeasDict["engine.temp"].Address);
        // NotMatched records are not written to the updated A2L.
        Assert.False(updated.Project.MeasDict.ContainsKey("unknown_var"));
    }

    /// <summary>
    /// gcc picks the language from the extension, .c or .s, and writes the ELF beside the source
    /// with ".elf" appended.
    /// </summary>
    static ELFFile Build(string source, string extension, string gccOptions)
    {
        var src = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + extension);
        File.WriteAllText(src, source);
        using (var p = Process.Start(new ProcessStartInfo("gcc", $"{gccOptions} -no-pie -o \"{src}.elf\" \"{src}\"") { UseShellExecute = false }))
            p.WaitForExit();
        return ELFFile.open(src + ".elf");
    }

    [Fact]
    public void A_Type_Referenced_By_Section_Offset_In_32_Bit_DWARF_With_8_Byte_Addresses_Is_Found()
    {
        // one unit by hand: 8-byte addresses, 4-byte offsets, the variable's type given as DW_FORM_ref_addr
        var elf = Build(".data; .globl v; v: .long 0\n.text; .globl _start; _start: ret\n" +
            ".section .debug_abbrev; a: .uleb128 1,0x11,1,0,0, 2,0x34,0,3,8,0x49,0x10,2,0xa,0,0, 3,0x24,0,3,8,0xb,0xb,0,0, 0\n" +
            ".section .debug_info; .long e-s; s: .value 3; .long a; .byte 8, 1, 2; .string \"v\"; .long t; .byte 9, 3; .quad v; t: .byte 3; .string \"int\"; .byte 4, 0; e:\n", ".s", "-nostdlib");
        Assert.Equal("int", elf.Dwarf.Symbols["v"].Type.Name);
    }

    [Fact]
    public void Members_Of_A_Struct_Array_Are_Listed_At_Their_Elements_Addresses()
    {
        var elf = Build("struct S { int a; short b; } arr[3];\nint main(void) { return arr[1].a; }\n", ".c", "-g -gdwarf-3 -O0");
        var symbols = elf.Dwarf.Symbols.enumSymbols().ToDictionary(t => t.Item1, t => t.Item2.Address);
        // struct S takes 8 bytes: the int at 0 and the short at 4, padded to the int's alignment.
        // So arr[2].b is at arr + 2 * 8 + 4 = arr + 20.
        Assert.Equal(elf.Symbols["arr"].Symbol.Value + 2 * 8 + 4, symbols["arr[2].b"]);
    }
}
