using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;
using Microsoft.VisualBasic.CompilerServices;

namespace Telbebex.Hardware.Managers
{
    [StandardModule]
    internal sealed class WMIHelper
    {
        /// <summary>
        /// The 32 virtual-machine indicators, in the order of ExtendedLicenseDTO.AllowedVMFlags:
        /// the WMI class, its property, and the text that the property shows inside a virtual machine.
        /// </summary>
        private static readonly string[][] Indicators =
        {
            new[] { "Win32_ComputerSystem", "Manufacturer", "VMware" },
            new[] { "Win32_ComputerSystem", "Manufacturer", "innotek GmbH" },
            new[] { "Win32_ComputerSystem", "Manufacturer", "QEMU" },
            new[] { "Win32_ComputerSystem", "Manufacturer", "Xen" },
            new[] { "Win32_ComputerSystem", "Manufacturer", "Parallels" },
            new[] { "Win32_ComputerSystem", "Model", "VirtualBox" },
            new[] { "Win32_ComputerSystem", "Model", "VMware" },
            new[] { "Win32_ComputerSystem", "Model", "Virtual Machine" },
            new[] { "Win32_ComputerSystem", "Model", "KVM" },
            new[] { "Win32_ComputerSystem", "Model", "HVM domU" },
            new[] { "Win32_BIOS", "SerialNumber", "VMware" },
            new[] { "Win32_BIOS", "SerialNumber", "Parallels" },
            new[] { "Win32_BIOS", "Version", "VBOX" },
            new[] { "Win32_BIOS", "Version", "BOCHS" },
            new[] { "Win32_BIOS", "Version", "QEMU" },
            new[] { "Win32_BIOS", "Version", "Xen" },
            new[] { "Win32_BaseBoard", "Product", "VirtualBox" },
            new[] { "Win32_BaseBoard", "Product", "440BX Desktop Reference Platform" },
            new[] { "Win32_DiskDrive", "Model", "VBOX" },
            new[] { "Win32_DiskDrive", "Model", "VMware" },
            new[] { "Win32_DiskDrive", "Model", "QEMU" },
            new[] { "Win32_DiskDrive", "Model", "Virtual Disk" },
            new[] { "Win32_DiskDrive", "Model", "VirtIO" },
            new[] { "Win32_NetworkAdapter", "MACAddress", "08:00:27" },
            new[] { "Win32_NetworkAdapter", "MACAddress", "00:0C:29" },
            new[] { "Win32_NetworkAdapter", "MACAddress", "00:50:56" },
            new[] { "Win32_NetworkAdapter", "MACAddress", "00:15:5D" },
            new[] { "Win32_NetworkAdapter", "MACAddress", "00:16:3E" },
            new[] { "Win32_NetworkAdapter", "MACAddress", "52:54:00" },
            new[] { "Win32_NetworkAdapter", "MACAddress", "00:1C:42" },
            new[] { "Win32_VideoController", "Name", "VirtualBox" },
            new[] { "Win32_VideoController", "Name", "VMware SVGA" }
        };

        /// <summary>
        /// Checks the virtual-machine indicators. A MAC address counts by its vendor prefix, any
        /// other value when it holds the indicator's text. A query that fails gives no indicator.
        /// </summary>
        /// <returns>32 flags, true where the indicator was seen.</returns>
        internal static bool[] CheckVM()
        {
            var result = new bool[Indicators.Length];
            var answers = new Dictionary<string, List<string>>();
            for (int i = 0; i <= Indicators.Length - 1; i++)
            {
                string property = Indicators[i][1];
                string indicator = Indicators[i][2];
                string query = "SELECT " + property + " FROM " + Indicators[i][0];
                List<string> values;
                if (!answers.TryGetValue(query, out values))
                {
                    values = QueryValues(query, property);
                    answers.Add(query, values);
                }

                if (property == "MACAddress")
                    result[i] = values.Any(value => value.StartsWith(indicator, StringComparison.OrdinalIgnoreCase));
                else
                    result[i] = values.Any(value => value.IndexOf(indicator, StringComparison.OrdinalIgnoreCase) >= 0);
            }

            return result;
        }

        private static List<string> QueryValues(string query, string property)
        {
            var values = new List<string>();
            try
            {
                using (var searcher = new ManagementObjectSearcher(query))
                {
                    foreach (ManagementBaseObject item in searcher.Get())
                    {
                        object value = item[property];
                        if (value != null)
                            values.Add(value.ToString());
                    }
                }
            }
            catch (Exception ex)
            {
                // No WMI here (Mono has none), or no such class.
                ProjectData.SetProjectError(ex);
                Exception e = ex;
                ProjectData.ClearProjectError();
            }

            return values;
        }
    }
}
