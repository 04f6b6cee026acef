namespace RenviVel
{
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Ink;
    using System.Windows.Media;
    using System.Windows.Media.Animation;

    /// <summary>
    /// Interaction logic for PlotStampAdvanced.xaml
    /// </summary>
    public partial class PlotStampAdvanced : Window
    {
        /// <summary>
        /// Class constructor
        /// </summary>
        public PlotStampAdvanced()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            this.InitializeComponent();
        }

        /// <summary>
        /// PlotStampAdvanced Window Loaded Event Hansler
        /// Populate Font ComboBox list
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event argument</param>
        private void WindowPlotStampAdvanced_Loaded(object sender, RoutedEventArgs e)
        {
            // Add Fonts name to Font namecombo box.
            ICollection<FontFamily> fontFamilyCollection = Fonts.SystemFontFamilies;
            if (fontFamilyCollection == null)
            {
                return;
            }

            FontFamilyListItem[] fontFamilyItems = new FontFamilyListItem[fontFamilyCollection.Count];

            int i = 0;
            foreach (FontFamily fontFamily in fontFamilyCollection)
            {
                fontFamilyItems[i++] = new FontFamilyListItem(fontFamily);
            }

            for (int j = 0; j < fontFamilyCollection.Count; j++)
            {
                this.cbb_font.Items.Add(fontFamilyItems[j].Text);
            }
        }

        /// <summary>
        /// OK Button Click Event Handler
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event argument</param>
        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
            this.Close();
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
    }
}
