/*
 * Talks to a device-side peer through Windows mailslots, using a private read slot for replies and
 * a write slot that is opened again for every packet. Init creates the read slot under a name
 * built from the tick count, starts a reader thread and sends an Initialize packet to a fixed rx
 * slot. It then waits until a type-1 reply names the write slot to use from then on. Commands go
 * out as type-2 packets; type-3 replies are joined until a form feed, matched against
 * recentCommand and handed to the waiting sender by pulsing sendReceiveLocker. Separate locks
 * guard the write slot name, the partial response and the initialization flag.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using Microsoft.Win32.SafeHandles;
using Jalrovik.LocalDeviceComponents.Common;

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor
{
    internal class MailslotAdaptor : BaseAdaptor
    {
        /// <summary>
        /// Read timeout given to CreateMailslot, so reads on the read slot block until a message
        /// arrives instead of timing out.
        /// </summary>
        private const uint MAILSLOT_WAIT_FOREVER = 0xFFFFFFFF;

        /// <summary>
        /// Serves both as the lock for initializationAnswered and as the monitor Init waits on
        /// until the type-1 reply arrives.
        /// </summary>
        private readonly object initializationTimer = new object();
        /// <summary>
        /// Serializes every write and guards writeSlotName, so a rename never lands in the middle
        /// of a write.
        /// </summary>
        private readonly object writeLocker = new object();
        /// <summary>
        /// Serializes ReadCallback, so partialResponse is appended to and reset by one callback at
        /// a time.
        /// </summary>
        private readonly object readLocker = new object();

        /// <summary>
        /// Handle of this adaptor's own mailslot. The reader thread wraps it in a FileStream, and
        /// CleanupUnmanagedResources disposes it.
        /// </summary>
        private SafeFileHandle hReadSlot;

        private Thread readThread;
        /// <summary>
        /// Full path of the read slot; it is also the slot name carried by the exceptions Init
        /// throws.
        /// </summary>
        private string readSlotName;
        /// <summary>
        /// Starts as the fixed rx slot and is replaced by the name the peer sends back in a type-1
        /// packet.
        /// </summary>
        private string writeSlotName;

        /// <summary>
        /// Response text gathered across type-3 packets until a form feed or a truncated packet
        /// completes it.
        /// </summary>
        private string partialResponse = "";

        /// <summary>
        /// Set by RenameWriteSlot, so Init does not start waiting for a reply that has already
        /// arrived.
        /// </summary>
        private bool initializationAnswered;

        #region Constructors

        /// <summary>
        /// Default timeouts are 5000 for initialization, which Init passes to Monitor.Wait as
        /// milliseconds, and 45000 for send and receive.
        /// </summary>
        public MailslotAdaptor(string printerName, string portName)
            : base(printerName, portName, 5000, 45000, null, null)
        {

        }

        public MailslotAdaptor(string printerName, string portName, int initializationTimeout, int sendReceiveTimeout)
            : base(printerName, portName, initializationTimeout, sendReceiveTimeout, null, null)
        {

        }

        public MailslotAdaptor(string printerName, string portName, int initializationTimeout, int sendReceiveTimeout, SendCommandEventHandler sendHandler, RetrySendCommandCommandEventHandler retryHandler)
            : base(printerName, portName, initializationTimeout, sendReceiveTimeout, sendHandler, retryHandler)
        {

        }

        #endregion // Constructors

        #region Protected Methods

        /// <summary>
        /// This method is for unit tests
        /// </summary>
        private MailslotAdaptor() { }

        /// <summary>
        /// Returns an instance built by the private constructor. No slot is created and no thread
        /// runs, so hReadSlot and readThread stay null.
        /// </summary>
        public static MailslotAdaptor getTestInstance()
        {
            return new MailslotAdaptor();
        }


        /// <summary>
        /// Brings the connection up in a fixed order: create the read slot, mark the adaptor
        /// connected, start the reader, send the Initialize packet, then wait for the reply that
        /// supplies the write slot name. Any failure after the slot exists disposes the adaptor
        /// before the exception leaves.
        /// </summary>
        protected override void Init(string printerName, string portName, int initializationTimeout)
        {
            string      mailslotSubname = @"utility\";
            string      mailslotName;

            Int32 tickCount = System.Environment.TickCount;
            // The tick count as eight lower-case hex digits makes each name distinct. TickCount
            // 305419896 gives utility\12345678, and a negative count such as -1 gives
            // utility\ffffffff.
            mailslotName = mailslotSubname + tickCount.ToString("X8").ToLower();
            this.readSlotName = @"\\.\mailslot\jalrovik\caldaza\" + mailslotName;

            Debug("CONSTRUCTOR(): Creating mailslot");

            // A maximum message size of 0 places no size limit on incoming messages.
            this.hReadSlot = CreateMailslot(this.readSlotName, 0, MAILSLOT_WAIT_FOREVER, IntPtr.Zero);
            if (this.hReadSlot.IsInvalid)
            {
                throw new MailslotAdaptorException(readSlotName);
            }

            Debug("CONSTRUCTOR(): Mailslot created succesfully");

            // IsConnected must be true before the reader thread starts, because its loop exits as
            // soon as it sees false.
            lock (base.connectionLocker)
            {
                base.IsConnected = true;
            }

            Debug("CONSTRUCTOR(): Starting read thread");

            // The reader must be running before the Initialize packet goes out, since only its
            // callback can handle the reply and release the wait below.
            this.readThread = new Thread(new ThreadStart(ReadThreadRoutine));
            this.readThread.Start();

            Debug("CONSTRUCTOR(): Read thread started");

            this.writeSlotName = @"\\.\mailslot\jalrovik\caldaza\langmonitor\rx";
            try
            {
                // The packet carries the relative name, utility\xxxxxxxx, not the full path stored
                // in readSlotName.
                WriteSlot(new MailslotPacket(printerName, portName, mailslotName));
            }
            catch
            {
                this.Dispose(); // Release resources
                throw;
            }

            Debug("CONSTRUCTOR(): After writing initialization command. Waiting for response");

            lock (this.initializationTimer)
            {
                // The flag covers a reply that arrived before this lock was taken. A pulse with no
                // waiter is lost, so without the flag Init would wait out the full timeout.
                // Monitor.Wait returns false only when the timeout expires.
                if (!this.initializationAnswered && !Monitor.Wait(this.initializationTimer, initializationTimeout))
                {
                    this.Dispose(); // Release tesources

                    Debug("CONSTRUCTOR(): After writing initialization command. Throwing timout exception");

                    throw new MailslotTimeoutException(this.readSlotName);
                }
            }
            Debug("CONSTRUCTOR(): After writing initialization command. Initialization successful.");
        }

        /// <summary>
        /// Sends the 8-byte Disconnect packet to the current write slot. Failures are logged and
        /// swallowed, so disconnecting never throws.
        /// </summary>
        protected override void DisconnectAdaptor()
        {
            try
            {
                WriteSlot(new MailslotPacket(MailslotPacket.PacketType.Disconnect));
            }
            catch (Exception e)
            {
                Debug("Disconnect(): CAUGHT EXCEPTION: ", e);
            }
        }

        private string PreprocessCommand(string command)
        {
            string result = command;
            if (command.StartsWith("@"))
            {
                result = "\u001B%-12345X" + command + "\r\n\u001B%-12345X";
            }
            return result;
        }

        /// <summary>
        /// Sends the preprocessed command as a type-2 packet. Exceptions are logged and rethrown,
        /// so the caller sees the failure.
        /// </summary>
        protected override void Send(string command)
        {
            try
            {
                Debug("Send(): Command is " + command);
                WriteSlot(new MailslotPacket(PreprocessCommand(command)));
                Debug("Send(): Done. Command was " + command);
            }
            catch (Exception e)
            {
                Debug("Send(): CAUGHT EXCEPTION: ", e);
                throw;
            }
        }

        /// <summary>
        /// Opens the current write slot for each packet, writes the packet synchronously and closes
        /// the handle, all while holding writeLocker.
        /// </summary>
        private void WriteSlot(MailslotPacket packet)
        {
            try
            {
                lock (this.writeLocker)
                {
                    Debug("WriteSlot(): STARTED. Packet is " + Encoding.UTF8.GetString(packet.Bytes));

                    // The name is read inside writeLocker, so a RenameWriteSlot call on the reader
                    // side takes effect either wholly before or wholly after this write.
                    SafeFileHandle hWriteSlot = CreateFile(this.writeSlotName, EFileAccess.GenericWrite, 
                        EFileShare.Read, IntPtr.Zero, ECreationDisposition.OpenExisting, 
                        EFileAttributes.Normal, IntPtr.Zero);

                    if (hWriteSlot.IsInvalid)
                    {
                        // A parameterless Win32Exception picks up the error code saved by the
                        // import, so the inner exception names the real Win32 failure, such as a
                        // write slot that does not exist.
                        throw new MailslotAdaptorException(this.writeSlotName, new Win32Exception());
                    }

                    Debug("WriteSlot(): Slot opened successfully");

                    try
                    {
                        uint bytesWritten;

                        Debug("WriteSlot(): Writing data");

                        if (!WriteFile(hWriteSlot, packet.Bytes, (uint)packet.Bytes.Length, out bytesWritten, IntPtr.Zero))
                        {
                            throw new MailslotAdaptorException(this.writeSlotName, new Win32Exception());
                        }
                    }
                    finally
                    {
                        Debug("WriteSlot(): Closing slot");
                        // Closed in finally, so the handle is released even when WriteFile fails.
                        hWriteSlot.Close();

                        Debug("WriteSlot(): FINISHED");
                    }
                }
            }
            catch (Exception e)
            {
                Debug("WriteSlot(): CAUGHT EXCEPTION: ", e);
                throw;
            }
        }

        /// <summary>
        /// Tears down in this order: interrupt the reader, disconnect through the base class, wake
        /// any thread waiting on timeoutDetectionLocker, then dispose the read slot. Every
        /// exception is logged and swallowed.
        /// </summary>
        protected override void CleanupUnmanagedResources()
        {
            try
            {
                Debug("CleanupUnmanagedResources(): STARTED");

                // Interrupt ends the reader if it is sleeping in its completion poll;
                // ReadThreadRoutine catches the resulting ThreadInterruptedException.
                this.readThread.Interrupt();

                Debug("CleanupUnmanagedResources(): After interrupting read thread");

                Debug("CleanupUnmanagedResources(): Disconnecting");

                base.Disconnect();

                lock (this.timeoutDetectionLocker)
                {
                    // Wakes the threads waiting on the base class's timeout monitor, so they stop
                    // waiting for a reply that can no longer arrive.
                    Monitor.PulseAll(this.timeoutDetectionLocker);
                }

                this.hReadSlot.Dispose();

                Debug("CleanupUnmanagedResources(): FINISHED");
            }
            catch (Exception e)
            {
                Debug("CleanupUnmanagedResources(): CAUGHT EXCEPTION: ", e);
            }
        }

        #endregion // Protected Methods

        #region Observer methods

        /// <summary>
        /// Reader loop. It keeps one asynchronous read at a time on the read slot, polls every 64
        /// ms until ReadCallback marks it complete, and repeats while IsConnected stays true.
        /// </summary>
        private void ReadThreadRoutine()
        {
            try
            {
                Debug("ReadThreadRoutine(): STARTED");

                FileStream readStream = new FileStream(this.hReadSlot, FileAccess.Read);

                Debug("ReadThreadRoutine(): Stream opened");

                while (true)
                {
                    lock (base.connectionLocker)
                    {
                        if (!base.IsConnected)
                        {
                            Debug("ReadThreadRoutine(): DISCONNECTED. break;");
                            break;
                        }
                    }

                    // Each read can take a mailslot message of up to 65536 bytes.
                    byte[] buffer = new byte[65536];

                    Debug("ReadThreadRoutine(): Waiting for data");

                    // ReadState carries the buffer and stream to the callback and reports back
                    // through IsCompleted.
                    ReadState state = new ReadState
                    {
                        Buffer = buffer,
                        Stream = readStream
                    };

                    // We surely must call EndRead in the callback, otherwise
                    // the allocated resources is never deallocated.
                    // see the MSDN example for BeginRead/EndRead, step 3.
                    readStream.BeginRead(buffer, 0, buffer.Length, ReadCallback, state);

                    Debug("ReadThreadRoutine(): Data is available");

                    // Only one read is ever outstanding; the next BeginRead waits until the
                    // callback has copied this message out.
                    while (!state.IsCompleted)
                    {
                        Thread.Sleep(64);
                    }

                    Debug("ReadThreadRoutine(): asyncResult is completed.");
                }
            }
            catch (ThreadInterruptedException e)
            {
                Debug("ReadThreadRoutine(): CAUGHT ThreadInterruptedException: ", e);
            }
            catch (Exception e)
            {
                Debug("ReadThreadRoutine(): CAUGHT EXCEPTION: ", e);
            }
        }

        /// <summary>
        /// Parses one mailslot message. Bytes 0-3 hold the data type, 4-7 the state and 8-11 the
        /// payload length, each a UInt32 read with BitConverter, and the payload starts at byte 12.
        /// Type 1 renames the write slot; type 3 carries response text.
        /// </summary>
        private void ReadCallback(IAsyncResult asyncResult)
        {
            try
            {
                Debug("ReadCallback(): STARTED. Obtaining the lock");

                lock (this.readLocker)
                {
                    Debug("ReadCallback(): Lock obtained");

                    ReadState state = (ReadState)asyncResult.AsyncState;
                    Stream readStream = state.Stream;
                    state.BytesRead = readStream.EndRead(asyncResult);

                    Debug("ReadCallback(): state.BytesRead is " + state.BytesRead);

                    byte[] rawData = new byte[state.BytesRead];
                    for (int i = 0; i < state.BytesRead; i++)
                    {
                        rawData[i] = state.Buffer[i];
                    }

                    Debug("ReadCallback(): raw data is [" + Encoding.UTF8.GetString(rawData) + "]");

                    // Set after the copy but before the header is parsed, so the reader loop moves
                    // on even when parsing returns early or throws. A message shorter than 8 bytes
                    // makes BitConverter throw into the catch below.
                    state.IsCompleted = true;
                    uint dataType   = BitConverter.ToUInt32(rawData, 0);
                    uint packetState = BitConverter.ToUInt32(rawData, 4);

                    Debug("ReadCallback(): dataType is " + dataType + "; packetState is " + packetState);

                    // A message with a non-zero state or with type 0 is dropped without further
                    // parsing.
                    if (packetState != 0)
                    {
                        Debug("ReadCallback(): (state != 0) return;");
                        return;
                    }
                    if (dataType == 0)
                    {
                        Debug("ReadCallback(): (dataType == 0) return;");
                        return;
                    }

                    uint dataLength = BitConverter.ToUInt32(rawData, 8);
                    Debug("ReadCallback(): dataLength is " + dataLength);

                    // Copies the smaller of the declared length and the bytes actually received.
                    // With 100 bytes read and dataLength 200, 88 bytes are copied and the response
                    // counts as truncated; with dataLength 50, 50 bytes are copied and it does
                    // not.
                    int availableLength = Math.Max(rawData.Length - 12, 0);
                    int copyLength = dataLength < (uint)availableLength ? (int)dataLength : availableLength;

                    byte[] data = new byte[copyLength];
                    for (int index = 0; index < copyLength; index++)
                        data[index] = rawData[12 + index];

                    bool trauncated = rawData.Length - 12 < dataLength;
                    if (trauncated)
                        Debug("ReadCallback(): Response is truncated.");

                    if (dataType == 1)
                    {
                        Debug("ReadCallback(): Renaming write slot");
                        // The payload is a UTF-16 slot name; trailing NULs are trimmed before it
                        // becomes the new write slot.
                        RenameWriteSlot(Encoding.Unicode.GetString(data).Trim(new[] { '\x0' }));
                    }
                    else if (dataType == 3) // ROP packet mailslot packet type
                    {
                        string responsePart = Encoding.UTF8.GetString(data);
                        Debug("ReadCallback(): responsePart is " + responsePart);

                        // Type-3 payloads are UTF-8 text, appended until the form feed that ends a
                        // PJL response arrives.
                        this.partialResponse += responsePart;

                        // If it is not truncated and does not contain the finalizing character,
                        // then wait for next part/command completion
                        if (!responsePart.Contains("\u000C") && !trauncated)
                        {
                            Debug("ReadCallback(): Response is incomplete");
                            // Each incomplete part is still scanned for a job marker.
                            CheckForJobMarker(data);
                            return;
                        }

                        // A completed response goes to a waiting sender only if it echoes
                        // recentCommand. If KSETOBJ appears after position 0, only the text before
                        // it must begin the response, so ABC KSETOBJ X needs a response starting
                        // with ABC and a space. Otherwise, including when KSETOBJ is at position
                        // 0, the whole command must begin the response.
                        if (!string.IsNullOrEmpty(this.recentCommand))
                        {
                            int ksetobjIndex = this.recentCommand.IndexOf("KSETOBJ");
                            if (ksetobjIndex > 0)
                            {
                                Debug("ReadCallback(): response to KSETOBJ");
                                string mainCommand = this.recentCommand.Substring(0, ksetobjIndex);
                                if (mainCommand.Length > 0 && this.partialResponse.StartsWith(mainCommand))
                                {
                                    Debug("ReadCallback(): Response is matching recent KSETOBJ request");
                                    lock (this.sendReceiveLocker)
                                    {
                                        Debug("ReadCallback(): Setting recentResponse to " + this.partialResponse);
                                        // recentResponse is written under sendReceiveLocker, and
                                        // PulseAll wakes the sender waiting on that monitor.
                                        this.recentResponse = this.partialResponse;
                                        // KSETOBJ query should end with the delimiter '<0xc>'
                                        if (trauncated) this.recentResponse += "\x0c";
                                        Debug("ReadCallback(): Pulsing sendReceiveLocker");
                                        Monitor.PulseAll(this.sendReceiveLocker);
                                    }
                                }
                            }
                            else if (this.partialResponse.StartsWith(this.recentCommand))
                            {
                                Debug("ReadCallback(): Response is matching recent request");
                                lock (this.sendReceiveLocker)
                                {
                                    Debug("ReadCallback(): Setting recentResponse to " + this.partialResponse);
                                    this.recentResponse = this.partialResponse;
                                    // A truncated response gets a form feed appended so it reads
                                    // as terminated, the same as in the KSETOBJ branch.
                                    if (trauncated)
                                        this.recentResponse += "\x0c";
                                    Debug("ReadCallback(): Pulsing sendReceiveLocker");
                                    Monitor.PulseAll(this.sendReceiveLocker);
                                }
                            }
                        }

                        // Status reports are handed to UpdateStatus on the thread pool, which
                        // receives only the bytes of the final part, so this callback does not
                        // wait for the update.
                        if (this.partialResponse.StartsWith("@PJL USTATUS"))
                        {
                            Debug("ReadCallback(): Updating status");
                            ThreadPool.QueueUserWorkItem(UpdateStatus, data);
                        }
                        else
                        {
                            CheckForJobMarker(data);
                        }

                        // Cleared after every completed response, matched or not, so the next
                        // response starts empty.
                        this.partialResponse = "";

                        Debug("ReadCallback(): FINISHED");
                    }
                    else
                    {
                        // Any data type other than 1 or 3 is logged and ignored.
                        Debug("ReadCallback(): Wrong data type");
                    }
                }
            }
            catch (Exception e)
            {
                Debug("ReadCallback(): CAUGHT EXCEPTION: ", e);
            }
        }

        /// <summary>
        /// Takes writeLocker and then initializationTimer. Init never holds these in the reverse
        /// order: its WriteSlot call returns before it locks initializationTimer, and Monitor.Wait
        /// releases that lock while waiting.
        /// </summary>
        private void RenameWriteSlot(string slotName)
        {
            try
            {
                Debug("RenameWriteSlot(): STARTED");

                lock (this.writeLocker)
                {
                    this.writeSlotName = @"\\.\mailslot\jalrovik\caldaza\" + slotName;

                    lock (this.initializationTimer)
                    {
                        Debug("RenameWriteSlot(): Pulsing initializationTimer");

                        // Every type-1 packet renames the write slot and sets the flag; after the
                        // first, it only changes the target of later writes.
                        this.initializationAnswered = true;

                        Monitor.PulseAll(this.initializationTimer);
                    }
                }

                Debug("RenameWriteSlot(): RETURNING. WriteSlot renamed to " + this.writeSlotName);
            }
            catch (Exception e)
            {
                Debug("RenameWriteSlot(): CAUGHT EXCEPTION: ", e);
                throw;
            }
        }

        /// <summary>
        /// Tests whether a mailslot can be created at all, using the same naming scheme as Init,
        /// and closes the test slot before returning. Any exception gives false.
        /// </summary>
        public static bool isMailSlotExists()
        {
            Log.Debug("MailslotAdaptor isMailSlotExists() start check");

            bool isExists               = false;
            string mailslotSubname      = @"utility\";
            string mailslotName;

            Int32 tickCount             = System.Environment.TickCount;
            mailslotName                = mailslotSubname + tickCount.ToString("X8").ToLower();
            string readSlotName         = @"\\.\mailslot\jalrovik\caldaza\" + mailslotName;
            SafeFileHandle hReadSlot    = null;

            try
            {
                hReadSlot           = CreateMailslot(readSlotName, 0, MAILSLOT_WAIT_FOREVER, IntPtr.Zero);
                isExists            = hReadSlot != null && !hReadSlot.IsInvalid && !hReadSlot.IsClosed;
            }
            catch (Exception e)
            {
                Log.Debug("MailslotAdaptor isMailSlotExists() Exception Caught: ", e);
                isExists = false;
            }
            finally
            {
                // Whatever the result is, close the created read slot just before return
                if (hReadSlot != null && !hReadSlot.IsClosed)
                {
                    hReadSlot.Close();
                    hReadSlot.Dispose();
                }
            }

            Log.Debug("MailslotAdaptor isMailSlotExists() result = " + isExists);
            return isExists;
        }

        #endregion // Observer methods
    }
}
