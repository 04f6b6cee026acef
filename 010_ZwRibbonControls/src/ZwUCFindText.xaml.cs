using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 查找文字: 输入文字后按回车或点击按钮通知订阅者
    /// </summary>
    public partial class ZwUCFindText : UserControl
    {
        public delegate void FindTextClickHandle(object sender, ZwWpfEventArgs e);
        public event FindTextClickHandle FindTextClickEvent;

        public ZwUCFindText()
        {
            InitializeComponent();
        }

        private void OnFindTextClick()
        {
            if (FindTextClickEvent != null)
            {
                FindTextClickEvent(this, new ZwWpfEventArgs(TxtFind.Text));
            }
        }

        private void BtnFind_Click(object sender, RoutedEventArgs e)
        {
            OnFindTextClick();
        }

        private void TxtFind_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
            {
                OnFindTextClick();
                e.Handled = true;
            }
        }
    }
}
