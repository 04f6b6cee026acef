/*
 * Shows a skinned window whose OK button closes it with DialogResult true, which a ShowDialog
 * caller receives as its return value.
 */
using System.Windows;

namespace RenviVel
{
    public partial class UCSDetail : Window
    {
        public UCSDetail()
        {
            System.Windows.ResourceDictionary rd = RenviVelSkin.CurrentSkinResourceDictionary;
            this.Resources.MergedDictionaries.Add(rd);

            this.InitializeComponent();
        }

        //确定按钮
        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            Close();
        }
    }
}
