/*
 * Shows a skinned window that previews an icon color: both the 2D and 3D icon strokes follow
 * whichever color combo box changed last, starting from the model color when the window loads. OK
 * and Cancel close it with DialogResult true or false.
 */
using System.Windows;
using System.Windows.Media;

namespace RenviVel
{
    public partial class UCSIcon : Window
    {
        public UCSIcon()
        {
            System.Windows.ResourceDictionary rd = RenviVelSkin.CurrentSkinResourceDictionary;
            this.Resources.MergedDictionaries.Add(rd);

            this.InitializeComponent();
        }

        //改变图标颜色后，预览颜色实时更新
        private void cbb_model_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            // SelectedValue must be a Color; a null or other value makes the unboxing cast throw.
            SolidColorBrush colorbrush = new SolidColorBrush((Color)cbb_model.SelectedValue);
            icon_2d.Stroke = colorbrush;
            icon_3d.Stroke = colorbrush;
        }

        private void cbb_layout_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            SolidColorBrush colorbrush = new SolidColorBrush((Color)cbb_layout.SelectedValue);
            icon_2d.Stroke = colorbrush;
            icon_3d.Stroke = colorbrush;
        }

        //初始化的时候，改变图标显示颜色
        private void WindowUCSIcon_Loaded(object sender, RoutedEventArgs e)
        {
            // The first preview uses only the model color, so a layout choice shows only once it
            // changes.
            SolidColorBrush colorbrush = new SolidColorBrush((Color)cbb_model.SelectedValue);
            icon_2d.Stroke = colorbrush;
            icon_3d.Stroke = colorbrush;
        }

        //Ok按钮
        private void ButtonOK_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            Close();
        }

        //Cancel按钮
        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }
    }
}
