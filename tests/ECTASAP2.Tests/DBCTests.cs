/*
 * Checks DBCFile objects built in code: the raw frame layout for a signal beyond bit 64, and
 * renaming of standalone objects.
 */
using System.Collections.Generic;
using bravelia.DBC;
using Xunit;

public class DBCTests
{
    [Fact]
    public void Signal_Past_Bit_64_Lands_In_Its_Byte()
    {
        // A CAN FD frame: the signal sits in byte 8.
        var msg = new DBCFile.MsgType("FD", "");
        msg.addSignal(new DBCFile.SignalType("S", "") { Start = 64, Len = 8 });
        var data = msg.createRawData(new Dictionary<string, double> { ["S"] = 0x5A });
        // Start 64 with length 8 fills byte 64/8 = 8, and the array is nine bytes, just long
        // enough to hold it.
        Assert.Equal(new byte[] { 0, 0, 0, 0, 0, 0, 0, 0, 0x5A }, data);
    }

    [Fact]
    public void Environment_And_Attribute_Made_Alone_Can_Be_Renamed()
    {
        var env = new DBCFile.EnvironmentType("Env1", "");
        env.Name = "Env2";
        Assert.Equal("Env2", env.Name);
        var def = new DBCFile.AttribDefType("Attr1");
        def.Name = "Attr2";
        Assert.Equal("Attr2", def.Name);
    }
}
