using System.IO;
using System.Linq;
using bravelia.ASAP2;
using Xunit;

public class A2LTests
{
    static string DataFile(string name) => Path.Combine(Path.GetDirectoryName(typeof(A2LTests).Assembly.Location), "data", name);

    static A2LParser Parse(string file)
    {
        var parser = new A2LParser();
        Assert.True(parser.parse(file));
        return parser;
    }

    [Fact]
    public void Parse_Query_WriteBack()
    {
        var parser = Parse(DataFile("engine.a2l"));
        var project = parser.Project;
        Assert.Equal(0, parser.CountErrors);

        var meas = project.MeasDict["CoolantTemp"];
        Assert.Equal(0x2000u, meas.Address);
        var curve = (A2LCHARACTERISTIC)project.CharDict["WarmupCurve"];
        Assert.Equal(CHAR_TYPE.CURVE, curve.CharType);
        // UBYTE count, UWORD axis aligned to 2, 3 axis points, 3 values
        Assert.Equal(14, curve.getSize());

        var group = project.enumChildNodes<A2LGROUP>().Single();
        Assert.True(group.Root);
        Assert.Equal(new[] { "IdleTemp", "WarmupCurve", "CoolantTemp" }, group.ReferencedNodes.Select(n => n.Name));
        Assert.Same(project.FuncDict["Idle"], ((A2LRECORD_LAYOUT_REF)project.CharDict["IdleTemp"]).getDefCharacteristicFunction());

        var copy = Path.GetTempFileName();
        Assert.True(parser.write(copy));
        var again = Parse(copy).Project;
        Assert.Equal(0x1010u, again.CharDict["WarmupCurve"].Address);
        Assert.Equal(new[] { "IdleTemp", "WarmupCurve", "CoolantTemp" }, again.enumChildNodes<A2LGROUP>().Single().ReferencedNodes.Select(n => n.Name));
    }

    [Fact]
    public void Link_Check_Messages_Name_Their_Values()
    {
        // engine.a2l without its MOD_PAR and with the measurement's COMPU_METHOD misspelt
        var text = File.ReadAllText(DataFile("engine.a2l")).Replace("UWORD Temp 0 0", "UWORD Tmp 0 0");
        text = text.Remove(text.IndexOf("    /begin MOD_PAR"), text.IndexOf("    /begin MOD_COMMON") - text.IndexOf("    /begin MOD_PAR"));
        var file = Path.GetTempFileName();
        File.WriteAllText(file, text);
        var parser = new A2LParser();
        var messages = new System.Collections.Generic.List<string>();
        parser.ParserMessage += (s, e) => messages.Add(e.Message);
        parser.parse(file);
        Assert.Contains("Missing COMPU_METHOD 'Tmp'", messages);
        Assert.Contains(messages, m => m.StartsWith("Project is missing Modulepart(s) 'MOD_PAR'. The program " + bravelia.Helpers.Extensions.AppName + " may"));
    }

    [Fact]
    public void Form_Conversions_Compile_And_An_Unbalanced_Formula_Is_Reported()
    {
        // engine.a2l with a FORM conversion and one whose formula misses its closing bracket
        var form = "    /begin COMPU_METHOD Half \"\" FORM \"%6.1\" \"-\"\n      /begin FORMULA \"X1/2+1\"\n      /end FORMULA\n    /end COMPU_METHOD\n";
        var file = Path.GetTempFileName();
        File.WriteAllText(file, File.ReadAllText(DataFile("engine.a2l")).Replace("    /begin RECORD_LAYOUT RL_UW", form + form.Replace("Half", "Broken").Replace("X1/2", "(X1/2") + "    /begin RECORD_LAYOUT RL_UW"));
        var parser = new A2LParser();
        var messages = new System.Collections.Generic.List<string>();
        parser.ParserMessage += (s, e) => messages.Add(e.Message);
        Assert.True(parser.parse(file, false, null, false));
        Assert.Contains("Unexpected number of opening and closing brackets in formula", messages);
        Assert.Contains(messages, m => m.StartsWith("Compile Formula -> "));
        Assert.Equal(6, ((A2LCOMPU_METHOD)parser.Project.CompDict["Half"]).toPhysical(10));
        Assert.Equal(0x2000u, parser.Project.MeasDict["CoolantTemp"].Address);
    }
}
