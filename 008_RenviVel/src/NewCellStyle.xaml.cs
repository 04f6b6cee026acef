/*
 * Code-behind for a dialog that asks for a new cell style name. On Continue it appends a
 * CellStyleItem built from that name to the myCellStyles collection bound to the combo box, then
 * closes with DialogResult true. Because the item goes into the shared ItemsSource collection,
 * anything else bound to that same collection sees the new entry.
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
    public partial class NewCellStyle : Window
    {
        public NewCellStyle()
        {
            // The skin dictionary is merged before InitializeComponent so that the XAML's resource
            // references resolve against it while the window loads.
            Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
        }
        private void ButtonContinue_Click(object sender, RoutedEventArgs e)
        {
            // The combo box's ItemsSource is expected to be a myCellStyles collection, so the new
            // item is added directly to the list the caller bound.
            myCellStyles it = cbb_styles.ItemsSource as myCellStyles;
            // The text box content is used as the name exactly as typed, with no trimming and no
            // check for duplicates.
            it.Add(new CellStyleItem(tb_name.Text, true));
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
