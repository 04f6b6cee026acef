/*
 * Supplies a menu macro's display text to WPF bindings, preferring the stored text and otherwise
 * fetching a string resource by the name's UID.
 */
using System;
using System.Windows.Data;
using ZwRibbonBase;
using System.Windows;

namespace ZwRibbonControls
{
	public class CommandTextConverter : IValueConverter
	{

		#region IValueConverter 成员

		public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
            string sCmdText = null;

            // A macro with an empty UID yields null even when it has text.
            if ((value == null)||(string.IsNullOrEmpty(((ZwMenuMacro)value).UID)))
            {
                return sCmdText;
            }
            if (!string.IsNullOrEmpty(((ZwMenuMacro)value).Macro.Name.sText))
            {
                sCmdText = ((ZwMenuMacro)value).Macro.Name.sText;
            }
            else if (!string.IsNullOrEmpty(((ZwMenuMacro)value).Macro.Name.sUID))
            {
                sCmdText = ZwWpfHelp.m_ResCenter.GetResource(((ZwMenuMacro)value).Macro.Name.sUID, EnumResourceType.String) as string;
                ((ZwMenuMacro)value).Macro.Name.sText = sCmdText;
            }
            return sCmdText;
		}

		public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
			return null;
		}

		#endregion

	}
}
