/*
 * Shared resource dictionary for the activation dialogs, plus the event handlers used by its
 * window template. Creating an instance sets the process culture from the native locale id, at
 * most once per process, and gives the custom-resource helper a path if it has none. GetResource
 * returns one static dictionary loaded from the packed XAML, created on first use. The handlers
 * reach the window through the TemplatedParent of the control that raised the event, so they work
 * only for controls inside a Window's template.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media.Animation;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.GraphicsInterface;

using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.Internal;
using CppInteropWrapper;
using EvnoTec.ZaldeLix.ApplicationServices;

using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.DataExchange;

using Application = EvnoTec.ZaldeLix.ApplicationServices.Application;
using RenviVel.Properties;

namespace RenviVel
{
    public partial class ZwActivationResource : ResourceDictionary
    {
        public CMCppWrapper wrapperObj = new CMCppWrapper();
        /// <summary>
        /// Static flag that becomes 1 once the culture has been set. It stays 0 if SetCulture
        /// throws, so the next instance tries again.
        /// </summary>
        private static int m_LocaleId;
        public ZwActivationResource()
        {
            InitCulture();

            InitOemRes();
        }

        private void InitCulture()
        {
            if (m_LocaleId == 0)
            {
                try
                {
                    // Only one thread is assumed here: the check of m_LocaleId and this set are
                    // not locked together.
                    Ini.SetCulture(wrapperObj.ReturnLocalIdString());
                    m_LocaleId = 1;
                }
                catch (System.Exception)
                {
                }
            }
        }

        /// <summary>
        /// Created by GetResource on first call and then returned to every caller, so all dialogs
        /// that merge it share one instance.
        /// </summary>
        private static System.Windows.ResourceDictionary m_ResourceDictionary;
        private void InitOemRes()
        {
            ZwCustomRes res = new ZwCustomRes();
            // setPath runs only when no path is stored yet, so a path that is already set is never
            // overwritten.
            if (string.IsNullOrEmpty(res.getPath()))
            {
                res.setPath();
            }
        }
        public static System.Windows.ResourceDictionary GetResource()
        {
            if (m_ResourceDictionary == null)
            {
                m_ResourceDictionary = new System.Windows.ResourceDictionary();
                // The pack URI loads the ZwActivationResource.xaml compiled into the RenviVel
                // assembly.
                m_ResourceDictionary.Source = new System.Uri("pack://application:,,,/RenviVel;component/ZwActivationResource.xaml", UriKind.Absolute);
            }
            return m_ResourceDictionary;
        }
        #region 动作引起的事件处理
        /// <summary>
        /// 当鼠标位于标题区域按住左键时，可以拖动对话框
        /// </summary>
        private void TitleBar_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            Label titleBar = sender as Label;
            System.Windows.Window win = titleBar.TemplatedParent as System.Windows.Window;
            // DragMove moves the window while the left button is held. The cursor is reset
            // afterwards, which undoes the SizeAll cursor that MenuItemMove sets.
            win.DragMove();
            win.Cursor = Cursors.Arrow;
        }
        /// <summary>
        /// 单击关闭按钮可以关闭对话框
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonClose_Click(object sender, RoutedEventArgs e)
        {
            Button btnClose = sender as Button;
            System.Windows.Window win = btnClose.TemplatedParent as System.Windows.Window;
            win.Close();
        }
        /// <summary>
        /// 单击最小化按钮时，将对话框的状态变为最小化状态
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ButtonMin_Click(object sender, RoutedEventArgs e)
        {
            Button btnMin = sender as Button;
            System.Windows.Window win = btnMin.TemplatedParent as System.Windows.Window;
            win.WindowState = System.Windows.WindowState.Minimized;
        }
        private void MenuItemClose_Click(object sender, RoutedEventArgs e)
        {
            MenuItem mci = sender as MenuItem;
            System.Windows.Window win = mci.TemplatedParent as System.Windows.Window;

            // Setting DialogResult to false gives the caller of ShowDialog a definite result
            // before Close runs.
            win.DialogResult = false;
            win.Close();
        }
        private void MenuItemMove_Click(object sender, RoutedEventArgs e)
        {
            MenuItem mci = sender as MenuItem;
            System.Windows.Window win = mci.TemplatedParent as System.Windows.Window;
            // This only changes the cursor to SizeAll. The actual move happens when the user
            // presses the left button on the title bar.
            win.Cursor = Cursors.SizeAll;
        }
        #endregion
    }
}
