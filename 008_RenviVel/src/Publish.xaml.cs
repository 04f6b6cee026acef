/*
 * Runs a publish dialog whose list view shows PublishedFiles rows, each a space name with a
 * collection of page setup strings picked through a per-row combo box. The save button's enabled
 * state is bound to the list's item count, while the up and down buttons are recomputed after
 * every selection change or move. Removing and moving rows work on the PublishedFiles collection
 * behind the list, not on the view. The dropdown handlers share one convention on PageSetups: when
 * its count exceeds NumOfItems, index 0 holds an extra "space:setup" entry copied from another
 * row, inserted on close and stripped again on open.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.Win32;
using System.Collections.ObjectModel;

namespace RenviVel
{
    /// <summary>
    /// Publish.xaml 的交互逻辑
    /// </summary>
    public partial class Publish : Window
    {
        public Publish()
        {
            // Skin resources are merged before InitializeComponent so resource lookups made while
            // the XAML loads can find them.
            System.Windows.ResourceDictionary rd = RenviVelSkin.CurrentSkinResourceDictionary;
            this.Resources.MergedDictionaries.Add(rd);

            InitializeComponent();

            // Binds IsEnabled to the Count of the collection behind the list, converted with
            // parameter 0; the source is captured here, after InitializeComponent has set
            // ItemsSource, so a later replacement of ItemsSource is not followed.
            Binding binding = new Binding("Count");
            binding.Converter = new IntToBooleanConverter();
            binding.ConverterParameter = 0;
            binding.Source = this.lv.ItemsSource;

            this.ButtonSave.SetBinding(UIElement.IsEnabledProperty, binding);

        }

        private void AddFile_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();

            dlg.Title = RenviVel.Properties.RenviVelRes.ID_Publish_AddDlg_Title;
            dlg.ValidateNames = true;
            dlg.CheckPathExists = true;
            dlg.CheckFileExists = true;
            // Several existing files can be picked at once; the dialog checks names and paths
            // before it returns.
            dlg.Multiselect = true;
            dlg.Filter = RenviVel.Properties.RenviVelRes.ID_Publish_AddDlg_Filter;

            dlg.ShowDialog(this);
        }

        private void OpenDWGSet_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog dlg = new OpenFileDialog();

            dlg.Title = RenviVel.Properties.RenviVelRes.ID_Publish_DwgSetDlg_Title;
            dlg.ValidateNames = true;
            dlg.CheckPathExists = true;
            dlg.CheckFileExists = true;
            // Unlike AddFile_Click, only a single existing file can be picked, with its own title
            // and filter.
            dlg.Multiselect = false;
            dlg.Filter = RenviVel.Properties.RenviVelRes.ID_Publish_DwgSetDlg_Filter;

            dlg.ShowDialog(this);
        }

        private void Remove_Click(object sender, RoutedEventArgs e)
        {
            //移除，如果只选中了一个的话，移除余下的以后要选中本来选中的那个
            int nIndex = -1;
            // Only a single selection is restored; with several rows selected nIndex stays -1,
            // which clears the selection afterwards.
            if (1 == lv.SelectedItems.Count)
                nIndex = lv.SelectedIndex;

            //这里为了不产生异常，先放到一个集合里面，然后删除。
            System.Collections.Generic.List<PublishedFile> listFileSelected = new System.Collections.Generic.List<PublishedFile>();
            foreach (PublishedFile file in lv.SelectedItems)
            {
                listFileSelected.Add(file);
            }

            foreach (PublishedFile file in listFileSelected)
                (lv.ItemsSource as PublishedFiles).Remove(file);

            // Reapplying the old index selects the row that slid into the removed row's place,
            // e.g. removing B from A,B,C,D at index 1 leaves A,C,D with C selected.
            lv.SelectedIndex = nIndex;
            lv.Focus();
        }

        //单击空白区域，取消选中全部
        private void lv_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            lv.SelectedIndex = -1;
        }

        //设置上下移动按钮的状态
        private void SetUpDownState()
        {
            // Up is allowed only when something is selected and the first row is not part of the
            // selection, so MoveItems never targets index -1; the SelectedIndex check
            // short-circuits before GetItemAt(0) runs on an empty list.
            ButtonUp.IsEnabled = (lv.SelectedIndex != -1 && !lv.SelectedItems.Contains(lv.Items.GetItemAt(0)));
            // Mirror rule for Down: the last row must not be selected, which keeps sourceIndex + 1
            // inside the collection.
            ButtonDown.IsEnabled = (lv.SelectedIndex != -1 && !lv.SelectedItems.Contains(lv.Items.GetItemAt(lv.Items.Count-1)));
        }

        //选择项改变后，设置
        private void lv_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            SetUpDownState();
        }

        /// <summary>
        /// Unchecking either box checks the other, so at least one of model and layout always stays
        /// checked.
        /// </summary>
        private void cb_model_Unchecked(object sender, RoutedEventArgs e)
        {
            cb_layout.IsChecked = true;
        }
        private void cb_layout_Unchecked(object sender, RoutedEventArgs e)
        {
            cb_model.IsChecked = true;
        }

        private void MoveItems(bool bUp)
        {
            // Moves each selected row one place in the collection behind the list, relying on
            // SetUpDownState having disabled the button when a selected row already sits at that
            // edge.
            PublishedFiles selectedClassList = lv.ItemsSource as PublishedFiles;

            //加入List集合，并排序。
            System.Collections.Generic.List<int> listSelectedIndex = new System.Collections.Generic.List<int>();
            foreach (PublishedFile file in lv.SelectedItems)
                listSelectedIndex.Add(selectedClassList.IndexOf(file));
            // Up handles indices ascending and Down descending so each row moves into a slot
            // already vacated; e.g. rows 1 and 2 moving up go 1→0 then 2→1, keeping their order,
            // and moving down go 2→3 then 1→2.
            listSelectedIndex.Sort();
            if (false == bUp)
                listSelectedIndex.Reverse();
                
            foreach (int sourceIndex in listSelectedIndex)
            {
                if (bUp)
                    selectedClassList.Move(sourceIndex, sourceIndex - 1);
                else
                    selectedClassList.Move(sourceIndex, sourceIndex + 1);
            }

            // A move changes which rows sit at the edges, so the button states are recomputed.
            SetUpDownState();
            this.lv.Focus();
        }

        private void ButtonUp_Click(object sender, RoutedEventArgs e)
        {
            MoveItems(true);
        }
        private void ButtonDown_Click(object sender, RoutedEventArgs e)
        {
            MoveItems(false);
        }

        //查询容器内的控件
        childItem FindVisualChild<childItem>(DependencyObject obj) where childItem : DependencyObject
        {
            // Depth-first search that descends into each child before trying its next sibling and
            // returns the first element of type childItem; a null start, such as a row whose
            // container has not been generated, yields null.
            if (null == obj)
                return null;
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(obj); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(obj, i);
                if (child != null && child is childItem)
                    return (childItem)child;
                else
                {
                    childItem childOfChild = FindVisualChild<childItem>(child);
                    if(null != childOfChild)
                        return childOfChild;
                }
            }
            return null;
        }

        //当combobox对应的控件获得焦点后，选中整行
        private void ComboBox_GotFocus(object sender, RoutedEventArgs e)
        {
            ComboBox combobox = sender as ComboBox;
            // The combo box sits in a template presented by a ContentPresenter whose Content is
            // the row's PublishedFile; these casts assume that layout.
            ContentPresenter cp = combobox.TemplatedParent as ContentPresenter;
            PublishedFile file = cp.Content as PublishedFile;
            // Focusing a combo box in an unselected row selects that row, adding it to the
            // selection when Ctrl is held and replacing the selection otherwise.
            if (false == lv.SelectedItems.Contains(file))
            {
                if ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control)
                    lv.SelectedItems.Add(file);
                else
                    lv.SelectedItem = file;
            }
        }

        //当下拉菜单项选中改变以后，将选中项同样设置为这个选中。
        private void ComboBox_DropDownClosed(object sender, EventArgs e)
        {
            ComboBox combobox = sender as ComboBox;
            ContentPresenter cp = combobox.TemplatedParent as ContentPresenter;
            PublishedFile file = cp.Content as PublishedFile;
            // Copies the choice made in this row to every other selected row; the source row
            // itself is skipped through SpaceName equality.
            foreach (PublishedFile publishedFile in lv.SelectedItems)
            {
                if (false == publishedFile.Equals(file))
                {
                    // ContainerFromItem returns null for rows without a generated container;
                    // FindVisualChild then returns null and that row is skipped.
                    ListViewItem lvi = lv.ItemContainerGenerator.ContainerFromItem(publishedFile) as ListViewItem;
                    ComboBox cb = FindVisualChild<ComboBox>(lvi);
                    if (null != cb)
                    {
                        if (0 == combobox.SelectedIndex)
                        {
                            // The default page setup is at index 0 when no copied entry exists and
                            // at index 1 when one does, so the other row is pointed at its default
                            // either way.
                            cb.SelectedIndex = (publishedFile.NumOfItems == publishedFile.PageSetups.Count) ? 0 : 1;
                        }
                        else
                        {
                            // Drops any earlier copied entry so a row holds at most one, keeping
                            // Count at most NumOfItems + 1.
                            if (publishedFile.PageSetups.Count != publishedFile.NumOfItems)
                                publishedFile.PageSetups.RemoveAt(0);
                            // Inserts the source row's name and shown text, e.g.
                            // "Drawing1_Layout1:aa2", at index 0 and selects it in the other row.
                            publishedFile.PageSetups.Insert(0, file.SpaceName + ":" + combobox.Text);
                            cb.SelectedIndex = 0;
                        }
                    }
                }
            }
        }

        //当下拉菜单打开的时候，删除之前的
        private void ComboBox_DropDownOpened(object sender, EventArgs e)
        {
            ComboBox combobox = sender as ComboBox;
            ContentPresenter cp = combobox.TemplatedParent as ContentPresenter;
            PublishedFile file = cp.Content as PublishedFile;
            // A count above NumOfItems means index 0 is a copied entry; removing it restores the
            // row's own list, and index 0 then points at the default entry again.
            if (file.PageSetups.Count != file.NumOfItems)
            {
                file.PageSetups.RemoveAt(0);
                combobox.SelectedIndex = 0;
            }
        }

        //取消按钮
        private void ButtonClose_Click(object sender, RoutedEventArgs e)
        {
            // ShowDialog returns false to the caller.
            DialogResult = false;
            Close();
        }

        //打印
        private void ButtonPublish_Click(object sender, RoutedEventArgs e)
        {
            // ShowDialog returns true to the caller.
            DialogResult = true;
            Close();
        }
    }

    //文件列表的项
    public class PublishedFile
    {
        /// <summary>
        /// Entries the row owns, the default plus its own page setups; a PageSetups.Count above
        /// this marks a copied entry at index 0.
        /// </summary>
        public int NumOfItems { get; set; }
        public string SpaceName{ get; set; }
        public ObservableCollection<string> PageSetups { get; set; }
        public PublishedFile(string strSpaceName, System.Collections.Generic.List<string> PageSetupList)
        {
            this.SpaceName = strSpaceName;
            this.PageSetups = new ObservableCollection<string>();
            this.NumOfItems = 1;
            // The default page setup always comes first, so a list of two setups gives PageSetups
            // [default, first, second] and NumOfItems 3.
            this.PageSetups.Add(RenviVel.Properties.RenviVelRes.ID_Publish_DefPageSetup);
            foreach (string str in PageSetupList)
            {
                this.NumOfItems++;
                this.PageSetups.Add(str);
            }
        }

        public override bool Equals(object obj)
        {
            // Two rows are equal when their SpaceName matches, which ComboBox_DropDownClosed uses
            // to skip the source row; anything that is not a PublishedFile falls back to reference
            // equality.
            if (obj is PublishedFile)
            {
                PublishedFile file = obj as PublishedFile;
                if (this.SpaceName == file.SpaceName)
                    return true;
                else return false;
            }
            else return base.Equals(obj);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }

    //文件列表
    public class PublishedFiles : ObservableCollection<PublishedFile>
    {
        public PublishedFiles()
        {
            // Fills the list with four rows of two page setups each, so every row starts with
            // NumOfItems 3.
            System.Collections.Generic.List<string> list1 = new System.Collections.Generic.List<string>(){
                "ps1",
                "ps2"
            };
            System.Collections.Generic.List<string> list2 = new System.Collections.Generic.List<string>(){
                "aa1",
                "aa2"
            };
            System.Collections.Generic.List<string> list3 = new System.Collections.Generic.List<string>(){
                "bb1",
                "bb2"
            };
            System.Collections.Generic.List<string> list4 = new System.Collections.Generic.List<string>(){
                "cc1",
                "cc2"
            };

            this.Add(new PublishedFile("Drawing1_Model", list1));
            this.Add(new PublishedFile("Drawing1_Layout1", list2));
            this.Add(new PublishedFile("Drawing1_Layout2", list3));
            this.Add(new PublishedFile("Drawing1_Layout3", list4));
        }
    }

    //pagesetups的繁育选择框宽度转换器
    public class ColumnWidthToComboBoxWidthConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Narrows the combo box to the column width minus 12, e.g. 120 becomes 108; the value
            // must be a boxed double or the cast throws.
            double width = (double)value;
            return width - 12;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only one-way binding is supported.
            throw new NotSupportedException();
        }
    }
}
