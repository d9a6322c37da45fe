namespace Telbebex.Hardware.USB.Classes.Messaging
{
    /// <summary>
    /// A message that UsbHidDevice.SendMessage writes to the device as one output report.
    /// </summary>
    public interface IMessage
    {
        /// <summary>
        /// The report's bytes, the report ID first.
        /// </summary>
        byte[] MessageData { get; }
    }
}
