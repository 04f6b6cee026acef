/*
 * Declares handler signatures for palette set events and a status bar mouse-down event, each
 * taking the sender and an argument object. The destroy and title bar location change handlers
 * take plain EventArgs, so they carry no extra data. StateEventIndex names the palette set state
 * changes that a state event reports.
 */
using System;

namespace EvnoTec.ZaldeLix.Windows
{
    public delegate void PaletteActivatedEventHandler(object sender, PaletteActivatedEventArgs e);

    public delegate void PaletteAddContextMenuEventHandler(object sender, PaletteAddContextMenuEventArgs e);

    public delegate void PalettePersistEventHandler(object sender, PalettePersistEventArgs e);

    public delegate void PaletteSetDestroyEventHandler(object sender, EventArgs e);

    public delegate void PaletteSetHelpEventHandler(object sender, PaletteSetHelpEventArgs e);

    public delegate void PaletteSetMoveEventHandler(object sender, PaletteSetMoveEventArgs e);

    public delegate void PaletteSetShowDockBarEventHandler(object sender, PaletteShowDockBarEventArgs e);

    public delegate void PaletteSetSizeEventHandler(object sender, PaletteSetSizeEventArgs e);

    public delegate void PaletteSetStateEventHandler(object sender, PaletteSetStateEventArgs e);

    /// <summary>
    /// Members are consecutive indices 0 through 4 with Hide as 0, so a value identifies one state
    /// by equality.
    /// </summary>
    [Flags]
    public enum StateEventIndex
    {
        Docking = 2,
        Floating = 3,
        Hide = 0,
        Show = 1,
        ThemeChange = 4
    }

    public delegate void PaletteSetTitleBarLocationChangeEventHandler(object sender, EventArgs e);

    public delegate void StatusBarMouseDownEventHandler(object sender, StatusBarMouseDownEventArgs e);
}
