using System.Windows;

namespace RenviVel
{
    /// <summary>
    /// The dialogs that only show and close: the skin merged on creation, OK closes with true, Cancel with false.
    /// </summary>
    public class PlainDialog : Window
    {
        public PlainDialog()
        {
            Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
        }

        protected void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            Close();
        }

        protected void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }
    }
}
