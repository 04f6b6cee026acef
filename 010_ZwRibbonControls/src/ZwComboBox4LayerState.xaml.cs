/*
 * Combo box built on ComboBoxBase for layer states, with two buttons whose names come from the
 * BtnNameCreate and BtnNameManage dependency properties. Each button handler raises an event
 * carrying an empty StringBuilder as its payload.
 */
using System;
using System.Text;
using System.Windows;
using System.Windows.Controls;


using ZwRibbonBase;
using GarreBex;


namespace ZwRibbonControls
{
    /// <summary>
    /// Interaction logic for ZwComboBox4LayerState.xaml
    /// </summary>
    public partial class ZwComboBox4LayerState : ComboBoxBase
    {
        /// <summary>
        /// Both properties default to null through their metadata; they are registered to
        /// ZwComboBox4LayerState so that XAML can bind them.
        /// </summary>
        private static DependencyProperty BtnNameCreateProperty = DependencyProperty.Register("BtnNameCreate", typeof(string), typeof(ZwComboBox4LayerState), new FrameworkPropertyMetadata(null));
        private static DependencyProperty BtnNameManageProperty = DependencyProperty.Register("BtnNameManage", typeof(string), typeof(ZwComboBox4LayerState), new FrameworkPropertyMetadata(null));



        public string BtnNameCreate
        {
            get { return (string)GetValue(BtnNameCreateProperty); }
            set { SetValue(BtnNameCreateProperty, value); }
        }

        public string BtnNameManage
        {
            get { return (string)GetValue(BtnNameManageProperty); }
            set { SetValue(BtnNameManageProperty, value); }
        }

        public ZwComboBox4LayerState()
        {
            InitializeComponent();
        }

        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);

        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // The payload is an empty StringBuilder, so a listener can tell the handlers apart
            // only by the event kind, here DataUpdateEvent.
            Object obj = new StringBuilder("");
            ZwWpfEventArgs ee = new ZwWpfEventArgs(obj);
            RaiseEvent(EnumEvent.DataUpdateEvent, ee);
        }

        private void Button_Click_1(object sender, RoutedEventArgs e)
        {
            // This handler is the same as Button_Click except that it raises DataManageEvent
            // instead of DataUpdateEvent.
            Object obj = new StringBuilder("");
            ZwWpfEventArgs ee = new ZwWpfEventArgs(obj);
            RaiseEvent(EnumEvent.DataManageEvent, ee);
        }


    }
}
