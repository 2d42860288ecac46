/*
 * Tests reading, changing and saving calibration data images (S19, hex, PAR) against the
 * characteristics of engine.a2l. Each test parses the A2L and builds the module's initial memory
 * segments. It then opens a data file over those segments and goes through
 * CharacteristicValue.getValue and setValue, with Load bundling these steps. Several tests patch
 * the A2L text or S19 lines first, then inspect stored bytes with findMemSeg and getDataBytes. In
 * the sample, IdleTemp sits at 0x1000 as 0x00C8, which reads as 60. WarmupCurve's axis holds raw
 * 80, 120, 160, which read as 0, 20, 40.
 */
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
        // The same segment list is reused for the saved hex file, so both files are read against
        // one layout.
        var segments = module.createInitialMemorySegments(false);
        var idle = (A2LCHARACTERISTIC)parser.Project.CharDict["IdleTemp"];
        var curve = (A2LCHARACTERISTIC)parser.Project.CharDict["WarmupCurve"];

        var s19 = bravelia.ASAP2.Values.DataFile.open(DataFile("engine.s19"), segments);
        ICharValue value = CharacteristicValue.getValue<SingleValue>(s19, idle);
        // The stored 0x00C8 (raw 200) reads as 60.
        Assert.Equal(60.0, (double)value.Value);
        ICharValue curveValue = CharacteristicValue.getValue<CurveValue>(s19, curve);
        Assert.Equal(new[] { 10.0, 20.0, 30.0 }, (double[])curveValue.Value);
        // AxisValue[0] holds the X axis.
        Assert.Equal(new[] { 0.0, 20.0, 40.0 }, curveValue.AxisValue[0]);

        value.Value = 70.0;
        // setValue writes the changed value into the image in memory, and save then writes the
        // whole image to the .hex file.
        Assert.True(CharacteristicValue.setValue(s19, value));
        var hexFile = Path.ChangeExtension(Path.GetTempFileName(), ".hex");
        Assert.True(s19.save(hexFile));

        var hex = bravelia.ASAP2.Values.DataFile.open(hexFile, segments);
        // Reopening the hex file must show the new IdleTemp value next to the untouched curve.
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
        // No message may still hold an unfilled placeholder such as &1, %1 or %2.
        Assert.DoesNotContain(messages, m => m.Contains("&1") || m.Contains("%1") || m.Contains("%2"));
        Assert.Contains(messages, m => m.StartsWith("Parsing completed in ") && m.Contains(" lines, "));

        var segments = parser.Project.getNode<A2LMODULE>(true).createInitialMemorySegments(false);
        string listed = segments.ToString();
        // ToString starts with the segment count and lists each segment's address in hex and its
        // size in bytes.
        Assert.StartsWith(segments.Count + " memory-segments", listed);
        Assert.Contains("0x" + segments[0].Address.ToString("X") + ", " + segments[0].Size + " bytes", listed);

        // A record whose checksum does not add up names its line.
        var lines = File.ReadAllLines(DataFile("engine.s19"));
        // Replacing the last two hex digits, the record's checksum byte, with 00 spoils the record
        // in lines[2].
        lines[2] = lines[2].Substring(0, lines[2].Length - 2) + "00";
        var spoiled = Path.ChangeExtension(Path.GetTempFileName(), ".s19");
        File.WriteAllLines(spoiled, lines);
        var e2 = Assert.ThrowsAny<Exception>(() => bravelia.ASAP2.Values.DataFile.open(spoiled, segments));
        Assert.StartsWith("Line 3:", e2.Message);
    }

    [Fact]
    public void Memory_Segments_Cover_Only_Their_Own_Bytes()
    {
        var low = new MemorySegment(0x1000, 0x100, MEMORYPRG_TYPE.DATA);
        var high = new MemorySegment(0x1100, 0x100, MEMORYPRG_TYPE.DATA);
        // The last byte of the lower segment is found in it, not in the one that starts right after.
        Assert.Same(low, new MemorySegmentList(new[] { low, high }).findMemSeg(0x10FF, 1));
        // A range over the whole segment and beyond uses all of it, no more.
        Assert.Equal(100.0, low.getUsageInPercent(new MemoryRangeList { new MemoryRange(0x0F00, 0x1200) }));
    }

    /// <summary>
    /// Returns the parser along with the data file, because values need the parser's
    /// characteristics.
    /// </summary>
    static (A2LParser, IDataFile) Load(string s19File)
    {
        var parser = new A2LParser();
        Assert.True(parser.parse(DataFile("engine.a2l")));
        return (parser, bravelia.ASAP2.Values.DataFile.open(s19File, parser.Project.getNode<A2LMODULE>(true).createInitialMemorySegments(false)));
    }

    [Fact]
    public void S19_Saved_As_S19_Keeps_Its_Addresses()
    {
        var (_, s19) = Load(DataFile("engine.s19"));
        var copy = Path.ChangeExtension(Path.GetTempFileName(), ".s19");
        Assert.True(s19.save(copy));
        // The copy is reopened with a fresh parser, and IdleTemp must still read 60 at its
        // address.
        var (parser, again) = Load(copy);
        Assert.Equal(60.0, (double)((ICharValue)CharacteristicValue.getValue<SingleValue>(again, (A2LCHARACTERISTIC)parser.Project.CharDict["IdleTemp"])).Value);
    }

    [Fact]
    public void Records_Ending_Where_A_Segment_Starts_Are_Kept()
    {
        // 16 bytes at 0xFF0, right before the Cal segment at 0x1000, and the record at 0x1010
        var lines = File.ReadAllLines(DataFile("engine.s19"));
        // An S1 record holding 0x13 = 19 bytes: a 2-byte address, 16 data bytes 01 to 10 at 0xFF0
        // to 0xFFF, and a checksum.
        lines[1] = "S1130FF00102030405060708090A0B0C0D0E0F1065";
        var file = Path.ChangeExtension(Path.GetTempFileName(), ".s19");
        File.WriteAllLines(file, lines);
        var (_, s19) = Load(file);
        // A segment must be found that holds these bytes, so data just below the Cal segment is
        // not dropped.
        Assert.Equal(new byte[] { 1, 2, 3 }, s19.findMemSeg(0xFF0).getDataBytes(0xFF0, 3));
    }

    [Fact]
    public void A_Pasted_Column_Fills_The_Curve()
    {
        var (parser, s19) = Load(DataFile("engine.s19"));
        var curve = (A2LCHARACTERISTIC)parser.Project.CharDict["WarmupCurve"];
        ICharValue value = CharacteristicValue.getValue<CurveValue>(s19, curve);
        // One value per line fills the curve's values in order.
        Assert.Equal(PasteResult.Ok, value.pasteClipboardString("11\r\n12\r\n13", s19, null));
        Assert.Equal(new[] { 11.0, 12.0, 13.0 }, (double[])((ICharValue)CharacteristicValue.getValue<CurveValue>(s19, curve)).Value);
    }

    [Fact]
    public void A_Physical_Value_Stops_At_Its_Upper_Limit()
    {
        var (parser, s19) = Load(DataFile("engine.s19"));
        ICharValue value = CharacteristicValue.getValue<SingleValue>(s19, (A2LCHARACTERISTIC)parser.Project.CharDict["IdleTemp"]);
        value.Value = 200.0;
        // Already at the upper limit of 200, an increment by 1 returns false and leaves the value
        // unchanged.
        Assert.False(value.increment(s19, 1, null));
        Assert.Equal(200.0, (double)value.Value);
    }

    [Fact]
    public void Difference_Deposited_Axis_Adds_Raw_Steps()
    {
        var (parser, s19) = Load(DataFile("engine.s19"));
        var curve = (A2LCHARACTERISTIC)parser.Project.CharDict["WarmupCurve"];
        // Stored 80, 120, 160 as differences give raw 80, 200, 360: 0, 60, 140 degC.
        curve.getNodeList<A2LAXIS_DESCR>()[0].Deposit = DEPOSIT_TYPE.DIFFERENCE;
        ICharValue value = CharacteristicValue.getValue<CurveValue>(s19, curve);
        Assert.Equal(new[] { 0.0, 60.0, 140.0 }, value.AxisValue[0]);
        // Writing back must store differences again, or the re-read axis would not match.
        Assert.True(CharacteristicValue.setValue(s19, value));
        Assert.Equal(new[] { 0.0, 60.0, 140.0 }, ((ICharValue)CharacteristicValue.getValue<CurveValue>(s19, curve)).AxisValue[0]);
    }

    [Fact]
    public void PAR_Curve_Reads_Back_With_Its_Axis()
    {
        var (parser, s19) = Load(DataFile("engine.s19"));
        var module = parser.Project.getNode<A2LMODULE>(true);
        var file = Path.GetTempFileName();
        Assert.Equal(2, PARFile.save(DataFile("engine.a2l"), s19, module, file, ""));
        // The PAR file, read back with the module, must restore WarmupCurve's axis as well as its
        // values.
        var curve = PARFile.open(file, module).Values.Single(v => v.Characteristic.Name == "WarmupCurve");
        Assert.Equal(new[] { 0.0, 20.0, 40.0 }, curve.AxisValue[0]);
    }

    [Fact]
    public void Entries_Before_The_Axis_Are_Stepped_Over_Read_And_Written()
    {
        // The curve's first two bytes (3 and 0) become an identification and a rescale count.
        var a2l = Path.GetTempFileName();
        // IDENTIFICATION and NO_RESCALE_X take positions 1 and 2, moving the axis to 3 and the
        // values to 4. The values still read 10, 20, 30, so the entries before the axis are
        // stepped over.
        File.WriteAllText(a2l, File.ReadAllText(DataFile("engine.a2l")).Replace("NO_AXIS_PTS_X 1 UBYTE\n      AXIS_PTS_X 2 UWORD INDEX_INCR DIRECT\n      FNC_VALUES 3",
            "IDENTIFICATION 1 UBYTE\n      NO_RESCALE_X 2 UBYTE\n      AXIS_PTS_X 3 UWORD INDEX_INCR DIRECT\n      FNC_VALUES 4"));
        var parser = new A2LParser();
        Assert.True(parser.parse(a2l));
        var s19 = bravelia.ASAP2.Values.DataFile.open(DataFile("engine.s19"), parser.Project.getNode<A2LMODULE>(true).createInitialMemorySegments(false));
        var curve = (A2LCHARACTERISTIC)parser.Project.CharDict["WarmupCurve"];
        ICharValue value = CharacteristicValue.getValue<CurveValue>(s19, curve);
        Assert.Equal(new[] { 10.0, 20.0, 30.0 }, (double[])value.Value);
        value.Value = new[] { 11.0, 12.0, 13.0 };
        Assert.True(CharacteristicValue.setValue(s19, value));
        Assert.Equal(new[] { 11.0, 12.0, 13.0 }, (double[])((ICharValue)CharacteristicValue.getValue<CurveValue>(s19, curve)).Value);
        // IdleTemp's bytes at 0x1000, below the curve at 0x1010, must be unchanged by the curve
        // write.
        Assert.Equal(new byte[] { 0xC8, 0x00, 0x00, 0x00 }, s19.findMemSeg(0x1000).getDataBytes(0x1000, 4));
    }

    [Fact]
    public void A_Bit_Field_Write_Keeps_The_Bits_Beside_It()
    {
        var (parser, s19) = Load(DataFile("engine.s19"));
        var idle = (A2LCHARACTERISTIC)parser.Project.CharDict["IdleTemp"];
        // Stored 0x00C8: the field 0x00F0 holds 12. Raw 26 (0x1A) is cut to its four bits.
        idle.Bitmask = 0x00F0;
        // Raw format puts the number straight into the bit field with no conversion.
        ICharValue value = CharacteristicValue.getValue<SingleValue>(s19, idle, bravelia.Helpers.ValueObjectFormat.Raw);
        value.Value = 26.0;
        Assert.True(CharacteristicValue.setValue(s19, value));
        // Reading gives 0x00C8 & 0x00F0 = 0xC0, shifted down 4 to 12. Writing 26 = 0x1A keeps 0xA,
        // which is shifted back to 0xA0 and merged with the untouched 0x08. The result 0x00A8 is
        // stored low byte first.
        Assert.Equal(new byte[] { 0xA8, 0x00 }, s19.findMemSeg(0x1000).getDataBytes(0x1000, 2));
    }

    [Fact]
    public void Percent_Multiply_And_Divide_Scale_The_Original()
    {
        // 200 times 50 percent gives 100, and 200 divided by 50 percent gives 400.
        Assert.Equal(100.0, CharacteristicValue.modifyMulFunc(200, 50, true));
        Assert.Equal(400.0, CharacteristicValue.modifyDivFunc(200, 50, true));
    }

    [Fact]
    public void Shared_Axis_Points_Step_Over_A_Reserved_Byte()
    {
        // Shared axis points at 0x100F: a reserved byte, then the curve's count 3 and its points.
        var a2l = Path.GetTempFileName();
        // A layout with a reserved byte before the count and the points, and an AXIS_PTS at 0x100F
        // using it, are inserted before IdleTemp.
        File.WriteAllText(a2l, File.ReadAllText(DataFile("engine.a2l")).Replace("    /begin CHARACTERISTIC IdleTemp",
            "    /begin RECORD_LAYOUT RL_AXIS\n      RESERVED 1 BYTE\n      NO_AXIS_PTS_X 2 UBYTE\n      AXIS_PTS_X 3 UWORD INDEX_INCR DIRECT\n    /end RECORD_LAYOUT\n" +
            "    /begin AXIS_PTS WarmupAxis \"\" 0x100F CoolantTemp RL_AXIS 0 Temp 3 -40 200\n    /end AXIS_PTS\n    /begin CHARACTERISTIC IdleTemp"));
        var parser = new A2LParser();
        Assert.True(parser.parse(a2l));
        var s19 = bravelia.ASAP2.Values.DataFile.open(DataFile("engine.s19"), parser.Project.getNode<A2LMODULE>(true).createInitialMemorySegments(false));
        // The points of an AXIS_PTS are read as a value block.
        ICharValue value = CharacteristicValue.getValue<ValBlkValue>(s19, (A2LAXIS_PTS)parser.Project.CharDict["WarmupAxis"]);
        Assert.Equal(new[] { 0.0, 20.0, 40.0 }, (double[])value.Value);
        value.Value = new[] { 0.0, 30.0, 40.0 };
        Assert.True(CharacteristicValue.setValue(s19, value));
        // The bytes are the reserved 00 at 0x100F and the count 03 at 0x1010, with 0x1011 skipped.
        // The UWORD points then start on the even address 0x1012, low byte first. They read 0x0050
        // (raw 80, 0 degC) and 0x008C (raw 140, the new 30 degC).
        Assert.Equal(new byte[] { 0x00, 0x03, 0x00, 0x50, 0x00, 0x8C, 0x00 }, s19.findMemSeg(0x100F).getDataBytes(0x100F, 7));
    }
}
