/*
 * Checks that, with no dongle attached, Connect returns false and IsDeviceConnected stays false,
 * then disposes the device through the using block.
 */
using Xunit;

namespace Telbebex.Hardware.Tests
{
    public class UsbHidDeviceTests
    {
        [Fact]
        public void Connect_WithoutTheDongle_ReportsNotConnected()
        {
            using (var device = new UsbHidDevice(0x1209, 0x3210))
            {
                Assert.False(device.Connect());
                Assert.False(device.IsDeviceConnected);
            }
        }
    }
}
