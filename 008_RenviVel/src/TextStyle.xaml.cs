/*
 * Text style dialog code-behind: merges the current skin, lists system font family names in a
 * combo box, copies typed text into a preview on request, and ends with a true or false dialog
 * result.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace RenviVel
{
    /// <summary>
    /// Interaction logic for TextStyle.xaml
    /// </summary>
    public partial class TextStyle : Window
    {
        public TextStyle()
        {
            // Merged before InitializeComponent so the skin's resources are already in place when
            // the markup loads.
            this.Resources.MergedDictionaries.Add(RenviVel.RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
        }

        private void ButtonPreview_Click(object sender, RoutedEventArgs e)
        {
            this.tb_preview.Text = this.tb_text.Text;
        }

        private void WindowTextStyle_Loaded(object sender, RoutedEventArgs e)
        {
            //获取操作系统中的字体
            ICollection<FontFamily> fontFamilyCol = System.Windows.Media.Fonts.SystemFontFamilies;
            if (fontFamilyCol != null)
            {
                // Each family is wrapped in a FontFamilyListItem and only its Text is added, so
                // the combo box holds strings, not FontFamily objects.
                FontFamilyListItem[] textItems = new FontFamilyListItem[fontFamilyCol.Count];
                int nCount = 0;
                foreach (FontFamily fontFamily in fontFamilyCol)
                {
                    textItems[nCount++] = new FontFamilyListItem(fontFamily);
                }

                int i;
                for (i = 0; i < fontFamilyCol.Count; i++)
                {
                    this.cbb_font.Items.Add(textItems[i].Text);
                }
            }
        }

        /// <summary>
        /// 检查倾斜角度为空时
        /// </summary>
        private void tb_oblique_LostFocus(object sender, RoutedEventArgs e)
        {
            if (this.tb_oblique.Text == "" || this.tb_oblique.Text == null)
            {
                this.tb_oblique.Text = "0";
            }
        }

        private void WindowTextStyle_Initialized(object sender, EventArgs e)
        {
            // Called from Initialized with null event args, so the Loaded handler must not use e;
            // if Loaded also fires, the font names would be added a second time.
            WindowTextStyle_Loaded(sender, null);
        }

        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            this.Close();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            this.Close();
        }
    }
}
