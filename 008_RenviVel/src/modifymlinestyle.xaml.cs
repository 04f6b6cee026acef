/*
 * Window that applies the current skin, clears the list selection on clicks that reach the list
 * itself, and reports true from OK and false from Cancel.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;

namespace RenviVel
{
    public partial class ModifyMlineStyle : Window
    {
        public ModifyMlineStyle()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);

            InitializeComponent();
        }

        /// <summary>
        /// Only mouse presses that the list's items do not handle arrive here, such as on blank
        /// space; -1 leaves no row selected.
        /// </summary>
        private void lv_elements_MouseDown(object sender, MouseButtonEventArgs e)
        {
            lv_elements.SelectedIndex = -1;
        }

        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
            this.Close();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
    }
}
