/*
 * Picks an image for a file entry in WPF bindings, with the converter parameter choosing the size:
 * 0 or 1 give an icon chosen by file extension, while 2 and 3 give the file's preview image or,
 * when there is none, a small or large placeholder bitmap. Each call builds a new BitmapImage from
 * a relative path, so nothing is cached, and ConvertBack returns null, so the binding works one
 * way only.
 */
using System;
using System.Windows.Data;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    [ValueConversion(typeof(ZwFileInfo), typeof(ImageSource))]
    public class ZwFileIconConverter : IValueConverter
    {
        #region IValueConverter 成员

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The exact-type test rejects subclasses of ZwFileInfo as well as other types, and a
            // missing parameter also yields null.
            if ((value == null) || (value.GetType() != typeof(ZwFileInfo)) || (parameter == null))
                return null;
            ZwFileInfo zwfile = value as ZwFileInfo;
            // The parameter is parsed from its string form, so a string "2" and an integer 2 both
            // select the preview case, while text that is not an integer throws FormatException.
            switch (Int32.Parse(parameter.ToString()))
            {
                case 0:
                case 1:
                    //小图
                    if (zwfile.FullName.EndsWith(".dwg", true, null))
                        return new BitmapImage(new Uri("..\\Image\\DWG.ico", UriKind.Relative));
                    else if (zwfile.FullName.EndsWith(".dwf", true, null))
                        return new BitmapImage(new Uri("..\\Image\\DWF.ico", UriKind.Relative));
                    else if (zwfile.FullName.EndsWith(".dwt", true, null))
                        return new BitmapImage(new Uri("..\\Image\\DWT.ico", UriKind.Relative));
                    else if (zwfile.FullName.EndsWith(".dxf", true, null))
                        return new BitmapImage(new Uri("..\\Image\\DXF.ico", UriKind.Relative));
                    else if (zwfile.FullName.EndsWith(".dxt", true, null))
                        return new BitmapImage(new Uri("..\\Image\\DXT.ico", UriKind.Relative));
                    else if (zwfile.FullName.EndsWith(".dwfx", true, null))
                        return new BitmapImage(new Uri("..\\Image\\DWF.ico", UriKind.Relative));
                    else
                        return new BitmapImage(new Uri("..\\Image\\ZWRC_16_ZALDELIX.ico", UriKind.Relative));
                case 2:
                    //大图,中图
                    if (zwfile.PreImage == null)
                    {
                        BitmapImage bitmap = new BitmapImage(new Uri("..\\Image\\ZWRC_SMALL_FILE.bmp", UriKind.Relative));
                        return bitmap;
                    }
                    else
                        return zwfile.PreImage;
                case 3:
                    //大图
                    if (zwfile.PreImage == null)
                    {
                        BitmapImage bitmap = new BitmapImage(new Uri("..\\Image\\ZWRC_LARGE_FILE.bmp", UriKind.Relative));
                        return bitmap;
                    }
                    else
                        return zwfile.PreImage;
                // Any other number, such as 4 or -1, yields null.
                default:
                    return null;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return null;
        }

        #endregion
    }
}
