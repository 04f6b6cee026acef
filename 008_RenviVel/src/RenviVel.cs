/*
 * A layer-state dialog whose list view shows an observable collection of rows, with buttons that
 * add, delete, edit and restore entries. Each row stores its space and same-as flags as localized
 * display text chosen when it is built. Changes to the collection reach the list through
 * collection change notifications. Focus and selection are kept in step, so the row of a focused
 * text box becomes the selected row. Expanding the restore section widens the window to make room
 * for its group of check boxes.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Collections.ObjectModel;
using RenviVel.Properties;
using Win = RenviVel;
using RenviVel;
namespace RenviVel
{
    /// <summary>
    /// LayerStates
    /// </summary>
    public partial class LayerStates : Window
    {
        public LayerStates()
        {
            // The skin is merged before InitializeComponent so that resources looked up while the
            // XAML loads can be found.
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
        }
       /// <summary>
       /// Selects the row whose text box got focus. It walks from the text box to its templated
       /// ContentPresenter and takes that presenter's content as the row, so it relies on the text
       /// box sitting directly in the item template.
       /// </summary>
       private void FocusHandler(object sender, RoutedEventArgs e)
        {
            TextBox tb = e.OriginalSource as TextBox;
            ContentPresenter cp = tb.TemplatedParent as ContentPresenter;
            LayerStateName ls = cp.Content as LayerStateName;
            lv_layerstates.SelectedItem = ls;
        }
       /// <summary>
       /// Enter moves focus to the list, so the text box loses focus and leaves editing.
       /// </summary>
       private void TextBox_PreviewKeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
            {
                lv_layerstates.Focus();
            }
        }
       /// <summary>
       /// Checks the restore option boxes named here; the matching clear handler unchecks the same
       /// set.
       /// </summary>
       private void ButtonSelectAll_Click(object sender, RoutedEventArgs e)
       {
           cb_1.IsChecked = true;
           cb_2.IsChecked = true;
           cb_4.IsChecked = true;
           cb_5.IsChecked = true;
           cb_6.IsChecked = true;
           cb_7.IsChecked = true;
           cb_8.IsChecked = true;
           cb_9.IsChecked = true;
           cb_10.IsChecked = true;
       }
       private void ButtonClearAll_Click(object sender, RoutedEventArgs e)
       {
           cb_1.IsChecked = false;
           cb_2.IsChecked = false;
           cb_4.IsChecked = false;
           cb_5.IsChecked = false;
           cb_6.IsChecked = false;
           cb_7.IsChecked = false;
           cb_8.IsChecked = false;
           cb_9.IsChecked = false;
           cb_10.IsChecked = false;
       }
       /// <summary>
       /// Expanding sets the width to 640 to fit the restore group box, and collapsing returns it
       /// to 440.
       /// </summary>
       private void exp_restore_Expanded(object sender, RoutedEventArgs e)
       {
           this.Width = 640;
           gb_restore.Visibility = Visibility.Visible;
       }
       private void exp_restore_Collapsed(object sender, RoutedEventArgs e)
       {
           gb_restore.Visibility = Visibility.Collapsed;
           this.Width = 440;
       }
       private void ButtonClose_Click(object sender, RoutedEventArgs e)
       {
           DialogResult = false;
           this.Close();
       }
       /// <summary>
       /// The list's ItemsSource must be a myLayerState for this cast; adding to it makes the list
       /// show the new row.
       /// </summary>
       private void ButtonNew_Click(object sender, RoutedEventArgs e)
       {
           myLayerState ml = lv_layerstates.ItemsSource as myLayerState;
           ml.Add(new LayerStateName( "UnnamedState", true, true ,""));
       }
        /// <summary>
        /// When exactly one row is selected its index is kept, so after removal the row that moves
        /// into that slot gets selected; with several or none selected, i stays -1 and the
        /// selection is cleared.
        /// </summary>
        private void ButtonDelete_Click(object sender, RoutedEventArgs e)
        {
            int i = -1;
            if (lv_layerstates.SelectedItems.Count == 1)
            {
                i = lv_layerstates.SelectedIndex; //当前选中的只有一个项
            }
            
            // Selected items are copied first because removing rows changes SelectedItems, which
            // cannot be changed while it is being walked.
            List<LayerStateName> selectedList = new List<LayerStateName>();//当前选中项的集合
            foreach (LayerStateName ls in lv_layerstates.SelectedItems)
            {
                selectedList.Add(ls);
            }

            foreach (LayerStateName ls in selectedList)
            {
                (lv_layerstates.ItemsSource as myLayerState).Remove(ls);
            }

            //删除后,重新设置选中项
            lv_layerstates.SelectedIndex = i;
            lv_layerstates.Focus();
        }
       /// <summary>
       /// A mouse press on the list clears the selection, and focus goes back to the list.
       /// </summary>
       private void lv_layerstates_MouseDown(object sender, MouseButtonEventArgs e)
       {
           lv_layerstates.SelectedIndex = -1; //取消选中项
           lv_layerstates.Focus();
       }
       private void ButtonRestore_Click(object sender, RoutedEventArgs e)
       {
           DialogResult = true;
           this.Close();
       }
       /// <summary>
       /// Does nothing without a selection; otherwise it appends the selected value's text to the
       /// edit dialog's title and shows it modally over this window, and the dialog's result is not
       /// read.
       /// </summary>
       private void ButtonEdit_Click(object sender, RoutedEventArgs e)
       {
           if (lv_layerstates.SelectedValue == null)
           {
               return;
           }
           ModifyLayerState dlg = new ModifyLayerState();
           dlg.Title += lv_layerstates.SelectedValue.ToString();
           dlg.Owner = this;
           dlg.ShowDialog();
       }

    }
    /// <summary>
    /// 定义数据结构
    /// </summary>
    public class LayerStateName
    {
        private string _name;
        private string _space;
        private string _sameas;
        private string _descript;

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }
        public string Space
        {
            get { return _space; }
            set { _space = value; }
        }
        public string SameAs
        {
            get { return _sameas; }
            set { _sameas = value; }
        }
        public string Descript
        {
            get { return _descript; }
            set { _descript = value; }
        }
        //构造函数
        public LayerStateName(string name, bool isModel,bool isSameAs,string descript)
        {
            _name = name;
            _space = isModel ? RenviVelRes.ID_LayerStates_Model : RenviVelRes.ID_LayerStates_Layout;
            _sameas = isSameAs ? RenviVelRes.ID_LayerStates_Yes : RenviVelRes.ID_LayerStates_No;
            _descript = descript;
        }
        /// <summary>
        /// Makes a row with the same values the full constructor gives for isModel and isSameAs
        /// both true and an empty description.
        /// </summary>
        public LayerStateName(string name)
        {
            _name = name;
            _space = RenviVelRes.ID_LayerStates_Model;
            _sameas = RenviVelRes.ID_LayerStates_Yes;
            _descript = "";
        }

    }
    /// <summary>
    /// 继承自ObservableCollection类，实现对类型为LayerState类型的List的数据绑定
    /// </summary>
    public class myLayerState : ObservableCollection<LayerStateName>
    { 
        public myLayerState()
        {
            this.Add(new LayerStateName("Test", true, true, "Only for testing"));
            this.Add(new LayerStateName("Test2", false, true, "Only for testing"));
            this.Add(new LayerStateName("Test3", true, false, "Only for testing"));
        }
    }
}
