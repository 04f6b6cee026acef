/*
 * A launcher window whose handlers each open one of the application's dialogs, switch the culture,
 * or close the launcher. Every dialog handler builds a fresh instance and calls ShowDialog, so the
 * launcher is blocked until that dialog closes and no dialog state is kept between openings. The
 * dialog results that ShowDialog returns are discarded. Skinning comes from the shared
 * RenviVelSkin.CurrentSkinResourceDictionary merged in the constructor, the same dictionary the
 * Filter and TextStyle dialogs merge, so the windows opened here share one skin.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using RenviVel;

namespace RenviVel
{
    public partial class Startup : Window
    {
        public Startup()
        {
            Uri reouceUri = new Uri("pack://application:,,,/RenviVel;component/Black.xaml", UriKind.Absolute);
            ResourceDictionary resourceDictionary = new ResourceDictionary();
            resourceDictionary.Source = reouceUri;
            // Merging the shared dictionary before InitializeComponent lets this window's markup
            // resolve skin resources when it loads; Filter and TextStyle follow the same order.
            this.Resources.MergedDictionaries.Add(RenviVelSkin.CurrentSkinResourceDictionary);

            InitializeComponent();
        }

        ///<summary>
        /// 选项
        ///</summary>
        private void ButtonOption_Click(object sender, RoutedEventArgs e)
        {
            // A new Options instance is made on every click; ShowDialog blocks this handler until
            // the dialog closes, and its returned result is not read.
            Options dialog04 = new Options();
            dialog04.ShowDialog();
        }      

        ///<summary>
        /// 阵列
        ///</summary>
        private void ButtonArray_Click(object sender, RoutedEventArgs e)
        {
            // Array here is the application's own window type in the RenviVel namespace, not
            // System.Array, since it is constructed and shown as a dialog and namespace types take
            // precedence over imported ones.
            Array dialog05 = new Array();
            dialog05.ShowDialog();
        }

        ///<summary>
        /// 打印
        ///</summary>
        private void ButtonPlot_Click(object sender, RoutedEventArgs e)
        {
            Plot dialog06 = new Plot();
            dialog06.ShowDialog();
        }

        ///<summary>
        /// 草图设置
        ///</summary>
        private void ButtonDS_Click(object sender, RoutedEventArgs e)
        {
            // The local goes out of scope once ShowDialog returns, so nothing in the launcher
            // holds on to the closed dialog.
            DraftSettings dialog07 = new DraftSettings();
            dialog07.ShowDialog();
        }

        ///<summary>
        /// 传递
        ///</summary>
        private void ButtonEtransmit_Click(object sender, RoutedEventArgs e)
        {
            ETransmit dialog08 = new ETransmit();
            dialog08.ShowDialog();
        }

        ///<summary>
        /// 放样
        ///</summary>
        private void ButtonLoft_Click(object sender, RoutedEventArgs e)
        {
            Loft dialog09 = new Loft();
            dialog09.ShowDialog();
        }      

        ///<summary>
        /// 插入块
        ///</summary>
        private void ButtonInsert_Click(object sender, RoutedEventArgs e)
        {
            // No handler here catches exceptions, so a dialog whose constructor or ShowDialog
            // throws would propagate straight out of this click handler.
            Insert dialog25 = new Insert();
            dialog25.ShowDialog();
        }

        ///<summary>
        /// 图像淡入度
        ///</summary>
        private void ButtonImageAdjust_Click(object sender, RoutedEventArgs e)
        {
            ImageAdjust dialog26 = new ImageAdjust();
            dialog26.ShowDialog();
        }

        ///<summary>
        /// 点样式
        ///</summary>
        private void ButtonPStyle_Click(object sender, RoutedEventArgs e)
        {
            PointStyle dialog10 = new PointStyle();
            dialog10.ShowDialog();
        }

        ///<summary>
        /// 关于
        ///</summary>
        private void ButtonAbout_Click(object sender, RoutedEventArgs e)
        {
            About dialog11 = new About();
            dialog11.ShowDialog();
        }

        ///<summary>
        /// 重命名
        ///</summary>
        private void ButtonRename_Click(object sender, RoutedEventArgs e)
        {
            Rename dialog12 = new Rename();
            dialog12.ShowDialog();
        }

        ///<summary>
        /// 文字样式
        ///</summary>
        private void ButtonTextStyle_Click(object sender, RoutedEventArgs e)
        {
            // The TextStyle dialog sets DialogResult from OK or Cancel, but the value ShowDialog
            // returns is not read here, so choices made there do not flow back to this window.
            TextStyle dialog13 = new TextStyle();
            dialog13.ShowDialog();
        }

        ///<summary>
        /// 单位
        ///</summary>
        private void ButtonUnits_Click(object sender, RoutedEventArgs e)
        {
            Units dialog14 = new Units();
            dialog14.ShowDialog();
        }

        ///<summary>
        /// 图层状态
        ///</summary>
        private void ButtonLayerStates_Click(object sender, RoutedEventArgs e)
        {
            LayerStates dialog15 = new LayerStates();
            dialog15.ShowDialog();
        }

        ///<summary>
        /// UCS管理器
        ///</summary>
        private void ButtonUCSManager_Click(object sender, RoutedEventArgs e)
        {
            // UCSManager and UCSIcon are separate dialogs; opening one does not affect the other
            // because each handler builds its own instance.
            UCSManager dialog16 = new UCSManager();
            dialog16.ShowDialog();
        }

        ///<summary>
        /// 图案填充
        ///</summary>
        private void ButtonHatch_Click(object sender, RoutedEventArgs e)
        {
            Hatch dialog17 = new Hatch();
            dialog17.ShowDialog();
        }

        ///<summary>
        /// 关闭
        ///</summary>
        private void ButtonClose_Click(object sender, RoutedEventArgs e)
        {
            // Closes the launcher itself; no dialog it opened can still be open at this point
            // because each one is shown modally.
            this.Close();
        }

        ///<summary>
        /// 清理
        ///</summary>
        private void ButtonPurge_Click(object sender, RoutedEventArgs e)
        {
            Purge purge = new Purge();
            purge.ShowDialog();
        }

        ///<summary>
        /// UCS图标
        ///</summary>
        private void ButtonUCSIcon_Click(object sender, RoutedEventArgs e)
        {
            UCSIcon dialog18 = new UCSIcon();
            dialog18.ShowDialog();
        }

        ///<summary>
        /// 标注样式
        ///</summary>
        private void ButtonDimStyle_Click(object sender, RoutedEventArgs e)
        {
            // DimStyle is modal like the rest, so the launcher's other buttons cannot be clicked
            // until it closes.
            DimStyle dialog19 = new DimStyle();
            dialog19.ShowDialog();
        }

        ///<summary>
        /// 线型
        ///</summary>
        private void ButtonLinetype_Click(object sender, RoutedEventArgs e)
        {
            Linetype dialog20 = new Linetype();
            dialog20.ShowDialog();
        }

        ///<summary>
        /// 图形性质
        ///</summary>
        private void ButtonDwgProp_Click(object sender, RoutedEventArgs e)
        {
            DwgProperties dialog21 = new DwgProperties();
            dialog21.ShowDialog();
        }

        ///<summary>
        /// 快速选择
        ///</summary>
        private void ButtonQSelect_Click(object sender, RoutedEventArgs e)
        {
            QSelect dialog22 = new QSelect();
            dialog22.ShowDialog();
        }

        ///<summary>
        /// 边界创建
        ///</summary>
        private void ButtonBoundary_Click(object sender, RoutedEventArgs e)
        {
            Boundary dialog23 = new Boundary();
            dialog23.ShowDialog();
        }

        ///<summary>
        /// 表格样式
        ///</summary>
        private void ButtonTable_Click(object sender, RoutedEventArgs e)
        {
            Table dialog24 = new Table();
            dialog24.ShowDialog();
        }

        ///<summary>
        /// 标注形位公差
        ///</summary>
        private void ButtonDimInspect_Click(object sender, RoutedEventArgs e)
        {
            DimInspect dialog27 = new DimInspect();
            dialog27.ShowDialog();
        }

        ///<summary>
        /// 加载程序
        ///</summary>
        private void ButtonAppload_Click(object sender, RoutedEventArgs e)
        {
            Appload dialog28 = new Appload();
            dialog28.ShowDialog();
        }

        ///<summary>
        /// 查找与替换
        ///</summary>
        private void ButtonFind_Click(object sender, RoutedEventArgs e)
        {
            Find dialog29 = new Find();
            dialog29.ShowDialog();
        }

        ///<summary>
        /// 多线样式
        ///</summary>
        private void ButtonMlineStyle_Click(object sender, RoutedEventArgs e)
        {
            MlineStyle dialog30 = new MlineStyle();
            dialog30.ShowDialog();
        }

        ///<summary>
        /// 页面设置
        ///</summary>
        private void ButtonPageSetup_Click(object sender, RoutedEventArgs e)
        {
            PageSetup dialog31 = new PageSetup();
            dialog31.ShowDialog();
        }

        ///<summary>
        /// VBA管理器
        ///</summary>
        private void ButtonVBAMan_Click(object sender, RoutedEventArgs e)
        {
            // VBAMan and VBARun each get their own window instance; nothing is passed into their
            // constructors, so they start from whatever defaults they define.
            VBAMan dialog32 = new VBAMan();
            dialog32.ShowDialog();
        }

        ///<summary>
        /// 宏
        ///</summary>
        private void ButtonVBARun_Click(object sender, RoutedEventArgs e)
        {
            VBARun dialog33 = new VBARun();
            dialog33.ShowDialog();
        }

        ///<summary>
        /// 命名视图
        ///</summary>
        private void ButtonView_Click(object sender, RoutedEventArgs e)
        {
            View dialog34 = new View();
            dialog34.ShowDialog();
        }

        ///<summary>
        /// license
        ///</summary>
        private void ButtonLicense_Click(object sender, RoutedEventArgs e)
        {
            // License is opened with no arguments and its result is dropped, the same as every
            // other dialog here.
            License dialog35 = new License();
            dialog35.ShowDialog();
        }

        ///<summary>
        /// 批处理打印
        ///</summary>
        private void ButtonPublish_Click(object sender, RoutedEventArgs e)
        {
            // The local name dialog35 is also used in ButtonLicense_Click; locals are scoped per
            // method, so the two do not clash.
            Publish dialog35 = new Publish();
            dialog35.ShowDialog();
        }

        private void ChineseClick(object sender, RoutedEventArgs e)
        {
            // Passes the culture name zh-CN to Ini.SetCulture; what that switches is decided
            // there, and this window does not reload its own text here.
            Ini.SetCulture("zh-CN");
        }

        private void EnglishClick(object sender, RoutedEventArgs e)
        {
            // Same call with the en-US culture name; the two language handlers differ only in this
            // string.
            Ini.SetCulture("en-US");
        }

        ///<summary>
        /// 形位公差
        ///</summary>
        private void ButtonTolerance_Click(object sender, RoutedEventArgs e)
        {
            Tolerance tolerance = new Tolerance();
            tolerance.ShowDialog();
        }

        ///<summary>
        /// 对象选择过滤器
        ///</summary>
        private void ButtonFilter_Click(object sender, RoutedEventArgs e)
        {
            // Opens the object selection filter dialog modally; showing and hiding its result
            // panel, along with the matching window resize, is handled inside Filter.
            Filter filter = new Filter();
            filter.ShowDialog();
        }
    }            
}
