/*
 * Dialog that applies the current skin, returns its outcome through DialogResult, and moves the
 * justify combo box selection when the multiline-text check box changes.
 */
using System.Windows;
using System.Windows.Controls;
namespace RenviVel
{
    public partial class DefineAttribute : Window
    {
        public DefineAttribute()
        {
            // The skin is merged before InitializeComponent so its resources already exist when
            // the markup loads and looks them up.
            Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            this.InitializeComponent();
        }

        /// <summary>
        /// Setting DialogResult on a window opened with ShowDialog ends the dialog, and ShowDialog
        /// then returns true.
        /// </summary>
        private void ButtonDefine_Click(object sender, RoutedEventArgs e) { DialogResult = true; }
        private void ButtonDefineExit_Click(object sender, RoutedEventArgs e)
        { DialogResult = true; Close(); }
        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        { DialogResult = false; Close(); }

        //限制文字样式选择对齐方式
        private void cb_mtext_Checked(object sender, RoutedEventArgs e)
        { cbb_justify.SelectedIndex = 6; }
        private void cb_mtext_Unchecked(object sender, RoutedEventArgs e)
        { cbb_justify.SelectedIndex = 0; }
    }
}
