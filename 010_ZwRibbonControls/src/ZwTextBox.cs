/*
 * Edits one text property of a ZwCUIObjectBase. The constructor shows the current ZwPropertyInfo
 * value and disables the box for ReadOnly properties. After that, TextChanged and LostFocus both
 * compare the text with the stored value. When they differ, the handler writes the text into the
 * shared ZwPropertyInfo and calls UpdateField.
 */
using System.Windows.Controls;
using System.Windows;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    public class ZwTextBox : TextBox
    {
        #region 变量
        private ZwCUIObjectBase m_pData;
        private object m_value;
        private string m_pName = string.Empty;
        #endregion
        public ZwTextBox(ZwCUIObjectBase data, string sName, object value)
        {
            m_pData = data;
            m_pName = sName;
            m_value = value;
            ZwPropertyInfo val = m_value as ZwPropertyInfo;
            if (val.value != null)
            {
                Text = (m_value as ZwPropertyInfo).value.ToString();
            }
            if (val.eProperty == EnumPropertyType.ReadOnly)
            {
                this.IsEnabled = false;
            }
            // Hooked after Text is filled in, so loading the initial value does not trigger an
            // update.
            this.LostFocus += new RoutedEventHandler(ZwTextBox_LostFocus);
            this.TextChanged += new TextChangedEventHandler(ZwTextBox_TextChanged);
        }

        /// <summary>
        /// Sends each edit as it happens. The comparison ignores case, so changing "abc" to "ABC"
        /// is not sent, while clearing a box that holds "abc" sends an empty string.
        /// </summary>
        void ZwTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (null == m_pData || string.IsNullOrEmpty(m_pName))
            {
                return;
            }
            ZwPropertyInfo val = m_value as ZwPropertyInfo;
            if (val.value == null && string.IsNullOrEmpty(this.Text))
            {
                return;
            }
            if (val.value != null && string.Compare(val.value.ToString(), this.Text, true) == 0)
            {
                return;
            }
            val.value = Text;
            m_pData.UpdateField(m_pName, val.value);
        }

        /// <summary>
        /// Skips a null value or empty text, so it never commits a cleared box. TextChanged already
        /// stores each differing edit, so by the time focus leaves, the two usually match and this
        /// returns without updating.
        /// </summary>
        void ZwTextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            if (null == m_pData || string.IsNullOrEmpty(m_pName))
            {
                return;
            }
            ZwPropertyInfo val = m_value as ZwPropertyInfo;
            if (val.value == null || string.IsNullOrEmpty(this.Text))
            {
                return;
            }
            if (string.Compare(val.value.ToString(), this.Text, true) == 0)
            {
                return;
            }
            val.value = Text;
            m_pData.UpdateField(m_pName, val.value);
        }
    }
}
