/*
 * Exercises A2LParser on the sample engine.a2l in the test output's data folder. Most tests build
 * a variant of that text by string replacement, write it to a temp file, parse it, and check the
 * object model, the messages or the computed values. The replacements depend on exact substrings
 * and indentation of engine.a2l. A Replace whose text is not found returns the input unchanged, so
 * the test would then run against the unmodified sample. Write-back tests save with parser.write
 * and parse the copy again, so a value only passes if it survives the round trip.
 */
using System.IO;
using System.Linq;
using bravelia.ASAP2;
using Xunit;

public class A2LTests
{
    /// <summary>
    /// Resolves files from the data subfolder beside the test assembly, so the tests do not depend
    /// on the current directory.
    /// </summary>
    static string DataFile(string name) => Path.Combine(Path.GetDirectoryName(typeof(A2LTests).Assembly.Location), "data", name);

    static A2LParser Parse(string file)
    {
        // Fails the test at once if parse reports failure, and returns the parser so callers can
        // reach both Project and write.
        var parser = new A2LParser();
        Assert.True(parser.parse(file));
        return parser;
    }

    [Fact]
    public void Parse_Query_WriteBack()
    {
        var parser = Parse(DataFile("engine.a2l"));
        var project = parser.Project;
        // A clean parse of the sample must raise no errors, and the later asserts build on that.
        Assert.Equal(0, parser.CountErrors);

        var meas = project.MeasDict["CoolantTemp"];
        Assert.Equal(0x2000u, meas.Address);
        var curve = (A2LCHARACTERISTIC)project.CharDict["WarmupCurve"];
        Assert.Equal(CHAR_TYPE.CURVE, curve.CharType);
        // UBYTE count, UWORD axis aligned to 2, 3 axis points, 3 values
        Assert.Equal(14, curve.getSize());

        // Single() demands exactly one GROUP. The expected order mixes characteristics with a
        // measurement, so references keep the order in which they are listed rather than a sorted
        // or per-kind order.
        var group = project.enumChildNodes<A2LGROUP>().Single();
        Assert.True(group.Root);
        Assert.Equal(new[] { "IdleTemp", "WarmupCurve", "CoolantTemp" }, group.ReferencedNodes.Select(n => n.Name));
        // The characteristic's defining function must resolve to the very FUNCTION object held in
        // FuncDict.
        Assert.Same(project.FuncDict["Idle"], ((A2LRECORD_LAYOUT_REF)project.CharDict["IdleTemp"]).getDefCharacteristicFunction());

        var copy = Path.GetTempFileName();
        // The written copy is parsed again below, proving that the address and the group order
        // survive writing.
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
        // Cuts from the MOD_PAR begin up to the MOD_COMMON begin, so it assumes MOD_PAR comes
        // before MOD_COMMON. If either marker were absent, IndexOf would give -1 and Remove would
        // throw.
        text = text.Remove(text.IndexOf("    /begin MOD_PAR"), text.IndexOf("    /begin MOD_COMMON") - text.IndexOf("    /begin MOD_PAR"));
        var file = Path.GetTempFileName();
        File.WriteAllText(file, text);
        var parser = new A2LParser();
        var messages = new System.Collections.Generic.List<string>();
        // Messages arrive through the ParserMessage event, and parse's return value is not checked
        // here.
        parser.ParserMessage += (s, e) => messages.Add(e.Message);
        parser.parse(file);
        Assert.Contains("Missing COMPU_METHOD 'Tmp'", messages);
        // The message must carry the missing part's name and Extensions.AppName, which shows its
        // placeholders were filled.
        Assert.Contains(messages, m => m.StartsWith("Project is missing Modulepart(s) 'MOD_PAR'. The program " + bravelia.Helpers.Extensions.AppName + " may"));
    }

    [Fact]
    public void Form_Conversions_Compile_And_An_Unbalanced_Formula_Is_Reported()
    {
        // engine.a2l with a FORM conversion and one whose formula misses its closing bracket
        var form = "    /begin COMPU_METHOD Half \"\" FORM \"%6.1\" \"-\"\n      /begin FORMULA \"X1/2+1\"\n      /end FORMULA\n    /end COMPU_METHOD\n";
        var file = Path.GetTempFileName();
        // Both methods go in just before the RL_UW record layout. Broken differs only by an added
        // opening bracket, giving "(X1/2+1" with no closing one.
        File.WriteAllText(file, File.ReadAllText(DataFile("engine.a2l")).Replace("    /begin RECORD_LAYOUT RL_UW", form + form.Replace("Half", "Broken").Replace("X1/2", "(X1/2") + "    /begin RECORD_LAYOUT RL_UW"));
        var parser = new A2LParser();
        var messages = new System.Collections.Generic.List<string>();
        parser.ParserMessage += (s, e) => messages.Add(e.Message);
        // Parsing still succeeds even though one formula fails to compile.
        Assert.True(parser.parse(file, false, null, false));
        Assert.Contains("Unexpected number of opening and closing brackets in formula", messages);
        Assert.Contains(messages, m => m.StartsWith("Compile Formula -> "));
        // Half at raw 10 gives 10/2+1 = 6.
        Assert.Equal(6, ((A2LCOMPU_METHOD)parser.Project.CompDict["Half"]).toPhysical(10));
        // The measurement is still read, so the bad formula did not stop the parse.
        Assert.Equal(0x2000u, parser.Project.MeasDict["CoolantTemp"].Address);
    }

