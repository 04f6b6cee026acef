/*
 * Trial-period prompt shown at startup. It displays the remaining days as two digits and lets the
 * user either continue the trial or start activation. The constructor loads the shared activation
 * resource dictionary and adjusts the font for Japanese. When a custom resource file is present,
 * it replaces the title, tip text, icon and banner with OEM versions, skipping any that come back
 * empty. Activate launches ZwAuthHost.exe from the program's own folder. Window_Closing makes
 * every close path that did not choose Trial report false.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Shapes;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.GraphicsInterface;

using EvnoTec.ZaldeLix.Geometry;
using System.ComponentModel;
using EvnoTec.ZaldeLix.Internal;
using CppInteropWrapper;
using EvnoTec.ZaldeLix.ApplicationServices;

using System.IO;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.DataExchange;
using EvnoTec.ZaldeLix.Windows.Data;

using Application = EvnoTec.ZaldeLix.ApplicationServices.Application;
using RenviVel.Properties;

namespace RenviVel
{
    public partial class Trial : Window
    {
        /// <summary>
        /// Native wrapper shared by the constructor and the Activate handler for product name,
        /// locale and custom-resource queries.
        /// </summary>
        public CMCppWrapper wrapperObj = new CMCppWrapper();
        public Trial(int day, int productType)
        {
            // Loads the lazily created dictionary shared by every dialog that calls GetResource,
            // not this window's skin.
            Resources.MergedDictionaries.Add(ZwActivationResource.GetResource());
            InitializeComponent();

            try
            {
                // Both the neutral "ja" and the specific "ja-jp" culture names are matched,
                // compared in lowercase. Any exception is swallowed, so the default font stays in
                // that case.
                if (RenviVelRes.Culture.Name.ToLower() == "ja" || RenviVelRes.Culture.Name.ToLower() == "ja-jp")
                {
                    this.FontFamily = new System.Windows.Media.FontFamily("Arial");
                }
            }
            catch
            {

            }

            // The day count is split into two digit boxes. For example, 7 becomes "0" and "7", and
            // 15 becomes "1" and "5". Values with three or more characters leave both boxes
            // unchanged.
            string SDay = day.ToString().Trim();
            if (SDay.Length == 1)
            {
                tb_day1.Text = "0";
                tb_day2.Text = SDay;
            }
            else if (SDay.Length == 2)
            {
                tb_day1.Text = SDay.Substring(0, 1);
                tb_day2.Text = SDay.Substring(1, 1);
            }

            // The OEM overrides apply only when the wrapper reports a custom resource file name.
            // Any failure is swallowed, so the dialog keeps its default title, text and images.
            try
            {
                //获取oem信息
                if (!String.IsNullOrEmpty(wrapperObj.getCustomResFileName()))
                {
                    ZwCustomRes customRes = new ZwCustomRes();

                    string oemAboutTitleText = customRes.GetOEMString(Convert.ToInt32(ZwCustomRes.ZwOemRes.IDS_ZALDELIX_OEM_TRIAL_TITLE).ToString());
                    // Each OEM string replaces the default only when it is neither null nor empty.
                    if (oemAboutTitleText != null && oemAboutTitleText != "")
                    {
                        this.Title = oemAboutTitleText;
                    }

                    string oemAboutDialogTipText = customRes.GetOEMString(Convert.ToInt32(ZwCustomRes.ZwOemRes.IDS_ZALDELIX_OEM_TRIAL_DIALOG_TIP).ToString());

                    if (oemAboutDialogTipText != null && oemAboutDialogTipText != "")
                    {
                        tb_Title.Text = oemAboutDialogTipText;
                    }

                    // The title-bar icon is requested at 24x24. The banner image below is
                    // requested with no size.
                    object IconObj = customRes.GetOEMIcon("IDI_ZALDELIX_OEM_TRIAL_TITLE_LOGO", new System.Drawing.Size(24, 24));
                    if (IconObj != null)
                    {
                        this.Icon = IconObj as ImageSource;
                    }
                    object oemLogoObj = customRes.GetOEMImage("IDI_ZALDELIX_OEM_TRIAL_DIALOG_LOGO");
                    if (oemLogoObj != null)
                    {
                        Trial_ImageBanner.Source = oemLogoObj as ImageSource;
                    }
                }
            }
            catch
            {

            }

        }

        private void ButtonActivate_Click(object sender, RoutedEventArgs e)
        {
            //激活
            string exe = System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName;
            exe = System.IO.Path.GetDirectoryName(exe);
            // The authorization host is looked for next to the running executable, not in the
            // current working directory.
            string ExeName = exe + "\\ZwAuthHost.exe";
            if (File.Exists(ExeName))
            {
                // The argument string has the form /product "<name>" /language "<locale id>". The
                // quotes keep values that contain spaces as single arguments.
                string Info = "/product \"";
                Info += wrapperObj.ReturnProductNameString();
                Info += "\" /language \"";
                Info += wrapperObj.ReturnLocalIdString();
                Info += "\"";
                System.Diagnostics.Process.Start(ExeName, Info);
            }
            else
            {
                string Msg = RenviVelRes.ID_Trial_CannotFindFile;
                Message MessageBox = new Message(Msg)
                {
                    Owner = this,
                    WindowStartupLocation = WindowStartupLocation.CenterOwner
                };
                MessageBox.ShowDialog();
            }

            // The window closes whether or not the host was found. DialogResult is left unset
            // here, so Window_Closing turns it into false.
            Close();
        }

        private void ButtonTrial_Click(object sender, RoutedEventArgs e)
        {
            //试用
            this.DialogResult = true;
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Only an unset result is replaced. A true set by the Trial button is kept, and
            // closing by any other route reports false.
            if (!this.DialogResult.HasValue)
            {
                this.DialogResult = false;
            }
        }
    }
}
