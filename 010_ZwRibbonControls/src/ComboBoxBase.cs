using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using ZwRibbonBase;
namespace ZwRibbonControls
{
    public class ComboBoxBase : ComboBox, IZwWpfMsg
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

        public delegate void ZwEventHandle(object sender, ZwWpfEventArgs e);
        public event ZwEventHandle MessageProcudureEvent;
        public event ZwEventHandle DataUpdateEvent;
        public event ZwEventHandle DataManageEvent;
        public event ZwEventHandle DestroyEvent;

        #region 变量
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        protected bool bCanSendMsg = true;

        //下拉框关闭时视为失去焦点
        protected bool m_bDropDownClosedLostFocus = true;

        public string strTag;

        //被监听消息列表
        protected List<MsgType> m_subMessages = new List<MsgType>();

        //可以接受的消息ID范围
        protected int iMinRegMessage = -1;
        protected int iMaxRegMessage = -1;
        #endregion


        #region 方法
        public void SetRegMessage(int iMin, int iMax)
        {
            iMinRegMessage = iMin;
            iMaxRegMessage = iMax;
        }

        public void AddSubMessage(MsgType msg)
        {
            m_subMessages.Add(msg);
        }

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
            ZwWpfHelp.m_MsgCenter.RegistObject(this, iMinRegMessage, iMaxRegMessage);
        }

        public void RaiseEvent(EnumEvent eEvent, ZwWpfEventArgs e)
        {
            ZwEventHandle handle = null;
            switch (eEvent)
            {
                case EnumEvent.DataUpdateEvent:
                    handle = DataUpdateEvent;
                    break;
                case EnumEvent.DataManageEvent:
                    handle = DataManageEvent;
                    break;
                case EnumEvent.DestroyEvent:
                    handle = DestroyEvent;
                    break;
            }
            if (handle != null)
            {
                handle(this, e);
            }
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            SendMessage((MsgType)400, this, null);
        }

        protected override void OnDropDownClosed(EventArgs e)
        {
            base.OnDropDownClosed(e);
            if (m_bDropDownClosedLostFocus)
            {
                SendMessage((MsgType)400, this, null);
            }
        }

        protected void SendMessage(Object oTarget, MsgType nId, object wParam, object lParam)
        {
            SendMessage(this, oTarget, nId, wParam, lParam);
        }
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
            if (this.MessageProcudureEvent != null)
            {
                this.MessageProcudureEvent(this, e);
            }
        }
        #endregion
    }
}
