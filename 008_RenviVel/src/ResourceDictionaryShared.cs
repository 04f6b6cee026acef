using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;

namespace RenviVel
{
    /// <summary>
    /// Input filters shared by the dialogs' number boxes (the Array dialog's item count and angles).
    /// A change that leaves no number within [min, max] is put back to the box's last accepted text;
    /// on losing the focus, a box whose text is no valid number gets back its last valid one.
    /// A box keeps its last accepted (valid) text in its Tag.
    /// </summary>
    public static class ResourceDictionaryShared
    {
        public static void UInt32InputTextChangedInternal(object sender, TextChangedEventArgs e, uint min, uint max)
        {
            TextBox tb = sender as TextBox;
            uint value;
            Filter(tb, UInt32.TryParse(tb.Text, NumberStyles.None, CultureInfo.InvariantCulture, out value) && value >= min && value <= max);
        }

        public static void AngleInputTextChangedInternal(object sender, TextChangedEventArgs e, bool allowNegative, double min, double max)
        {
            TextBox tb = sender as TextBox;
            double value;
            NumberStyles styles = allowNegative ? NumberStyles.Float : NumberStyles.Float & ~NumberStyles.AllowLeadingSign;
            Filter(tb, Double.TryParse(tb.Text, styles, CultureInfo.CurrentCulture, out value) && value >= min && value <= max);
        }

        public static void UAngleInputTextChangedInternal(object sender, TextChangedEventArgs e, double min, double max)
        {
            AngleInputTextChangedInternal(sender, e, false, min, max);
        }

        public static void UInt32CheckLostFocusInternal(object sender, RoutedEventArgs e)
        {
            Repair(sender as TextBox);
        }

        public static void DoubleCheckLostFocusInternal(object sender, RoutedEventArgs e)
        {
            Repair(sender as TextBox);
        }

        private static void Filter(TextBox tb, bool valid)
        {
            if (valid)
                tb.Tag = tb.Text;
            else
                Repair(tb);
        }

        private static void Repair(TextBox tb)
        {
            if (tb != null && tb.Tag is string && tb.Text != (string)tb.Tag)
                tb.Text = (string)tb.Tag;
        }
    }
}
