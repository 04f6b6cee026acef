/*
 * Four WPF converters for a layer panel each read one boolean flag from a LayerInfo and return a
 * BitmapImage loaded from one of two relative icon paths, one for true and one for false. They
 * share the same guard order: null or an empty ToString gives null, and a value that is not a
 * LayerInfo gives null through the as cast instead of throwing. The chosen path is wrapped in a
 * relative Uri inside BeginInit/EndInit, and ConvertBack returns null in each converter.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 用于图层面板,将LayerInfo.IsSwitchOn转换为BitmapImage的类;
    /// </summary>
    [ValueConversion(typeof(LayerInfo), typeof(ImageSource))]
    public class SwitchLayerConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            BitmapImage bitmapResult = new BitmapImage();
            // Checked before the type test, so a null value, or one whose ToString is empty,
            // returns null even if it is a LayerInfo.
            if ((value == null) || ("" == value.ToString()))
            {
                return null;
            }
            string imagePath = "";
            // The as cast turns any other type into null, which the next check maps to a null
            // image rather than an exception.
            LayerInfo layerInfo = value as LayerInfo;
            if (layerInfo == null)
            {
                return null;
            }
            // IsSwitchOn true selects the LAYERON icon and false selects the LAYEROFF icon.
            if (layerInfo.IsSwitchOn)
            {
                imagePath = "..\\Image\\ZWRIBBON_16_LAYERON.ico";
            }
            else
            {
                imagePath = "..\\Image\\ZWRIBBON_16_LAYEROFF.ico";
            }

            // UriSource has to be set between BeginInit and EndInit; the image is built only once
            // EndInit runs.
            bitmapResult.BeginInit();
            bitmapResult.UriSource = new Uri(imagePath, UriKind.Relative);
            bitmapResult.EndInit();
            return bitmapResult;
        }

        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            return null;
        }
    }

    /// <summary>
    /// 用于图层面板,将LayerInfo.IsFrozen转换为BitmapImage的类;
    /// </summary>
    [ValueConversion(typeof(LayerInfo), typeof(ImageSource))]
    public class FrozenLayerConverter : IValueConverter
    {
        /// <summary>
        /// Same guards and load sequence as SwitchLayerConverter, keyed on IsFrozen instead.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            BitmapImage bitmapResult = new BitmapImage();
            if ((value == null) || ("" == value.ToString()))
            {
                return null;
            }
            string imagePath = "";
            LayerInfo layerInfo = value as LayerInfo;
            if (layerInfo == null)
            {
                return null;
            }
            // IsFrozen picks between the LAYERFRZ and LAYERTHW icons.
            if (layerInfo.IsFrozen)
            {
                imagePath = "..\\Image\\ZWRIBBON_16_LAYERFRZ.ico";
            }
            else
            {
                imagePath = "..\\Image\\ZWRIBBON_16_LAYERTHW.ico";
            }

            bitmapResult.BeginInit();
            bitmapResult.UriSource = new Uri(imagePath, UriKind.Relative);
            bitmapResult.EndInit();
            return bitmapResult;
        }

        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            return null;
        }
    }

    /// <summary>
    /// 用于图层面板,将LayerInfo.IsLocked转换为BitmapImage的类;
    /// </summary>
    [ValueConversion(typeof(LayerInfo), typeof(ImageSource))]
    public class LockLayerConverter : IValueConverter
    {
        /// <summary>
        /// Same guards and load sequence as SwitchLayerConverter, keyed on IsLocked.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            BitmapImage bitmapResult = new BitmapImage();
            if ((value == null) || ("" == value.ToString()))
            {
                return null;
            }
            string imagePath = "";
            LayerInfo layerInfo = value as LayerInfo;
            if (layerInfo == null)
            {
                return null;
            }
            // IsLocked picks between the LAYERLCK and LAYERULK icons.
            if (layerInfo.IsLocked)
            {
                imagePath = "..\\Image\\ZWRIBBON_16_LAYERLCK.ico";
            }
            else
            {
                imagePath = "..\\Image\\ZWRIBBON_16_LAYERULK.ico";
            }

            bitmapResult.BeginInit();
            bitmapResult.UriSource = new Uri(imagePath, UriKind.Relative);
            bitmapResult.EndInit();
            return bitmapResult;
        }

        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            return null;
        }
    }

    /// <summary>
    /// 用于图层面板,将LayerInfo.IsLayFrozen转换为BitmapImage的类;
    /// </summary>
    [ValueConversion(typeof(LayerInfo), typeof(ImageSource))]
    public class FrozenLayoutConverter : IValueConverter
    {
        /// <summary>
        /// Same guards and load sequence as the other three converters, keyed on IsLayFrozen.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            BitmapImage bitmapResult = new BitmapImage();
            if ((value == null) || ("" == value.ToString()))
            {
                return null;
            }
            string imagePath = "";
            LayerInfo layerInfo = value as LayerInfo;
            if (layerInfo == null)
            {
                return null;
            }
            // Reads IsLayFrozen, a separate flag from IsFrozen, and picks the LAYFRZ or LAYTHW
            // icons, which are different files from those FrozenLayerConverter uses.
            if (layerInfo.IsLayFrozen)
            {
                imagePath = "..\\Image\\ZWRIBBON_16_LAYFRZ.ico";
            }
            else
            {
                imagePath = "..\\Image\\ZWRIBBON_16_LAYTHW.ico";
            }

            bitmapResult.BeginInit();
            bitmapResult.UriSource = new Uri(imagePath, UriKind.Relative);
            bitmapResult.EndInit();
            return bitmapResult;
        }

        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            return null;
        }
    }
}
