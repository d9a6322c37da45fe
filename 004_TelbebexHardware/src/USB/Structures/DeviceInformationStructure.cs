using Microsoft.Win32.SafeHandles;

namespace Telbebex.Hardware.USB.Structures
{
    /// <summary>
    /// The HID device that UsbHidDevice looks for, and what DeviceDiscovery found of it: its path,
    /// its open handles and its report sizes.
    /// </summary>
    internal struct DeviceInformationStructure
    {
        private bool m_IsDeviceAttached;

        public int TargetVendorId;
        public int TargetProductId;
        public string DevicePathName;
        public SafeFileHandle HidHandle;
        public SafeFileHandle ReadHandle;
        public SafeFileHandle WriteHandle;
        public HIDP_CAPS Capabilities;

        /// <summary>
        /// Raised when IsDeviceAttached changes.
        /// </summary>
        public event ConnectedChangedDelegate ConnectedChanged;

        /// <summary>
        /// True while the handles are open on the target device.
        /// </summary>
        public bool IsDeviceAttached
        {
            get
            {
                return m_IsDeviceAttached;
            }
            set
            {
                if (m_IsDeviceAttached == value)
                    return;
                m_IsDeviceAttached = value;
                ConnectedChanged?.Invoke(value);
            }
        }

        public delegate void ConnectedChangedDelegate(bool isConnected);
    }
}
