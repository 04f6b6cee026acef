using System.Collections.Generic;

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
