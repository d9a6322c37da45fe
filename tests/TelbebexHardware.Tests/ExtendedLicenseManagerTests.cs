using System.IO;
using Telbebex.Hardware.Managers;
using Xunit;

namespace Telbebex.Hardware.Tests
{
    public class ExtendedLicenseManagerTests
    {
        [Fact]
        public void CheckRdpAndVM_WithNoOtherSessionAndNoVMIndicator_Allow()
        {
            // No extended licence is cached, so only "no other session" and "not a VM" can allow.
            var manager = new ExtendedLicenseManager("3", Path.Combine(Path.GetTempPath(), "HardwareTests", "extended.png"));

            Assert.True(manager.CheckRDP("L-0001"));
            Assert.True(manager.CheckVM("L-0001"));
        }
    }
}
