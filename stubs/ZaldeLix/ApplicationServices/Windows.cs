// Stand-in for the CAD host's managed API: modal windows shown over the host and its automation object.
using System;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public sealed partial class Application
    {
        private static readonly ZcadApplication s_automation = new ZcadApplication();

        public static System.Windows.Forms.DialogResult ShowModalDialog(System.Windows.Forms.Form formToShow)
        {
            return formToShow.ShowDialog();
        }

        public static bool? ShowModalWindow(System.Windows.Window window)
        {
            return window.ShowDialog();
        }

        // The host's automation object (late-bound by its callers).
        public static object ZcadApplication
        {
            get { return s_automation; }
        }
    }

    // The host's automation object: the view it shows.
    public partial class ZcadApplication
    {
        // Centre and height of the view of the active drawing.
        public void ZoomWindow(object lowerLeft, object upperRight)
        {
            double[] a = (double[])lowerLeft, b = (double[])upperRight;
            Document doc = Application.DocumentManager.MdiActiveDocument;
            if (doc == null)
                return;
            Database db = doc.Database;
            ViewportTableRecord vp = db.Find(doc.Editor.CurrentViewportObjectId.Value) as ViewportTableRecord;
            if (vp == null)
                return;
            vp.CenterPoint = new Point2d((a[0] + b[0]) / 2, (a[1] + b[1]) / 2);
            vp.Width = Math.Abs(b[0] - a[0]);
            vp.Height = Math.Abs(b[1] - a[1]);
        }
    }
}

namespace EvnoTec.ZaldeLix.Windows
{
    // The host's file-open dialog (shown with the WinForms dialog).
    public partial class OpenFileDialog
    {
        [Flags]
        public enum OpenFileDialogFlags
        {
            AllowMultiple = 4096,
        }

        private readonly string m_title, m_defaultName, m_extension, m_dialogName;
        private readonly OpenFileDialogFlags m_flags;
        private string[] m_files = new string[0];

        public OpenFileDialog(string title, string defaultName, string extension, string dialogName, OpenFileDialogFlags flags)
        {
            m_title = title;
            m_defaultName = defaultName;
            m_extension = extension;
            m_dialogName = dialogName;
            m_flags = flags;
        }

        public System.Windows.Forms.DialogResult ShowDialog()
        {
            using (System.Windows.Forms.OpenFileDialog dlg = new System.Windows.Forms.OpenFileDialog())
            {
                dlg.Title = m_title;
                dlg.FileName = m_defaultName ?? "";
                dlg.Multiselect = (m_flags & OpenFileDialogFlags.AllowMultiple) != 0;
                string[] exts = (m_extension ?? "").Split(';');
                dlg.Filter = string.Join("|", Array.ConvertAll(exts, e => e + " files (*." + e + ")|*." + e)) + "|All files (*.*)|*.*";
                System.Windows.Forms.DialogResult r = dlg.ShowDialog();
                m_files = r == System.Windows.Forms.DialogResult.OK ? dlg.FileNames : new string[0];
                return r;
            }
        }

        public string[] GetFilenames()
        {
            return (string[])m_files.Clone();
        }
    }
}
