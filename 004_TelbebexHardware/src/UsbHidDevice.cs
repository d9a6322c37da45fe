/*
 * Wraps a USB HID dongle found by vendor and product ID. Discovery fills a shared
 * device-information record, SendMessage and ReadMessage exchange single raw reports through it,
 * and changes to its connected state are passed on as OnConnected and OnDisConnected. Ping runs up
 * to ten challenge queries: PrepareQueue picks function codes with a cryptographic RNG and
 * shuffles them, then each query is sent, one input report is read back, and OnDataReceived checks
 * or records the reply through the shared m_Query field. The outcome is kept in DongleIsValid,
 * DongleID, DongleFlags and DongleVersion. A separate asynchronous path starts a new stream read
 * after each completion and raises DataReceived with each filled buffer.
 */
namespace Telbebex.Hardware
{
    using Telbebex.Hardware.USB.Classes;
    using Telbebex.Hardware.USB.Classes.Messaging;
    using Telbebex.Hardware.USB.Structures;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.CompilerServices;
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Runtime.CompilerServices;
    using System.Security.Cryptography;
    using System.Threading;


    public class UsbHidDevice : IDisposable
    {
        // Events
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DataReceivedDelegate DataReceivedEvent;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ConnectedDelegate OnConnectedEvent;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DisConnectedDelegate OnDisConnectedEvent;

        // Fields
        private FileStream _fsDeviceRead;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _DongleFlags;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _DongleID;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _DongleIsValid;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Version _DongleVersion;
        /// <summary>
        /// DeviceDiscovery fills this record in place through ref calls. It holds the target IDs,
        /// the device path, the attached flag, the three handles Disconnect closes and the report
        /// capabilities that size ReadMessage's buffer.
        /// </summary>
        private DeviceInformationStructure _deviceInformation;
        /// <summary>
        /// Ten queries, rebuilt by PrepareQueue at the start of every Ping.
        /// </summary>
        private DongleQuery[] m_Queries;
        /// <summary>
        /// Query currently being exchanged. Ping sets it before each read, so OnDataReceived knows
        /// which function and expected result the reply belongs to.
        /// </summary>
        private DongleQuery m_Query;
        /// <summary>
        /// Cryptographic source behind NextRandom, used both to pick the query functions and to
        /// shuffle them.
        /// </summary>
        private readonly RNGCryptoServiceProvider m_Rng = new RNGCryptoServiceProvider();

        // Events
        public event DataReceivedDelegate DataReceived
        {
            // Synchronized locks on the instance while combining delegates, so concurrent add and
            // remove calls cannot drop a handler. The other two events use the same pattern.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.DataReceivedEvent = (DataReceivedDelegate) Delegate.Combine(this.DataReceivedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.DataReceivedEvent = (DataReceivedDelegate) Delegate.Remove(this.DataReceivedEvent, value);
            }
        }

