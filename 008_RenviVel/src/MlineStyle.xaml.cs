/*
 * Skinned window that opens dialogs for creating or modifying a style, passing the current style
 * name from tb_current into the modify dialog's title.
 */
using System.Windows;
using System.Windows.Controls;
namespace RenviVel
{
    public partial class MlineStyle : Window
    {
        public MlineStyle()
        {
            Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            this.InitializeComponent();
        }
        private void ButtonClose_Click(object sender, RoutedEventArgs e) { Close(); }

        private void ButtonNew_Click(object sender, RoutedEventArgs e)
        {
            NewMlineStyle win = new NewMlineStyle();
            // Setting Owner ties the child dialog to this window, so it stays on top of it.
            win.Owner = this;
            win.ShowDialog();
        }

        private void ButtonModify_Click(object sender, RoutedEventArgs e)
        {
            ModifyMlineStyle win = new ModifyMlineStyle();
            win.Title += " " + tb_current.Text;
            win.ShowDialog();
        }
    }
}
