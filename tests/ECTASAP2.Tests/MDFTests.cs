/*
 * Round-trips measurement data files through MDFWriter and MDFReader in the V3 and V4 formats.
 * Conversion blocks are tested alone by writing them to a MemoryStream and reading them back.
 * Several tests write a small file, then patch bytes at offsets found by searching the
 * ASCII-decoded content for block tags before reopening it; OpenPatched holds the shared steps.
 * Readers and writers sit in using blocks so each file is disposed before it is read, copied or
 * compared. One test sets the static MDFReader.encodingFoundInIDBLOCK, which stays set for the
 * rest of the process.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using bravelia.ASAP2;
using bravelia.Helpers;
using bravelia.MDF;
using bravelia.MDF.V4;
using Xunit;

public class MDFTests
{
    [Theory]
    [InlineData(MDFType.V3)]
    [InlineData(MDFType.V4)]
    public void Written_File_Reads_Back_The_Same_Samples(MDFType type)
    {
        var path = Path.GetTempFileName();
        using (var writer = new MDFWriter("tester", "lab", "engine", "idle", "run 1", type))
        {
            int handle = writer.createChannelGroup("group 1");
            // phys = 0.5 * raw - 40
            writer.addMeasurement(handle, "CoolantTemp", "degC", -40, 200, DATA_TYPE.UWORD, BYTEORDER_TYPE.MSB_LAST, "coolant", new[] { -40.0, 0.5 });
            for (int i = 0; i < 3; i++)
                Assert.True(writer.addDataEntry(handle, 0.1 * i, BitConverter.GetBytes((ushort)(100 + i * 10))));
            Assert.True(writer.save(path));
        }

        using (var reader = MDFReader.open(path))
        {
            var channel = reader.OpenChannels.Single(c => c.Name == "CoolantTemp");
            var samples = reader.enumSamples(channel).ToArray();
            // Times 0.1 * i are rounded to 6 places because they are not exact in binary.
            Assert.Equal(new[] { 0.0, 0.1, 0.2 }, samples.Select(s => Math.Round(s.X, 6)));
            // Raw 100, 110 and 120 give 0.5 * 100 - 40 = 10, then 15 and 20.
            Assert.Equal(new[] { 10.0, 15.0, 20.0 }, samples.Select(s => s.Y));
        }
    }

    [Fact]
    public void Group_Data_Reads_Numbers_After_A_Text_Channel()
    {
        var path = Path.GetTempFileName();
        using (var writer = new MDFWriter("tester"))
        {
            // The group starts with a two-byte text channel, so each record is 'N', 0 followed by
            // the UWORD.
            int handle = writer.addRawData("group", 2, "Gear", null, SignalType.STRING);
            writer.addMeasurement(handle, "CoolantTemp", "degC", -40, 200, DATA_TYPE.UWORD, BYTEORDER_TYPE.MSB_LAST, "coolant");
            for (int i = 0; i < 3; i++)
                Assert.True(writer.addDataEntry(handle, i, new byte[] { (byte)'N', 0, (byte)(100 + i), 0 }));
            Assert.True(writer.save(path));
        }
        using (var reader = MDFReader.open(path))
        {
            Assert.True(reader.getData(reader.OpenChannels.Single(c => c.Name == "CoolantTemp").CGBlock, out double[][] values));
            // values[2] comes from record bytes 2 and 3 after the text channel, and equals raw 100
            // + i because no factors were given.
            Assert.Equal(new[] { 100.0, 101.0, 102.0 }, values[2]);
        }
    }

    [Theory]
    [InlineData(MDFType.V3)]
    [InlineData(MDFType.V4)]
    public void DAQ_List_Keeps_Its_Times_When_The_Clock_Jumps_Back(MDFType type)
    {
        var parser = new A2LParser();
        Assert.True(parser.parse(Path.Combine(Path.GetDirectoryName(typeof(MDFTests).Assembly.Location), "data", "engine.a2l")));
        var path = Path.GetTempFileName();
        using (var writer = new MDFWriter(type: type))
        {
            // The channel group is built from the A2L measurement CoolantTemp.
            int handle = writer.addMeasurements(0, new A2LCONVERSION_REF[] { parser.Project.MeasDict["CoolantTemp"] });
            foreach (var t in new[] { 100.0, 100.1, 50.0, 50.2 })
                Assert.True(writer.addDataEntry(handle, t, BitConverter.GetBytes((ushort)100)));
            Assert.True(writer.save(path));
        }
        using (var reader = MDFReader.open(path))
        {
            var samples = reader.enumSamples(reader.OpenChannels.Single(c => c.Name == "CoolantTemp")).ToArray();
            // Times are taken relative to the first record, so 100 gives 0 and 100.1 gives 0.1.
            // The jump back adds nothing (50 gives 0.1), and the next step of 0.2 continues from
            // there (50.2 gives 0.3).
            Assert.Equal(new[] { 0.0, 0.1, 0.1, 0.3 }, samples.Select(s => Math.Round(s.X, 6)));
        }
    }

    [Fact]
    public void Text_Range_Conversion_Reads_Back()
    {
        var cc = new CCBLOCKV4(ConversionType.TextRange, "");
        cc.KeyValuePairs["low"] = new sRange { Min = 0, Max = 10 };
        cc.KeyValuePairs["high"] = new sRange { Min = 11, Max = 20 };
        cc.DefaultText = "none";
        var ms = new MemoryStream();
        cc.writeBlock(new BinaryWriter(ms));
        ms.Position = 0;
        var read = new CCBLOCKV4(new BinaryReader(ms));
        Assert.Equal("none", read.DefaultText);
        Assert.Equal(11.0, ((sRange)read.KeyValuePairs["high"]).Min);
        Assert.Equal(10.0, ((sRange)read.KeyValuePairs["low"]).Max);
    }

    [Fact]
    public void Saving_An_Opened_File_Keeps_Its_Content()
    {
        // The UTF-8 name takes one byte more than its characters, which moves its block end to the next 8-byte slot.
        var path = Path.GetTempFileName();
        using (var writer = new MDFWriter("tester"))
        {
            int handle = writer.createChannelGroup("group");
            writer.addMeasurement(handle, "\u00d6l_Temp", "degC", -40, 200, DATA_TYPE.UWORD, BYTEORDER_TYPE.MSB_LAST, "oil");
            Assert.True(writer.addDataEntry(handle, 0, BitConverter.GetBytes((ushort)100)));
            Assert.True(writer.save(path));
        }
        var copy = Path.GetTempFileName();
        File.Copy(path, copy, true);
        using (var reader = MDFReader.open(path))
            reader.save(copy);
        // The copy starts as the original file, and after the opened file is saved into it, both
        // must match byte for byte.
        Assert.Equal(File.ReadAllBytes(path), File.ReadAllBytes(copy));
    }

    [Fact]
    public void Saving_An_Opened_File_Keeps_Its_Record_ID()
    {
        var path = Path.GetTempFileName();
        using (var writer = new MDFWriter("tester"))
        {
            int handle = writer.createChannelGroup("group");
            writer.addMeasurement(handle, "Oil_Temp", "degC", -40, 200, DATA_TYPE.UWORD, BYTEORDER_TYPE.MSB_LAST, "oil");
            Assert.True(writer.addDataEntry(handle, 0, BitConverter.GetBytes((ushort)100)));
            Assert.True(writer.save(path));
        }
        // The channel group's record ID (8 bytes at 72 in its block) is 2.
        var bytes = File.ReadAllBytes(path);
        // ASCII decoding maps each byte to one character, so the string index is also the byte
        // offset. Only the low byte of the ID is set.
        bytes[System.Text.Encoding.ASCII.GetString(bytes).IndexOf("##CG") + 72] = 2;
        File.WriteAllBytes(path, bytes);
        var copy = Path.GetTempFileName();
        File.Copy(path, copy, true);
        using (var reader = MDFReader.open(path))
            reader.save(copy);
        // The saved copy must keep record ID 2 and match the patched bytes.
        Assert.Equal(bytes, File.ReadAllBytes(copy));
    }

    // Three records (times 0, 0.1, 0.2) of one UWORD channel holding raw; patch gets the file's bytes and
    // where its first two "CN" (V3: time and data channel; bit offset at 186, bit count at 188, rate at 210).
    static MDFReader OpenPatched(MDFType type, ushort raw, Action<byte[], int, int> patch)
    {
        var path = Path.GetTempFileName();
        using (var writer = new MDFWriter("tester", type: type))
        {
            int handle = writer.createChannelGroup("group");
            writer.addMeasurement(handle, "Oil_Temp", "degC", -40, 200, DATA_TYPE.UWORD, BYTEORDER_TYPE.MSB_LAST, "oil");
            for (int i = 0; i < 3; i++)
                Assert.True(writer.addDataEntry(handle, 0.1 * i, BitConverter.GetBytes(raw)));
            Assert.True(writer.save(path));
        }
        var bytes = File.ReadAllBytes(path);
        // One character per byte again, so IndexOf gives byte offsets.
        var text = Encoding.ASCII.GetString(bytes);
        int time = text.IndexOf("CN");
        patch(bytes, time, text.IndexOf("CN", time + 1));
        File.WriteAllBytes(path, bytes);
        // The reader is returned open, and callers dispose it.
        return MDFReader.open(path);
    }

    [Fact]
    public void A_12_Bit_Channel_Across_A_Byte_Boundary_Reads_All_Its_Bits()
    {
        // 0xABC0 is stored as C0 AB on a little-endian machine. Raising the bit offset by 4 and
        // setting the count to 12 selects bits 4 to 15, which span both bytes and give 0xABC.
        using (var reader = OpenPatched(MDFType.V3, 0xABC0, (b, time, cn) => { b[cn + 186] += 4; b[cn + 188] = 12; }))
            Assert.Equal(0xABC, reader.enumSamples(reader.OpenChannels.Single(c => c.Name == "Oil_Temp")).First().Y);
    }

    [Fact]
    public void Float_Export_Times_A_Master_Without_Bits_By_Its_Rate()
    {
        // With no bits, the time channel is timed by its rate of 0.5, so records 0, 1 and 2 get
        // times 0, 0.5 and 1.
        using (var reader = OpenPatched(MDFType.V3, 100, (b, time, cn) => { b[time + 188] = 0; BitConverter.GetBytes(0.5).CopyTo(b, time + 210); }))
        {
            reader.getDataF(reader.OpenChannels.Where(c => c.Name == "Oil_Temp").ToList(), out var values);
            Assert.Equal(new[] { 0f, 0.5f, 1f }, values[0].Select(p => p.X));
        }
    }

    [Fact]
    public void V3_Text_Range_Conversion_Reads_Back()
    {
        var cc = new bravelia.MDF.V3.CCBLOCK(ConversionType.TextRange, "");
        cc.KeyValuePairs["low"] = new sRange { Min = 0, Max = 10 };
        cc.KeyValuePairs["high"] = new sRange { Min = 11, Max = 20 };
        cc.DefaultText = "none";
        var ms = new MemoryStream();
        cc.writeBlock(new BinaryWriter(ms));
        ms.Position = 0;
        // The static encoding is set before reading, and the non-public constructor taking a
        // BinaryReader and an Encoding is reached through reflection.
        MDFReader.encodingFoundInIDBLOCK = Encoding.ASCII;
        var read = (bravelia.MDF.V3.CCBLOCK)Activator.CreateInstance(typeof(bravelia.MDF.V3.CCBLOCK),
            BindingFlags.NonPublic | BindingFlags.Instance, null, new object[] { new BinaryReader(ms), Encoding.ASCII }, null);
        Assert.Equal("none", read.DefaultText);
        Assert.Equal(11.0, ((sRange)read.KeyValuePairs["high"]).Min);
        Assert.Equal(10.0, ((sRange)read.KeyValuePairs["low"]).Max);
    }

    // Params[3] = 0: exponential gives ln(((raw - P6) * P5 - P2) / P0) / P1, logarithmic the same with exp.
    [Theory]
    [InlineData(ConversionType.Exponential, Math.E, 1.0)]
    [InlineData(ConversionType.Logarithmic, 1.0, Math.E)]
    public void V3_Exponential_And_Logarithmic_Conversions(ConversionType type, double raw, double phys)
    {
        // With P0 to P6 = 1, 1, 0, 0, 1, 1, 0, exponential at raw e gives ln(e)/1 = 1, and
        // logarithmic at raw 1 gives exp(1) = e.
        var cc = new bravelia.MDF.V3.CCBLOCK(type, "") { Params = new[] { 1.0, 1, 0, 0, 1, 1, 0 } };
        Assert.Equal(phys, cc.toPhysical(raw), 9);
    }

    [Fact]
    public void Data_From_A_Later_Start_Gives_Its_First_Time_As_Minimum()
    {
        // Times 0, 0.1, 0.2 from 0.15 start at the record of 0.1.
        using (var reader = OpenPatched(MDFType.V3, 100, (b, time, cn) => { }))
        {
            var channel = reader.OpenChannels.Single(c => c.Name == "Oil_Temp");
            // From start 0.15, reading begins at the record of 0.1 just before it, and that time
            // is the minimum.
            Assert.True(reader.getRawData(0.15, double.MaxValue, channel, out _, out var limits));
            Assert.Equal(0.1, limits.Min, 6);
            // One unmanaged buffer holds three points and is freed in finally even when an assert
            // fails.
            var points = new[] { Marshal.AllocHGlobal(3 * DataPoint.Size) };
            try
            {
                // The buffer-filling getData must report the same minimum time as getRawData.
                Assert.True(reader.getData(ValueObjectFormat.Physical, 0.15, double.MaxValue, new[] { channel }, new uint[] { 3 }, points, out var limitsX, out _));
                Assert.Equal(0.1, limitsX[0].Min, 6);
            }
            finally { Marshal.FreeHGlobal(points[0]); }
        }
    }

    [Theory]
    [InlineData(ConversionType.Date)]
    [InlineData(ConversionType.Time)]
    public void V3_Date_And_Time_Conversions_Are_Written(ConversionType type)
    {
        var cc = new bravelia.MDF.V3.CCBLOCK(type, "");
        var ms = new MemoryStream();
        cc.writeBlock(new BinaryWriter(ms));
        // For both types, the written length must equal the block's declared size.
        Assert.Equal(cc.BlockSize, ms.Length);
    }

    [Fact]
    public void V4_Header_Reads_Its_Start_Angle()
    {
        // The header's data starts at 136: flags at 150, a reserved byte, the start angle at 152.
        using (var reader = OpenPatched(MDFType.V4, 100, (b, time, cn) => { b[150] = 1; BitConverter.GetBytes(1.5).CopyTo(b, 152); }))
            Assert.Equal(1.5, ((HDBLOCKV4)reader.Header).StartAngle);
    }
}
