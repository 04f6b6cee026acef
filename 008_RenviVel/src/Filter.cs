/*
 * Dialog code-behind that merges the current skin before InitializeComponent and resizes the
 * window by 160 whenever the result panel is shown or hidden.
 */
using System.Windows;
using System.Windows.Controls;

namespace RenviVel
{
    /// <summary>
    /// Interaction logic for Filter.xaml
    /// </summary>
    public partial class Filter : Window
    {
        public Filter()
        {
            this.Resources.MergedDictionaries.Add(RenviVel.RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
        }

        private void cb_result_Checked(object sender, RoutedEventArgs e)
        {
            this.Height += 160;
            gd_result.Visibility = Visibility.Visible;
        }

        private void cb_result_Unchecked(object sender, RoutedEventArgs e)
        {
            // Collapse first, then shrink by the same 160 added on check, so the height pairs up
            // across repeated toggles.
            gd_result.Visibility = Visibility.Collapsed;
            this.Height -= 160;
        }

        private void lv_result_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            this.lv_result.SelectedIndex = -1;
        }
    }
}
