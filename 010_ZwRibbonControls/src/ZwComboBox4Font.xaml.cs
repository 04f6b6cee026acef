/*
 * Combo box built on ComboBoxBase for font choices. Its button click raises DataUpdateEvent
 * carrying a new FontMetaInfo. It exposes a BtnName dependency property and a fixed item size.
 */
using System;

using System.Windows;
using System.Windows.Controls;


using ZwRibbonBase;
using GarreBex;





namespace ZwRibbonControls
{
    /// <summary>
    /// Interaction logic for ZwComboBox4Font.xaml
    /// </summary>
    public partial class ZwComboBox4Font : ComboBoxBase
    {
        private static DependencyProperty BtnNameProperty = DependencyProperty.Register("BtnName", typeof(string), typeof(ZwComboBox4Font), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// These fields are static, so every instance reports the same 80 by 70 item size through
        /// the read-only ItemWidth and ItemHeight properties.
        /// </summary>
        protected static int m_ItemWidth = 80, m_ItemHeight = 70;

        public string BtnName
        {
            get { return (string)GetValue(BtnNameProperty); }
            set { SetValue(BtnNameProperty, value); }
        }

        public int ItemWidth
        {
            get
            {
                return m_ItemWidth;
            }
        }


        public int ItemHeight
        {
            get
            {
                return m_ItemHeight;
            }
        }


        public ZwComboBox4Font()
        {
            InitializeComponent();

            // The drop-down height is capped at 318 device-independent pixels; longer lists
            // scroll.
            MaxDropDownHeight = 318d;
        }

        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);

        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // The payload is a new, freshly constructed FontMetaInfo; the handler does not read
            // the current selection.
            Object obj = new FontMetaInfo();
            ZwWpfEventArgs ee = new ZwWpfEventArgs(obj);
            RaiseEvent(EnumEvent.DataUpdateEvent, ee);
        }
    }
}
