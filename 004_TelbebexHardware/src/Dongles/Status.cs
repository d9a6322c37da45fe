namespace Telbebex.Hardware.Dongles
{
    /// <summary>
    /// What USBDongleHelper.CheckDongle found on the USB bus.
    /// </summary>
    internal enum Status
    {
        /// <summary>No dongle is attached, and none has been read in this process.</summary>
        NotFound,
        /// <summary>The dongle is attached.</summary>
        Connected,
        /// <summary>No dongle is attached, though one was read earlier in this process.</summary>
        Disconnected
    }
}
