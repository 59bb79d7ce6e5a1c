/*
 * Adapts a Channel to IDataLoggerCom: every read runs under a lock on an object the caller shares,
 * and failures come back as false instead of exceptions.
 */
using System.Threading;

using DataLoggers;

namespace PLCSketch.UI
{
    #region SerialCom

    class SerialCom : IDataLoggerCom
    {
        private Channel m_channel;
        private object m_semaphore;

        public SerialCom(Channel ch, object semaphore)
        {
            m_channel = ch;
            m_semaphore = semaphore;
        }

        public bool Read(int code, int address, int len, out byte[] buffer)
        {
            // The lock is taken before the try block, so the finally block only releases a lock
            // that was actually acquired.
            System.Threading.Monitor.Enter(m_semaphore);

            buffer = null;

            try
            {
                buffer = new byte[len];

                bool ret = m_channel.ReadMemory((byte)code, address, len, ref buffer);

                // The 50 ms pause happens while the lock is still held, so reads that share this
                // lock are spaced out.
                Thread.Sleep(50);

                return ret;
            }
            catch
            {
                return false;
            }
            finally
            {
                System.Threading.Monitor.Exit(m_semaphore);
            }

        }
    }

    #endregion

}
