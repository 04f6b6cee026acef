// Stand-in for the CAD host's managed API: the graphics system (one view per viewport and its render mode).
using System.Collections.Generic;
using EvnoTec.ZaldeLix.GraphicsSystem;

namespace EvnoTec.ZaldeLix.GraphicsSystem
{
    // Render modes, numbered from 1 in the order of the shade-mode list.
    public enum RenderMode
    {
        Optimized2D = 1,
        FlatShaded = 4,
    }

    public partial class View
    {
        private RenderMode m_mode = RenderMode.Optimized2D;

        public RenderMode Mode { get { return m_mode; } set { m_mode = value; } }
    }

    public partial class Manager
    {
        private readonly Dictionary<int, View> m_views = new Dictionary<int, View>();

        // The view of viewport number vpNum (as CVPORT numbers them); null when there is none and none is to be made.
        public View GetGsView(int vpNum, bool createIfNone)
        {
            View view;
            if (!m_views.TryGetValue(vpNum, out view) && createIfNone)
                m_views[vpNum] = view = new View();
            return view;
        }
    }
}

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public sealed partial class Document
    {
        private readonly Manager m_graphicsManager = new Manager();

        public Manager GraphicsManager { get { return m_graphicsManager; } }
    }
}
