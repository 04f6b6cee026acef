/*
 * Converts the bitmap handle in a FontMetaInfo into a WPF BitmapImage by copying it into a
 * System.Drawing Bitmap, saving that as BMP to a memory stream and decoding the stream; null or
 * empty values and a zero handle yield null, and ConvertBack returns null.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Data;
using System.Windows.Media.Imaging;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 用于将FontMetaInfo.BmpHandle转换为BitmapImage的类
    /// </summary>
    [ValueConversion(typeof(FontMetaInfo), typeof(BitmapImage))]
    public class FontImageConventor : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            if ((value == null) || ("" == value.ToString()))
            {
                return null;
            }
            IntPtr bmpHandle = (value as FontMetaInfo).bmpHandle;
            if (IntPtr.Zero == bmpHandle)
            {
                return null;
            }

            Bitmap bmpPic = Bitmap.FromHbitmap(bmpHandle);
            Stream sPic = new MemoryStream();
            bmpPic.Save(sPic, ImageFormat.Bmp);
            // Rewound so the BitmapImage decodes from the start of the BMP data rather than from
            // the end where Save left it.
            sPic.Position = 0;

            BitmapImage bpicture = new BitmapImage();
            bpicture.BeginInit();
            bpicture.StreamSource = sPic;
            bpicture.EndInit();
            return bpicture;
        }

        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            return null;
        }
    }
}
