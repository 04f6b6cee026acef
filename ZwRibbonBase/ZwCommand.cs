using System;

namespace ZwRibbonControlsLibrary
{
    /// <summary>
    /// A ribbon command: a menu macro (e.g. "^C^C_line") with its name, images and help string.
    /// Execute types the macro at the host's command line.
    /// </summary>
    public class ZwCommand : ZwRibbonBase.ICommand
    {
        private string m_sID = string.Empty;
        private string m_sName = string.Empty;
        private string m_sText = string.Empty;
        private string m_sHelp = string.Empty;
        private string m_sSmallImage = string.Empty;
        private string m_sLargeImage = string.Empty;
        private object m_pParameter;

        public void Execute()
        {
            RunMacro(m_sText);
        }

        public string GetCommandID()
        {
            return m_sID;
        }

        public void SetCommandID(string sID)
        {
            m_sID = sID;
        }

        public string GetCommandName()
        {
            return m_sName;
        }

        public void SetCommandName(string sName)
        {
            m_sName = sName;
        }

        public void SetCommandText(string sText)
        {
            m_sText = sText;
        }

        public void SetCommandParameter(object pParameter)
        {
            m_pParameter = pParameter;
        }

        public string GetCommandImage(ZwRibbonBase.EnumImageSize eSize)
        {
            return eSize == ZwRibbonBase.EnumImageSize.large ? m_sLargeImage : m_sSmallImage;
        }

        public void SetCommandImage(string sImage, ZwRibbonBase.EnumImageSize eSize)
        {
            if (eSize == ZwRibbonBase.EnumImageSize.large)
                m_sLargeImage = sImage;
            else
                m_sSmallImage = sImage;
        }

        public string GetHelpString()
        {
            return m_sHelp;
        }

        public void SetHelpString(string sHelp)
        {
            m_sHelp = sHelp;
        }

        /// <summary>
        /// Types a menu macro at the host's command line.
        /// </summary>
        internal static void RunMacro(string sMacro)
        {
            if (!string.IsNullOrEmpty(sMacro))
                EvnoTec.ZaldeLix.ApplicationServices.Application.SendCommandString(sMacro);
        }
    }

    /// <summary>
    /// A split button that keeps the button style of its CUI element (for the sysvar split buttons).
    /// </summary>
    public class ZwRibbonSplitButton : EvnoTec.Controls.ZwRibbon.RibbonSplitButton
    {
        public string ButtonStyle { get; set; }
    }
}

namespace ZwRibbonBase
{
    /// <summary>
    /// A WPF command of the ribbon and the CUI editor's menus: what it runs (CommandText, or CommandID
    /// for a message), its caption and its check state. Execute is the command's own.
    /// </summary>
    public abstract class RibbonCommand : System.Windows.Input.ICommand
    {
        public string CommandText { get; set; }
        public string CommandName { get; set; }
        public int CommandID { get; set; }
        public bool IsChecked { get; set; }

        public event EventHandler CanExecuteChanged;

        public virtual bool CanExecute(object parameter)
        {
            return true;
        }

        public abstract void Execute(object parameter);
    }
}

namespace ZwRibbonEventDispatcher
{
    /// <summary>
    /// The command of a ribbon menu item: clicking it flips IsChecked and runs CommandText at the host's
    /// command line, or, with no text, sends CommandID on the ribbon's message bus.
    /// </summary>
    public class ZwCommandRibbonMenuItem : ZwRibbonBase.RibbonCommand
    {
        public static ZwCommandRibbonMenuItem CreateCommand()
        {
            return new ZwCommandRibbonMenuItem();
        }

        public override void Execute(object parameter)
        {
            IsChecked = !IsChecked;
            if (!string.IsNullOrEmpty(CommandText))
                ZwRibbonControlsLibrary.ZwCommand.RunMacro(CommandText);
            else
                ZwRibbonBase.ZwWpfHelp.m_MsgCenter.SendMessage(this, null, (ZwRibbonBase.MsgType)CommandID, IsChecked, parameter);
        }
    }
}
