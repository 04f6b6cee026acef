using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;

namespace RenviVel
{
    /// <summary>
    /// Polar array preview: item "parameter" shows while it is one of the "value" (item count text) items.
    /// </summary>
    public class PolarIdx2VisibleConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            uint number;
            if (UInt32.TryParse(value as string, out number) && System.Convert.ToUInt32(parameter) < number)
                return Visibility.Visible;
            return Visibility.Hidden;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Polar array preview: the source item (index 0) is drawn red, its copies gray, as in the rectangular preview.
    /// </summary>
    public class PolarIdx2StrokeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return System.Convert.ToUInt32(parameter) == 0 ? Brushes.Red : Brushes.Gray;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Polar array preview: the note "at most 40 items" shows when the item count passes the 40 items drawn.
    /// </summary>
    public class PolarNumber2VisibleConverter : IValueConverter
    {
        public const uint PreviewItems = 40;

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            uint number;
            if (UInt32.TryParse(value as string, out number) && number > PreviewItems)
                return Visibility.Visible;
            return Visibility.Collapsed;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// True when the integer value is greater than the integer parameter (e.g. a list's Count over 0).
    /// </summary>
    public class IntToBooleanConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return System.Convert.ToInt32(value) > System.Convert.ToInt32(parameter);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
