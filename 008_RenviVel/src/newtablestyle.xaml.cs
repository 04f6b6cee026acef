/*
 * Window that applies the current skin and, on Continue, replaces itself with a ModifyTableStyle
 * dialog titled with the entered name.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace RenviVel
{
    public partial class NewTableStyle : Window
    {
        public NewTableStyle()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);

            InitializeComponent();
        }

        /// <summary>
        /// The follow-up title is the localized continue text, a space and tb_name's text. The new
        /// dialog takes this window's owner because this window is closed before that dialog opens,
        /// and this window still reports true to its caller.
        /// </summary>
        private void ButtonContinue_Click(object sender, RoutedEventArgs e)
        {
            ModifyTableStyle frm = new ModifyTableStyle();
            frm.Title = RenviVel.Properties.RenviVelRes.ID_NewDimStyle_ContinueTitle + " " + this.tb_name.Text;
            frm.Owner = this.Owner;
            this.DialogResult = true;
            Close();
            frm.ShowDialog();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
    }
}
