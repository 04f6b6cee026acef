/*
 * Dialog that applies the current skin when built; its close button sets a false dialog result,
 * which also ends a ShowDialog call, and its purge buttons do nothing yet.
 */
using System.Windows;
using System.Windows.Controls;

namespace RenviVel
{
    public partial class Purge : Window
    {
        public Purge()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
        }

        private void ButtonClose_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            this.Close();
        }

        private void ButtonPurge_Click(object sender, RoutedEventArgs e)
        {
        }

        private void ButtonPurgeAll_Click(object sender, RoutedEventArgs e)
        {
        }
    }
}
