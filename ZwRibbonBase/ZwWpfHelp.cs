using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace ZwRibbonBase
{
    /// <summary>
    /// The ribbon's shared objects: its message bus, its resource centre and the maps the ribbon reads.
    /// </summary>
    public static class ZwWpfHelp
    {
        public static CWpfMessageCenter m_MsgCenter = new CWpfMessageCenter();
        public static ZwResourceCenter m_ResCenter = new ZwResourceCenter();

        /// <summary>command of the other CAD format → icon name of this program</summary>
        public static Dictionary<string, string> G_ZaldeLixCommandMap = new Dictionary<string, string>();

        /// <summary>extended tooltips, keyed by the upper-case macro id</summary>
        public static Dictionary<string, ZwExtendTooltip> m_ExtendTooltips = new Dictionary<string, ZwExtendTooltip>();

        /// <summary>the image last handed over with SHOW_TEMPIMAGE</summary>
        public static object G_TempImage;

        public static bool m_RibbonHasDoc;

        /// <summary>
        /// name of the host's classic (menu and toolbar) workspace, listed after the CUI workspaces;
        /// empty while the host names none
        /// </summary>
        public static string m_sDefaultClassicWS = string.Empty;

        /// <summary>
        /// context menu command → id of its caption in the string table (the caption itself where the
        /// table holds no such id)
        /// </summary>
        public static Dictionary<EnumContextMenu, string> G_CmdString_Map = new Dictionary<EnumContextMenu, string>()
        {
            { EnumContextMenu.NEWWORKSPACE, "ID_RBMENU_NEWWORKSPACE" },
            { EnumContextMenu.NEWROW, "ID_RBMENU_NEWROW" },
            { EnumContextMenu.NEWSUBPANEL, "ID_RBMENU_NEWSUBPANEL" },
            { EnumContextMenu.NEWGROUP, "ID_RBMENU_NEWGROUP" },
            { EnumContextMenu.DELETE, "ID_RB3404" },
            { EnumContextMenu.DELETECOMMAND, "ID_RBMENU_DELETECOMMAND" },
            { EnumContextMenu.NEWTAB, "ID_RBMENU_NEWTAB" },
            { EnumContextMenu.RENAME, "ID_RBMENU_RENAME" },
            { EnumContextMenu.COPY, "ID_RBMENU_COPY" },
            { EnumContextMenu.DUPLICATE, "ID_RBMENU_DUPLICATE" },
            { EnumContextMenu.PASTE, "ID_RBMENU_PASTE" },
            { EnumContextMenu.CUSTOMIZEWORKSPACE, "ID_RBMENU_CUSTOMIZEWORKSPACE" },
            { EnumContextMenu.SETASCURRENT, "ID_RBMENU_SETASCURRENT" },
            { EnumContextMenu.SETASDEFAULT, "ID_RBMENU_SETASDEFAULT" },
            { EnumContextMenu.QUITCUSTOMWORKSPACE, "ID_RBMENU_QUITCUSTOMWORKSPACE" },
            { EnumContextMenu.DELETEFROMWORKSPACE, "ID_RBMENU_DELETEFROMWORKSPACE" },
            { EnumContextMenu.NEWQAT, "ID_RBMENU_NEWQAT" },
            { EnumContextMenu.INSERTSEPERATOR, "ID_RBMENU_INSERTSEPERATOR" },
            { EnumContextMenu.NEWDROPDOWMENUINQAT, "ID_RBMENU_NEWDROPDOWMENUINQAT" },
            { EnumContextMenu.NEWSEPERATOR, "ID_RBMENU_NEWSEPERATOR" },
            { EnumContextMenu.NEWDROPDOWNMENU, "ID_RBMENU_NEWDROPDOWNMENU" },
            { EnumContextMenu.FIND, "ID_RBMENU_FIND" },
            { EnumContextMenu.MenuImportCustomFile, "ID_RBMENU_IMPORTCUSTOMFILE" },
            { EnumContextMenu.MenuTest, "ID_RBMENU_TEST" },
            { EnumContextMenu.Cmd_CopyNode, "ID_RBMENU_CMD_COPYNODE" },
            { EnumContextMenu.Cmd_DelCommand, "ID_RBMENU_CMD_DELCOMMAND" },
            { EnumContextMenu.Cmd_ModifyMacro, "ID_RBMENU_CMD_MODIFYMACRO" },
            { EnumContextMenu.Cmd_RemoveFromList, "ID_RBMENU_CMD_REMOVEFROMLIST" },
            { EnumContextMenu.DELIMAGE_NAME, "ID_RBMENU_DELIMAGE_NAME" },
        };

        /// <summary>the names of the images the resource centre ships, in name order</summary>
        public static IEnumerable<string> G_ImageNames
        {
            get { return ZwResourceCenter.GetImageNames(); }
        }

        /// <summary>
        /// The nearest element of type T above child (child itself not included); null when there is none.
        /// </summary>
        public static T FindVisualParent<T>(DependencyObject child) where T : DependencyObject
        {
            DependencyObject parent = GetParent(child);
            while (parent != null && !(parent is T))
                parent = GetParent(parent);
            return parent as T;
        }

        private static DependencyObject GetParent(DependencyObject obj)
        {
            if (obj == null)
                return null;
            if (obj is Visual || obj is System.Windows.Media.Media3D.Visual3D)
            {
                DependencyObject parent = VisualTreeHelper.GetParent(obj);
                if (parent != null)
                    return parent;
            }
            return LogicalTreeHelper.GetParent(obj);
        }

        /// <summary>
        /// The button style a CUI ButtonStyle attribute names (any case); LargeWithText for any other text.
        /// </summary>
        public static EnumCmdButtonStyle String2ButtonStyle(string sStyle)
        {
            foreach (EnumCmdButtonStyle eStyle in Enum.GetValues(typeof(EnumCmdButtonStyle)))
            {
                if (string.Compare(sStyle, eStyle.ToString(), true) == 0)
                    return eStyle;
            }
            return EnumCmdButtonStyle.LargeWithText;
        }
    }

    /// <summary>
    /// Extended tooltip of a command: the resource id of its text and the name of its image.
    /// </summary>
    public class ZwExtendTooltip
    {
        public string sText;
        public string sImageSource;
    }
}