        public event ConnectedDelegate OnConnected
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.OnConnectedEvent = (ConnectedDelegate) Delegate.Combine(this.OnConnectedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.OnConnectedEvent = (ConnectedDelegate) Delegate.Remove(this.OnConnectedEvent, value);
            }
        }

        public event DisConnectedDelegate OnDisConnected
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                this.OnDisConnectedEvent = (DisConnectedDelegate) Delegate.Combine(this.OnDisConnectedEvent, value);
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                this.OnDisConnectedEvent = (DisConnectedDelegate) Delegate.Remove(this.OnDisConnectedEvent, value);
            }
        }

        // Properties
        public string DevicePath
        {
            get
            {
                return this._deviceInformation.DevicePathName;
            }
        }

        public bool IsDeviceConnected
        {
            get
            {
                return this._deviceInformation.IsDeviceAttached;
            }
        }

        public string DongleID
        {
            get
            {
                return this._DongleID;
            }
            set
            {
                this._DongleID = value;
            }
        }

        public string DongleFlags
        {
            get
            {
                return this._DongleFlags;
            }
            set
            {
                this._DongleFlags = value;
            }
        }

        public Version DongleVersion
        {
            get
            {
                return this._DongleVersion;
            }
            set
            {
                this._DongleVersion = value;
            }
        }

        public bool DongleIsValid
        {
            get
            {
                return this._DongleIsValid;
            }
            set
            {
                this._DongleIsValid = value;
            }
        }

        // Constructors
        public UsbHidDevice(int vendorId, int productId)
        {
            // Ten slots, matching indices 0 to 9 that PrepareQueue writes.
            this.m_Queries = new DongleQuery[10];
            this._deviceInformation.TargetVendorId = vendorId;
            this._deviceInformation.TargetProductId = productId;
            // Connection changes reported by the device record are turned into OnConnected or
            // OnDisConnected. Dispose removes this subscription.
            this._deviceInformation.ConnectedChanged += new DeviceInformationStructure.ConnectedChangedDelegate(this.DeviceConnectedChanged);
        }

        // Methods
        private void ReadCompleted(IAsyncResult iResult)
        {
            object asyncState = iResult.AsyncState;
            // The state object is the SyncObjT that BeginAsyncRead passed, holding the stream and
            // the buffer being filled.
            SyncObjT objT = (SyncObjT) Conversion.CTypeDynamic(asyncState, typeof(SyncObjT));
            try
            {
                // If EndRead throws an IOException, control jumps to the outer catch and no new
                // read is queued, which ends the read loop.
                objT.Fs.EndRead(iResult);
                try
                {
                    // Copying the delegate to a local keeps a concurrent remove from nulling it
                    // between the check and the call.
                    DataReceivedDelegate dataReceivedEvent = this.DataReceivedEvent;
                    if (dataReceivedEvent != null)
                    {
                        dataReceivedEvent(objT.Buf);
                    }
                }
                catch (Exception exception1)
                {
                    // Handler exceptions are discarded, so a failing subscriber cannot stop the
                    // read loop.
                    ProjectData.SetProjectError(exception1);
                    Exception exception = exception1;
                    ProjectData.ClearProjectError();
                }
                finally
                {
                    // In finally, so the next read starts whether or not a handler threw.
                    // BeginAsyncRead allocates a fresh buffer of the same length, so the buffer
                    // already handed to subscribers is not overwritten.
                    this.BeginAsyncRead(ref objT.Fs, objT.Buf.Length);
                }
            }
            catch (IOException exception3)
            {
                ProjectData.SetProjectError(exception3);
                IOException exception2 = exception3;
                ProjectData.ClearProjectError();
            }
        }

        private void DeviceConnectedChanged(bool isConnected)
        {
            if (isConnected)
            {
                this.ReportConnected();
            }
            else
            {
                this.ReportDisConnected();
            }
        }

        private void DeviceChangeNotifierDeviceDetached()
        {
            this.Disconnect();
        }

        private void DeviceChangeNotifierDeviceAttached()
        {
            // Releases the old handles before rediscovery overwrites the record with the newly
            // attached device.
            if (this.IsDeviceConnected)
            {
                this.Disconnect();
            }
            DeviceDiscovery.FindTargetDevice(ref this._deviceInformation);
        }

        public bool Connect()
        {
            // Discovery updates _deviceInformation by ref, so the attached flag read next reflects
            // this search.
            DeviceDiscovery.FindTargetDevice(ref this._deviceInformation);
            return this.IsDeviceConnected;
        }

        public void Disconnect()
        {
            if (this._fsDeviceRead != null)
            {
                this._fsDeviceRead.Close();
            }
            // Handles are closed only while the record says attached, and each only if valid. The
            // flag is then cleared so a second call does nothing further.
            if (this.IsDeviceConnected)
            {
                if (!this._deviceInformation.HidHandle.IsInvalid)
                {
                    this._deviceInformation.HidHandle.Close();
                }
                if (!this._deviceInformation.ReadHandle.IsInvalid)
                {
                    this._deviceInformation.ReadHandle.Close();
                }
                if (!this._deviceInformation.WriteHandle.IsInvalid)
                {
                    this._deviceInformation.WriteHandle.Close();
                }
                this._deviceInformation.IsDeviceAttached = false;
            }
        }

        public bool SendMessage(IMessage message)
        {
            // Ping treats a false result as a failed write and retries once.
            return DeviceCommunication.WriteRawReportToDevice(message.MessageData, ref this._deviceInformation);
        }

        public byte[] ReadMessage()
        {
            // (x - 1) + 1 is x, so the buffer is exactly one input report long, for example 65
            // bytes when InputReportByteLength is 65.
            byte[] buffer = new byte[(this._deviceInformation.Capabilities.InputReportByteLength - 1) + 1];
            DeviceCommunication.ReadSingleReportFromDevice(ref buffer, ref this._deviceInformation);
            return buffer;
        }

        private void BeginAsyncRead(ref FileStream fs, int iBufLen)
        {
            var objAsyncReadState = new SyncObjT {
                Fs = fs,
                Buf = new byte[(iBufLen - 1) + 1]
            };
            try
            {
                // ReadCompleted is the callback, and it queues the next read itself. Any exception
                // here is swallowed, leaving no read pending.
                fs.BeginRead(objAsyncReadState.Buf, 0, iBufLen, new AsyncCallback(this.ReadCompleted), objAsyncReadState);
            }
            catch (OperationCanceledException exception1)
            {
                ProjectData.SetProjectError(exception1);
                OperationCanceledException exception = exception1;
                ProjectData.ClearProjectError();
            }
            catch (Exception exception3)
            {
                ProjectData.SetProjectError(exception3);
                Exception exception2 = exception3;
                ProjectData.ClearProjectError();
            }
        }

        private void ReportConnected()
        {
            ConnectedDelegate onConnectedEvent = this.OnConnectedEvent;
            if (onConnectedEvent != null)
            {
                onConnectedEvent();
            }
        }

        private void ReportDisConnected()
        {
            DisConnectedDelegate onDisConnectedEvent = this.OnDisConnectedEvent;
            if (onDisConnectedEvent != null)
            {
                onDisConnectedEvent();
            }
        }

        public void Ping()
        {
            // Reset first, because OnDataReceived only examines replies while DongleIsValid is
            // true.
            this.DongleIsValid = true;
            this.PrepareQueue();
            int upperBound = this.m_Queries.Length - 1;
            for (int i = 0; i <= upperBound; i++)
            {
                this.m_Query = this.m_Queries[i];
                try
                {
                    Thread.Sleep(1);
                    // A failed write is retried once. The second result is ignored and the reply
                    // is read either way.
                    if (!this.SendMessage(new CommandMessage(this.m_Query.Query)))
                    {
                        this.SendMessage(new CommandMessage(this.m_Query.Query));
                    }
                    this.OnDataReceived(this.ReadMessage());
                    // A failed check gets one full retry of the same query, with the valid flag
                    // reset so the reply is examined again.
                    if (!this.DongleIsValid)
                    {
                        this.DongleIsValid = true;
                        if (!this.SendMessage(new CommandMessage(this.m_Query.Query)))
                        {
                            this.SendMessage(new CommandMessage(this.m_Query.Query));
                        }
                        this.OnDataReceived(this.ReadMessage());
                        if (!this.DongleIsValid)
                        {
                            // Two failures in a row clear the ID and stop the remaining queries,
                            // leaving DongleIsValid false.
                            this.DongleID = null;
                            break;
                        }
                    }
                }
                catch (Exception exception1)
                {
                    // Any exception ends Ping early, and DongleIsValid keeps whatever value the
                    // last processed reply gave it.
                    ProjectData.SetProjectError(exception1);
                    Exception exception = exception1;
                    ProjectData.ClearProjectError();
                    break;
                }
            }
        }

        public void PrepareQueue()
        {
            var dongleValuesArray = new DongleValues[10];
            // SelectFunc fills the array in place and returns the same instance.
            dongleValuesArray = this.SelectFunc(dongleValuesArray);
            int num2 = 0;
            do
            {
                // One query per slot. A slot's query and its expected result come from the
                // function code chosen for it.
                this.m_Queries[num2] = new DongleQuery(dongleValuesArray[num2]);
                num2++;
            }
            while (num2 <= 9);
        }
        private DongleValues[] SelectFunc(DongleValues[] array)
        {
            var generator = new Random();
            // Seven candidate functions, so NextRandom(7) can index any of them.
            DongleValues[] values = { DongleValues.Random, DongleValues.RotateLeft, DongleValues.RotateRight, DongleValues.DecreaseWithParameter, DongleValues.IncreaseWithParameter, DongleValues.Negative, DongleValues.DigitDouble };
            int index = 0;
            do
            {
                // Each of slots 0 to 6 gets an independent uniform pick, so repeats are possible.
                // Slot 7 is not written here and keeps the value it came in with.
                array[index] = values[this.NextRandom(7)];
                index++;
            }
            while (index <= 6);
            // Flags and Did are placed in every queue, so each full Ping can record the flags and
            // the dongle ID. The shuffle then moves them to random positions.
            array[8] = DongleValues.Flags;
            array[9] = DongleValues.Did;
            this.Shuffle<DongleValues>(generator, array);
            return array;
        }
        private void Shuffle<T>(Random rng, T[] array)
        {
            //Fisher-Yates shuffle algorithm
            int n = array.Length;
            for (; n > 1; )
            {
                // Interlocked.Decrement lowers n and returns the new n. n + 1 is evaluated
                // afterwards, so the Max is always n + 1 and k falls in 0..n. For a 10-element
                // array, the first pass sets n to 9, draws k from 0..9 and swaps slot 9 with slot
                // k.
                int k = this.NextRandom(Math.Max(Interlocked.Decrement(ref n), n + 1));
                T temp = array[n];
                array[n] = array[k];
                array[k] = temp;
            }
        }

        private int NextRandom(int maxValue)
        {
            byte[] bytes = new byte[4];
            uint range = (uint)maxValue;
            // limit is the largest multiple of range that fits in a uint. Draws at or above it are
            // rejected, so every remainder is equally likely. For range 7, uint.MaxValue % 7 is 3,
            // so limit is 4294967292. A maxValue of 0 makes the modulus throw
            // DivideByZeroException.
            uint limit = uint.MaxValue - (uint.MaxValue % range);
            uint value;
            do
            {
                this.m_Rng.GetBytes(bytes);
                value = BitConverter.ToUInt32(bytes, 0);
            }
            while (value >= limit);
            // Always in 0..maxValue-1, for example 0..6 for the seven-function pick.
            return (int)(value % range);
        }

        private void OnDataReceived(byte[] value)
        {
            // Replies are ignored once a check has failed, until Ping resets the flag.
            if ( this.DongleIsValid )
            {
                // Bytes 19 to 26 of the report carry the 8-byte result and are copied into the
                // query's Parameter buffer.
                Array.Copy(value, 19, this.m_Query.Parameter, 0, 8);
                if (this.m_Query.ResultAfterFunc != null)
                {
                    // A query with an expected result passes only when both byte arrays map to
                    // identical strings, compared with case-sensitive binary comparison.
                    this.DongleIsValid = Operators.CompareString(this.ExtractValueFromResponse(this.m_Query.Parameter), this.ExtractValueFromResponse(this.m_Query.ResultAfterFunc), false) == 0;
                }
                else
                {
                    switch (this.m_Query.DongleFunction)
                    {
                        case DongleValues.Random:
                            break;

                        case DongleValues.Seed:
                            break;

                        case DongleValues.Flags:
                            this.DongleFlags = this.ExtractValueFromResponse(this.m_Query.Parameter);
                            break;

                        case DongleValues.Did:
                            // Bytes 17 and 18 (0x11, 0x12) carry the version.
                            Array.Copy(value, 0x11, this.m_Query.Version, 0, 2);
                            // A dot is inserted after the first character. For example, version
                            // bytes 0x31 and 0x32 give "12", which becomes "1.2". Text that does
                            // not form a valid version makes Version.Parse throw, and Ping then
                            // stops.
                            this.DongleVersion = Version.Parse(this.ExtractValueFromResponse(this.m_Query.Version).Insert(1, "."));
                            this.DongleID = this.ExtractValueFromResponse(this.m_Query.Parameter);
                            // An all-zero ID string marks the dongle as invalid.
                            this.DongleIsValid = Operators.CompareString(this.DongleID, "00000000", false) != 0;
                            break;

                        case DongleValues.IncreaseWithParameter:
                            break;

                        case DongleValues.Negative:
                            break;
                    }
                }
            }
        }

        private string ExtractValueFromResponse(byte[] array)
        {
            // Each byte becomes the character with the same code, so the string length equals the
            // array length. An empty array gives "".
            string str = "";
            byte[] numArray = array;
            for (int i = 0; i < numArray.Length; i++)
            {
                byte num = numArray[i];
                str = str + Conversions.ToString(Strings.ChrW((int)num));
            }
            return str;
        }

        public void Dispose()
        {
            // Clears the query state and closes the device, then detaches from the record's
            // connection event so this instance no longer reports connection changes.
            this.m_Queries = null;
            this.m_Query = null;
            this.Disconnect();
            this._deviceInformation.ConnectedChanged -= new DeviceInformationStructure.ConnectedChangedDelegate(this.DeviceConnectedChanged);
            GC.SuppressFinalize(this);
        }

        // Nested Types
        public delegate void ConnectedDelegate();

        public delegate void DataReceivedDelegate(byte[] data);

        public delegate void DisConnectedDelegate();
    }

}