    [Fact]
    public void Formulas_With_Constants_Repeats_Or_A_Second_Variable_Leave_The_Others_Compiled()
    {
        // engine.a2l with a system constant and FORM conversions: a constant, a repeated variable, two
        // functions whose names overlap, a function of two arguments, and one with two variables that cannot be compiled
        string Form(string name, string formula) => "    /begin COMPU_METHOD " + name + " \"\" FORM \"%6.1\" \"-\"\n      /begin FORMULA \"" + formula + "\"\n      /end FORMULA\n    /end COMPU_METHOD\n";
        var file = Path.GetTempFileName();
        // The constant k = 2 goes after the line ending in "parameters", and the five methods go
        // before RL_UW.
        File.WriteAllText(file, File.ReadAllText(DataFile("engine.a2l"))
            .Replace("\"parameters\"\n", "\"parameters\"\n      SYSTEM_CONSTANT \"k\" \"2\"\n")
            .Replace("    /begin RECORD_LAYOUT RL_UW", Form("Scaled", "X1*$(k)") + Form("Square", "X1*X1") + Form("Tan", "tan(X1)+atan(X1)") + Form("Pow", "pow(X1, 2)") + Form("Two", "X1+X2") + "    /begin RECORD_LAYOUT RL_UW"));
        // Parse asserts success although Two, with X1 and X2, is expected not to compile. Only the
        // other four are evaluated.
        var comp = Parse(file).Project.CompDict;
        // $(k) takes the constant's value: 10*2 = 20.
        Assert.Equal(20, ((A2LCOMPU_METHOD)comp["Scaled"]).toPhysical(10));
        // A variable used twice: 3*3 = 9.
        Assert.Equal(9, ((A2LCOMPU_METHOD)comp["Square"]).toPhysical(3));
        // tan and atan overlap in name, so each must be read as its own function. The comparison
        // is to 9 decimal places.
        Assert.Equal(System.Math.Tan(1) + System.Math.Atan(1), ((A2LCOMPU_METHOD)comp["Tan"]).toPhysical(1), 9);
        // A function of two arguments: 3 to the power 2 is 9.
        Assert.Equal(9, ((A2LCOMPU_METHOD)comp["Pow"]).toPhysical(3));
    }

    [Fact]
    public void Layout_Alignments_And_Virtual_Measurements_Are_Kept()
    {
        // engine.a2l with the curve's words aligned to 4 and two virtual measurements
        var file = Path.GetTempFileName();
        // ALIGNMENT_WORD 4 lands after NO_AXIS_PTS_X in the curve's layout. The second replacement
        // closes CoolantTemp after a VIRTUAL block and opens Virtual2 with one of its own.
        File.WriteAllText(file, File.ReadAllText(DataFile("engine.a2l"))
            .Replace("NO_AXIS_PTS_X 1 UBYTE\n", "NO_AXIS_PTS_X 1 UBYTE\n      ALIGNMENT_WORD 4\n")
            .Replace("      ECU_ADDRESS 0x2000\n", "      ECU_ADDRESS 0x2000\n      /begin VIRTUAL CoolantTemp\n      /end VIRTUAL\n    /end MEASUREMENT\n    /begin MEASUREMENT Virtual2 \"\" UWORD Temp 0 0 -40 200\n      /begin VIRTUAL CoolantTemp\n      /end VIRTUAL\n"));
        var project = Parse(file).Project;
        // UBYTE count, UWORD axis aligned to 4, 3 axis points, values aligned to 4, 3 values
        Assert.Equal(18, project.CharDict["WarmupCurve"].getSize());
        // Keys are sorted before comparing because dictionary order is not defined.
        Assert.Equal(new[] { "CoolantTemp", "Virtual2" }, project.VirtualDict.Keys.OrderBy(k => k));
        // The dictionary entry and the node under the measurement must be one and the same object.
        Assert.Same(project.VirtualDict["Virtual2"], project.MeasDict["Virtual2"].getNode<A2LVIRTUAL>());
    }

