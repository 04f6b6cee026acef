using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using ZwRibbonBase;

namespace ZwRibbonControls.CUIControls
{
    /// <summary>
    /// 图像列表中的一个图像按钮: 选中时通知订阅者
    /// </summary>
    public class CUIToggleButton : ToggleButton
    {
        public delegate void IsCheckedChangeHandle(object sender, ZwWpfEventArgs e);
        public event IsCheckedChangeHandle IsCheckedChangeEvent;

        private Image m_Image = new Image();
        private bool m_bSmall;

        //按钮携带的数据(图像名)
        public object objData { get; set; }

        public CUIToggleButton()
        {
            m_Image.Stretch = Stretch.None;
            Content = m_Image;
            Margin = new Thickness(1);
            IsSmall = true;
        }

        public bool IsSmall
        {
            get { return m_bSmall; }
            set
            {
                m_bSmall = value;
                m_Image.Width = m_Image.Height = value ? 16 : 32;
            }
        }

        public ImageSource SmallImageSource
        {
            get { return m_Image.Source; }
            set { m_Image.Source = value; }
        }

        protected override void OnChecked(RoutedEventArgs e)
        {
            base.OnChecked(e);
            if (IsCheckedChangeEvent != null)
            {
                IsCheckedChangeEvent(this, new ZwWpfEventArgs(objData));
            }
        }

        public void UnInit()
        {
            IsCheckedChangeEvent = null;
            m_Image.Source = null;
            objData = null;
        }
    }

    /// <summary>
    /// CUI 预览中的一个控件按钮, objData 为其 ZwRibbonElement
    /// </summary>
    public class CUICustomToggleButton : ToggleButton
    {
        public object objData { get; set; }
    }
}
