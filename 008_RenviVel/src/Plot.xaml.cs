/*
 * Skinned plot window that opens a stamp dialog owned by it and ends with a true or false
 * DialogResult from OK or Cancel.
 */
using System.Windows;
namespace RenviVel
{
    public partial class Plot : Window
    {
        public Plot()
        {
            Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            this.InitializeComponent();
        }
        private void ButtonStamp_Click(object sender, RoutedEventArgs e)
        {
            // This is the same PlotStamp dialog that the Options window opens.
            PlotStamp win = new PlotStamp();
            win.Owner = this;
            win.ShowDialog();
        }
        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        { DialogResult = true; Close(); }
        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        { DialogResult = false; Close(); }
    }
}
