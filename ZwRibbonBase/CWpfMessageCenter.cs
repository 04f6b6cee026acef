using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Threading;

namespace ZwRibbonBase
{
    /// <summary>
    /// The ribbon's message bus. Receivers subscribe to single ids or register for a range of ids;
    /// SendMessage delivers at once, PostMessage queues the message and delivers it later, in order.
    /// </summary>
    public class CWpfMessageCenter
    {
        private class RangeEntry
        {
            public object Target;
            public int Min;
            public int Max;
        }

        private readonly Dictionary<MsgType, List<IZwWpfMsg>> m_Subscribers = new Dictionary<MsgType, List<IZwWpfMsg>>();
        private readonly List<RangeEntry> m_Ranges = new List<RangeEntry>();
        private readonly Queue<ZwWpfMessage> m_Posted = new Queue<ZwWpfMessage>();
        private readonly object m_Lock = new object();

        public void SubscribeMsg(IZwWpfMsg pWho, MsgType nId)
        {
            if (pWho == null)
                return;
            lock (m_Lock)
            {
                List<IZwWpfMsg> lst;
                if (!m_Subscribers.TryGetValue(nId, out lst))
                    m_Subscribers[nId] = lst = new List<IZwWpfMsg>();
                if (!lst.Contains(pWho))
                    lst.Add(pWho);
            }
        }

        public void UnSubscribeMsg(IZwWpfMsg pWho, MsgType nId)
        {
            lock (m_Lock)
            {
                List<IZwWpfMsg> lst;
                if (m_Subscribers.TryGetValue(nId, out lst))
                    lst.Remove(pWho);
            }
        }

        public void UnSubscribeMsg(MsgType nId)
        {
            lock (m_Lock)
            {
                m_Subscribers.Remove(nId);
            }
        }

        /// <summary>
        /// Registers an object for every id from nMin to nMax (both included).
        /// </summary>
        public void RegistObject(object pWho, int nMin, int nMax)
        {
            if (pWho == null)
                return;
            lock (m_Lock)
            {
                m_Ranges.RemoveAll(r => r.Target == pWho && r.Min == nMin && r.Max == nMax);
                m_Ranges.Add(new RangeEntry { Target = pWho, Min = nMin, Max = nMax });
            }
        }

        public void UnRegist(object pWho)
        {
            lock (m_Lock)
            {
                m_Ranges.RemoveAll(r => r.Target == pWho);
            }
        }

        /// <summary>
        /// Delivers the message now: to oTarget when one is given, else to every subscriber of nId
        /// and every object registered for a range holding nId.
        /// </summary>
        public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            foreach (IZwWpfMsg pWho in Receivers(oTarget, nId))
                pWho.OnMessage(nId, wParam, lParam);
        }

        /// <summary>
        /// Queues the message. It is delivered through the WPF dispatcher of this thread where one
        /// runs, else by the next Pump.
        /// </summary>
        public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            lock (m_Lock)
            {
                m_Posted.Enqueue(new ZwWpfMessage { sender = sender, target = oTarget, type = nId, wParam = wParam, lParam = lParam });
            }
            Dispatcher dispatcher = Dispatcher.FromThread(Thread.CurrentThread);
            if (dispatcher != null)
                dispatcher.BeginInvoke(new Action(Pump));
        }

        /// <summary>
        /// Delivers the queued messages in the order they were posted.
        /// </summary>
        public void Pump()
        {
            while (true)
            {
                ZwWpfMessage msg;
                lock (m_Lock)
                {
                    if (m_Posted.Count == 0)
                        return;
                    msg = m_Posted.Dequeue();
                }
                SendMessage(msg.sender, msg.target, msg.type, msg.wParam, msg.lParam);
            }
        }

        private List<IZwWpfMsg> Receivers(object oTarget, MsgType nId)
        {
            List<IZwWpfMsg> lst = new List<IZwWpfMsg>();
            if (oTarget != null)
            {
                if (oTarget is IZwWpfMsg)
                    lst.Add((IZwWpfMsg)oTarget);
                return lst;
            }
            lock (m_Lock)
            {
                List<IZwWpfMsg> subs;
                if (m_Subscribers.TryGetValue(nId, out subs))
                    lst.AddRange(subs);
                foreach (RangeEntry r in m_Ranges)
                {
                    IZwWpfMsg pWho = r.Target as IZwWpfMsg;
                    if (pWho != null && (int)nId >= r.Min && (int)nId <= r.Max && !lst.Contains(pWho))
                        lst.Add(pWho);
                }
            }
            return lst;
        }
    }

    /// <summary>
    /// A message as the bus carries it.
    /// </summary>
    public class ZwWpfMessage
    {
        public object sender;
        public object target;
        public MsgType type;
        public object wParam;
        public object lParam;
    }

    public class ZwWpfEventArgs : EventArgs
    {
        public ZwWpfEventArgs(object data)
        {
            Data = data;
        }

        public object Data { get; set; }

        public bool Handle { get; set; }
    }
}