    [Fact]
    public void KWP_IF_DATA_Reads_Back_As_Written()
    {
        // engine.a2l with a KWP2000 IF_DATA: a TP_BLOB of the older layout (ECU address 1, 5-baud),
        // a seven-value QP_BLOB and a routine parameter
        var kwp = "    /begin IF_DATA ASAP1B_KWP2000\n      /begin TP_BLOB 0x100 1 0xF1 5Baud MSB_LAST 1 0x1000\n      /end TP_BLOB\n" +
                  "      /begin SOURCE \"acq\" 103 1 QP_BLOB KLINE BLOCKMODE 0x2 3 4 0x5 6\n      /end SOURCE\n" +
                  "      /begin ROUTINE_PARA RequestRoutineResults 3 RNC_RESULT 1 2\n      /end ROUTINE_PARA\n    /end IF_DATA\n";
        var file = Path.GetTempFileName();
        // The IF_DATA block is inserted just before the module's end.
        File.WriteAllText(file, File.ReadAllText(DataFile("engine.a2l")).Replace("  /end MODULE", kwp + "  /end MODULE"));
        var copy = Path.GetTempFileName();
        // Values are checked only on the re-parsed copy, so both reading and writing of these
        // blocks are covered.
        Assert.True(Parse(file).write(copy));
        var module = Parse(copy).Project.getNode<A2LMODULE>(true);
        var tp = module.getNode<bravelia.ASAP2.KWP.A2LKWP_TP_BLOB>(true);
        Assert.Equal((ushort)1, tp.ECUAddress);
        Assert.Equal(bravelia.ASAP2.KWP.KWP_STIMULATION_MODE._5Baud, tp.StimulationMode);
        // CANId comes back as 5, the 0x5 given among the QP_BLOB values.
        Assert.Equal(5u, module.getNode<bravelia.ASAP2.KWP.A2LKWP_SOURCE>(true).QPBlob.CANId);
        // The numbers after RNC_RESULT come back as a byte array.
        Assert.Equal(new byte[] { 1, 2 }, module.getNode<bravelia.ASAP2.KWP.A2LKWP_ROUTINE_PARA>(true).RNC_RESULT);
    }

    [Fact]
    public void An_Object_Without_Conversion_Is_Written_With_Its_Own_Format()
    {
        var parser = Parse(DataFile("engine.a2l"));
        var meas = parser.Project.MeasDict["CoolantTemp"];
        // An empty Conversion leaves the measurement without a conversion, so its own Format has
        // to be written.
        meas.Conversion = "";
        meas.Format = "%6.2";
        var copy = Path.GetTempFileName();
        Assert.True(parser.write(copy));
        Assert.Contains("FORMAT \"%6.2\"", File.ReadAllText(copy));
    }

    [Fact]
    public void A_Value_Of_An_Object_Without_Conversion_Is_Formatted_By_Its_Own_Format()
    {
        var meas = Parse(DataFile("engine.a2l")).Project.MeasDict["CoolantTemp"];
        meas.Conversion = "";
        meas.Format = "%6.1";
        // %6.1 gives one decimal and no padding to the width: 12.5.
        Assert.Equal("12.5", meas.toStringValue(12.5, bravelia.Helpers.ValueObjectFormat.Physical));
        meas.Format = "%6d";
        // %6d rounds rather than truncates, so 12.75 becomes 13.
        Assert.Equal("13", meas.toStringValue(12.75, bravelia.Helpers.ValueObjectFormat.Physical));
    }

    [Fact]
    public void Frame_Lists_Its_Measurements_In_Order_And_Keeps_A_Name_Not_In_The_Project()
    {
        // engine.a2l with a second measurement and a frame naming both and one the project lacks
        var file = Path.GetTempFileName();
        // Rpm and the frame are inserted before the GROUP. Later names nothing in the project.
        File.WriteAllText(file, File.ReadAllText(DataFile("engine.a2l")).Replace("    /begin GROUP",
            "    /begin MEASUREMENT Rpm \"\" UWORD Temp 0 0 0 8000\n      ECU_ADDRESS 0x2002\n    /end MEASUREMENT\n" +
            "    /begin FRAME Fast \"\" 3 10\n      FRAME_MEASUREMENT CoolantTemp Later Rpm\n    /end FRAME\n    /begin GROUP"));
        var frame = Parse(file).Project.enumChildNodes<A2LFRAME>().Single();
        // Only names that resolve to a node appear here, in the order they are listed.
        Assert.Equal(new[] { "CoolantTemp", "Rpm" }, frame.ReferencedNodes.Select(n => n.Name));
        // References keeps every listed name, including the unresolved Later.
        Assert.Equal(new[] { "CoolantTemp", "Later", "Rpm" }, frame.References);
    }

    [Fact]
    public void XCP_Preset_Event_Added_To_A_Measurement_Without_One_Reads_Back_As_Written()
    {
        var parser = Parse(DataFile("engine.a2l"));
        // Adds XCP event 5 to a measurement that had no preset event.
        parser.Project.MeasDict["CoolantTemp"].addPresetDAQEvent(DAQEventType.XCP, 5);
        var copy = Path.GetTempFileName();
        Assert.True(parser.write(copy));
        Assert.Equal((ushort)5, Parse(copy).Project.MeasDict["CoolantTemp"].getPresetDAQEvent(DAQEventType.XCP));
    }
}
