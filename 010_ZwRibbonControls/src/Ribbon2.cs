/*
 * Extends the EvnoTec ribbon with two dependency properties and turns off its preview mouse-wheel
 * handling. A change to ZwIsMinimized runs a static callback. The callback passes the ribbon's
 * minimized state to CuiRibbon.wrapperObj and then broadcasts it through the shared message
 * center. ZwIsClassic has a change callback that does nothing.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Windows.Media.Animation;
using EvnoTec.Controls.ZwRibbon;
using ZwRibbonControls;


namespace ZwRibbonControls
{
    public class  Ribbon2: EvnoTec.Controls.ZwRibbon.Ribbon
    {
      
        /// <summary>
        /// The body is empty and does not call base, so the base ribbon does not handle preview
        /// wheel events.
        /// </summary>
        protected override void OnPreviewMouseWheel(MouseWheelEventArgs e)
        {
        }


        public bool ZwIsMinimized
        {
            get { return (bool)GetValue(ZwIsMinimizedProperty); }
            set { SetValue(ZwIsMinimizedProperty, value); }
        }
        /// <summary>
        /// Registered as Boolean with no default given, so it starts as false.
        /// </summary>
        public static DependencyProperty ZwIsMinimizedProperty = DependencyProperty.Register("ZwIsMinimized", typeof(Boolean),
             typeof(Ribbon2), new FrameworkPropertyMetadata(OnZwIsCollapsedChanged));
        /// <summary>
        /// Runs only when the effective value of ZwIsMinimized changes. It reads the sender's base
        /// IsMinimized flag rather than e.NewValue. Convert.ToInt32 turns that flag into 1 for true
        /// or 0 for false for the wrapper call, and the same flag then goes out as wParam of
        /// MsgRibbonUpDownChanged.
        /// </summary>
        private static void OnZwIsCollapsedChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
            if (((Ribbon2)sender).IsMinimized == true)
            {
                CuiRibbon.wrapperObj.SetRibbonMinimize(Convert.ToInt32(true));
            }
            else
            {
                CuiRibbon.wrapperObj.SetRibbonMinimize(Convert.ToInt32(false));
            }
            ZwRibbonBase.ZwWpfHelp.m_MsgCenter.SendMessage(null, null, ZwRibbonBase.MsgType.MsgRibbonUpDownChanged, ((Ribbon2)sender).IsMinimized, null);
        }

        public string ZwIsClassic
        {
            get { return (string)GetValue(ZwIsClassicProperty); }
            set { SetValue(ZwIsClassicProperty, value); }
        }
        public static DependencyProperty ZwIsClassicProperty = DependencyProperty.Register("ZwIsClassic", typeof(string),
            typeof(Ribbon2), new FrameworkPropertyMetadata(OnZwIsClassicChanged));
        static void OnZwIsClassicChanged(DependencyObject sender, DependencyPropertyChangedEventArgs e)
        {
        }
    }
}
