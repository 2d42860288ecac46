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
        using (var p = Process.Start(new ProcessStartInfo("gcc", $"-g -gdwarf-3 -O0 -no-pie -o \"{elfFile}\" \"{DataFile("ecu.c")}\"") { UseShellExecute = false }))
            p.WaitForExit();
        var elf = ELFFile.open(elfFile);
        var table = (uint)elf.Symbols["table"].Symbol.Value;
        var engine = (uint)elf.Symbols["engine"].Symbol.Value;

        var parser = new A2LParser();
        Assert.True(parser.parse(DataFile("ecu.a2l")));
        var records = elf.getValuesToSynchronize(parser, out _, out _);
        Assert.Equal(UpdateType.NotMatched, records.Single(r => r.AddressRef.Name == "unknown_var").Type);

        var target = Path.GetTempFileName();
        elf.updateAndWriteA2L(records, target, parser);
        var updated = new A2LParser();
        Assert.True(updated.parse(target));
        Assert.Equal(table, updated.Project.MeasDict["table"].Address);
        Assert.Equal(engine + 2, updated.Project.MeasDict["engine.temp"].Address);
        Assert.False(updated.Project.MeasDict.ContainsKey("unknown_var"));
    }
}
