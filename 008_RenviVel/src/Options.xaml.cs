/*
 * Options window, skinned on construction, that works as a hub: each button opens a separate
 * settings dialog modally, all but one owned by this window, while OK and Cancel end the dialog
 * with a true or false DialogResult.
 */
using System.Windows;
using System.Windows.Controls;

namespace RenviVel
{
    public partial class Options : Window
    {
        public Options()
        {
            // Merged before InitializeComponent so skin resources are in place when the markup is
            // loaded.
            Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            this.InitializeComponent();
        }

        //视觉样式
        private void ButtonVisualEffect_Click(object sender, RoutedEventArgs e)
        {
            VisualEffect win = new VisualEffect();
            win.Owner = this;
            win.ShowDialog();
        }

        //字段更新
        private void ButtonFieldUpdate_Click(object sender, RoutedEventArgs e)
        {
            FieldUpdate win = new FieldUpdate();
            win.Owner = this;
            win.ShowDialog();
        }

       // 绘图设置
        private void ButtonDraftSettings_Click(object sender, RoutedEventArgs e)
        {
            // This window closes before the draft settings dialog opens, so that dialog has no
            // Owner and Options does not come back when it ends.
            Close();
            DraftSettings win = new DraftSettings();
            win.ShowDialog();
        }

        // 标记戳记
        private void ButtonPlotStamp_Click(object sender, RoutedEventArgs e)
        {
            PlotStamp win = new PlotStamp();
            win.Owner = this;
            win.ShowDialog();
        }

        // 线宽设置
        private void ButtonLineweight_Click(object sender, RoutedEventArgs e)
        {
            Lineweight win = new Lineweight();
            win.Owner = this; win.ShowDialog();
        }

        // 右键快捷菜单
        private void ButtonRightClick_Click(object sender, RoutedEventArgs e)
        {
            RightClickCustomize win = new RightClickCustomize();
            win.Owner = this; win.ShowDialog();
        }

        /// <summary>
        /// Setting DialogResult on a window shown with ShowDialog already ends it and makes the
        /// caller's ShowDialog return true.
        /// </summary>
        private void ButtonOK_Click(object sender, RoutedEventArgs e) 
        { DialogResult = true; Close(); }
        private void ButtonCancel_Click(object sender, RoutedEventArgs e) 
        { DialogResult = false; Close(); }
        private void ButtonApply_Click(object sender, RoutedEventArgs e) 
        { }
        
     }
}
