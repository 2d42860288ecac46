/*
 * Three checks on the bravelia comm helpers. The first enqueues one CAN frame on the shared
 * CANFrameQueue singleton with file logging on, then reads both the CSV log and the J1939 queue
 * that the same enqueue fills. The second runs a LIN provider whose receive hands out a single
 * frame, and counts what reaches LINFrameQueue. The third converts physical values to raw bytes
 * and back in both byte orders.
 */
using System.IO;
using bravelia.Comm.CAN;
using bravelia.Comm.LIN;
using bravelia.Helpers;
using Xunit;

public class FrameTests
{
    [Fact]
    public void Can_Frame_Is_Logged_To_Csv_And_Decoded_As_J1939()
    {
        // A fresh random folder keeps the log file from mixing with other runs.
        var dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(dir);
        string bus = "CAN1";
        // extended ID (bit 31), priority 0, PGN 0xFEF1, source address 5
        var frame = new CANFrame(ref bus, 0x80FEF105u, new byte[] { 1, 2, 0x41 }, false);

        CANFrameQueue.Instance.updateFileLogSetting(true, dir);
        CANFrameQueue.Instance.enqueueFrame(frame, null);
        // the log task writes every millisecond; frames still buffered at close are dropped
        System.Threading.Thread.Sleep(200);
        // Logging is switched off before the file is read, which closes the log file.
        CANFrameQueue.Instance.updateFileLogSetting(false, dir);

        var lines = File.ReadAllLines(Path.Combine(dir, CANFrameQueue.LOG_FILE));
        Assert.Equal("Time[s];Source;ID;Len;Data;ASCII", lines[0]);
        // The extended flag shows as "(X)" after the 29-bit ID. The ASCII column prints bytes 1
        // and 2 as dots and 0x41 as "A".
        Assert.EndsWith(";\"CAN1\";\"<- FEF105(X)\";3;\"01 02 41\";\"..A\"", lines[1]);

        // After bit 31 is masked, 0xFEF105 shifted right by 8 gives PGN 0xFEF1 (priority 0), and
        // the low byte 0x05 is the source.
        var j1939 = J1939FrameQueue.Instance.getFrames(out _);
        Assert.Equal(0xFEF1u, j1939[0].PGN);
        Assert.Equal(5, j1939[0].SourceAddress);
    }

    private sealed class OneFrameLin : LINProvider
    {
        private LINFrame mFrame;
        public OneFrameLin(LINFrame frame) { mFrame = frame; }
        public override bool isAvailable() => true;
        public override int send(byte id, byte[] data) => 0;
        public override void Close() { }
        public override int OnReceive(out LINFrame frame)
        {
            // Exchange returns the frame on the first call only. Every later call gets null and
            // answers 1, so the frame is queued once however often the loop polls.
            frame = System.Threading.Interlocked.Exchange(ref mFrame, null);
            return frame != null ? 0 : 1;
        }
        public void Run() { Start(); System.Threading.Thread.Sleep(200); Stop(); }
    }

    [Fact]
    public void Received_Lin_Frame_Is_Queued_Once()
    {
        string bus = "LIN1";
        // The queue is a singleton shared by all tests, so earlier frames must go before counting.
        LINFrameQueue.Instance.clear();
        new OneFrameLin(new LINFrame(ref bus, 0x10, new byte[] { 1, 2 }, false)).Run();
        Assert.Single(LINFrameQueue.Instance.getFrames(out _));
    }

    [Fact]
    public void Raw_Values_Round_Trip_In_Both_Byte_Orders()
    {
        // -2 as a signed 16-bit value is 0xFFFE, so big-endian order gives FF FE.
        byte[] big = (-2.0).getSingleRawValueBuffer(DATA_TYPE.SWORD, BYTEORDER_TYPE.MSB_FIRST);
        Assert.Equal(new byte[] { 0xFF, 0xFE }, big);
        Assert.Equal(-2.0, big.getSingleRawValue(0, DATA_TYPE.SWORD, BYTEORDER_TYPE.MSB_FIRST));
        byte[] little = 1000.0.getSingleRawValueBuffer(DATA_TYPE.ULONG, BYTEORDER_TYPE.MSB_LAST);
        // 1000 is 0x03E8, so little-endian order over four bytes gives E8 03 00 00.
        Assert.Equal(new byte[] { 0xE8, 0x03, 0, 0 }, little);
        Assert.Equal(1000.0, little.getSingleRawValue(0, DATA_TYPE.ULONG, BYTEORDER_TYPE.MSB_LAST));
    }
}
