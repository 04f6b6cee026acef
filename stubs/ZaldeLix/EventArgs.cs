// Stand-in for the CAD host's managed API: the event data that 009's delegates name.
using System;

namespace EvnoTec.ZaldeLix.Windows
{
    public class PaletteActivatedEventArgs : EventArgs { }

    public class PaletteAddContextMenuEventArgs : EventArgs { }

    public class PalettePersistEventArgs : EventArgs { }

    public class PaletteSetHelpEventArgs : EventArgs { }

    public class PaletteSetMoveEventArgs : EventArgs { }

    public class PaletteShowDockBarEventArgs : EventArgs { }

    public class PaletteSetSizeEventArgs : EventArgs { }

    public class PaletteSetStateEventArgs : EventArgs { }

    public class StatusBarMouseDownEventArgs : EventArgs { }
}

namespace EvnoTec.ZaldeLix.Publishing
{
    public class PublishUIEventArgs : EventArgs { }
}
