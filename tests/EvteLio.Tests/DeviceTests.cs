/*
 * These tests exercise the oscilloscope's device protocol directly, without the window. Select
 * starts the libraries, the communication and the device list, then chooses the bench device and
 * returns its oscilloscope object. Each test then writes settings, a trigger or a channel list to
 * the simulated ECU. It checks the bytes that land in memory and whether the read-back comparison
 * confirms them. Bench.Grant is called before writes that must reach the ECU, and the last test
 * shows what happens to the channel list without it. The tests share the "ECU" collection, so they
 * run one at a time with the capture tests.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Xunit;

namespace EvteLio.Tests
{
    /// <summary>The device protocol of the oscilloscope (ProjectLibrary, OscilloscopeClass) against the simulated ECU.</summary>
    [Collection("ECU")]
    public class DeviceTests
    {
        // The libraries, the communication and the device list as FrmMDI's constructor starts them, then
        // the device chosen in the list.
        private static OscilloscopeClass Select(Bench bench)
        {
            // The language is chosen before the libraries start, with -1 as the argument.
            ElneTix.LanguageAndUIStaticClass.IndividuaLingua(-1);
            Assert.True(ProjectLibrary.InitECTLibraries(typeof(FrmMDI).Assembly));
            Assert.True(ProjectLibrary.ApriComunicazione());
            var devices = ProjectLibrary.ECTSharedDataClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(ProjectLibrary.MyRemoteDeviceManagementInterfaceObj, ProjectLibrary.MyRemotable32AgentInterfaceObj, ProjectLibrary.MyAlterParameter, "ECT Oscilloscope", false, false, false);
            // The bench's device must be the first row of the loaded list. Its OriginalDeviceIndex
            // row value is then checked as having an oscilloscope.
            Assert.Equal(Bench.Device, devices.Rows[0]["DeviceName"]);
            Assert.True(ProjectLibrary.ECTSharedDataClassObj.DtbHaOscilloscopio(Convert.ToInt32(devices.Rows[0]["OriginalDeviceIndex"])));
            using (var owner = new Form())
                Assert.Equal(MsgBoxResult.Yes, ProjectLibrary.SelectDevice(owner, Bench.Device));
            return ProjectLibrary.MyOscilloscope;
        }

        [Fact]
        public void SelectingADeviceReadsItsOscilloscopeTable()
        {
            using (var bench = new Bench())
            {
                var osc = Select(bench);
                Assert.Equal(4, osc.MaximumChannelCount);
                Assert.Equal(new[] { "*20", "*21" }, osc.OscilloscopeChannels.Select(c => c.name).ToArray());
                // Sizes are in bytes: a 2-byte rpm channel and a 1-byte coolant channel.
                Assert.Equal(new[] { 2, 1 }, osc.OscilloscopeChannels.Select(c => c.size).ToArray());
                Assert.Equal(Bench.DataAddress, (uint)osc.XA_DataAddress.adress);
                Assert.NotNull(osc.currentEctDeviceScalingTable);
            }
        }

        [Fact]
        public void AcquisitionSettingsAreWrittenToTheEcuAndConfirmedByReadBack()
        {
            using (var bench = new Bench())
            {
                var osc = Select(bench);
                Bench.Grant(0x05);
                // 1000 rpm is 4000 counts of the trigger channel.
                Assert.True(osc.SendTrigger("*20", (byte)ProjectLibrary.OscilloscopeTrigger_e.risinig_edge, "1000"));
                // 1000 rpm at 0.25 rpm a count is 4000 = 0x0FA0, stored little-endian as A0 0F.
                Assert.Equal(new byte[] { 0xA0, 0x0F }, Bench.Memory(0x3010, 2));
                Assert.True(osc.UITriggerDataMatchECUTriggerData("*20", 1, "1000"));
                // The same level with trigger mode 2 is not confirmed, so the read-back compares
                // the mode as well as the level.
                Assert.False(osc.UITriggerDataMatchECUTriggerData("*20", 2, "1000"));

                osc.SendPeriodAndDataBufferUsage(2, 50, 30);
                Assert.True(osc.UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(2, 50, 30));
                // Changing only the last of the three values breaks the match, so all three are
                // compared.
                Assert.False(osc.UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(2, 50, 40));

                osc.selectedChannelFactoryNamesList.AddRange(new[] { "*20", "*21" });
                Assert.True(osc.SendAcquiredChannelsList());
                Assert.Equal(new byte[] { 0x00, 0x21, 0, 0, 0x04, 0x21, 0, 0 }, Bench.Memory(Bench.ChannelListAddress, 8));
                Assert.True(osc.UIAcquiredChannelsListMatchesECUAcquiredChannelsList());
                osc.selectedChannelFactoryNamesList.Reverse();
                // Reversing the selected list makes the match fail, so the comparison depends on
                // channel order and not only on which channels are listed.
                Assert.False(osc.UIAcquiredChannelsListMatchesECUAcquiredChannelsList());
            }
        }

        [Fact]
        public void AChannelListOfTwoByteSlotsIsWrittenAndConfirmed()
        {
            using (var bench = new Bench())
            {
                // The list register's static-table entry (9, at 0x10000 + 9 * 6) says 2-byte slots.
                Bench.Memory(0x10000u + 9 * 6 + 4, new byte[] { 2 });
                var osc = Select(bench);
                Bench.Grant(0x05);
                osc.selectedChannelFactoryNamesList.AddRange(new[] { "*20", "*21" });
                Assert.True(osc.SendAcquiredChannelsList());
                // With 2-byte slots the same two channels take 4 bytes, one 2-byte entry each.
                Assert.Equal(new byte[] { 0x00, 0x21, 0x04, 0x21 }, Bench.Memory(Bench.ChannelListAddress, 4));
                Assert.True(osc.UIAcquiredChannelsListMatchesECUAcquiredChannelsList());
            }
        }

        [Fact]
        public void TriggerLevelsTheChannelCannotHoldAreRefused()
        {
            using (var bench = new Bench())
            {
                var osc = Select(bench);
                Assert.True(osc.SendTrigger("*20", 1, "1000"));
                // 20000 rpm would be 80000 counts, more than the 2-byte reference register holds: what
                // the ECU holds is not that level, so the read-back does not confirm it (start stays off).
                osc.SendTrigger("*20", 1, "20000");
                Assert.False(osc.UITriggerDataMatchECUTriggerData("*20", 1, "20000"));
                Assert.NotEqual(new byte[] { 0x80, 0x38 }, Bench.Memory(0x3010, 2));
                // Text is no level at all.
                ProjectLibrary.OscilloscopeErrorList.Clear();
                // A level that is not a number is refused, and the error list records why.
                Assert.False(osc.SendTrigger("*20", 1, "fast"));
                Assert.Contains(ProjectLibrary.OscilloscopeError.InvalidTriggerChannelValue, ProjectLibrary.OscilloscopeErrorList);
                // A 1-byte signed channel has no reference register of its kind.
                ProjectLibrary.OscilloscopeErrorList.Clear();
                // For the 1-byte signed coolant channel no suitable reference register is found,
                // so the trigger is refused with its own error.
                Assert.False(osc.SendTrigger("*21", 1, "50"));
                Assert.Contains(ProjectLibrary.OscilloscopeError.UnableToFindSuitableTriggerChannelReferenceValue, ProjectLibrary.OscilloscopeErrorList);
            }
        }

        [Fact]
        public void WithoutTheInterfacesRightsTheChannelListIsNeverConfirmed()
        {
            using (var bench = new Bench())
            {
                var osc = Select(bench);
                osc.selectedChannelFactoryNamesList.Add("*20");
                ProjectLibrary.OscilloscopeErrorList.Clear();
                osc.SendAcquiredChannelsList();
                // Without Grant nothing reaches the list register, which still reads four zero
                // bytes. The error list shows that the channel's address could not be found.
                Assert.Equal(new byte[4], Bench.Memory(Bench.ChannelListAddress, 4));
                Assert.False(osc.UIAcquiredChannelsListMatchesECUAcquiredChannelsList());
                Assert.Contains(ProjectLibrary.OscilloscopeError.UnableToFindAddressChannel, ProjectLibrary.OscilloscopeErrorList);
            }
        }
    }
}
