// Stand-in for the CAD host's managed API: drag jigs. The stand-in has no screen: a drag asks for the
// final cursor position on standard input, lets the jig sample it once and update or draw once.
using System;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.GraphicsInterface;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public enum SamplerStatus
    {
        OK = 0,
        NoChange = 1,
        Cancel = 2,
    }

    [Flags]
    public enum UserInputControls
    {
        NullResponseAccepted = 2,
    }

    public abstract partial class JigPromptOptions
    {
        protected JigPromptOptions() { }

        protected JigPromptOptions(string message)
        {
            Message = message;
        }

        public string Message { get; set; }
        public UserInputControls UserInputControls { get; set; }
    }

    public partial class JigPromptPointOptions : JigPromptOptions
    {
        public JigPromptPointOptions(string message) : base(message) { }

        public Point3d BasePoint { get; set; }
        public bool UseBasePoint { get; set; }
    }

    public sealed partial class JigPrompts
    {
        private readonly Editor m_editor;

        internal JigPrompts(Editor editor)
        {
            m_editor = editor;
        }

        internal PromptStatus LastStatus { get; private set; }

        // The point typed in the current UCS, returned in world coordinates.
        public PromptPointResult AcquirePoint(JigPromptPointOptions options)
        {
            PromptPointOptions ppo = new PromptPointOptions(options.Message ?? "");
            ppo.AllowNone = (options.UserInputControls & UserInputControls.NullResponseAccepted) != 0;
            ppo.UseBasePoint = options.UseBasePoint;
            ppo.BasePoint = options.BasePoint;
            PromptPointResult r = m_editor.GetPoint(ppo);
            LastStatus = r.Status;
            if (r.Status != PromptStatus.OK)
                return r;
            return new PromptPointResult(PromptStatus.OK, "", r.Value.TransformBy(m_editor.CurrentUserCoordinateSystem));
        }
    }

    public abstract partial class Jig
    {
        protected internal abstract SamplerStatus Sampler(JigPrompts prompts);
        internal abstract void Show();
    }

    public abstract partial class DrawJig : Jig
    {
        protected internal abstract bool WorldDraw(WorldDraw draw);

        internal override void Show()
        {
            WorldDraw(new WorldDraw());
        }
    }

    public abstract partial class EntityJig : Jig
    {
        private readonly Entity m_entity;

        protected EntityJig(Entity entity)
        {
            m_entity = entity;
        }

        public Entity Entity { get { return m_entity; } }

        protected internal abstract bool Update();

        internal override void Show()
        {
            Update();
        }
    }

    public sealed partial class Editor
    {
        public PromptResult Drag(Jig jig)
        {
            JigPrompts prompts = new JigPrompts(this);
            SamplerStatus status = jig.Sampler(prompts);
            if (prompts.LastStatus != PromptStatus.OK && prompts.LastStatus != 0)
                return new PromptResult(prompts.LastStatus, "");
            if (status == SamplerStatus.Cancel)
                return new PromptResult(PromptStatus.Cancel, "");
            jig.Show();
            return new PromptResult(PromptStatus.OK, "");
        }
    }
}

namespace EvnoTec.ZaldeLix.GraphicsInterface
{
    public partial class Drawable : Runtime.RXObject { }

    // Where a jig draws its preview; the stand-in has no screen, so nothing is drawn.
    public partial class WorldDraw
    {
        private readonly WorldGeometry m_geometry = new WorldGeometry();

        public WorldGeometry Geometry { get { return m_geometry; } }
    }

    public partial class WorldGeometry
    {
        public bool Polygon(Point3dCollection points)
        {
            return true;
        }
    }
}
