/*
 * Code-behind for the first step of creating a multileader style. Continue opens a
 * ModifyMleaderStyle dialog that takes its title from a resource string plus the typed name and is
 * owned by this window's owner. The name dialog closes before the second dialog is shown. Cancel
 * closes with DialogResult false.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.GraphicsInterface;

using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Internal;
using CppInteropWrapper;
using EvnoTec.ZaldeLix.ApplicationServices;

using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.DataExchange;

using Application = EvnoTec.ZaldeLix.ApplicationServices.Application;
using RenviVel.Properties;

namespace RenviVel
{
    public partial class NewMleaderStyle : Window
    {
        public NewMleaderStyle()
        {
            Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
        }
		
        private void ButtonContinue_Click(object sender, RoutedEventArgs e)
        {
            ModifyMleaderStyle dlg = new ModifyMleaderStyle();
            // Example: with the resource text "Modify" and a typed name "Leader1", the title
            // becomes "Modify Leader1", with one space between them.
            dlg.Title = RenviVelRes.ID_NewMleaderStyle_ContinueTitle + " " + tb_name.Text;
            // The new dialog is given this window's owner rather than this window, because this
            // window is closed on the next line and the second dialog must stay attached to the
            // original parent.
            dlg.Owner = this.Owner;
            // No DialogResult is set before closing, so ShowDialog returns false to whoever opened
            // this window.
            this.Close();
            // ShowDialog blocks here until the modify dialog is dismissed.
            dlg.ShowDialog();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
    }
}
