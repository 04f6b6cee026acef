/*
 * A numeric spinner built on RangeBase. Its template supplies a text box and up and down buttons,
 * and OnApplyTemplate wires them. Each change of Value redraws the text rounded to Precision
 * decimals, while pressing Enter or leaving the box parses the text back into Value. Arrow clicks
 * and the Up and Down keys either raise events for a subscriber to handle or step Value by
 * IncrementValue, and Enter also raises KeyEnterEvent. Messages from the shared message center are
 * repackaged and passed on through MessageProcudureEvent.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using ZwRibbonBase;

[assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)]

namespace ZwRibbonControls
{
    //数值微调框: 文本框 + 上下箭头, 回车提交
    [TemplatePart(Name = "PART_TextBox", Type = typeof(TextBox))]
    [TemplatePart(Name = "PART_UpButton", Type = typeof(ButtonBase))]
    [TemplatePart(Name = "PART_DownButton", Type = typeof(ButtonBase))]
    public class NumericSpinnerControl : RangeBase, IZwWpfMsg
    {
        public delegate void ZwEventHandle(object sender, ZwWpfEventArgs e);
        public event ZwEventHandle UpArrowClickEvent;
        public event ZwEventHandle DownArrowClickEvent;
        public event ZwEventHandle KeyEnterEvent;
        public event ZwEventHandle MessageProcudureEvent;

        public static readonly DependencyProperty IncrementValueProperty =
            DependencyProperty.Register("IncrementValue", typeof(double), typeof(NumericSpinnerControl), new FrameworkPropertyMetadata(1.0));
        /// <summary>
        /// Precision defaults to 2 decimals, and any change to it redraws the text straight away.
        /// </summary>
        public static readonly DependencyProperty PrecisionProperty =
            DependencyProperty.Register("Precision", typeof(int), typeof(NumericSpinnerControl), new FrameworkPropertyMetadata(2, OnPrecisionChanged));

        #region 变量
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        private TextBox m_TextBox;
        private ButtonBase m_UpButton;
        private ButtonBase m_DownButton;

        //可以接受的消息ID范围
        protected int iMinRegMessage = -1;
        protected int iMaxRegMessage = -1;
        #endregion

        /// <summary>
        /// Points the control at its default style in the theme dictionary, which ThemeInfo places
        /// in this assembly. Minimum and Maximum are widened to the full double range, so RangeBase
        /// does not clamp Value to its default 0 to 1 range.
        /// </summary>
        static NumericSpinnerControl()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(NumericSpinnerControl), new FrameworkPropertyMetadata(typeof(NumericSpinnerControl)));
            MinimumProperty.OverrideMetadata(typeof(NumericSpinnerControl), new FrameworkPropertyMetadata(double.MinValue));
            MaximumProperty.OverrideMetadata(typeof(NumericSpinnerControl), new FrameworkPropertyMetadata(double.MaxValue));
        }

        public double IncrementValue
        {
            get { return (double)GetValue(IncrementValueProperty); }
            set { SetValue(IncrementValueProperty, value); }
        }

        public int Precision
        {
            get { return (int)GetValue(PrecisionProperty); }
            set { SetValue(PrecisionProperty, value); }
        }

        #region 方法
        public void SetRegMessage(int iMin, int iMax)
        {
            iMinRegMessage = iMin;
            iMaxRegMessage = iMax;
        }

        /// <summary>
        /// Handlers are detached from the previous template's parts before the new parts are
        /// fetched, so reapplying a template neither leaves old parts wired nor subscribes twice. A
        /// missing part stays null and is skipped, and the text is refreshed at the end because
        /// Value may have been set before the template existed.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            if (m_TextBox != null)
            {
                m_TextBox.KeyDown -= TextBox_KeyDown;
                m_TextBox.LostFocus -= TextBox_LostFocus;
            }
            if (m_UpButton != null)
                m_UpButton.Click -= UpButton_Click;
            if (m_DownButton != null)
                m_DownButton.Click -= DownButton_Click;

            m_TextBox = GetTemplateChild("PART_TextBox") as TextBox;
            m_UpButton = GetTemplateChild("PART_UpButton") as ButtonBase;
            m_DownButton = GetTemplateChild("PART_DownButton") as ButtonBase;

            if (m_TextBox != null)
            {
                m_TextBox.KeyDown += TextBox_KeyDown;
                m_TextBox.LostFocus += TextBox_LostFocus;
            }
            if (m_UpButton != null)
                m_UpButton.Click += UpButton_Click;
            if (m_DownButton != null)
                m_DownButton.Click += DownButton_Click;
            UpdateText();
        }

        /// <summary>
        /// By the time this runs, RangeBase has already coerced newValue into the range from
        /// Minimum to Maximum.
        /// </summary>
        protected override void OnValueChanged(double oldValue, double newValue)
        {
            base.OnValueChanged(oldValue, newValue);
            UpdateText();
        }

        private static void OnPrecisionChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((NumericSpinnerControl)d).UpdateText();
        }

        private void UpdateText()
        {
            // Precision is clamped to 0 to 15, the digit range Math.Round accepts. Example: Value
            // 3.14159 with Precision 2 shows "3.14", Precision 20 acts as 15, and -1 acts as 0.
            if (m_TextBox != null)
                m_TextBox.Text = Math.Round(Value, Math.Max(0, Math.Min(15, Precision))).ToString(CultureInfo.CurrentCulture);
        }

        //文本框内容写回 Value
        private void CommitText()
        {
            double d;
            // Text that does not parse in the current culture leaves Value unchanged, and
            // UpdateText then puts the old value back in the box. Example: with Precision 2 and
            // "." as the decimal point, "2.456" becomes 2.46, while "abc" brings back the previous
            // value.
            if (m_TextBox != null && double.TryParse(m_TextBox.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out d))
                Value = Math.Round(d, Math.Max(0, Math.Min(15, Precision)));
            UpdateText();
        }

        private void TextBox_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter commits the text before raising KeyEnterEvent, so subscribers receive the
            // parsed and rounded Value. The arrow keys reuse the button handlers.
            switch (e.Key)
            {
                case Key.Enter:
                    CommitText();
                    if (KeyEnterEvent != null)
                        KeyEnterEvent(this, new ZwWpfEventArgs(Value));
                    e.Handled = true;
                    break;
                case Key.Up:
                    UpButton_Click(sender, e);
                    e.Handled = true;
                    break;
                case Key.Down:
                    DownButton_Click(sender, e);
                    e.Handled = true;
                    break;
            }
        }

        private void TextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            CommitText();
        }

        //有订阅者时由订阅者改值, 否则自己按步长改值
        private void UpButton_Click(object sender, RoutedEventArgs e)
        {
            // A subscriber replaces the default step entirely and is given the current Value. With
            // no subscriber, Value grows by IncrementValue and RangeBase clamps it at Maximum.
            if (UpArrowClickEvent != null)
                UpArrowClickEvent(this, new ZwWpfEventArgs(Value));
            else
                Value += IncrementValue;
        }

        private void DownButton_Click(object sender, RoutedEventArgs e)
        {
            if (DownArrowClickEvent != null)
                DownArrowClickEvent(this, new ZwWpfEventArgs(Value));
            else
                Value -= IncrementValue;
        }

        public virtual void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.SendMessage(sender, oTarget, nId, wParam, lParam);
        }
        public virtual void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam)
        {
            m_MsgCenter.PostMessage(sender, oTarget, nId, wParam, lParam);
        }

        /// <summary>
        /// Packs the message ID and both parameters into a ZwWpfMessage for MessageProcudureEvent;
        /// with no subscriber the message is ignored.
        /// </summary>
        public virtual void OnMessage(MsgType nId, object wParam, object lParam)
        {
            ZwWpfMessage msg = new ZwWpfMessage();
            msg.type = nId;
            msg.wParam = wParam;
            msg.lParam = lParam;

            if (MessageProcudureEvent != null)
                MessageProcudureEvent(this, new ZwWpfEventArgs(msg));
        }
        #endregion
    }
}
