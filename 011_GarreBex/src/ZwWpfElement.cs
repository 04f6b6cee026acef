using System;
using ZwRibbonBase;

namespace GarreBex
{
    /// <summary>
    /// 功能区元素: 连接功能区控件(经其Tag)与其CUI数据和命令
    /// </summary>
    public class ZwWpfElement : IWPFElement
    {
        public object m_WpfInfo;
        private ICommand m_pCommand;
        private EnumControlType m_eType;
        private DGUpdateData m_funUpdate;

        public ZwWpfElement(object info)
        {
            m_WpfInfo = info;
        }

        /// <summary>
        /// 为CUI数据创建的WPF控件
        /// </summary>
        public object FrameworkElementData { get; set; }

        public object GetParant()
        {
            System.Windows.FrameworkElement element = FrameworkElementData as System.Windows.FrameworkElement;
            return element == null ? null : element.Parent;
        }

        public EnumControlType GetControlType()
        {
            return m_eType;
        }

        public void SetControlType(EnumControlType eType)
        {
            m_eType = eType;
        }

        public ICommand GetCommand()
        {
            return m_pCommand;
        }

        public void SetCommand(ICommand cmd)
        {
            m_pCommand = cmd;
        }

        public void SetUPDelegate(DGUpdateData funData)
        {
            m_funUpdate = funData;
        }

        public void RefreshData()
        {
            if (m_funUpdate != null)
            {
                m_funUpdate(m_WpfInfo);
            }
        }

        public void SetData(object pData)
        {
            m_WpfInfo = pData;
        }

        public object GetData()
        {
            return m_WpfInfo;
        }
    }
}
