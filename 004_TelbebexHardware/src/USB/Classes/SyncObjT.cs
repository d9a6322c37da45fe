using System.IO;

namespace Telbebex.Hardware.USB.Classes
{
    /// <summary>
    /// The state of one asynchronous read: the stream read from and the buffer it fills.
    /// </summary>
    internal class SyncObjT
    {
        public FileStream Fs;
        public byte[] Buf;
    }
}
