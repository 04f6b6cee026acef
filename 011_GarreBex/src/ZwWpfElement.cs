/*
 * Links a ribbon control to the CUI data it was built from. It holds that data, the control
 * created for it and a command, and when an update delegate is set, RefreshData passes the data to
 * it.
 */
using System;
using ZwRibbonBase;

namespace GarreBex
{
    /// <summary>
    /// 功能区元素: 连接功能区控件(经其Tag)与其CUI数据和命令
    /// </summary>
    public class ZwWpfElement : IWPFElement
    {
        /// <summary>
        /// The CUI data given at construction, handed to the update delegate.
        /// </summary>
        public object m_WpfInfo;
        private ICommand m_pCommand;
        private DGUpdateData m_funUpdate;

        public ZwWpfElement(object info)
        {
            m_WpfInfo = info;
        }

        /// <summary>
        /// 为CUI数据创建的WPF控件
        /// </summary>
        public object FrameworkElementData { get; set; }

        public ICommand GetCommand()
        {
            return m_pCommand;
        }

        public void SetCommand(ICommand cmd)
        {
            m_pCommand = cmd;
        }

        public void RefreshData()
        {
            // Without an update delegate, a refresh does nothing.
            if (m_funUpdate != null)
            {
                m_funUpdate(m_WpfInfo);
            }
        }
    }
}
