/*
 * Tests RegistrationManager with no mini dongle attached and no licence server reachable, using a
 * cache folder under the system temp path. One test runs the dongle check twice, the second time
 * on a worker task with a 30-second limit. Another checks the parameter names carried by the
 * ArgumentNullExceptions. The last checks that the club version check is refused.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using Telbebex.Hardware.Dongles;
using Telbebex.Hardware.Managers;
using Xunit;

namespace Telbebex.Hardware.Tests
{
    public class RegistrationManagerTests
    {
        /// <summary>
        /// Shared by every test that needs a cache path; the tests here never create or delete this
        /// folder.
        /// </summary>
        private static readonly string CacheFolder = Path.Combine(Path.GetTempPath(), "HardwareTests");

        [Fact]
        public async Task CheckRegistrationMiniDongle_WithoutDongle_AnswersDongleNotFoundEachTime()
        {
            var manager = new RegistrationManager("3", CacheFolder);
            var notFound = Tuple.Create(EDongleCheckResult.DongleNotFound, string.Empty, string.Empty);

            Assert.Equal(notFound, manager.CheckRegistrationMiniDongle());
            // The first call must have released the check's semaphore, or the second one waits forever.
            var second = Task.Run(() => manager.CheckRegistrationMiniDongle());
            // Task.WhenAny returns whichever task ends first, so a blocked check fails this
            // assertion after 30 seconds instead of hanging the test run.
            Assert.Same(second, await Task.WhenAny(second, Task.Delay(TimeSpan.FromSeconds(30))));
            Assert.Equal(notFound, await second);
        }

        [Fact]
        public void CheckRegistrationMiniDongle_WithoutProductOrCachePath_Throws()
        {
            Assert.Equal("productID", Assert.Throws<ArgumentNullException>(() => new RegistrationManager("", CacheFolder)).ParamName);
            Assert.Equal("cachePath", Assert.Throws<ArgumentNullException>(() => new RegistrationManager("3", "")).ParamName);
            // The one-argument constructor does not throw; a missing cache path is only reported
            // when the check runs.
            Assert.Equal("m_CachePath", Assert.Throws<ArgumentNullException>(() => new RegistrationManager("3").CheckRegistrationMiniDongle()).ParamName);
        }

        [Fact]
        public void CheckAllowedVersionAtClub_WithoutLicenceServer_IsRefused()
        {
            var manager = new RegistrationManager("3", CacheFolder);

            Assert.Equal(Tuple.Create(false, string.Empty), manager.CheckAllowedVersionAtClub("12345678", new Version(1, 2, 3)));
        }
    }
}
