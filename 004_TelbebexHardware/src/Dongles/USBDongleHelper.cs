/*
 * Wraps one lazily created USB HID device, with fixed vendor and product IDs, behind static
 * helpers that connect, read and release it. Callers connect with CheckDongle, read with
 * ReadDongle, then ask for validity and ID, and finally call ClearDongle, which disposes the
 * device so that the next access builds a fresh one. The static m_DongleInserted flag is set once
 * a read succeeds, which lets CheckDongle tell a removed dongle apart from one never seen. Two
 * private helpers reorder a string's characters and undo that reordering.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Telbebex.Hardware.Dongles
{
    [StandardModule]
    internal sealed class USBDongleHelper
    {
        private const int DONGLE_V2_VID = 0x1209;
        private const int DONGLE_V2_PID = 0x3210;
        /// <summary>
        /// Set by ReadDongle after a good read and never set back to false in this class, so once
        /// set, every later failed connect in the process reports Disconnected instead of NotFound.
        /// </summary>
        private static bool m_DongleInserted;
        private static UsbHidDevice m_Device;

        private static UsbHidDevice Device
        {
            get
            {
                // The device is built on first access and again after ClearDongle sets it to null,
                // so each clear gives the next call a new device object.
                if ((m_Device == null))
                    m_Device = new UsbHidDevice(DONGLE_V2_VID, DONGLE_V2_PID);
                return m_Device;
            }
            set
            {
                m_Device = value;
            }
        }

        /// <summary>
        /// Gets the dongle identifier.
        /// </summary>
        /// <value>
        /// The dongle identifier.
        /// </value>
        internal static string DongleID
        {
            get
            {
                return Device.DongleID;
            }
            set
            {
                Device.DongleID = value;
            }
        }

        /// <summary>
        /// Checks the dongle.
        /// </summary>
        /// <returns></returns>
        internal static Status CheckDongle()
        {
            Device.Connect();

            if (!Device.IsDeviceConnected)
                return m_DongleInserted ? Status.Disconnected : Status.NotFound;

            return Status.Connected;
        }

        /// <summary>
        /// Reads the dongle.
        /// </summary>
        internal static void ReadDongle()
        {
            Device.Ping();

            // A read counts only if the device reports valid, its version is above 0.0 and its ID
            // is non-null; otherwise the inserted flag keeps its earlier value.
            if (Device.DongleIsValid && Device.DongleVersion.CompareTo(new Version("0.0")) > 0 && Device.DongleID != null)
            {
                m_DongleInserted = true;
            }
        }

        /// <summary>
        /// Dongles the is valid.
        /// </summary>
        /// <returns></returns>
        internal static bool DongleIsValid()
        {
            return Device.DongleIsValid;
        }

        /// <summary>
        /// Clears the dongle.
        /// </summary>
        internal static void ClearDongle()
        {
            if (Device != null)
            {
                Device.Dispose();
                Device = null;
            }
        }

        /// <summary>
        /// Obfuscates the string.
        /// </summary>
        /// <param name="sInput">The s input.</param>
        /// <returns></returns>
        private static string ObfuscateString(string sInput)
        {
            var obfus = "";
            int i;
            int N = sInput.Length;
            // Walks backward over every second position from the end, then over the positions
            // skipped; for "abcde" the first loop gives "eca" and the second gives "db", so the
            // result is "ecadb".
            for (i = N; i >= 1; i -= 2)
                obfus += Strings.Mid(sInput, i, 1);
            // Starting one position earlier picks up exactly the characters the first loop
            // skipped.
            N -= 1;
            for (i = N; i >= 1; i -= 2)
                obfus += Strings.Mid(sInput, i, 1);
            return obfus;
        }

        /// <summary>
        /// Uns the obfuscate string.
        /// </summary>
        /// <param name="sInput">The s input.</param>
        /// <returns></returns>
        private static string UnObfuscateString(string sInput)
        {
            var unobfus = "";
            var unobf = "";
            var unobfRev = "";
            int i;
            int N = sInput.Length;
            int m = N % 2;
            int m1 = N / 2;
            int M2 = m1 + m;
            // The first half of the input holds the characters from the first loop and the second
            // half holds the rest; walking both halves backward restores the order, e.g. "ecadb"
            // (N=5, m1=2, M2=3) gives "ab", then "cd", then "e", so the result is "abcde".
            for (i = M2; i >= 1; i -= 1)
            {
                // For even lengths the second-half character comes first in each pair, as in
                // "dbca" giving "ab" then "cd"; for odd lengths it comes second, and the i=1 step
                // adds none because the first half is one longer.
                if (m == 0)
                    unobfus += Strings.Mid(sInput, checked((int)Math.Round((double)i + m1)), 1);
                unobfus += Strings.Mid(sInput, i, 1);
                if ((m == 1) & i != 1)
                    unobfus += Strings.Mid(sInput, checked((int)Math.Round((double)i + m1)), 1);
            }
            return unobfus;
        }
    }
}
