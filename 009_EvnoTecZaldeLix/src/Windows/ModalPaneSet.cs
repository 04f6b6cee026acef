/*
 * Defines sequential identifiers for default panes and bit flags for the sides a window may dock
 * to.
 */
using System;

namespace EvnoTec.ZaldeLix.Windows
{
    public enum DefaultPane
    {
        ModeMacro = 0,
        CursorCoordinates = 1,
        Snap = 2,
        Grid = 3,
        Ortho = 4,
        Polar = 5,
        ObjectTrack = 6,
        LineWeight = 7,
        PaperModel = 8,
        Paper = 9,
        Model = 10,
        ObjectSnap = 11,
        Float = 12,
        Table = 13,
        Spacer = 14,
        ViewportMaximizePrevious = 15,
        ViewportMaximize = 16,
        ViewportMaximizeNext = 17,
        DynamicInput = 18,
        DynamicUcs = 19,
        LayoutModelIcons = 20,
        ModelIcon = 21,
        LayoutIcon = 22,
        LayoutMoreIcon = 23,
        /// <summary>
        /// All is 24, one past the last specific pane, so it also equals the count of specific
        /// panes, 0 through 23.
        /// </summary>
        All = 24
    }

    [Flags]
    public enum DockSides
    {
        /// <summary>
        /// Docking sides use bits 0x1000 to 0x8000, so None, being zero, is the lack of any side.
        /// </summary>
        None = 0,
        Left = 0x1000,
        Top = 0x2000,
        Right = 0x4000,
        Bottom = 0x8000
    }
}
