/*
 * Inspects the local Terminal Services sessions through the Wtsapi32 calls. Both methods open the
 * server, read the caller's own session id, walk the unmanaged process array one struct at a time,
 * free the buffers and close the handle in a finally block. GetCountProccess counts the other
 * sessions running a named process. ListSessions shows a message of processes in other sessions
 * and returns one text line per session.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Telbebex.Hardware.TerminalServer.Enums;
using Telbebex.Hardware.TerminalServer.Structures;
using Microsoft.VisualBasic.CompilerServices;


namespace Telbebex.Hardware
{
	[StandardModule]
	public sealed class TerminalServerHelper
	{
		/// <summary>
		/// Returns how many distinct sessions other than the caller's, excluding session 0, run a
		/// process whose name matches exactly.
		/// </summary>
		public static int GetCountProccess(string targetProcessName)
		{
			string serverName = "localhost";
			int sessionCount = 0;
			int processCount = 0;
			IntPtr serverHandle = IntPtr.Zero;
			int bytesReturned = 0;
			IntPtr buffer = IntPtr.Zero;
			HashSet<int> countedSessions = new HashSet<int>();
			try
			{
				serverHandle = Wtsapi32.WTSOpenServer(serverName);
				// Session -1 asks for the caller's own session, which is then skipped in the
				// count.
				Wtsapi32.WTSQuerySessionInformation(serverHandle, -1, WTS_INFO_CLASS.WTSSessionId, out buffer, out bytesReturned);
				int currentSessionId = Marshal.ReadInt32(buffer);
				Wtsapi32.WTSFreeMemory(buffer);
				// The process array is read by advancing a pointer by the struct size,
				// processCount times.
				bool enumerated = Wtsapi32.WTSEnumerateProcesses(serverHandle, 0, 1, ref buffer, ref processCount);
				int current = (int)buffer;
				int structSize = Marshal.SizeOf(typeof(WTS_PROCESS_INFO));
				int lastIndex = processCount - 1;
				for (int i = 0; i <= lastIndex; i++)
				{
					WTS_PROCESS_INFO processInfo = (WTS_PROCESS_INFO)Marshal.PtrToStructure((IntPtr)current, typeof(WTS_PROCESS_INFO));
					// The name comparison is case-sensitive. The set makes a session count once,
					// so matches in sessions 2, 2 and 3 give 2.
					if (processInfo.SessionID > 0 && processInfo.SessionID != currentSessionId && Operators.CompareString(processInfo.pProcessName, targetProcessName, false) == 0 && !countedSessions.Contains(processInfo.SessionID))
					{
						countedSessions.Add(processInfo.SessionID);
						sessionCount++;
					}
					current += structSize;
				}
				Wtsapi32.WTSFreeMemory(buffer);
			}
			finally
			{
				// Closes the server handle even when a call above throws.
				Wtsapi32.WTSCloseServer(serverHandle);
			}
			return sessionCount;
		}

		/// <summary>
		/// Returns one "id state stationName" line per session, with the state shown as its integer
		/// value.
		/// </summary>
		private static List<string> ListSessions(string ServerName)
		{
			IntPtr serverHandle = IntPtr.Zero;
			List<string> sessions = new List<string>();
			int sessionCount = 0;
			int bytesReturned = 0;
			int processCount = 0;
			IntPtr sessionBuffer = IntPtr.Zero;
			IntPtr processBuffer = IntPtr.Zero;
			try
			{
				serverHandle = Wtsapi32.WTSOpenServer(ServerName);
				int enumerateResult = Wtsapi32.WTSEnumerateSessions(serverHandle, 0, 1, ref sessionBuffer, ref sessionCount);
				long sessionPointer = (long)sessionBuffer;
				Wtsapi32.WTSQuerySessionInformation(serverHandle, -1, WTS_INFO_CLASS.WTSSessionId, out processBuffer, out bytesReturned);
				int currentSessionId = Marshal.ReadInt32(processBuffer);
				Wtsapi32.WTSFreeMemory(processBuffer);
				bool processesEnumerated = Wtsapi32.WTSEnumerateProcesses(serverHandle, 0, 1, ref processBuffer, ref processCount);
				long processPointer = (long)processBuffer;
				int sessionInfoSize = Marshal.SizeOf(typeof(WTS_SESSION_INFO));
				int processInfoSize = Marshal.SizeOf(typeof(WTS_PROCESS_INFO));
				StringBuilder stringBuilder = new StringBuilder();
				List<WTS_PROCESS_INFO> processes = new List<WTS_PROCESS_INFO>();
				int lastProcessIndex = processCount - 1;
				for (int i = 0; i <= lastProcessIndex; i++)
				{
					WTS_PROCESS_INFO processInfo = (WTS_PROCESS_INFO)Marshal.PtrToStructure((IntPtr)processPointer, typeof(WTS_PROCESS_INFO));
					processPointer += processInfoSize;
					processes.Add(processInfo);
					// Session 0 and the caller's own session are left out of the message.
					if (processInfo.SessionID > 0 && processInfo.SessionID != currentSessionId)
					{
						stringBuilder.Append(string.Format("Process: {0} {1}\\n", processInfo.pProcessName, processInfo.SessionID));
					}
				}
				// The message box is shown before the session list is built, so the method waits
				// until it is closed.
				MessageBox.Show(string.Format("Found foreign products: {0}", stringBuilder.ToString()));
				stringBuilder.Clear();
				int lastSessionIndex = sessionCount - 1;
				for (int j = 0; j <= lastSessionIndex; j++)
				{
					WTS_SESSION_INFO sessionInfo = (WTS_SESSION_INFO)Marshal.PtrToStructure((IntPtr)sessionPointer, typeof(WTS_SESSION_INFO));
					sessionPointer += sessionInfoSize;
					sessions.Add(Conversions.ToString(sessionInfo.SessionID) + " " + Conversions.ToString((int)sessionInfo.State) + " " + sessionInfo.pWinStationName);
				}
				// Frees the session array. The process array is not freed here.
				Wtsapi32.WTSFreeMemory(sessionBuffer);
			}
			finally
			{
				Wtsapi32.WTSCloseServer(serverHandle);
			}
			return sessions;
		}
	}
}
