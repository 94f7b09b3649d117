/*
 * Tests that CEDevice.OpenDevice yields a nonzero handle when WDT_CHIPTYPE is set and fails when
 * it is cleared, and that CloseDevice zeroes the handle and returns false when none is open.
 */
using System;
using Xunit;

namespace Advantech.WinCE.Tests
{
    public class CEDeviceTests
    {
        [Fact]
        public void OpenDeviceAndCloseDeviceKeepHandle()
        {
            Environment.SetEnvironmentVariable("WDT_CHIPTYPE", "4");
            CEDevice device = new CEDevice();
            Assert.True(device.OpenDevice("WDT1:"));
            Assert.NotEqual(IntPtr.Zero, device.handle);
            Assert.True(device.CloseDevice());
            Assert.Equal(IntPtr.Zero, device.handle);
            // The handle is already zero after the first close, so a second close must report
            // failure.
            Assert.False(device.CloseDevice());
        }

        [Fact]
        public void FailedOpenLeavesHandleZero()
        {
            // Clearing the variable is what makes the open below fail.
            Environment.SetEnvironmentVariable("WDT_CHIPTYPE", null);
            CEDevice device = new CEDevice();
            Assert.False(device.OpenDevice("WDT1:"));
            Assert.Equal(IntPtr.Zero, device.handle);
            Assert.False(device.CloseDevice());
        }
    }
}
