/*
 * Window that merges the current skin resources before loading its XAML, and whose close button
 * ends it with a false DialogResult.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace RenviVel
{
    public partial class CompareDimStyle : Window
    {
        public CompareDimStyle()
        {
            // Merged before InitializeComponent so that resource lookups made while the XAML loads
            // can find the skin's entries.
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);

            InitializeComponent();
        }

        private void ButtonClose_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
    }
}
