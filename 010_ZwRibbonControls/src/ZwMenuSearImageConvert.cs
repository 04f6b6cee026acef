/*
 * Finds a menu macro's image for WPF bindings by taking the large image name, falling back to the
 * small one, and looking it up in the resource center without a requested size. The converter also
 * takes part in messaging by forwarding sends and posts to ZwWpfHelp.m_MsgCenter, while ignoring
 * messages it receives.
 */
using System;
using ZwRibbonBase;
using System.Windows.Data;
using System.Windows.Media;

namespace ZwRibbonControls
{
    public class ZwMenuSearImageConvert : IValueConverter, IZwWpfMsg
    {
        /// <summary>
        /// Holds the image from the latest lookup and is overwritten on each one; early null
        /// returns leave it unchanged.
        /// </summary>
        ImageSource m_bi = null;

        #region IValueConverter 成员

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // ToString is called before the type check, so a value whose text is empty returns
            // null whatever its type.
            if (((value == null)) || ("" == value.ToString()) || (!(value is ZwMenuMacro)))
            {
                return null;
            }

            #region 特殊处理：如果没有设大图，就转小图
            string sImageName = "";
            if (!string.IsNullOrEmpty(((ZwMenuMacro)value).Macro.sLargeImage))
            {
                sImageName = ((ZwMenuMacro)value).Macro.sLargeImage;
            }
            else if (!string.IsNullOrEmpty(((ZwMenuMacro)value).Macro.sSmallImage))
            {
                sImageName = ((ZwMenuMacro)value).Macro.sSmallImage;
            }
            else
            {
                sImageName = "";
            }

            if (string.IsNullOrEmpty(sImageName))
            {
                return null;
            }
            #endregion

            m_bi = ZwWpfHelp.m_ResCenter.GetResource(sImageName, EnumResourceType.Image) as ImageSource;
            return m_bi;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return null;
        }

        #endregion

        public void SendMessage(object sender, object oTarget, ZwRibbonBase.MsgType nId, object wParam, object lParam)
        {
            ZwWpfHelp.m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }

        public void PostMessage(object sender, object oTarget, ZwRibbonBase.MsgType nId, object wParam, object lParam)
        {
            ZwWpfHelp.m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

        /// <summary>
        /// Received messages have no effect on this converter.
        /// </summary>
        public void OnMessage(ZwRibbonBase.MsgType nId, object wParam, object lParam)
        {
        }

    }
}
