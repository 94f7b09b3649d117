/*
 * Tests that two Watchdog instances opened on one device name share its state, and that an
 * unopened Watchdog ignores writes, reads zero or false, and refuses strobe and reboot.
 */
using System;
using Xunit;

namespace Advantech.WinCE.Driver.Tests
{
    public class WatchdogTests
    {
        [Fact]
        public void OpenedWatchdogWritesAndReadsTheDevice()
        {
            Environment.SetEnvironmentVariable("WDT_CHIPTYPE", "6");
            Environment.SetEnvironmentVariable("WDT_REBOOTED", "1");
            Watchdog writer = new Watchdog();
            // A separate reader shows that values set through the writer reach the device rather
            // than only the writer object.
            Watchdog reader = new Watchdog();
            Assert.True(writer.OpenDevice("WDT1:"));
            Assert.True(reader.OpenDevice("WDT1:"));
            Assert.Equal(6, reader.ChipType);
            writer.TimeOut = 3;
            Assert.Equal(3, reader.TimeOut);
            writer.Enable = true;
            Assert.True(reader.Enable);
            writer.Enable = false;
            Assert.False(reader.Enable);
            Assert.True(reader.Reboot);
            // Reboot is read from the environment on each access, so clearing WDT_REBOOTED flips
            // the next read to false.
            Environment.SetEnvironmentVariable("WDT_REBOOTED", null);
            Assert.False(reader.Reboot);
            Assert.True(writer.WDT_Strobe());
            Assert.True(writer.WDT_Reboot());
            writer.CloseDevice();
            reader.CloseDevice();
        }

        [Fact]
        public void UnopenedWatchdogIsRefused()
        {
            Watchdog watchdog = new Watchdog();
            // Writes before any open are dropped, so the reads below return the defaults 0 and
            // false.
            watchdog.TimeOut = 5;
            watchdog.Enable = true;
            Assert.Equal(0, watchdog.TimeOut);
            Assert.False(watchdog.Enable);
            Assert.False(watchdog.WDT_Strobe());
            Assert.False(watchdog.WDT_Reboot());
        }
    }
}
