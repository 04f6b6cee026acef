/*
 * Shows a skinned units window whose OK and Cancel buttons close it with DialogResult true or
 * false, and whose direction button opens a further window.
 */
using System.Windows;

namespace RenviVel
{
    public partial class Units : Window
    {
        public Units()
        {
            System.Windows.ResourceDictionary rd = RenviVelSkin.CurrentSkinResourceDictionary;
            this.Resources.MergedDictionaries.Add(rd);

            this.InitializeComponent();
        }

        //方向控制按钮
        private void ButtonDirection_Click(object sender, RoutedEventArgs e)
        {
            // Opened modally without an owner, so this window waits until the direction window
            // closes.
            UnitsDirection dlg = new UnitsDirection();
            dlg.ShowDialog();
        }

        //OK按钮
        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            Close();
        }

        //Cancel按钮
        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }
    }
}
