/*
 * The test fixture builds an ASAP3 server over a simulated ECU. It sets up a communication client
 * with a device map and a raw RPM value, plus an Asap3Device holding one scaled RPM channel. It
 * also joins a loopback TCP pair and hands the server socket to the static Asap3Shared. Ask builds
 * a telegram, runs it through ParseCommand, and reads the answer that the parser writes back to
 * the client side. Because Asap3Shared is static, ClearAllData runs in the constructor, which
 * xUnit calls before each test, so LUNs restart for every test.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Asap3ClassLibrary;
using Xunit;

// An ASAP3 client (the test) talks to the library's command parser over a TCP connection on this machine;
// the channel lives in the simulated ECU behind the communication client.
public class ProtocolTests : IDisposable
{
    private const string Device = "ASAPECU";
    private const ulong RpmAddress = 0x3100;
    private readonly VallaLin.SyneBex comm;
    private readonly Asap3Device device;
    /// <summary>
    /// Port 0 lets the system pick a free port; it is read back from LocalEndpoint when connecting.
    /// </summary>
    private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
    private readonly TcpClient client = new TcpClient();
    /// <summary>
    /// ParseCommand takes the log by ref and may add lines to it.
    /// </summary>
    private List<string> log = new List<string>();

    public ProtocolTests()
    {
        // The settings key gets the loopback IP before the communication module is looked up.
        Microsoft.Win32.Registry.SetValue(@"HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1");
        comm = VallaLin.ECTCommunicationModule.GetIps(false)[0].ECTCommObj;
        Assert.True(comm.SCO_InitComunicazione("Asap3.Tests"));
        comm.DevIDVAR[Device] = new GallaNor.DeviceMapClass { BitRate_Application = 500, LineString_Application = "CAN", LSBMSB = true };
        // 1201 counts of 0.25 rpm
        comm.SCO_WriteCAN_ArrayBytes_Versioni(Device, RpmAddress, new byte[] { 0xB1, 0x04 }, 0, 2);

        device = new Asap3Device("", Device, comm);
        // Reading the channel is expected to give 300.25, which is the raw 1201 (B1 04, low byte
        // first) times 0.25. The 10000 shows up in the answer at offset 14.
        device.channelsDictionary["RPM"] = new Asap3Channel("RPM", "rpm", RpmAddress, 2, 2, false, false, new GallaNor.ScaleConverter(0.25, 0, 0, 1), 0, 10000, 0.25f, "0.00");

        listener.Start();
        client.Connect(IPAddress.Loopback, ((IPEndPoint)listener.LocalEndpoint).Port);
        // The accepted socket is the server end, so every answer ParseCommand writes arrives on
        // client's stream.
        Asap3Shared.TCPclient = listener.AcceptSocket();
        Asap3Shared.ASAP3CommunicationMode = Asap3Shared.Transport.TCP_IP;
        Asap3Shared.ClearAllData();
    }

    public void Dispose()
    {
        client.Close();
        Asap3Shared.TCPclient.Close();
        listener.Stop();
        comm.LiberaClientEChiudiServer();
    }

    /// <summary>
    /// Big-endian 16 bits: 300 gives 01 2C.
    /// </summary>
    private static byte[] Word(int value) => new[] { (byte)(value >> 8), (byte)value };

    private static byte[] Text(string s)
    {
        var b = Encoding.UTF8.GetBytes(s);
        // A string is its byte length as a word, then its bytes, padded to an even count. For
        // example, "ECU.A2L" becomes 00 07, seven bytes and one zero byte.
        return Word(b.Length).Concat(b).Concat(new byte[b.Length % 2]).ToArray();
    }

    // A telegram: overall length, command, parameters, checksum; the answer comes back on the connection.
    private byte[] Ask(short command, bool writeAuthorized, params byte[][] parameters)
    {
        var body = Word(command).Concat(parameters.SelectMany(p => p)).ToArray();
        // The length word counts itself and the two zero checksum bytes. For example,
        // GET_PARAMETER with a LUN and "RPM" has a body of 2+2+6 = 10 bytes, so the length is 14.
        var telegram = Word(body.Length + 4).Concat(body).Concat(new byte[2]).ToArray();
        short parsed = 0;
        Asap3Shared.ParseCommand(device, telegram, ref parsed, ref log, writeAuthorized, false);
        Assert.Equal(command, parsed);
        var stream = client.GetStream();
        var head = new byte[2];
        Assert.Equal(2, stream.Read(head, 0, 2));
        // The first word is the whole answer length including itself, so two fewer bytes remain to
        // be read.
        var answer = new byte[(head[0] << 8 | head[1]) - 2];
        // A single Read may return fewer bytes than asked, so the loop runs until the answer is
        // complete.
        for (int read = 0; read < answer.Length;) read += stream.Read(answer, read, answer.Length - read);
        return head.Concat(answer).ToArray();
    }

    /// <summary>
    /// The status follows the length word and the command word.
    /// </summary>
    private static int Status(byte[] answer) => answer[4] << 8 | answer[5];

    /// <summary>
    /// Floats travel big-endian, while BitConverter here reads little-endian, hence the Reverse.
    /// </summary>
    private static float Single(byte[] answer, int at) => BitConverter.ToSingle(answer.Skip(at).Take(4).Reverse().ToArray(), 0);

    private short OpenEmulator()
    {
        var answer = Ask(Asap3Shared.SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND, false, Text("ECU.A2L"), Text("ECU.HEX"), Word(0));
        Assert.Equal(0, Status(answer));
        // The LUN of the opened emulator follows the status word.
        return (short)(answer[6] << 8 | answer[7]);
    }

    [Fact]
    public void ClientIdentifiesReadsAndWritesAChannelOfTheEcu()
    {
        Asap3Shared.SetServerName("ECT", "1.0");
        var identify = Ask(Asap3Shared.IDENTIFY_COMAMND, false, Word(1), Text("INCA"));
        Assert.Contains("ECT 1.0", Encoding.UTF8.GetString(identify));
        Assert.Equal("INCA", Asap3Shared.AusyName);

        short lun = OpenEmulator();
        // ClearAllData ran in the constructor, so the first emulator of each test gets LUN 1.
        Assert.Equal(1, lun);
        var read = Ask(Asap3Shared.GET_PARAMETER_COMMAND, false, Word(lun), Text("RPM"));
        Assert.Equal(0, Status(read));
        Assert.Equal(300.25f, Single(read, 6));
        Assert.Equal(10000f, Single(read, 14));

        var value = Enumerable.Reverse(BitConverter.GetBytes(1000.5f)).ToArray();
        Assert.Equal(0, Status(Ask(Asap3Shared.SET_PARAMETER_COMMAND, true, Word(lun), Text("RPM"), value)));
        var ecu = new byte[3];
        // The two raw bytes start at index 1, low byte first. 4002 is 1000.5 divided by 0.25.
        Assert.Equal(2, comm.SCO_ReadCAN_ArrayBytes_Versioni(true, Device, RpmAddress, ref ecu, 2));
        Assert.Equal(4002, ecu[1] | ecu[2] << 8);
        Assert.Equal(1000.5f, Single(Ask(Asap3Shared.GET_PARAMETER_COMMAND, false, Word(lun), Text("RPM")), 6));
    }

    [Fact]
    public void RefusedWritesUnknownNamesAndEmulatorsAnswerWithAnError()
    {
        short lun = OpenEmulator();
        var value = Enumerable.Reverse(BitConverter.GetBytes(1.0f)).ToArray();
        var refused = Ask(Asap3Shared.SET_PARAMETER_COMMAND, false, Word(lun), Text("RPM"), value);
        // Errors answer with status 0xFFFF and a message text; the unchanged read afterwards shows
        // that nothing reached the ECU.
        Assert.Equal(0xFFFF, Status(refused));
        Assert.Contains("Unauthorized Feature", Encoding.UTF8.GetString(refused));
        Assert.Equal(300.25f, Single(Ask(Asap3Shared.GET_PARAMETER_COMMAND, false, Word(lun), Text("RPM")), 6));

        Assert.Contains("Value name not found", Encoding.UTF8.GetString(Ask(Asap3Shared.GET_PARAMETER_COMMAND, false, Word(lun), Text("TEMP"))));
        // A LUN that was never opened gets the same answer as an unknown name.
        Assert.Contains("Value name not found", Encoding.UTF8.GetString(Ask(Asap3Shared.GET_PARAMETER_COMMAND, false, Word(lun + 1), Text("RPM"))));
    }

    [Fact]
    public void AnEarlierEmulatorStillAnswersAfterASecondIsOpened()
    {
        short first = OpenEmulator();
        var second = Ask(Asap3Shared.SELECT_DESCRIPTION_FILE_AND_BINARY_FILE_COMMAND, false, Text("GEAR.A2L"), Text("GEAR.HEX"), Word(0));
        // The second emulator's LUN is one more than the first.
        Assert.Equal(first + 1, second[6] << 8 | second[7]);
        var read = Ask(Asap3Shared.GET_PARAMETER_COMMAND, false, Word(first), Text("RPM"));
        Assert.Equal(0, Status(read));
        Assert.Equal(300.25f, Single(read, 6));
    }
}
