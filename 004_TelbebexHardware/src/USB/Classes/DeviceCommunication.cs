using System;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;
using Telbebex.Hardware.USB.Structures;

namespace Telbebex.Hardware.USB.Classes
{
    /// <summary>
    /// Writes and reads single reports on the handles DeviceDiscovery opened.
    /// </summary>
    internal static class DeviceCommunication
    {
        /// <summary>
        /// Writes one output report. Shorter data is padded with zeros to the device's output
        /// report length, since a HID device takes only whole reports.
        /// </summary>
        internal static bool WriteRawReportToDevice(byte[] outputReportBuffer, ref DeviceInformationStructure deviceInformation)
        {
            var report = new byte[Math.Max(outputReportBuffer.Length, deviceInformation.Capabilities.OutputReportByteLength)];
            Array.Copy(outputReportBuffer, report, outputReportBuffer.Length);
            int bytesWritten;
            return WriteFile(deviceInformation.WriteHandle, report, report.Length, out bytesWritten, IntPtr.Zero) && bytesWritten == report.Length;
        }

        /// <summary>
        /// Waits for one input report and reads it into the buffer, which is one input report long.
        /// </summary>
        internal static bool ReadSingleReportFromDevice(ref byte[] inputReportBuffer, ref DeviceInformationStructure deviceInformation)
        {
            int bytesRead;
            return ReadFile(deviceInformation.ReadHandle, inputReportBuffer, inputReportBuffer.Length, out bytesRead, IntPtr.Zero) && bytesRead > 0;
        }

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool WriteFile(SafeFileHandle hFile, byte[] lpBuffer, int nNumberOfBytesToWrite, out int lpNumberOfBytesWritten, IntPtr lpOverlapped);

        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern bool ReadFile(SafeFileHandle hFile, [Out] byte[] lpBuffer, int nNumberOfBytesToRead, out int lpNumberOfBytesRead, IntPtr lpOverlapped);
    }
}
