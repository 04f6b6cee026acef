/*
 * Window that manages a list of VBA project entries held in lv.ItemsSource, which every handler
 * casts to VBAProjects. Load adds the chosen files unless an equal entry is already there, New
 * appends numbered entries, and Unload removes the selection. Selection changes decide which
 * buttons are enabled. A VBAProject is equal to another when both its name and its position match,
 * and each VBAProjects collection starts with three sample entries.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using Microsoft.Win32;

namespace RenviVel
{
    public partial class VBAMan : Window
    {
        /// <summary>
        /// Appended to each new project's position and increased after every New, so successive
        /// entries get 1, 2, 3 and so on during the window's life.
        /// </summary>
        uint m_nNewPrjIdx = 1;

        public VBAMan()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);

            InitializeComponent();
            lv.Focus();
            // Selecting the first row raises lv_SelectionChanged, which sets the buttons' initial
            // enabled state.
            lv.SelectedIndex = 0;
        }

        private void lv_MouseDown(object sender, MouseButtonEventArgs e)
        {
            lv.SelectedIndex = -1;
        }

        private void Save_Click(object sender, RoutedEventArgs e)
        {
            // Save is enabled only when exactly one row is selected (see lv_SelectionChanged), so
            // SelectedItem is that one project.
            VBAProject prj = lv.SelectedItem as VBAProject;

            SaveFileDialog saveFileDialog = new SaveFileDialog()
            {
                FileName = prj.Name + ".zvb",
                Title = RenviVel.Properties.RenviVelRes.ID_VbaMan_SaveDlg_Title,
                ValidateNames = true,
                CheckPathExists = true,
                CheckFileExists = false,
                Filter = RenviVel.Properties.RenviVelRes.ID_VbaMan_SaveDlg_Filter
            };

            if (saveFileDialog.ShowDialog(this) == true)
            {

            }

            lv.Focus();
        }

        private void Load_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog saveFileDialog = new OpenFileDialog() 
            {
                Title = RenviVel.Properties.RenviVelRes.ID_VbaMan_LoadDlg_Title,
                ValidateNames = true,
                CheckPathExists = true,
                CheckFileExists = true,
                Multiselect = true,
                Filter = RenviVel.Properties.RenviVelRes.ID_VbaMan_LoadDlg_Filter
            };

            if (saveFileDialog.ShowDialog(this) == true)
            {
                List<int> idxs = new List<int>();

                foreach(string strFileName in saveFileDialog.FileNames)
                {
                    // Every loaded entry gets the same name, so in practice the duplicate check
                    // depends on the file path.
                    string strName = "LoadedProject";

                    VBAProject prj = new VBAProject(strName, strFileName);
                    int idx = -1;
                    // IndexOf compares through VBAProject.Equals, so loading the same file again
                    // finds the existing entry instead of adding a copy.
                    if ((idx = ((VBAProjects)lv.ItemsSource).IndexOf(prj)) == -1)
                    {
                        // Count is read before Add, so it is the index the new item receives; with
                        // 3 items, the new one lands at index 3.
                        idxs.Add(((VBAProjects)lv.ItemsSource).Count);
                        ((VBAProjects)lv.ItemsSource).Add(prj);
                    }
                    else
                    {
                        idxs.Add(idx);
                    }
                }

                // Afterwards the selection holds every chosen file, whether it was newly added or
                // already present.
                lv.SelectedItems.Clear();

                foreach (int idx in idxs)
                {
                    lv.SelectedItems.Add(((VBAProjects)lv.ItemsSource)[idx]);
                }

                lv.Focus();
            }
        }

        private void Unload_Click(object sender, RoutedEventArgs e)
        {
            int nNewSelIdx = -1;
            // The index is kept only for a single selection, so the row that moves into the
            // removed slot becomes selected; after removing several rows nothing is selected.
            if (lv.SelectedItems.Count == 1)
            {
                nNewSelIdx = lv.SelectedIndex;
            }

            // Copied first because removing items shrinks SelectedItems, which would invalidate an
            // enumeration over it.
            List<VBAProject> rms = new List<VBAProject>();

            foreach (VBAProject selectedItem in lv.SelectedItems)
            {
                rms.Add(selectedItem);
            }

            foreach (VBAProject selectedItem in rms)
            {
                ((VBAProjects)lv.ItemsSource).Remove(selectedItem);
            }

            lv.SelectedIndex = nNewSelIdx;
            lv.Focus();
        }

        private void lv_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // No selection disables both buttons, several rows allow only Unload, and exactly one
            // row enables both.
            if (lv.SelectedIndex == -1)
            {
                btnSave.IsEnabled = false;
                btnUnload.IsEnabled = false;
                return;
            }

            btnUnload.IsEnabled = true;
            if (lv.SelectedItems.Count > 1)
            {
                btnSave.IsEnabled = false;                
                return;
            }

            btnSave.IsEnabled = true;
        }

        private void New_Click(object sender, RoutedEventArgs e)
        {
            ((VBAProjects)lv.ItemsSource).Add(new VBAProject("ZALDELIXProject", RenviVel.Properties.RenviVelRes.ID_VbaMan_Global + m_nNewPrjIdx.ToString()));
            m_nNewPrjIdx++;
            // Selects the row that was just appended at the end.
            lv.SelectedIndex = lv.Items.Count - 1;
            lv.Focus();
        }

        private void ButtonMacros_Click(object sender, RoutedEventArgs e)
        {
            VBARun win = new VBARun();
            // This window closes before the macro dialog is shown modally.
            Close();

            win.ShowDialog();
        }

        private void ButtonClose_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
    }



    public class VBAProject 
    {
        public string Name { get; set; }
        public string Position { get; set; }

        public VBAProject(string strName, string strPosition)
        {
            Name = strName;
            Position = strPosition;
        }

        /// <summary>
        /// Two projects are equal when both Name and Position match; any other object falls back to
        /// the base equality check.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is VBAProject)
            {
                VBAProject prj = obj as VBAProject;
                if (this.Name == prj.Name && this.Position == prj.Position)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return base.Equals(obj);
            }
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }

    public class VBAProjects : ObservableCollection<VBAProject>
    {
        public VBAProjects() 
        { 
            // Every new collection starts with these three entries; the first two share a name but
            // have different positions.
            this.Add(new VBAProject("ZALDELIX Project1", @"c:\123.zvb"));
            this.Add(new VBAProject("ZALDELIX Project1", @"d:\progrme files\simpleline.zvb"));
            this.Add(new VBAProject("test", @"e:\例子\colorcircle.zvb"));
        }
    }
}
