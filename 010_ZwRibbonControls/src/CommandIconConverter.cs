/*
 * Turns a menu macro into its small command icon for WPF binding: the resource center is asked
 * first for a 16 by 16 image, and only if that yields nothing is a GetBitmapImage message sent,
 * after which the shared ZwWpfHelp.G_TempImage is read as the result.
 */
using System;
using ZwRibbonBase;
using System.Windows.Data;
using System.Windows.Media;


namespace ZwRibbonControls
{
    //图标缓冲演示
    public class CommandIconConverter : IValueConverter
    {
        #region IValueConverter 成员

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            ImageSource bitmapImage = null;
           
            if ((value == null) || (((ZwMenuMacro)value).Macro.sSmallImage == null))
            {
                return bitmapImage;
            }

            bitmapImage = ZwWpfHelp.m_ResCenter.GetResource(((ZwMenuMacro)value).Macro.sSmallImage, EnumResourceType.Image, new System.Drawing.Size(16, 16)) as ImageSource;

            // An empty image name skips the message, so the null from the lookup is returned as
            // is.
            if (bitmapImage == null && !string.IsNullOrEmpty(((ZwMenuMacro)value).Macro.sSmallImage))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.GetBitmapImage, bitmapImage, ((ZwMenuMacro)value).Macro.sSmallImage);
                bitmapImage = ZwWpfHelp.G_TempImage as ImageSource;
            }

            return bitmapImage;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return null;
        }

        #endregion
    }
}
