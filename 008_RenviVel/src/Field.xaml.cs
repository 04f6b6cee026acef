namespace RenviVel
{
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Documents;
    using System.Windows.Ink;
    using System.Windows.Media.Animation;

    /// <summary>
    /// Data class for using as field type and field format
    /// field format is one of field type in combobox
    /// </summary>
    public class FieldType
    {
        /// <summary>
        /// Gets or sets Name for field,
        /// Used For binding to field type and field format list box
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Initializes a new instance of the FieldType class.
        /// Class constructor
        /// </summary>
        /// <param name="name">Field type name or Field Format type name</param>
        public FieldType(string name)
        {
            this.Name = name;
        }
    }

    /// <summary>
    /// Class for Field type data source
    /// </summary>
    public class FieldTypeCollection : ObservableCollection<FieldType>
    {
        /// <summary>
        /// Initializes a new instance of the FieldTypeCollection class.
        /// Class constructor
        /// </summary>
        public FieldTypeCollection()
        {
            this.Add(new FieldType(Properties.RenviVelRes.ID_Field_Type1));
            this.Add(new FieldType(Properties.RenviVelRes.ID_Field_Type2));
            this.Add(new FieldType(Properties.RenviVelRes.ID_Field_Type3));
            this.Add(new FieldType(Properties.RenviVelRes.ID_Field_Type4));
            this.Add(new FieldType(Properties.RenviVelRes.ID_Field_Type5));
            this.Add(new FieldType(Properties.RenviVelRes.ID_Field_Type6));
            this.Add(new FieldType(Properties.RenviVelRes.ID_Field_Type7));
        }
    }

    /// <summary>
    /// Data class for field name.
    /// Used For binding to field name ListBox
    /// </summary>
    public class FieldName
    {
        /// <summary>
        /// Gets or sets Name for Field name of ListBox,
        /// Used For binding to field name ListBox data item
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets Category for Field name of ListBox,
        /// Used for group field name
        /// </summary>
        public string Category { get; set; }

        /// <summary>
        /// Gets or sets Flag for Field name of ListBox
        /// 1: No format. Empty Format listbox
        /// 2: Format with List 1
        /// 3: Format with List 2
        /// 4: Format with List 3
        /// 5: Format with List 4
        /// 6: Format with List 5
        /// 7: Format with List 6
        /// 8: Format with List 7
        /// </summary>
        public int Flag { get; set; }

        /// <summary>
        /// Initializes a new instance of the FieldName class.
        /// Class constructor
        /// </summary>
        /// <param name="name">Field Name's Text</param>
        /// <param name="category">Cateogry of Field Name</param>
        /// <param name="flag">Format flag</param>
        public FieldName(string name, string category, int flag)
        {
            this.Name = name;
            this.Category = category;
            this.Flag = flag;
        }
    }

    /// <summary>
    /// Class for Field name data source
    /// </summary>
    public class FieldNamesCollection : ObservableCollection<FieldName>
    {
        /// <summary>
        /// Initializes a new instance of the FieldNamesCollection class.
        /// Class constructor
        /// </summary>
        public FieldNamesCollection()
        {
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name1, Properties.RenviVelRes.ID_Field_Type3, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name2, Properties.RenviVelRes.ID_Field_Type3, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name3, Properties.RenviVelRes.ID_Field_Type2, 2));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name4, Properties.RenviVelRes.ID_Field_Type2, 2));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name5, Properties.RenviVelRes.ID_Field_Type7, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name6, Properties.RenviVelRes.ID_Field_Type6, 3));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name7, Properties.RenviVelRes.ID_Field_Type3, 4));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name8, Properties.RenviVelRes.ID_Field_Type3, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name9, Properties.RenviVelRes.ID_Field_Type4, 5));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name10, Properties.RenviVelRes.ID_Field_Type3, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name11, Properties.RenviVelRes.ID_Field_Type3, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name12, Properties.RenviVelRes.ID_Field_Type3, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name13, Properties.RenviVelRes.ID_Field_Type7, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name14, Properties.RenviVelRes.ID_Field_Type5, 6));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name15, Properties.RenviVelRes.ID_Field_Type5, 8));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name16, Properties.RenviVelRes.ID_Field_Type7, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name17, Properties.RenviVelRes.ID_Field_Type7, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name18, Properties.RenviVelRes.ID_Field_Type2, 2));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name19, Properties.RenviVelRes.ID_Field_Type7, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name20, Properties.RenviVelRes.ID_Field_Type7, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name21, Properties.RenviVelRes.ID_Field_Type7, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name22, Properties.RenviVelRes.ID_Field_Type2, 2));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name23, Properties.RenviVelRes.ID_Field_Type3, 1));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name24, Properties.RenviVelRes.ID_Field_Type6, 7));
            this.Add(new FieldName(Properties.RenviVelRes.ID_Field_Name25, Properties.RenviVelRes.ID_Field_Type3, 1));
        }
    }

    /// <summary>
    /// Interaction logic for Field.xaml
    /// </summary>
    public partial class Field : Window
    {
        /// <summary>
        /// Class Constructor
        /// </summary>
        public Field()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            this.InitializeComponent();
        }

        /// <summary>
        /// Cancel Button Click Event Handler
        /// </summary>
        /// <param name="sender">Event Sender</param>
        /// <param name="e">Event argument</param>
        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }

        /// <summary>
        /// OK Button Click Event Handler
        /// </summary>
        /// <param name="sender">Event Sender</param>
        /// <param name="e">Event argument</param>
        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
            this.Close();
        }

        /// <summary>
        /// Browse Button Click Event Handler
        /// </summary>
        /// <param name="sender">Event Sender</param>
        /// <param name="e">Event argument</param>
        private void ButtonBrowse_Click(object sender, RoutedEventArgs e)
        {
            Microsoft.Win32.OpenFileDialog opfDialog = new Microsoft.Win32.OpenFileDialog();
            opfDialog.Title = Properties.RenviVelRes.ID_Field_Browse_Title;
            opfDialog.CheckFileExists = true;
            opfDialog.CheckPathExists = true;
            opfDialog.Multiselect = false;
            opfDialog.Filter = Properties.RenviVelRes.ID_Field_Browse_Filter;

            bool? ret = opfDialog.ShowDialog(this);
            if (ret == true)
            {
                this.tb_link.Text = opfDialog.FileName;
                this.tb_text.Text = opfDialog.FileName;
            }
        }

        /// <summary>
        /// Filter field name by category
        /// </summary>
        /// <param name="filter">filter</param>
        public void FieldNamesFilter(string filter)
        {
            ObjectDataProvider provider = this.FindResource("FieldNamesDataSource") as ObjectDataProvider;
            ICollectionView view = CollectionViewSource.GetDefaultView(provider.Data);
            if (filter == Properties.RenviVelRes.ID_Field_Type1)
            {
                view.Filter = null;
            }
            else
            {
                view.Filter = o => (o as FieldName).Category == filter;
            }
        }

        /// <summary>
        /// Category selection Changed Event Handler
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void cbb_category_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            string filter = this.cbb_category.SelectedValue.ToString();
            FieldNamesFilter(filter);
        }
    }
}
