using System;
using System.IO;
using Telbebex.Hardware;
using Telbebex.Hardware.Managers;

namespace HardwareExample
{
    /// <summary>
    /// Runs the licence checks of the hardware library as an application does and prints what they
    /// answer. Without a dongle and without the licence server, the checks refuse.
    /// </summary>
    internal static class Program
    {
        private const string ProductID = "3";

        private static void Main()
        {
            string cacheFolder = Path.Combine(Path.GetTempPath(), "HardwareExample");

            using (var device = new UsbHidDevice(0x1209, 0x3210))
            {
                Console.WriteLine("Dongle connected:         {0}", device.Connect());
            }

            var registration = new RegistrationManager(ProductID, cacheFolder);
            Console.WriteLine("Dongle check:             {0}", registration.CheckRegistrationMiniDongle());
            Console.WriteLine("Dongle check, again:      {0}", registration.CheckRegistrationMiniDongle());
            Console.WriteLine("Version 1.2.3 at club:    {0}", registration.CheckAllowedVersionAtClub("12345678", new Version(1, 2, 3)));

            var extended = new ExtendedLicenseManager(ProductID, Path.Combine(cacheFolder, "Extended.png"));
            Console.WriteLine("Other RDP sessions:       {0}", TerminalServerHelper.GetCountProccess(Path.GetFileName(Environment.GetCommandLineArgs()[0])));
            Console.WriteLine("RDP allowed:              {0}", extended.CheckRDP("L-0001"));
            Console.WriteLine("Virtual machine allowed:  {0}", extended.CheckVM("L-0001"));
        }
    }
}
