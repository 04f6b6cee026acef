/*
 * Lets the user find a command from the current workspace's menu data by typing part of its name.
 * On load it asks the ribbon, through the message center, for the command groups, and the answer
 * arrives through SetData, which flattens every group's macros into one list and reruns the
 * search. Each text change rebuilds the result list from the macros whose display text contains
 * the typed text. Enter in the box runs the first hit, and a click or Enter in the list runs the
 * selected one by sending its command as a quick command.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ZwRibbonBase;

namespace ZwRibbonControls
{
    /// <summary>
    /// 菜单搜索: 按名称查找当前 CUI 文件中的命令, 选中一项即执行其宏
    /// </summary>
    public partial class ZwUCListMenuHelpSearch : UserControl
    {
        /// <summary>
        /// All macros of all groups in one flat list; SetData refills it and Search reads it.
        /// </summary>
        private List<ZwMenuMacro> m_Macros = new List<ZwMenuMacro>();
        /// <summary>
        /// Turns a macro into the text that is compared with the search box.
        /// </summary>
        private CommandTextConverter m_TextConverter = new CommandTextConverter();

        public ZwUCListMenuHelpSearch()
        {
            InitializeComponent();
        }

        //显示时向功能区请求当前工作空间的命令组 (RIBBON_CMD_UPDATE -> SetData)
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.RIBBON_CMD_UPDATE, this, null);
        }

        public void SetData(ZwMenuGroup pGroup)
        {
            m_Macros.Clear();
            if (pGroup != null)
            {
                foreach (ZwMacroGroup macroGroup in pGroup.MacroGroup)
                {
                    m_Macros.AddRange(macroGroup.Macros);
                }
            }
            // Reapplies whatever is already typed, so the shown hits match the newly received
            // data.
            Search(TxtSearch.Text);
        }

        private void Search(string sText)
        {
            LstResult.Items.Clear();
            // An empty box shows no results at all rather than every command.
            if (string.IsNullOrEmpty(sText))
            {
                return;
            }
            foreach (ZwMenuMacro macro in m_Macros)
            {
                string sName = m_TextConverter.Convert(macro, typeof(string), null, null) as string;
                // Case-insensitive substring match, so "li" finds both "Line" and "Polyline";
                // macros with no text are skipped.
                if (!string.IsNullOrEmpty(sName) && sName.IndexOf(sText, StringComparison.CurrentCultureIgnoreCase) >= 0)
                {
                    LstResult.Items.Add(macro);
                }
            }
        }

        private void RunSelected()
        {
            ZwMenuMacro macro = LstResult.SelectedItem as ZwMenuMacro;
            // An item without a command text does nothing when run.
            if (macro == null || string.IsNullOrEmpty(macro.Macro.Command))
            {
                return;
            }
            ZwWpfHelp.m_MsgCenter.SendMessage(this, null, MsgType.AC_PC_QUICK_CMD, macro.Macro.Command, null);
        }

        private void TxtSearch_TextChanged(object sender, TextChangedEventArgs e)
        {
            Search(TxtSearch.Text);
        }

        private void TxtSearch_KeyDown(object sender, KeyEventArgs e)
        {
            // With no hits the Enter key is left unhandled.
            if (e.Key == Key.Enter && LstResult.Items.Count > 0)
            {
                // Selects the first hit so that RunSelected picks it up.
                LstResult.SelectedIndex = 0;
                RunSelected();
                e.Handled = true;
            }
        }

        private void LstResult_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            RunSelected();
        }

        private void LstResult_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Enter)
            {
                RunSelected();
                e.Handled = true;
            }
        }
    }
}
