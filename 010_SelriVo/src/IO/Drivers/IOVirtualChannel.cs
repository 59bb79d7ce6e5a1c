/*
 * Simulates a device channel in process: reads and writes go to a VirtualMemory byte buffer
 * instead of real hardware. Callers queue actions through WriteAsync and ReadAsync. A background
 * thread, started by Connect or ConnectAsync, takes at most one action on each pass while holding
 * lock(this), applies it to the memory, raises the matching completed event and then sleeps 25 ms.
 * Writes sit in their own queue, and the thread always empties that queue before it serves reads.
 * When persistence is on, Connect and SetVirtualMemory load the whole memory from a file, and both
 * disconnect paths save it back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelriVo.IO.Drivers.Protocols;
using System.Threading;
using System.IO;
using System.Runtime.CompilerServices;
using System.Collections;

namespace SelriVo.IO.Drivers
{
    public class IOVirtualChannel : IOChannel
    {
        private bool m_connected;

        /// <summary>
        /// Stop flag that the polling thread reads at the top of each pass. Once it is set, the
        /// loop ends within one pass plus the 25 ms sleep.
        /// </summary>
        private bool m_endthread;

        private bool m_persistentmemory;

        private string m_persistentmemorypath;

        /// <summary>
        /// Read actions, served in FIFO order. After each turn a polling read goes back to the
        /// tail, so several polled reads take turns round robin.
        /// </summary>
        private Queue<IOAction> m_actionsqueue;

        /// <summary>
        /// Scales every polling interval. With UpdateRate 500 and SpeedRatio 2.0, a polled read
        /// fires about every 1000 ms; values below 1 make polls come more often.
        /// </summary>
        public double SpeedRatio;

        private Thread m_channelThread;


        /// <summary>
        /// Backing store for all actions. While it is null, reads return zero-filled bytes of the
        /// requested lengths and writes change nothing.
        /// </summary>
        public VirtualMemory VirtualMemory;

        public string Source;

        /// <summary>
        /// Write actions. The polling thread empties this queue before it looks at m_actionsqueue,
        /// so writes always run ahead of reads.
        /// </summary>
        private Queue<IOAction> m_hipriorityactionsqueue;

        /// <summary>
        /// Virtual Channel construction
        /// </summary>
        /// <param name="source">Source of data buffer</param>
        public IOVirtualChannel(string source, bool persistentmemory, string persistentmemorypath)
        {
            m_persistentmemory = persistentmemory;
            m_persistentmemorypath = persistentmemorypath;
            Source = source;

            m_actionsqueue = new Queue<IOAction>();
            m_hipriorityactionsqueue = new Queue<IOAction>();

            SpeedRatio = 1.0f;
            
            
        }

        /// <summary>
        /// Check connection status with device. Did not verify the real status
        /// </summary>
        public override bool Connected
        {
            get { return m_connected; }
        }

        /// <summary>
        /// With persistence on, the attached memory is overwritten at once with the saved file, so
        /// the file contents replace whatever mem held.
        /// </summary>
        public void SetVirtualMemory(VirtualMemory mem)
        {
            VirtualMemory = mem;

            if (m_persistentmemory)
            {
                LoadPersistent();
            }

        }



        /// <summary>
        /// Starts device asyncronous connection
        /// </summary>
        public override void ConnectAsync()
        {
            if (!m_connected)
            {

                // The queues are emptied before the thread starts, so no action left from an
                // earlier session can run.
                m_actionsqueue.Clear();
                m_hipriorityactionsqueue.Clear();
                m_connected = true;
                m_endthread = false;
                m_channelThread = new Thread(new ThreadStart(ChannelThreadPolling));
                m_channelThread.Start();

                // The completion event is raised on the caller's thread before ConnectAsync
                // returns. ConnectAsync does not load persistent memory; that happens in
                // SetVirtualMemory.
                PerformConnectionCompletedEvent(m_connected, Channel.ChannelFaults.NONE);
            }
            else
            {
                PerformConnectionCompletedEvent(m_connected,  Channel.ChannelFaults.CHANNEL_ALREADY_CONNECTED);
            }
        }

        /// <summary>
        /// Client operation, Starts device syncronous connection
        /// </summary>
        /// <returns>True if device has been connected</returns>
        public override bool Connect()
        {
            // Connect starts the polling thread as ConnectAsync does, so actions queued after a
            // synchronous connect are served.
            if (m_persistentmemory)
            {
                // This load runs on every call, including when the channel is already connected,
                // so a second Connect reloads the memory from the file.
                LoadPersistent();
            }
            if (!m_connected)
            {
                m_endthread = false;
                m_channelThread = new Thread(new ThreadStart(ChannelThreadPolling));
                m_channelThread.Start();
            }
            // Connect returns true in every case. A failed file load is only logged.
            m_connected = true;
            return true;
        }

        /// <summary>
        /// Starts device asyncronous disconnection
        /// </summary>
        public override void DisconnectAsync()
        {
            if (m_connected)
            {
                // Order matters here. The memory is saved first, then the thread is stopped and
                // joined, and only after that are the queues cleared, so no pass can still be
                // running while they are emptied.
                if (m_persistentmemory)
                {
                    SavePersistent();
                }

                m_endthread = true;

                if (m_channelThread != null)
                {
                    m_channelThread.Join();
                }

                m_actionsqueue.Clear();
                m_hipriorityactionsqueue.Clear();

                m_connected = false;

                PerformDisconnectionCompletedEvent(m_connected, Channel.ChannelFaults.NONE);
            }
            else
            {
                // Disconnecting a channel that is not connected reports CHANNEL_CANNOTDISCONNECT
                // and changes nothing.
                PerformDisconnectionCompletedEvent(m_connected, Channel.ChannelFaults.CHANNEL_CANNOTDISCONNECT);
            }
        }

        /// <summary>
        /// Starts disconnection syncronously
        /// </summary>
        /// <returns>True if device has been disconnected</returns>
        public override bool Disconnect()
        {
            // Unlike DisconnectAsync, this path runs whether or not the channel is connected, so
            // Dispose always saves and stops the thread.
            if (m_persistentmemory)
            {
                SavePersistent();
            }
            m_endthread = true;

            if (m_channelThread != null)
            {
                m_channelThread.Join();
            }

            m_actionsqueue.Clear();
            m_hipriorityactionsqueue.Clear();

            m_connected = false;
            return true;
        }

        internal override void Dispose()
        {
            Disconnect();
        }

        internal override bool CheckChannelFault()
        {
            return false;
        }

        internal void SavePersistent()
        {
            try
            {
                // The file is named after the channel as <path>\<Name>_vmem.bin, with the path
                // joined by a backslash.
                string filepath = m_persistentmemorypath + @"\" + Name + "_vmem.bin";

                

                // The whole buffer is written. Any failure, including having no memory attached,
                // is caught and only logged to the console.
                File.WriteAllBytes(filepath, VirtualMemory.ReadAllMemory());

                Console.WriteLine("Memoria Canale Virtuale {1} salvata correttamente nel file {0}", filepath, Name);

            }
            catch
            {
                Console.WriteLine("Impossibile salvare la memoria del canale virtuale "+Name);    
            }

            
        }

        internal void LoadPersistent()
        {
            try
            {
                string filepath = m_persistentmemorypath + @"\" + Name + "_vmem.bin";

                Console.WriteLine("Memoria Canale Virtuale {1} in recupero dal file {0}", filepath, Name);
                // WriteAllMemory swaps in the array read from the file, so the memory takes the
                // file's length, whatever size it was created with.
                VirtualMemory.WriteAllMemory(File.ReadAllBytes(filepath));
                Console.WriteLine("Memoria Canale Virtuale {1} recuperata correttamente dal file {0}", filepath, Name);

            }
            catch (FileNotFoundException)
            {
                // A missing file leaves the memory as it was and gets its own log message; every
                // other failure is logged with a generic message.
                string filepath = m_persistentmemorypath + @"\" + Name + "_vmem.bin";
                Console.WriteLine("Impossibile recuperare la memoria del canale virtuale {1} dal file {0}, il file non esiste", filepath, Name);
            }
            catch
            {
                Console.WriteLine("Impossibile recuperare la memoria del canale virtuale " + Name);             
            }
        }

        /// <summary>
        /// Discard a read action programmed.
        /// </summary>
        /// <param name="ID">ID of the read to discard</param>
        /// <returns>True if the read operation was discarded</returns>
        public override bool CancelRead(int ID)
        {
            lock (this)
            {
                bool read = false;

                // The loop rotates the queue exactly Count times. Each action is dequeued and then
                // either re-enqueued or dropped, so order is kept and every action with this ID is
                // removed. Only the read queue is searched; writes waiting in the high-priority
                // queue are not touched.
                for (int i = 0, memothers = m_actionsqueue.Count; i < memothers; i++)
                {
                    IOAction actionread = m_actionsqueue.Dequeue();
                    if (actionread.ID != ID)
                    {
                        m_actionsqueue.Enqueue(actionread);
                    }
                    else
                    {
                        read = true;
                    }
                }

                return read;
            }
            
        }

        /// <summary>
        /// Queues a write into the virtual memory; WriteAsyncCompleted reports it.
        /// </summary>
        public override bool WriteAsync(Protocols.Protocols protocol, int node, int address, byte[] data, out int ID)
        {
            // When the channel is not connected, ID stays -1 and the method returns false.
            ID = -1;
            if (!m_connected)
                return false;
            IOWriteAction actionwrite = new IOWriteAction(this, protocol, node, address, data, "");
            ID = actionwrite.ID;
            lock (this)
            {
                // Writes go to the high-priority queue, so they run ahead of every queued read.
                m_hipriorityactionsqueue.Enqueue(actionwrite);
            }
            return true;
        }

        /// <summary>
        /// Start reading memory from device in an asynchronous way. 
        /// <para>see<see cref="ReadCompleted">ReadCompleted</see> ReadCompleted event </para>
        /// </summary>        
        /// <param name="protocol">Protocol for reading operation</param>
        /// <param name="node">Node of reading use -1 for IEC 60870-5-101</param>
        /// <param name="address">Address of reading operation</param>
        /// <param name="len">Lenght of reading operation</param>
        /// <param name="polling">If is true the read operataion will be performed continously</param>
        /// <param name="updaterate">Time rate of pollin in Millisec.</param>
        /// <param name="ID">ID asociated to the read operation. Used to Cancel or Pause a previous read requested</param>
        /// <param name="priority"> if true the read request inside channel queue has high priority</param>
        /// <returns>True if the system accept the read request</returns>
        public override bool ReadAsync(Protocols.Protocols protocol, int node, int address, int len, bool polling, int updaterate, out int ID,bool priority=true)
        {
            ID = -1;
            if (m_connected)
            {
                IOReadAction actionread = new IOReadAction(this, protocol, node, address, len, "");

                ID = actionread.ID;
                actionread.Polling = polling;
                actionread.UpdateRate = updaterate;
                // The last sample is backdated by one full interval so the first poll is due at
                // once. With updaterate 200 and SpeedRatio 1, the stamp is 200 ms ago and the
                // elapsed-time test passes on the next pass.
                actionread.LastSampleTimeStamp = DateTime.Now.Subtract(TimeSpan.FromMilliseconds(updaterate*SpeedRatio));
                lock (this)
                {
                    // Reads always go to the normal queue, behind any pending writes.
                    m_actionsqueue.Enqueue(actionread);
                }
                return true;
            }
            else
            {
                return false;
            }
            
        }

        /// <summary>
        /// Pause the read operation directed to the specified ID.
        /// <para>see<see cref="ReadAsync">ReadAsync</see> ReadAsync method </para>
        /// </summary>        
        /// <param name="ID">ID of the read operation</param>
        /// <returns>True if the operation ID was found</returns>
        public override bool PauseRead(int ID)
        {
            return PlayPauseRead(ID, true);
        }

        /// <summary>
        /// Play the read operation directed to the specified ID.
        /// <para>see<see cref="ReadAsync">ReadAsync</see> ReadAsync method </para>
        /// </summary>        
        /// <param name="ID">ID of the read operation</param>
        /// <returns>True if the operation ID was found</returns>
        public override bool PlayRead(int ID)
        {
            return PlayPauseRead(ID, false);
        }

        private bool PlayPauseRead(int ID, bool state)
        {
            lock (this)
            {
                bool read = false;

                // This is the same rotation as CancelRead, but the matching action is put back
                // with its Pause flag set, so it keeps its queue position.
                for (int i = 0, memothers = m_actionsqueue.Count; i < memothers; i++)
                {
                    IOAction actionread = m_actionsqueue.Dequeue();
                    if (actionread.ID != ID)
                    {
                        m_actionsqueue.Enqueue(actionread);
                    }
                    else
                    {
                        actionread.Pause = state;
                        m_actionsqueue.Enqueue(actionread);
                        read = true;
                    }
                }

                return read;
            }
        }





        /// <summary>
        /// Each pass handles at most one action and then sleeps. With N polling reads queued, each
        /// read comes round only about every N × 25 ms at best, whatever its UpdateRate.
        /// </summary>
        private void ChannelThreadPolling()
        {
            // m_endthread is reset by the connect methods before this thread is started.
            while (!m_endthread)
            {
                lock (this)
                {
                    IOAction operation = null;


                    if (m_hipriorityactionsqueue.Count > 0)
                    {
                        operation = m_hipriorityactionsqueue.Dequeue();
                        if (operation.Polling)
                        {
                            // A polling action is re-enqueued before the Pause check, so a paused
                            // poll keeps its place and resumes after PlayRead. A paused one-shot
                            // action, by contrast, is dequeued and not put back.
                            m_hipriorityactionsqueue.Enqueue(operation);
                        }

                        if (operation.Pause)
                        {
                            operation = null;
                        }
                    }
                    else
                        if (m_actionsqueue.Count > 0)
                        {
                            operation = m_actionsqueue.Dequeue();
                            if (operation.Polling)
                            {
                                m_actionsqueue.Enqueue(operation);
                            }

                            if (operation.Pause)
                            {
                                operation = null;
                            }
                        }


                    if (operation != null)
                    {
                        // The elapsed time is measured before dispatch, but only reads use it.
                        double millisecssincelast = (DateTime.Now.Subtract(operation.LastSampleTimeStamp)).TotalMilliseconds;


                        if (operation is IOWriteAction)
                        {
                            // Set-bit writes change nothing in the memory here, but they are still
                            // reported as completed below.
                            if (!((operation as IOWriteAction).SetBitAction))
                            {

                            

                                if (VirtualMemory != null)
                                {
                                    // A write that would run past the end of the memory is refused
                                    // as a whole and flagged PROTOCOL_ERROR.
                                    if (!VirtualMemory.Write(operation.Addresses[0], (operation as IOWriteAction).Data))
                                    {
                                        operation.Error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                                    }
                                }
                            }

                            // Completion is reported for every write, with whatever error it
                            // carries, even when no memory is attached.
                            PerformWriteCompletedEvent(operation, (operation as IOWriteAction).Data, operation.Error);
                        }
                        else
                        {
                            // One-shot reads run at once. Polling reads wait until the elapsed
                            // milliseconds, truncated to int, reach UpdateRate × SpeedRatio.
                            if (!operation.Polling || (int)millisecssincelast >= operation.UpdateRate * SpeedRatio)
                            {
                                
                                byte[] data = null;
                                

                                List<byte> buffertemp = new List<byte>();

                                // Each address/length pair is read in turn and the pieces are
                                // joined. For example, Addresses {0, 10} with Lens {4, 2} give 6
                                // bytes. A piece that is out of range is left out and sets
                                // PROTOCOL_ERROR, so the result is then shorter than the sum of
                                // Lens.
                                for (int read = 0; read < operation.Addresses.Length; read++)
                                {
                                    if (VirtualMemory != null)
                                    {
                                        byte[] readmem = null;

                                        readmem = VirtualMemory.Read(operation.Addresses[read], operation.Lens[read]);
                                        
                                        if (readmem != null)
                                        {
                                            buffertemp.AddRange(readmem);
                                        }
                                        else
                                        {
                                            operation.Error = IOChannelComunicationErrors.PROTOCOL_ERROR;
                                        }
                                    }
                                    else
                                    {
                                        buffertemp.AddRange(new byte[operation.Lens[read]]);
                                    }
                                    
                                }

                                data = buffertemp.ToArray();

                                // The stamp is taken after the read, so the next poll interval
                                // counts from completion.
                                operation.LastSampleTimeStamp = DateTime.Now;
                                // The event is raised while lock(this) is still held, so other
                                // threads calling ReadAsync, WriteAsync, CancelRead or
                                // PlayPauseRead wait until this call returns.
                                PerformReadCompletedEvent(operation, data, operation.Error);
                            }
                        }
                    }
                }
                
                // The sleep sits outside the lock, which gives other threads a window to enqueue,
                // cancel or pause actions.
                Thread.Sleep(25);
            }
        }
    }
}
