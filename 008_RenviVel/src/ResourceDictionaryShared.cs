using System;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;

namespace RenviVel
{
    /// <summary>
    /// Input filters shared by the dialogs' number boxes (the Array dialog's item count and angles).
    /// On a text change, text that cannot become a number within [min, max] is put back as it was;
    /// unfinished text ("", "-", "1.", "0" where the minimum is 1) is let stand, and on losing
    /// the focus a box whose text is not a valid number gets back its last valid one.
    /// </summary>
    public static class ResourceDictionaryShared
    {
        private class InputState
        {
            public string Accepted;
            public string Valid;
            public string Fallback;
        }

        private static readonly ConditionalWeakTable<TextBox, InputState> m_States = new ConditionalWeakTable<TextBox, InputState>();

        public static void UInt32InputTextChangedInternal(object sender, TextChangedEventArgs e, uint min, uint max)
        {
            TextBox tb = sender as TextBox;
            Filter(tb, e, IsUInt32(tb.Text, min, max), CanBecomeUInt32(tb.Text, min, max), min.ToString());
        }

        public static void AngleInputTextChangedInternal(object sender, TextChangedEventArgs e, bool allowNegative, double min, double max)
        {
            TextBox tb = sender as TextBox;
            bool valid = IsDouble(tb.Text, allowNegative, min, max);
            bool transient = tb.Text.Length == 0 || IsDouble(tb.Text + "0", allowNegative, min, max);
            Filter(tb, e, valid, transient, Math.Min(Math.Max(0d, min), max).ToString());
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

        private static void Filter(TextBox tb, TextChangedEventArgs e, bool valid, bool transient, string fallback)
        {
            InputState state = m_States.GetValue(tb, key => new InputState());
            state.Fallback = fallback;
            if (valid || transient)
            {
                state.Accepted = tb.Text;
                if (valid)
                    state.Valid = tb.Text;
                return;
            }
            string previous = state.Accepted ?? WithoutInsertions(tb.Text, e) ?? fallback;
            int caret = tb.CaretIndex - (tb.Text.Length - previous.Length);
            tb.Text = previous;
            tb.CaretIndex = Math.Max(0, Math.Min(caret, previous.Length));
        }

        private static void Repair(TextBox tb)
        {
            InputState state;
            if (tb != null && m_States.TryGetValue(tb, out state) && tb.Text != state.Valid)
                tb.Text = state.Valid ?? state.Fallback;
        }

        // The text before a change that only inserted characters; null when characters were removed.
        private static string WithoutInsertions(string text, TextChangedEventArgs e)
        {
            foreach (TextChange change in e.Changes)
            {
                if (change.RemovedLength > 0)
                    return null;
            }
            foreach (TextChange change in e.Changes.OrderByDescending(c => c.Offset))
            {
                text = text.Remove(change.Offset, change.AddedLength);
            }
            return text;
        }

        private static bool IsUInt32(string text, uint min, uint max)
        {
            uint value;
            return UInt32.TryParse(text, NumberStyles.None, CultureInfo.InvariantCulture, out value) && value >= min && value <= max;
        }

        // Whether digits typed after the text can give a number within [min, max].
        private static bool CanBecomeUInt32(string text, uint min, uint max)
        {
            ulong value;
            if (text.Length == 0)
                return true;
            if (!UInt64.TryParse(text, NumberStyles.None, CultureInfo.InvariantCulture, out value))
                return false;
            for (ulong scale = 1; value * scale <= max; scale *= 10)
            {
                if (value * scale + scale - 1 >= min)
                    return true;
            }
            return false;
        }

        private static bool IsDouble(string text, bool allowNegative, double min, double max)
        {
            double value;
            if (!allowNegative && text.TrimStart().StartsWith(NumberFormatInfo.CurrentInfo.NegativeSign))
                return false;
            return Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out value) && value >= min && value <= max;
        }
    }
}
