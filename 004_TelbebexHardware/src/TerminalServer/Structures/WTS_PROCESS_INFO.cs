using System;
using System.Runtime.InteropServices;

namespace Telbebex.Hardware.TerminalServer.Structures
{
    /// <summary>
    /// One process, as WTSEnumerateProcesses lists it.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
    internal struct WTS_PROCESS_INFO
    {
        public int SessionID;
        public int ProcessID;
        [MarshalAs(UnmanagedType.LPTStr)]
        public string pProcessName;
        public IntPtr pUserSid;
    }
}
