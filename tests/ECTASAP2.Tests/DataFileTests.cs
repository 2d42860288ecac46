using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using bravelia.ASAP2;
using bravelia.ASAP2.Values;
using Xunit;

public class DataFileTests
{
    static string DataFile(string name) => Path.Combine(Path.GetDirectoryName(typeof(DataFileTests).Assembly.Location), "data", name);

    [Fact]
    public void S19_Values_Read_Changed_And_Saved_As_Hex()
    {
        var parser = new A2LParser();
        Assert.True(parser.parse(DataFile("engine.a2l")));
        var module = parser.Project.getNode<A2LMODULE>(true);
        var segments = module.createInitialMemorySegments(false);
        var idle = (A2LCHARACTERISTIC)parser.Project.CharDict["IdleTemp"];
        var curve = (A2LCHARACTERISTIC)parser.Project.CharDict["WarmupCurve"];

        var s19 = bravelia.ASAP2.Values.DataFile.open(DataFile("engine.s19"), segments);
        ICharValue value = CharacteristicValue.getValue<SingleValue>(s19, idle);
        Assert.Equal(60.0, (double)value.Value);
        ICharValue curveValue = CharacteristicValue.getValue<CurveValue>(s19, curve);
        Assert.Equal(new[] { 10.0, 20.0, 30.0 }, (double[])curveValue.Value);
        Assert.Equal(new[] { 0.0, 20.0, 40.0 }, curveValue.AxisValue[0]);

        value.Value = 70.0;
        Assert.True(CharacteristicValue.setValue(s19, value));
        var hexFile = Path.ChangeExtension(Path.GetTempFileName(), ".hex");
        Assert.True(s19.save(hexFile));

        var hex = bravelia.ASAP2.Values.DataFile.open(hexFile, segments);
        Assert.Equal(70.0, (double)((ICharValue)CharacteristicValue.getValue<SingleValue>(hex, idle)).Value);
        Assert.Equal(new[] { 10.0, 20.0, 30.0 }, (double[])((ICharValue)CharacteristicValue.getValue<CurveValue>(hex, curve)).Value);
    }

    [Fact]
    public void Messages_Carry_The_Values_Their_Callers_Pass()
    {
        var parser = new A2LParser();
        var messages = new List<string>();
        parser.ParserMessage += (s, e) => messages.Add(e.Message);
        Assert.True(parser.parse(DataFile("engine.a2l")));
        Assert.DoesNotContain(messages, m => m.Contains("&1") || m.Contains("%1") || m.Contains("%2"));
        Assert.Contains(messages, m => m.StartsWith("Parsing completed in ") && m.Contains(" lines, "));

        var segments = parser.Project.getNode<A2LMODULE>(true).createInitialMemorySegments(false);
        string listed = segments.ToString();
        Assert.StartsWith(segments.Count + " memory-segments", listed);
        Assert.Contains("0x" + segments[0].Address.ToString("X") + ", " + segments[0].Size + " bytes", listed);

        // A record whose checksum does not add up names its line.
        var lines = File.ReadAllLines(DataFile("engine.s19"));
        lines[2] = lines[2].Substring(0, lines[2].Length - 2) + "00";
        var spoiled = Path.ChangeExtension(Path.GetTempFileName(), ".s19");
        File.WriteAllLines(spoiled, lines);
        var e2 = Assert.ThrowsAny<Exception>(() => bravelia.ASAP2.Values.DataFile.open(spoiled, segments));
        Assert.StartsWith("Line 3:", e2.Message);
    }
}
