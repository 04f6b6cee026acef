/*
 * Code-behind for a modal dialog whose extra panel, gd_more, is shown or hidden by an expander.
 * The expander also resizes the window: 550 wide when collapsed, 770 when expanded. OK and Cancel
 * set DialogResult to true or false and close, so ShowDialog returns the user's choice.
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
using EvnoTec.ZaldeLix.Windows.Data;

using Application = EvnoTec.ZaldeLix.ApplicationServices.Application;
using RenviVel.Properties;

namespace RenviVel
{
    public partial class Hatch : Window
    {
        public Hatch()
        {
            Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
        }

        private void exp_more_Collapsed(object sender, RoutedEventArgs e)
        {
            // On collapse the panel is hidden first and then the window shrinks back to 550.
            // Expanding runs the same two steps in the opposite order.
            gd_more.Visibility = Visibility.Collapsed;
            this.Width = 550;
        }

        private void exp_more_Expanded(object sender, RoutedEventArgs e)
        {
            // The window widens from 550 to 770, which leaves 220 more units of width for gd_more,
            // before the panel becomes visible.
            this.Width = 770;
            gd_more.Visibility = Visibility.Visible;
        }

        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            // True here, and false in Cancel, is what the caller receives from ShowDialog.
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
