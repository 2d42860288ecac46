/*
 * Runs the exporter executable under mono as a separate process to check its exit codes. It also
 * loads the same assembly by reflection to check that its variable-list serialization reads back
 * with the serializer and type list used on the reading side.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using TorriRix;
using Xunit;

public class ExportTests
{
    static string Exe => Path.Combine(Path.GetDirectoryName(typeof(ExportTests).Assembly.Location), "RalvaNo.exe");

    static int Run(string args)
    {
        // The executable path is quoted so that a folder name with spaces still reaches the
        // program as one argument; the exit code is read only after WaitForExit.
        using (var p = Process.Start(new ProcessStartInfo("mono", $"\"{Exe}\" {args}") { UseShellExecute = false }))
        {
            p.WaitForExit();
            return p.ExitCode;
        }
    }

    [Fact]
    public void Exit_Codes_For_Bad_Arguments_And_A_Missing_Shared_Map()
    {
        Assert.Equal(102, Run("-mrun1 -s0 -h20000"));
        // Mono shares no named memory-mapped file between processes, so the map the caller
        // (006) creates is never found here: the run ends with 255.
        Assert.Equal(255, Run("-mrun1 -s30000000 -h20000"));
    }

    [Fact]
    public void Variable_List_Is_Serialized_As_The_Database_Reads_It()
    {
        var list = new[]
        {
            new ECTSharedEnumAndTypes.ElfObjectType_ECT { DaDll = new ECTSharedEnumAndTypes.ElfObjectType { Name = "engine.rpm", Address = 0x404018, byteSize = 2, moduleName = "ecu_c" }, MyCleanName = "engine.rpm", AddressIsValid = true },
            new ECTSharedEnumAndTypes.ElfObjectType_ECT { DaDll = new ECTSharedEnumAndTypes.ElfObjectType { Name = "STATIC_ecu_c.main.counter", flagStatic = 1, functionName = "main" } },
        };
        var program = Assembly.LoadFrom(Exe).GetType("DwarfSymbolExport.ElfExportProgram");
        // SerializeToBytes is generic, so it is closed over the array type before the call. Its
        // bytes come back through the first argument, which reflection copies back into args once
        // the call returns.
        var serialize = program.GetMethod("SerializeToBytes").MakeGenericMethod(list.GetType());
        var args = new object[] { null, list };
        serialize.Invoke(null, args);

        // as ElfClass.DeserializzaDati reads it
        var types = new List<Type> { typeof(ECTSharedEnumAndTypes.ElfObjectType), list.GetType() };
        // The deserializer is built with the same two root types in the same order as the reading
        // side, and its result is compared with the source list element by element.
        var back = (ECTSharedEnumAndTypes.ElfObjectType_ECT[])new NetSerializer.Serializer(types).Deserialize(new MemoryStream((byte[])args[0]));
        Assert.Equal(list, back);
    }
}
