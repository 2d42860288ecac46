/*
 * Prepares what the oscilloscope tests need and undoes part of it afterwards. It sets registry
 * values for the install folder, a loopback IP and the language, finds or sets up a database
 * server, and fills a fresh data folder with the OSC device database. It also writes the simulated
 * ECU's memory straight into the simulator's state file. The constructor keeps that order because
 * the device database is written through the server under the data folder just set. Memory, Grant
 * and Poke read and write the state file at fixed offsets, and Dispose drops the server connection
 * and kills agents started since construction.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using ECTDbClassLibrary;
using LandaVik;
using Microsoft.Win32;
using RemoteDeviceManagementInterface;
using Xunit;

namespace EvteLio.Tests
{
    /// <summary>
    /// What the oscilloscope finds at its start: the database manager 006 hosts in process, a data
    /// folder with the device OSC (an oscilloscope table and two channels enabled for it), and the
    /// simulated ECU whose static table points the device's channels at their addresses.
    /// </summary>
    public sealed class Bench : IDisposable
    {
        public const string Device = "OSC";
        /// <summary>
        /// ECU addresses of register *13 (the data buffer) and *9 (the channel address list), both
        /// 4 bytes wide in the static table.
        /// </summary>
        public const uint DataAddress = 0x4000, ChannelListAddress = 0x3020;

        // The simulated interface's state: a 4096-byte header (permission key at 8), then the ECU's memory.
        private static string StateFile => Path.Combine(Environment.GetEnvironmentVariable("TMPDIR") is string t && t != "" ? t : "/tmp", "EcbClientDLL-server.bin");
        /// <summary>
        /// Start of the static table in ECU memory; each entry takes 6 bytes, and entry n sits at
        /// StaticTable + n * 6.
        /// </summary>
        private const uint StaticTable = 0x10000;

        /// <summary>
        /// Ids of agent processes already running, so Dispose kills only those that appeared later.
        /// </summary>
        private readonly int[] agentsBefore;
        public readonly string Data;

        public Bench(int maximumChannels = 4)
        {
            string install = Install();
            Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Path", install);
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "IP", "127.0.0.1");
            Registry.SetValue(@"HKEY_CURRENT_USER\Software\PelreRen Srl\ECUCommClient\ECTSettings", "Default Language", 1);
            // Taken before the server is searched for or set up, so any agent appearing from here
            // on counts as new in Dispose.
            agentsBefore = RunningAgents();
            RemoteDeviceManagementStartStop.RemoteDeviceManagementStartStopClass starter = null;
            IRemoteDeviceManagementInterface server = null;
            // Fills server by ref; the assert stops the bench if no server could be found or set
            // up.
            Assert.True(ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(false, true, ref starter, ref server));
            Data = Path.Combine(Path.GetTempPath(), "evtelio" + Guid.NewGuid().ToString("N"));
            // Data is handed to Folders before anything is written under it.
            Folders.SET_Directory_Data_ECT(Data);
            string folder = Path.Combine(Data, "DEVICE", Device + ".DEV");
            Directory.CreateDirectory(folder);
            bool locked = false, encrypted = false, protectedDb = false;
            // Writes the device database as a Device-type database to DEVICE/OSC.DEV/OSC.XML.
            Assert.True(server.Remotable_Write_DATABASE_MACRO(Path.Combine(folder, Device + ".XML"), (int)LorneNex.DatabaseTypeEnum.Device, DeviceDatabase(maximumChannels), Device, false, false, false, "", ref locked, ref encrypted, ref protectedDb));
            // Entry 13, for example, goes to 0x10000 + 13 * 6 = 0x1004E as 00 40 00 00 04 00:
            // DataAddress least significant byte first, size 4, spare 0.
            foreach (var entry in StaticEntries) StaticEntry(entry.Item1, entry.Item2, entry.Item3);
            // Zeroes the areas the channels point at: 0x2100 holds rpm and coolant, 0x3000 the
            // registers up to 0x3050, and DataAddress the data buffer.
            Memory(0x2100, new byte[0x10]);
            Memory(0x3000, new byte[0x100]);
            Memory(DataAddress, new byte[0x100]);
            // Starts with no rights; a test grants reading or writing itself when it needs them.
            Grant(0);
        }

        public void Dispose()
        {
            // Errors while disconnecting are swallowed so the agent clean-up still runs.
            try { ProjectLibrary.ectserver?.DisconnectECServer(); } catch (Exception) { }
            ProjectLibrary.ectserver = null;
            // Only agents absent from the snapshot are killed; one that has already ended throws
            // and is passed over.
            foreach (int started in RunningAgents().Except(agentsBefore))
            {
                try { Process.GetProcessById(started).Kill(); } catch (Exception) { }
            }
        }

        public static string Install()
        {
            string dir = Path.GetDirectoryName(typeof(Bench).Assembly.Location);
            while (!File.Exists(Path.Combine(dir, "install", "Bin", "ECT32Agent.exe"))) dir = Path.GetDirectoryName(dir);
            return Path.Combine(dir, "install");
        }

        /// <summary>The interface's rights byte 11 (bit 0 reads ECU memory, bit 2 writes it): the test's own grant.</summary>
        public static void Grant(byte rights) => Poke(8 + 11, new[] { rights });

        /// <summary>Bytes into the simulated ECU's memory.</summary>
        public static void Memory(uint address, byte[] bytes) => Poke(4096L + address, bytes);

        /// <summary>
        /// Opens with FileShare.ReadWrite so the simulator can keep the file open. OpenOrCreate
        /// creates a missing file, and bytes beyond its end stay zero in the result.
        /// </summary>
        public static byte[] Memory(uint address, int count)
        {
            using (var f = new FileStream(StateFile, FileMode.OpenOrCreate, FileAccess.Read, FileShare.ReadWrite))
            {
                var b = new byte[count];
                f.Seek(4096L + address, SeekOrigin.Begin);
                f.Read(b, 0, count);
                return b;
            }
        }

        /// <summary>
        /// Writing past the end lengthens the file, so pokes at high addresses work on a fresh
        /// state file.
        /// </summary>
        private static void Poke(long offset, byte[] bytes)
        {
            using (var f = new FileStream(StateFile, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite))
            {
                f.Seek(offset, SeekOrigin.Begin);
                f.Write(bytes, 0, bytes.Length);
            }
        }

        // Static-table entry: 4 address bytes (least significant first), the size, a spare byte.
        private static void StaticEntry(int index, uint address, byte size) =>
            Memory(StaticTable + (uint)index * 6, BitConverter.GetBytes(address).Concat(new byte[] { size, 0 }).ToArray());

        // TabAdr, address, size of every channel of the device.
        private static readonly Tuple<int, uint, byte>[] StaticEntries =
        {
            Tuple.Create(1, 0x3000u, (byte)1), Tuple.Create(2, 0x3004u, (byte)4), Tuple.Create(3, 0x3008u, (byte)1),
            Tuple.Create(4, 0x300Cu, (byte)1), Tuple.Create(5, 0x3010u, (byte)2), Tuple.Create(6, 0x3014u, (byte)4),
            Tuple.Create(7, 0x3018u, (byte)1), Tuple.Create(8, 0x301Cu, (byte)1), Tuple.Create(9, ChannelListAddress, (byte)4),
            Tuple.Create(10, 0x3040u, (byte)1), Tuple.Create(11, 0x3044u, (byte)1), Tuple.Create(12, 0x3048u, (byte)1),
            Tuple.Create(13, DataAddress, (byte)4), Tuple.Create(14, 0x304Cu, (byte)2), Tuple.Create(15, 0x3050u, (byte)2),
            Tuple.Create(20, 0x2100u, (byte)2), Tuple.Create(21, 0x2104u, (byte)1),
        };

        /// <summary>
        /// Register names in TabAdr order: Registers[i] is *i+1, matching StaticEntries 1 to 15 and
        /// the sizes array below.
        /// </summary>
        private static readonly string[] Registers =
        {
            "XA_StartStopAddress", "XA_TriggerChannelAddressAddress", "XA_TriggerChannelVariableTypeAddress", "XA_TriggerTypeAddress",
            "XA_TriggerChannelReferenceValueAddress", "XA_PediodAddress", "XA_PediodMultplierAddress", "XA_ChannelCountAddress",
            "XA_ChannelAddressListAddress", "XA_DataBufferPercentageAddress", "XA_AfterTriggerEventDataBufferPercentageAddress",
            "XA_RecordingStatusAddress", "XA_DataAddress", "XA_RecordIndexAddress", "XA_RecordCountAddress",
        };

        /// <summary>Device OSC: registers *1..*15 (raw, unscaled), rpm *20 (2 bytes, 0.25 rpm a count, 0..10000)
        /// and coolant *21 (1 byte signed, degrees) enabled for the oscilloscope; at most 4 channels unless told.</summary>
        private static DataSet DeviceDatabase(int maximumChannels)
        {
            var ds = new DataSet(Device);
            ds.Tables.Add("TabCan").Columns.Add("Descrizione");
            ds.Tables["TabCan"].Rows.Add("Oscilloscope ECU");
            var micro = ds.Tables.Add("Microchip");
            micro.Columns.Add("MC_LSBMSB", typeof(bool));
            micro.Rows.Add(true);
            var line = ds.Tables.Add("CommunicationLineSettings");
            line.Columns.Add("Line"); line.Columns.Add("BitRate", typeof(int)); line.Columns.Add("Line_Kernel"); line.Columns.Add("BitRate_Kernel", typeof(int));
            line.Rows.Add("CAN", 500, "CAN", 500);
            var can = ds.Tables.Add("CAN_Id");
            foreach (string c in new[] { "ToEcu_App_CAN_Id", "App_CAN_Id", "ToEcu_Kernel_CAN_Id", "Kernel_CAN_Id" }) can.Columns.Add(c);
            can.Rows.Add("0x600", "0x680", "0x601", "0x681");
            var scalings = ds.Tables.Add("CalibrationScalings");
            scalings.Columns.Add("ID");
            foreach (string c in new[] { "G1", "O1", "G2", "O2" }) scalings.Columns.Add(c, typeof(double));
            scalings.Columns.Add("Type", typeof(int));
            // QUARTER differs from RAW only in G1, 0.25, the rpm channel's 0.25 rpm a count.
            scalings.Rows.Add("RAW", 1, 0, 0, 1, 1);
            scalings.Rows.Add("QUARTER", 0.25, 0, 0, 1, 1);
            var channels = ds.Tables.Add("Channels");
            foreach (string c in new[] { "FactoryName", "VarNameL0", "VarNameL1", "Address", "Format", "Channel_ScalingID", "Unit" }) channels.Columns.Add(c);
            channels.Columns.Add("NByte", typeof(int)); channels.Columns.Add("NByteSingleValue", typeof(int)); channels.Columns.Add("Type", typeof(int));
            channels.Columns.Add("TabAdr", typeof(int)); channels.Columns.Add("ELFVarType", typeof(int)); channels.Columns.Add("Signed", typeof(bool));
            channels.Columns.Add("MinGraph", typeof(double)); channels.Columns.Add("MaxGraph", typeof(double)); channels.Columns.Add("Oscilloscope", typeof(bool));
            // Byte sizes per register, the same as the static table's entries 1 to 15.
            byte[] sizes = { 1, 4, 1, 1, 2, 4, 1, 1, 4, 1, 1, 1, 4, 2, 2 };
            for (int i = 0; i < Registers.Length; i++)
            {
                // The largest unsigned value of the register's width, e.g. 65535 for 2 bytes.
                double max = sizes[i] == 1 ? 255 : sizes[i] == 2 ? 65535 : 4294967295d;
                // Registers are unscaled, unsigned, ELF type 1, and not offered to the
                // oscilloscope; TabAdr is i + 1.
                channels.Rows.Add(Registers[i], Registers[i], Registers[i], "0x0", "0", "RAW", "", sizes[i], sizes[i], 0, i + 1, 1, false, 0, max, false);
            }
            channels.Rows.Add("rpm", "Engine speed", "Engine speed", "0x0", "0.00", "QUARTER", "rpm", 2, 2, 0, 20, 1, false, 0, 10000, true);
            // Unlike rpm, coolant is signed, ELF type 2 and Type 256, with a graph range of -40 to
            // 127.
            channels.Rows.Add("coolant", "Coolant", "Coolant", "0x0", "0", "RAW", "C", 1, 1, 256, 21, 2, true, -40, 127, true);
            var osc = ds.Tables.Add("TabOscilloscope");
            osc.Columns.Add("Name"); osc.Columns.Add("value");
            // Each register's oscilloscope setting is "*" followed by its TabAdr, e.g. "*13" for
            // XA_DataAddress.
            for (int i = 0; i < Registers.Length; i++) osc.Rows.Add(Registers[i], "*" + (i + 1));
            osc.Rows.Add("MaximumChannelCount", maximumChannels.ToString());
            bool changed = false;
            // Runs VerificaMemoryMap over the finished set; whether it changed anything is
            // ignored.
            ZenbeDor.VerificaMemoryMap(ds, ref changed);
            return ds;
        }

        // Under Mono the agent's process is named after the runtime: it is found by its command line.
        private static int[] RunningAgents() =>
            Process.GetProcesses().Where(p => CommandLine(p.Id).Contains("ECT32Agent.exe")).Select(p => p.Id).ToArray();

        public static string CommandLine(int id)
        {
            // /proc is Linux-only, and any read error, such as a process that ended after being
            // listed, yields an empty string.
            try { return File.ReadAllText($"/proc/{id}/cmdline"); } catch (Exception) { return ""; }
        }
    }
}
