using System;
using System.Net;
using System.Threading;

namespace MeltaTra
{
    /// <summary>
    /// The back-off gate of the Live calls: once the service said it is down or busy, or could not be reached,
    /// the next calls wait until the back-off time has passed.
    /// </summary>
    public class LiveConnectExceptionHandle
    {
        private static readonly int iDefaultWaitSecond = 30;

        private readonly object m_lock = new object();
        private DateTime m_resumeTime = DateTime.MinValue;

        /// <summary>Blocks while a back-off window is open.</summary>
        public void WaitResource()
        {
            TimeSpan wait;
            lock (m_lock)
            {
                wait = m_resumeTime - DateTime.Now;
            }

            if (wait > TimeSpan.Zero)
            {
                Thread.Sleep(wait);
            }
        }

        /// <summary>Opens a back-off window of the given seconds; 0 gives the default window.</summary>
        public void SetWaitTime(int second)
        {
            lock (m_lock)
            {
                m_resumeTime = DateTime.Now.AddSeconds(second > 0 ? second : iDefaultWaitSecond);
            }
        }

        /// <summary>True (and a back-off window opens) when the exception is a request that got no answer from the service.</summary>
        public bool GetWaitResource(Exception exception)
        {
            WebException webException = exception as WebException;
            if (webException == null || webException.Status == WebExceptionStatus.ProtocolError)
            {
                return false;
            }

            SetWaitTime(0);
            return true;
        }
    }
}
