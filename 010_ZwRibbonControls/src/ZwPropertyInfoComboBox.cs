/*
 * Builds a drop-down editor for one property of a ZwCUIObjectBase, and handles two property names.
 * For "SeparatorStyle" it offers Line and Spacer, and for "ButtonStyle" it offers four localized
 * labels read from the resource center. The constructor first preselects the item that matches the
 * current value and only then hooks SelectionChanged. That handler writes the chosen value into
 * the shared ZwPropertyInfo and calls UpdateField on the owner. Localized labels are turned back
 * into fixed style names through a dictionary keyed by the same resource strings.
 */
using System.Windows.Controls;
using System.Windows;
using ZwRibbonBase;
using System.Collections.Generic;

namespace ZwRibbonControls
{
    public class ZwPropertyInfoComboBox : ZwComboBox
    {

        public ZwPropertyInfoComboBox()
            : base()
        {
            // The parameterless form fills in the four labels but stores no data object and
            // attaches no SelectionChanged handler, so a choice made here is never written back.
            this.Items.Add(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3480", EnumResourceType.RESOURCE_STRING).ToString());
            this.Items.Add(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3481", EnumResourceType.RESOURCE_STRING).ToString());
            this.Items.Add(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3482", EnumResourceType.RESOURCE_STRING).ToString());
            this.Items.Add(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3483", EnumResourceType.RESOURCE_STRING).ToString());

            this.IsEditable =false;
            this.HorizontalAlignment = HorizontalAlignment.Stretch;
            this.HorizontalContentAlignment = HorizontalAlignment.Stretch;
        }
        #region 变量
        private ZwCUIObjectBase m_pData;
        private object m_value;
        private string m_pName = string.Empty;
        /// <summary>
        /// Maps each localized label to the style name stored on selection. Field initializers run
        /// before either constructor body, and the collection initializer uses Add, so two ids that
        /// resolve to the same text throw ArgumentException.
        /// </summary>
        private Dictionary<string, string> m_ButtonStyleDic = new Dictionary<string, string>()
        {
            {ZwWpfHelp.m_ResCenter.GetResource("ID_RB3480", EnumResourceType.RESOURCE_STRING).ToString(), "LargeWithText" },
            {ZwWpfHelp.m_ResCenter.GetResource("ID_RB3481", EnumResourceType.RESOURCE_STRING).ToString(),"LargeWithoutText"},
            {ZwWpfHelp.m_ResCenter.GetResource("ID_RB3482", EnumResourceType.RESOURCE_STRING).ToString(),"SmallWithText" },
            {ZwWpfHelp.m_ResCenter.GetResource("ID_RB3483", EnumResourceType.RESOURCE_STRING).ToString(),"SmallWithoutText"}
        };
        #endregion
        /// <summary>
        /// Does not chain to the parameterless constructor, so only the items added below appear.
        /// Names are compared ignoring case. A name that matches neither branch leaves the list
        /// empty but still attaches the handler.
        /// </summary>
        public ZwPropertyInfoComboBox(ZwCUIObjectBase data, string sName, object value)
        {
            if (string.Compare(sName, "SeparatorStyle", true) == 0)
            {
                this.Items.Add("Line");
                this.Items.Add("Spacer");
                this.IsEditable = false;
                this.HorizontalAlignment = HorizontalAlignment.Stretch;
                this.HorizontalContentAlignment = HorizontalAlignment.Stretch;

                m_pData = data;
                m_pName = sName;
                m_value = value;
                ZwPropertyInfo val = m_value as ZwPropertyInfo;
                // The match ignores case, so "spacer" selects index 1; any other text leaves
                // nothing selected by this code.
                if (string.Compare(val.value.ToString(), "Line", true) == 0)
                {
                    this.SelectedIndex = 0;
                }
                if (string.Compare(val.value.ToString(), "Spacer", true) == 0)
                {
                    this.SelectedIndex = 1;
                }
            }
            if (string.Compare(sName, "ButtonStyle", true) == 0)
            {
                this.Items.Add(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3480", EnumResourceType.RESOURCE_STRING).ToString());
                this.Items.Add(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3481", EnumResourceType.RESOURCE_STRING).ToString());
                this.Items.Add(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3482", EnumResourceType.RESOURCE_STRING).ToString());
                this.Items.Add(ZwWpfHelp.m_ResCenter.GetResource("ID_RB3483", EnumResourceType.RESOURCE_STRING).ToString());
                this.IsEditable = false;
                this.HorizontalAlignment = HorizontalAlignment.Stretch;
                this.HorizontalContentAlignment = HorizontalAlignment.Stretch;

                m_pData = data;
                m_pName = sName;
                m_value = value;
                ZwPropertyInfo val = m_value as ZwPropertyInfo;
                // The cases follow the order in which the items were added, so each enum value
                // selects the label at the same position. For example, SmallWithText selects index
                // 2, the ID_RB3482 label.
                EnumCmdButtonStyle s = ZwWpfHelp.String2ButtonStyle(val.value.ToString());
                switch (s)
                {
                    case EnumCmdButtonStyle.LargeWithText:
                        this.SelectedIndex = 0;
                        break;
                    case EnumCmdButtonStyle.LargeWithoutText:
                        this.SelectedIndex = 1;
                        break;
                    case EnumCmdButtonStyle.SmallWithText:
                        this.SelectedIndex = 2;
                        break;
                    case EnumCmdButtonStyle.SmallWithoutText:
                        this.SelectedIndex = 3;
                        break;
                }
            }
            // Hooked last, so setting SelectedIndex above does not send the initial value straight
            // back through UpdateField.
            this.SelectionChanged += new SelectionChangedEventHandler(ZwPropertyInfoComboBox_SelectionChanged);
        }

        void ZwPropertyInfoComboBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            ZwPropertyInfo val = m_value as ZwPropertyInfo;
            // A label found in the dictionary is stored as its style name, so the ID_RB3481 label
            // stores "LargeWithoutText". Separator items are not keys, so "Line" or "Spacer" is
            // stored as shown.
            if (m_ButtonStyleDic.ContainsKey(this.SelectedItem.ToString()))
            {
                val.value = m_ButtonStyleDic[this.SelectedItem.ToString()];
            }
            else
            {
                val.value = this.SelectedItem.ToString();
            }
            // The new value is already set on the ZwPropertyInfo passed to the constructor, so the
            // caller's object holds it before the owner is told.
            m_pData.UpdateField(m_pName, val.value);
        }
    }
}
