/*
 * These tests build a small device database as a typed DataSet, write it to a temporary XML file
 * and run the generator on it together with an INI from the test data folder. Each test then
 * checks the A2L text, the return code or the error log, and reads the A2L back with A2LParser to
 * compare parsed values. WriteDevice creates the base tables and then calls an optional callback,
 * so a test can add columns and rows before the XML is written. Temporary device, A2L and log
 * files get random names and are left in the temp directory.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using bravelia.ASAP2;
using lib_a2lgen_DN;
using Xunit;

public class GeneratorTests
{
    /// <summary>
    /// Resolves a file in the data folder beside the test assembly, so device.ini has to be copied
    /// next to the built tests.
    /// </summary>
    static string Data(string name) => Path.Combine(Path.GetDirectoryName(typeof(GeneratorTests).Assembly.Location), "data", name);

    /// <summary>
    /// Adds a table with the given typed columns and returns it, so a row can be added in the same
    /// expression.
    /// </summary>
    static DataTable Table(DataSet ds, string name, params (string Name, Type Type)[] columns)
    {
        var t = ds.Tables.Add(name);
        foreach (var c in columns) t.Columns.Add(c.Name, c.Type);
        return t;
    }

    /// <summary>
    /// A device database with one channel and one calibration value.
    /// </summary>
    static string WriteDevice(Action<DataSet> more = null)
    {
        var ds = new DataSet("Device");
        Table(ds, "TabCan", ("Descrizione", typeof(string))).Rows.Add("Engine ECU");
        Table(ds, "ELFData", ("ELFName", typeof(string)), ("ELFIDStringValue", typeof(string))).Rows.Add("ecu.elf", "ECU-1.0");
        // The columns are G1, O1, G2 and O2. The assertions read scaling Temp as raw * 0.5 - 40.
        Table(ds, "CalibrationScalings", ("ID", typeof(string)), ("G1", typeof(double)), ("O1", typeof(double)), ("G2", typeof(double)), ("O2", typeof(double))).Rows.Add("Temp", 0.5, -40.0, 0.0, 1.0);
        Table(ds, "Groups", ("ID", typeof(string)), ("VarNameL0", typeof(string)), ("VarNameL1", typeof(string)), ("Visible", typeof(bool)), ("Notes", typeof(string))).Rows.Add("Engine", "Engine", "Motore", true, "");
        Table(ds, "Channels", ("FactoryName", typeof(string)), ("Address", typeof(string)), ("Type", typeof(int)), ("NByte", typeof(int)), ("Unit", typeof(string)),
            ("Signed", typeof(bool)), ("Channel_ScalingID", typeof(string)), ("GroupID", typeof(string)), ("Min", typeof(double)), ("Max", typeof(double)),
            ("MinGraph", typeof(double)), ("MaxGraph", typeof(double)), ("Format", typeof(string)), ("ELFVarType", typeof(int)), ("VarNameL0", typeof(string)), ("DescL0", typeof(string)), ("Exportable", typeof(bool)))
            .Rows.Add("CoolantTemp", "404018", 0, 2, "degC", false, "Temp", "Engine", -40.0, 200.0, -20.0, 120.0, "%6.1", 1, "Coolant_Temperature", "coolant temperature", true);
        Table(ds, "CalibrationValues", ("FactoryName", typeof(string)), ("Address", typeof(string)), ("Type", typeof(int)), ("NByte", typeof(int)), ("Signed", typeof(bool)),
            ("Var_ScalingID", typeof(string)), ("Var_Unit", typeof(string)), ("Var_Format", typeof(string)), ("Var_Min", typeof(double)), ("Var_Max", typeof(double)), ("Var_MinEdit", typeof(double)), ("Var_MaxEdit", typeof(double)),
            ("GroupID", typeof(string)), ("ELFVarType", typeof(int)), ("VarNameL0", typeof(string)), ("DescL0", typeof(string)), ("Exportable", typeof(bool)))
            .Rows.Add("IdleTemp", "404010", 1, 2, false, "Temp", "degC", "%6.1", -40.0, 200.0, 60.0, 110.0, "Engine", 1, "Idle_Target", "idle target temperature", true);
        // These three tables are created with only FactoryName and no rows. The map test adds the
        // other CalibrationMaps columns through the callback.
        Table(ds, "CalibrationCurves", ("FactoryName", typeof(string)));
        Table(ds, "CalibrationMaps", ("FactoryName", typeof(string)));
        Table(ds, "CalibrationSharedAxes", ("FactoryName", typeof(string)));
        // The callback runs after the base rows exist and before the write, so anything it adds
        // ends up in the XML.
        more?.Invoke(ds);
        var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
        // WriteSchema puts the schema in the file, so the bool, int and double column types are
        // stored with the rows rather than left to be inferred.
        ds.WriteXml(file, XmlWriteMode.WriteSchema);
        return file;
    }

    [Fact]
    public void A2L_Is_Generated_From_Device_And_Ini()
    {
        var output = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) + ".a2l");
        var generator = new Lib_a2lgen_DN();
        int code = generator.A2lgenDoA2L(Data("device.ini"), WriteDevice(), output, 1, 0, false);
        var a2l = File.ReadAllText(output);
        // The log path drops the extension and adds a suffix, so /tmp/x.a2l is paired with
        // /tmp/x_error.log. A missing log is read as empty.
        var logFile = Path.ChangeExtension(output, null) + "_error.log";
        string log = File.Exists(logFile) ? File.ReadAllText(logFile) : "";
        // The failure message includes the code, the log and the whole A2L, so a nonzero result
        // can be diagnosed without rerunning.
        Assert.True(code == 0, $"code {code}\n{log}\n{a2l}");

        // Texts taken over from the INI's sources and the device tables.
        Assert.Contains("/begin MOD_PAR \"test device\"", a2l);
        Assert.Contains("/begin PROJECT Device \"Engine ECU\"", a2l);
        Assert.Contains("/begin MODULE ecu.elf \"ECU-1.0\"", a2l);
        // The Address text "404018" from the table must come out as hex 0x404018, followed by
        // NByte 2.
        Assert.Contains("KP_BLOB 0x0 0x404018 2", a2l);   // ASAP1B_CCP.aml listed under A2ML
        Assert.Contains("DP_BLOB 0x0 0x404010 2", a2l);
        Assert.Contains("LINK_MAP CoolantTemp", a2l);    // CANAPE_EXT.aml listed under A2ML
        Assert.Contains("DISPLAY 0 -20 120", a2l);       // MinGraph / MaxGraph

        // The result is read back with the A2L parser of ECTASAP2.
        var parser = new A2LParser();
        Assert.True(parser.parse(output));
        Assert.Equal(0, parser.CountErrors);
        var project = parser.Project;
        var meas = project.MeasDict["CoolantTemp"];
        Assert.Equal(0x404018u, meas.Address);
        // Type 0 with NByte 2 and Signed false is expected to map to UWORD.
        Assert.Equal(bravelia.Helpers.DATA_TYPE.UWORD, meas.DataType);
        Assert.Equal("coolant temperature", meas.Description);
        Assert.Equal("Coolant_Temperature", meas.DisplayName);
        var idle = project.CharDict["IdleTemp"];
        Assert.Equal(0x404010u, idle.Address);
        Assert.Equal(60.0, idle.LowerLimit);
        Assert.Equal(110.0, idle.UpperLimit);
        Assert.Equal("Idle_Target", idle.DisplayName);
        // Scaling Temp is phys = raw * 0.5 - 40: raw 120 is 20 degC, for both items.
        Assert.Equal(20.0, meas.RefCompuMethod.toPhysical(120), 6);
        Assert.Equal(20.0, idle.RefCompuMethod.toPhysical(120), 6);
        var group = project.enumChildNodes<A2LGROUP>().Single();
        Assert.Equal("Engine", group.Name);
        // The order is fixed: the calibration value is listed before the channel.
        Assert.Equal(new[] { "IdleTemp", "CoolantTemp" }, group.ReferencedNodes.Select(n => n.Name));
    }

    [Fact]
    public void Maps_With_An_Unknown_Scaling_Still_Give_A_Well_Formed_A2L()
    {
        string device = WriteDevice(ds =>
        {
            var maps = ds.Tables["CalibrationMaps"];
            // New columns are appended after FactoryName, so row values follow this order:
            // FactoryName, these eight strings, then the four ints.
            foreach (var c in new[] { "GroupID", "Var_ScalingID", "Var_Format", "VarNameL0", "BreakPoint1_ScalingID", "BreakPoint1_Format", "BreakPoint2_ScalingID", "BreakPoint2_Format" })
                maps.Columns.Add(c, typeof(string));
            foreach (var c in new[] { "Type", "NByte", "BreakPoint1_Count", "BreakPoint2_Count" })
                maps.Columns.Add(c, typeof(int));
            // Type 3 is a MAP with its own axes, type 73 a VAL_BLK, both in group Engine; "Gain" is not among the scalings.
            maps.Rows.Add("GainMap", "Engine", "Gain", "00.0", "Gain_Map", "Gain", "000.", "Gain", "000.", 3, 4, 2, 2);
            // This VAL_BLK row leaves all four breakpoint scaling and format columns empty.
            maps.Rows.Add("GainBlk", "Engine", "Gain", "00.0", "Gain_Blk", "", "", "", "", 73, 4, 2, 2);
            // Type 8 is a byte MAP of thresholds, written with the byte record layout as type 3.
            maps.Rows.Add("GainThr", "Engine", "Gain", "00.0", "Gain_Thr", "Gain", "000.", "Gain", "000.", 8, 4, 2, 2);
        });
        var output = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) + ".a2l");
        int code = new Lib_a2lgen_DN().A2lgenDoA2L(Data("device.ini"), device, output, 1, 0, false);
        // An unknown scaling is reported through the error log code, yet the A2L is still written
        // and parsed below.
        Assert.Equal((int)A2lgenEECode.ErrorCheckErrLog, code);
        Assert.Contains("Var_ScalingID >Gain< not found!!! Variable name : GainMap", File.ReadAllText(Path.ChangeExtension(output, null) + "_error.log"));

        var parser = new A2LParser();
        Assert.True(parser.parse(output));
        Assert.Equal(0, parser.CountErrors);
        Assert.True(parser.Project.CharDict.ContainsKey("GainMap") && parser.Project.CharDict.ContainsKey("GainBlk"));
        // A type 8 map is expected to use record layout MapByte.
        Assert.Equal("MapByte", parser.Project.CharDict["GainThr"].RecordLayout);
    }

    [Fact]
    public void An_Eight_Byte_Channel_Gets_The_Full_Unsigned_Range_As_Its_Limits()
    {
        string device = WriteDevice(ds =>
        {
            ds.Tables["CalibrationScalings"].Rows.Add("One", 1.0, 0.0, 0.0, 1.0);
            // This row has NByte 8 and all four limits at 0, so the limits checked below must come
            // from the byte count.
            ds.Tables["Channels"].Rows.Add("Odometer", "404020", 0, 8, "m", false, "One", "Engine", 0.0, 0.0, 0.0, 0.0, "%6.1", 1, "Odometer", "distance", true);
        });
        var output = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(Path.GetRandomFileName()) + ".a2l");
        // The return code is not checked here; only the parsed limits matter.
        new Lib_a2lgen_DN().A2lgenDoA2L(Data("device.ini"), device, output, 1, 0, false);
        var parser = new A2LParser();
        Assert.True(parser.parse(output));
        var odometer = parser.Project.MeasDict["Odometer"];
        Assert.Equal(0.0, odometer.LowerLimit);
        // As a double this literal rounds to 2^64, which is the value the upper limit is compared
        // against.
        Assert.Equal(18446744073709551615.0, odometer.UpperLimit);
    }

    [Fact]
    public void Missing_Device_File_Is_Reported()
    {
        var generator = new Lib_a2lgen_DN();
        // The device path points to a file that is not expected to exist, and the output is null.
        int code = generator.A2lgenDoA2L(Data("device.ini"), Path.Combine(Path.GetTempPath(), "no_such_device.xml"), null, 0, 0, false);
        Assert.Equal((int)A2lgenEECode.DevFileNotExist, code);
    }
}
