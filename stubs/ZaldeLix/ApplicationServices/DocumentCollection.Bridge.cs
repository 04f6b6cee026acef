// Stand-in for the CAD host's document manager as its managed bridge sees it: drawings opened by file
// name, the first opened one's position, and files dropped on the main window, opened in turn.
using System.Collections.Generic;
using System.IO;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public sealed partial class DocumentCollection
    {
        private readonly Queue<string> m_dropped = new Queue<string>();

        // Index of the first document read from a file; -1 when every document is a new drawing.
        public int FirstOpenedDocumentPosition
        {
            get { return m_docs.FindIndex(d => d.Database.OriginalFileName != null); }
        }

        // Opens the drawing file as a new active document; false, opening nothing, when there is no such file.
        public bool TryOpen(string fileName)
        {
            if (string.IsNullOrEmpty(fileName) || !File.Exists(fileName))
                return false;
            Open(fileName);
            return true;
        }

        public void EnqueueDroppedFile(string fileName)
        {
            m_dropped.Enqueue(fileName);
        }

        // Opens the dropped files in the order they came.
        public void OpenDroppedFiles()
        {
            while (m_dropped.Count > 0)
                TryOpen(m_dropped.Dequeue());
        }
    }
}
