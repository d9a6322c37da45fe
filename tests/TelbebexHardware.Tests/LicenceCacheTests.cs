using System;
using System.IO;
using Telbebex.Hardware.Managers;
using Telbebex.Hardware.Services.Models;
using Xunit;

namespace Telbebex.Hardware.Tests
{
    public class LicenceCacheTests
    {
        [Fact]
        public void SaveToFile_LoadFromFile_KeepsTheLicenceAndItsSignature()
        {
            string path = Path.Combine(Path.GetTempPath(), "HardwareTests", Guid.NewGuid().ToString("N"), "TelbebexBadge.png");
            var stored = new ProductsByDongleDTO
            {
                FileCreationDate = "01022024",
                DongleVersion = ProductsByDongleDTO.EDongleVersion.V2,
                ProductID = "3",
                DongleID = "12345678",
                ExpirationDate = "31122030",
                LicensedProductVersion = "1.02.003"
            };
            try
            {
                CryptedFileHelper.SaveToFile(path, stored);
                var loaded = new ProductsByDongleDTO { Serialization = CryptedFileHelper.LoadFromFile(path) };

                Assert.Equal(stored.Serialization, loaded.Serialization);
                Assert.True(CryptedHashHelper.IsHashValid(loaded, loaded.Signature));
                loaded.ExpirationDate = "31122031";
                Assert.False(CryptedHashHelper.IsHashValid(loaded, loaded.Signature));
            }
            finally
            {
                Directory.Delete(Path.GetDirectoryName(path), true);
            }
        }
    }
}
