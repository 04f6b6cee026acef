/*
 * Runs a modal dialog. The constructor merges the current skin dictionary before building its
 * controls. The uniform check box binds spinEditor5 and spinEditor6 to spinEditor4's Value, and
 * clears those bindings when unchecked. The Insert and Cancel buttons end the dialog with
 * DialogResult true or false.
 */
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Shapes;
using ZwRibbonControls;
namespace RenviVel
{
    public partial class Insert : Window
    {
        public Insert()
        {
            // The skin dictionary must be merged before InitializeComponent, so its resources
            // exist when the markup resolves its resource references.
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);
            InitializeComponent();
            
        }

        #region 界面交互（统一缩放）

        //选择统一比例后,设置缩放比例Y,Z和X相同
        private void cb_uniform_Checked(object sender, RoutedEventArgs e)
        {
            Binding bangdingx = new Binding();
            bangdingx.Source = spinEditor4;
            bangdingx.Path = new PropertyPath("Value");
            spinEditor5.SetBinding(NumericSpinnerControl.ValueProperty, 
                                    bangdingx);

            Binding bangdingy = new Binding();
            bangdingy.Source = spinEditor4;
            bangdingy.Path = new PropertyPath("Value");
            spinEditor6.SetBinding(NumericSpinnerControl.ValueProperty,
                                    bangdingy);
        }

        private void cb_uniform_Unchecked(object sender, RoutedEventArgs e)
        {
            // Both values are read first because clearing a binding reverts the property, which
            // would lose the numbers shown while the spinners were bound.
            double tempY = spinEditor5.Value;
            double tempZ = spinEditor6.Value;
            BindingOperations.ClearBinding(spinEditor5, NumericSpinnerControl.ValueProperty);
            BindingOperations.ClearBinding(spinEditor6, NumericSpinnerControl.ValueProperty);
            spinEditor5.Value = tempY;
            spinEditor6.Value = tempZ;
        }
        #endregion


        //按钮事件部分

        private void ButtonInsert_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
                Close();
        }

        private void ButtonCancel_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }




    }
}
