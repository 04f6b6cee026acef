/*
 * Defines combinable palette set and pane style bits plus a two-value title bar side. Each flag is
 * a distinct power of two, so styles combine with OR.
 */
using System;

namespace EvnoTec.ZaldeLix.Windows
{
    [Flags]
    public enum PaletteSetStyles
    {
        /// <summary>
        /// No member uses the value 1, so the lowest palette set style bit is 2.
        /// </summary>
        NameEditable = 0x10,
        ShowAutoHideButton = 2,
        ShowCloseButton = 8,
        ShowPropertiesMenu = 4,
        ShowTabForSingle = 0x40,
        Snappable = 0x20,
        UsePaletteNameAsTitleForSingle = 0x80
    }

    public enum PaletteSetTitleBarLocation
    {
        Left = 0,
        Right = 1
    }

    [Flags]
    public enum PaneStyles
    {
        Command = 0x10,
        Normal = 8,
        NoBorders = 1,
        PopOut = 2,
        PopUp = 0x20,
        Stretch = 4
    }
}
