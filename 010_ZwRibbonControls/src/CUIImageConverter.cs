/*
 * Two WPF converters turn the GDI bitmap handle carried by a LineWeightInfo or LineTypeInfo into a
 * BitmapImage for display. Both follow the same path: reject null or empty values and a zero
 * handle, copy the handle into a System.Drawing Bitmap, optionally repaint white pixels with a
 * color passed as the converter parameter, then re-encode the result as BMP into a memory stream
 * that the BitmapImage decodes. ConvertBack returns null, so in practice the bindings are one-way.
 */
using System;
using System.IO;
using System.Windows.Data;
using System.Windows.Media.Imaging;

using System.Drawing;
using System.Drawing.Imaging;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    [ValueConversion(typeof(LineWeightInfo), typeof(BitmapImage))]
    public class LineWeightCmbConventor : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            // A value whose ToString is empty is treated like null and yields no image.
            if ((value == null) || ("" == value.ToString()))
            {
                return null;
            }

            IntPtr hBitMap = (value as LineWeightInfo).hBitmap;
            if (IntPtr.Zero == hBitMap)
            {
                return null;
            }

            Bitmap bitMap = Bitmap.FromHbitmap(hBitMap);

            // The recolor step runs only when the parameter is a boxed System.Windows.Media.Color;
            // a string or any other type leaves the bitmap unchanged.
            if (parameter != null && parameter.GetType() == typeof(System.Windows.Media.Color))
            {
                System.Windows.Media.Color forSelColor = (System.Windows.Media.Color)parameter;
                // The parameter's alpha is ignored, and the replacement is forced opaque.
                System.Drawing.Color forSel = System.Drawing.Color.FromArgb(255, (int)forSelColor.R, (int)forSelColor.G, (int)forSelColor.B);
                System.Drawing.Color backSel = System.Drawing.Color.FromArgb(255, 255, 255, 255);
                int widthBit = bitMap.Size.Width;
                int heightBit = bitMap.Size.Height;
                for (int i = 0; i < widthBit; i++)
                {
                    for (int j = 0; j < heightBit; j++)
                    {
                        // Only exact opaque white matches, so anti-aliased or near-white pixels
                        // keep their color; a 16x16 bitmap means 256 GetPixel checks.
                        if (bitMap.GetPixel(i, j).Equals(backSel))
                        {
                            bitMap.SetPixel(i, j, forSel);
                        }
                    }

                }
            }

            Stream sPic = new MemoryStream();
            bitMap.Save(sPic, ImageFormat.Bmp);
            // Save leaves the position at the end of the stream; rewinding lets the decoder read
            // the BMP from its start.
            sPic.Position = 0;

            BitmapImage biSmall = new BitmapImage();
            biSmall.BeginInit();
            biSmall.StreamSource = sPic;
            biSmall.EndInit();
            return biSmall;
        }

        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            return null;
        }
    }

    [ValueConversion(typeof(LineTypeInfo), typeof(BitmapImage))]
    public class LineTypeCmbConventor : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            if ((value == null) || ("" == value.ToString()))
            {
                return null;
            }

            IntPtr hBitMap = (value as LineTypeInfo).hBitmap;
            if (IntPtr.Zero == hBitMap)
            {
                return null;
            }

            Bitmap bitMap = Bitmap.FromHbitmap(hBitMap);

            // Same parameter-driven recolor as the line-weight converter: opaque white pixels
            // become the given color at full alpha.
            if (parameter != null && parameter.GetType() == typeof(System.Windows.Media.Color))
            {
                System.Windows.Media.Color forSelColor = (System.Windows.Media.Color)parameter;
                System.Drawing.Color forSel = System.Drawing.Color.FromArgb(255, (int)forSelColor.R, (int)forSelColor.G, (int)forSelColor.B);
                System.Drawing.Color backSel = System.Drawing.Color.FromArgb(255, 255, 255, 255);
                int widthBit = bitMap.Size.Width;
                int heightBit = bitMap.Size.Height;
                for (int i = 0; i < widthBit; i++)
                {
                    for (int j = 0; j < heightBit; j++)
                    {
                        if (bitMap.GetPixel(i, j).Equals(backSel))
                        {
                            bitMap.SetPixel(i, j, forSel);
                        }
                    }

                }
            }

            Stream sPic = new MemoryStream();
            bitMap.Save(sPic, ImageFormat.Bmp);
            sPic.Position = 0;

            BitmapImage biSmall = new BitmapImage();
            biSmall.BeginInit();
            biSmall.StreamSource = sPic;
            biSmall.EndInit();
            return biSmall;
        }

        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            return null;
        }
    }
}
