// Stand-in for the CAD host's managed API: the host services (working database, file search).
using System;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum FindFileHint
    {
        Default = 0,
        FontFile = 1,
        CompiledShapeFile = 2,
        EmbeddedImageFile = 4,
        XRefDrawing = 5,
    }

    public partial class HostApplicationServices
    {
        private static HostApplicationServices s_current = new HostApplicationServices();
        private static Database s_workingDatabase;

        public static HostApplicationServices Current
        {
            get { return s_current; }
        }

        // The active document's database unless one was set.
        public static Database WorkingDatabase
        {
            get
            {
                if (s_workingDatabase != null)
                    return s_workingDatabase;
                ApplicationServices.Document doc = ApplicationServices.Application.DocumentManager.MdiActiveDocument;
                return doc == null ? null : doc.Database;
            }
            set { s_workingDatabase = value; }
        }
    }
}
