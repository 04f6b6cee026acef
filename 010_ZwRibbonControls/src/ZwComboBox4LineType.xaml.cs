/*
 * Line-type combo box: one handler copies a list box's selected index into the combo's own
 * selection, and a button click closes the drop-down and raises a data-update event carrying a new
 * line-type info object. Pressing that button first sets a public flag in the preview phase.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace ZwRibbonControls
{
    /// <summary>
    /// ZwComboBox4LineType.xaml에 대한 상호 작용 논리
    /// </summary>
    public partial class ZwComboBox4LineType : ComboBoxBase
    {
        /// <summary>
        /// Backs BtnName; its default metadata leaves the value null until set.
        /// </summary>
        private static DependencyProperty BtnNameProperty =
                DependencyProperty.Register("BtnName", typeof(string), typeof(ZwComboBox4LineType), new FrameworkPropertyMetadata());
        public bool m_bIsEditButtonClicked;

     
        /// <summary>
        /// Static, so the item size is shared by every instance and read through ItemWidth and
        /// ItemHeight.
        /// </summary>
        protected static int m_ItemWidth = 64;
        
        protected static int m_ItemHeight = 32;

        public int ItemWidth
        {
            get { return m_ItemWidth; }
        }
        public int ItemHeight
        {
            get { return m_ItemHeight; }
        }

        public string BtnName
        {
            get
            {
                return (string)GetValue(BtnNameProperty);
            }
            set
            {
                SetValue(BtnNameProperty, value);
            }
        }
        
        public ZwComboBox4LineType()
        {
            InitializeComponent();
        }

        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            
            base.OnItemsChanged(e);
        }

        void Button_Click(object sender, RoutedEventArgs e)
        {
            // The info object is sent as created; no fields are set here.
            ZwRibbonBase.LineTypeInfo lineTypeInfo = new ZwRibbonBase.LineTypeInfo();

            ZwRibbonBase.ZwWpfEventArgs arg = new ZwRibbonBase.ZwWpfEventArgs(lineTypeInfo);

            this.IsDropDownOpen = false;
            base.RaiseEvent(EnumEvent.DataUpdateEvent, arg);

            // Marking the click handled stops it bubbling to parent elements.
            e.Handled = true;
        }

        private void ListBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            this.SelectedIndex = (e.Source as ListBox).SelectedIndex;
        }

        private void Button_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            // Set on the tunnelling mouse-down, so it is already true when Button_Click runs for
            // the same press.
            m_bIsEditButtonClicked = true;
        }
    }
}
