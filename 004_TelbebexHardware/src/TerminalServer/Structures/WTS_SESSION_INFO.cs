using System.Runtime.InteropServices;
using Telbebex.Hardware.TerminalServer.Enums;

namespace Telbebex.Hardware.TerminalServer.Structures
{
    /// <summary>
    /// One session, as WTSEnumerateSessions lists it.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
    internal struct WTS_SESSION_INFO
    {
        public int SessionID;
        [MarshalAs(UnmanagedType.LPTStr)]
        public string pWinStationName;
        public WTS_CONNECTSTATE_CLASS State;
    }
}
