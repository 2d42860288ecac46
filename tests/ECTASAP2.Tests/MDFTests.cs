using System;
using System.IO;
using System.Linq;
using bravelia.Helpers;
using bravelia.MDF;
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
            Assert.Equal(new[] { 0.0, 0.1, 0.2 }, samples.Select(s => Math.Round(s.X, 6)));
            Assert.Equal(new[] { 10.0, 15.0, 20.0 }, samples.Select(s => s.Y));
        }
    }
}
