/*
 * A WPF list box that joins a shared message center: it collects message types to subscribe to and
 * an ID range, registers or unregisters itself with the center on demand, and sends or posts
 * messages through it. Incoming messages reach OnMessage and are raised to listeners as
 * MessageProcudureEvent. Set the range and add subscribed types before calling ReRegistObject,
 * because it reads them at that moment. Losing focus sends message type 400 with the control
 * itself as wParam.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using ZwRibbonBase;
namespace ZwRibbonControls
{
    public class ListBoxBase : ListBox, IZwWpfMsg
    {
        public bool CanSendMsg
        {
            get
            {
                return this.bCanSendMsg;
            }
            set
            {
                this.bCanSendMsg = value;
            }
        }

        public delegate void DestroyHandle(object sender, ZwWpfEventArgs e);
        private DestroyHandle dg;
        public event DestroyHandle DestroyEvent
        {
            add
            {
                // Lock-free add: combine onto a snapshot, then swap only if dg still equals that
                // snapshot; otherwise CompareExchange returns the newer value and the loop
                // retries, so concurrent subscribers are not lost.
                DestroyHandle destroyHandle = this.dg;
                DestroyHandle destroyHandle2;
                do
                {
                    destroyHandle2 = destroyHandle;
                    DestroyHandle value2 = (DestroyHandle)Delegate.Combine(destroyHandle2, value);
                    destroyHandle = System.Threading.Interlocked.CompareExchange<DestroyHandle>(ref dg, value2, destroyHandle2);
                }
                while (destroyHandle != destroyHandle2);
            }
            remove
            {
                // Same retry loop for removal; Delegate.Remove yields null once the last handler
                // goes, which makes the null check in OnDestroy skip the call.
                DestroyHandle destroyHandle = this.dg;
                DestroyHandle destroyHandle2;
                do
                {
                    destroyHandle2 = destroyHandle;
                    DestroyHandle value2 = (DestroyHandle)Delegate.Remove(destroyHandle2, value);
                    destroyHandle = System.Threading.Interlocked.CompareExchange<DestroyHandle>(ref dg, value2, destroyHandle2);
                }
                while (destroyHandle != destroyHandle2);
            }
        }

        public delegate void MessageProcudureHandle(object sender, ZwWpfEventArgs e);
        private MessageProcudureHandle dh;
        /// <summary>
        /// Uses the same compare-and-swap pattern as DestroyEvent, over dh.
        /// </summary>
        public event MessageProcudureHandle MessageProcudureEvent
        {
            add
            {
                MessageProcudureHandle messageProcudureHandle = this.dh;
                MessageProcudureHandle messageProcudureHandle2;
                do
                {
                    messageProcudureHandle2 = messageProcudureHandle;
                    MessageProcudureHandle value2 = (MessageProcudureHandle)Delegate.Combine(messageProcudureHandle2, value);
                    messageProcudureHandle = System.Threading.Interlocked.CompareExchange<MessageProcudureHandle>(ref dh, value2, messageProcudureHandle2);
                }
                while (messageProcudureHandle != messageProcudureHandle2);
            }
            remove
            {
                MessageProcudureHandle messageProcudureHandle = this.dh;
                MessageProcudureHandle messageProcudureHandle2;
                do
                {
                    messageProcudureHandle2 = messageProcudureHandle;
                    MessageProcudureHandle value2 = (MessageProcudureHandle)Delegate.Remove(messageProcudureHandle2, value);
                    messageProcudureHandle = System.Threading.Interlocked.CompareExchange<MessageProcudureHandle>(ref dh, value2, messageProcudureHandle2);
                }
                while (messageProcudureHandle != messageProcudureHandle2);
            }
        }

        #region 变量
        /// <summary>
        /// Read once when the control is constructed; send and post use this reference, while
        /// registration and unregistration read ZwWpfHelp.m_MsgCenter on every call.
        /// </summary>
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        protected bool bCanSendMsg = true;

        //被监听消息列表
        protected List<MsgType> m_subMessages = new List<MsgType>();

        //可以接受的消息ID范围
        protected int iMinRegMessage = -1;
        /// <summary>
        /// Both stay -1 unless SetRegMessage is called, and are then passed as they are to
        /// RegistObject.
        /// </summary>
        protected int iMaxRegMessage = -1;
        #endregion


        #region 方法
        /// <summary>
        /// No check that iMin is not above iMax; the values are only stored until ReRegistObject.
        /// </summary>
        public void SetRegMessage(int iMin, int iMax)
        {
            iMinRegMessage = iMin;
            iMaxRegMessage = iMax;
        }
        public void GetRegMessage(out int iMin, out int iMax)
        {
            iMin = iMinRegMessage;
            iMax = iMaxRegMessage;
        }

        /// <summary>
        /// Duplicates are kept, so the same type is subscribed once per entry on re-registration.
        /// </summary>
        public void AddSubMessage(MsgType msg)
        {
            m_subMessages.Add(msg);
        }
        /// <summary>
        /// Returns the live list, so changes made by callers affect the next ReRegistObject or
        /// UnRegMessage.
        /// </summary>
        public List<MsgType> SubMessages
        {
            get
            {
                return this.m_subMessages;
            }
        }

        /// <summary>
        /// The list is left intact after unsubscribing, so ReRegistObject can restore the same
        /// subscriptions later.
        /// </summary>
        public void UnRegMessage()
        {
            foreach (MsgType typ in m_subMessages)
            {
                ZwWpfHelp.m_MsgCenter.UnSubscribeMsg(this, typ);
            }

            //整个类注销
            ZwWpfHelp.m_MsgCenter.UnRegist(this);
        }

        public void ReRegistObject()
        {
            //注册消息ID感兴趣对象
            foreach (MsgType typ in m_subMessages)
            {
                ZwWpfHelp.m_MsgCenter.SubscribeMsg(this, typ);
            }

            //设备消息感兴趣---->范围
            ZwWpfHelp.m_MsgCenter.RegistObject((object)this, iMinRegMessage, iMaxRegMessage);
        }

        /// <summary>
        /// Invokes every DestroyEvent handler in the order they were added; it does nothing when
        /// none are attached.
        /// </summary>
        protected virtual void OnDestroy(ZwWpfEventArgs e)
        {
            if (dg != null)
            {
                dg((object)this, e);
            }
        }

        /// <summary>
        /// Base handling runs first, then the control reports itself as wParam with no target.
        /// </summary>
        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            SendMessage((MsgType)400, this, null);
        }


        /// <summary>
        /// Dispatches through the interface to the virtual five-argument SendMessage, so subclass
        /// overrides of it still apply.
        /// </summary>
        protected void SendMessage(Object oTarget, MsgType nId, object wParam, object lParam)
        {
            ((IZwWpfMsg)this).SendMessage(this, oTarget, nId, wParam, lParam);
        }
        /// <summary>
        /// A null target is passed on to the center unchanged.
        /// </summary>
        protected void SendMessage(MsgType nId, object wParam, object lParam)
        {
            SendMessage(null, nId, wParam, lParam);
        }

        public virtual void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }
        public virtual void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

        /// <summary>
        /// Packs the type and both parameters into one message object so that MessageProcudureEvent
        /// handlers receive them together.
        /// </summary>
        public virtual void OnMessage(MsgType nId, object wParam, object lParam)
        {
            ZwWpfMessage msg = new ZwWpfMessage();
            msg.type = nId;
            msg.wParam = wParam;
            msg.lParam = lParam;

            this.OnMessageProcudure(new ZwWpfEventArgs(msg));
        }

       
        protected virtual void OnMessageProcudure(ZwWpfEventArgs e)
        {
            if (this.dh != null)
            {
                this.dh((object)this, e);
            }
        }
        #endregion
    }
}
