/*
 * Window whose constructor merges the current skin dictionary into its resources before loading
 * its XAML-defined content.
 */
using System.Windows;
using System.Windows.Controls;

namespace RenviVel
{
    /// <summary>
    /// ModifyMleaderStyle.xaml 的交互逻辑
    /// </summary>
    public partial class ModifyMleaderStyle : Window
    {
        public ModifyMleaderStyle()
        {
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
        }
    }
}
