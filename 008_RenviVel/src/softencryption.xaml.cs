/*
 * Page, not a window, that only applies the current skin and loads its XAML.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace RenviVel
{
    public partial class SoftEncryption : Page
    {
        public SoftEncryption()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);

            InitializeComponent();
        }
    }
}
