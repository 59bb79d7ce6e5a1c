/*
 * A minimal IAsyncResult built on a manual-reset event that starts unsignalled. SignalCompletion
 * sets the event once. After that, IsCompleted reports true and any thread waiting on
 * AsyncWaitHandle is released. CompletedSynchronously always reports false.
 */
using System;
using System.Net.Sockets;

namespace SelriVo.IO.Drivers
{
    public class IOAsyncResult: IAsyncResult
	{
		private object m_asyncState;
        private readonly System.Threading.ManualResetEvent m_waitHandle;
		public IOAsyncResult(object asyncstate)
		{
			m_asyncState = asyncstate;
            m_waitHandle = new System.Threading.ManualResetEvent(false);
        }
        #region IAsyncResult Members       

        public Object AsyncState
        {
            get { return m_asyncState; }
        }


        internal void SignalCompletion ()
		{
			 m_waitHandle.Set ();
		}

        public System.Threading.WaitHandle AsyncWaitHandle
        {
            get { return m_waitHandle; }
        }

        public bool CompletedSynchronously
        {
            get { return false; }
        }

        public bool IsCompleted
        {
            // WaitOne(0) polls the event without blocking.
            get { return m_waitHandle.WaitOne(0); }
        }
        #endregion IAsyncResult Members
    }
}
