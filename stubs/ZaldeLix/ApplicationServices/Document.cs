// Stand-in for the CAD host's managed API: documents, the document collection, locks and their events.
using System;
using System.Collections;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public partial class CommandEventArgs : EventArgs
    {
        private readonly string m_name;

        public CommandEventArgs(string globalCommandName)
        {
            m_name = globalCommandName;
        }

        public string GlobalCommandName { get { return m_name; } }
    }

    public delegate void CommandEventHandler(object sender, CommandEventArgs e);

    public partial class LispWillStartEventArgs : EventArgs { }

    public delegate void LispWillStartEventHandler(object sender, LispWillStartEventArgs e);

    public partial class DocumentCollectionEventArgs : EventArgs
    {
        private readonly Document m_doc;

        public DocumentCollectionEventArgs(Document doc)
        {
            m_doc = doc;
        }

        public Document Document { get { return m_doc; } }
    }

    public delegate void DocumentCollectionEventHandler(object sender, DocumentCollectionEventArgs e);

    public sealed partial class DocumentLock : IDisposable
    {
        private readonly Document m_doc;
        private bool m_disposed;

        internal DocumentLock(Document doc)
        {
            m_doc = doc;
            m_doc.m_locks++;
        }

        public void Dispose()
        {
            if (m_disposed)
                return;
            m_disposed = true;
            m_doc.m_locks--;
        }
    }

    public sealed partial class Document
    {
        private readonly Database m_db;
        private readonly Editor m_editor;
        private string m_name;
        internal int m_locks;

        internal Document(Database db, string name)
        {
            m_db = db;
            m_name = name;
            if (db.Filename == null)
                db.Filename = name;
            m_editor = new Editor(this);
        }

        public Database Database { get { return m_db; } }
        public Editor Editor { get { return m_editor; } }
        public TransactionManager TransactionManager { get { return m_db.TransactionManager; } }

        public string Name
        {
            get { return m_name; }
            internal set { m_name = value; }
        }

        public Database TryGetDatabase()
        {
            return m_db;
        }

        public DocumentLock LockDocument()
        {
            return new DocumentLock(this);
        }

        public event EventHandler ImpliedSelectionChanged;
        public event CommandEventHandler CommandWillStart;
        public event CommandEventHandler CommandEnded;
        public event CommandEventHandler CommandCancelled;
        public event CommandEventHandler CommandFailed;
        public event LispWillStartEventHandler LispWillStart;
        public event EventHandler LispEnded;
        public event EventHandler LispCancelled;

        internal void OnImpliedSelectionChanged()
        {
            EventHandler h = ImpliedSelectionChanged;
            if (h != null)
                h(this, EventArgs.Empty);
        }

        // Called by the command line around each command it runs.
        internal void OnCommandWillStart(string name) { Raise(CommandWillStart, name); }
        internal void OnCommandEnded(string name) { Raise(CommandEnded, name); }
        internal void OnCommandFailed(string name) { Raise(CommandFailed, name); }

        private void Raise(CommandEventHandler h, string name)
        {
            if (h != null)
                h(this, new CommandEventArgs(name.ToUpperInvariant()));
        }
    }

    public sealed partial class DocumentCollection : IEnumerable
    {
        private readonly List<Document> m_docs = new List<Document>();
        private Document m_active;
        private int m_untitled;

        internal DocumentCollection()
        {
            Add();
        }

        public event DocumentCollectionEventHandler DocumentCreated;
        public event DocumentCollectionEventHandler DocumentActivated;
        public event DocumentCollectionEventHandler DocumentToBeDestroyed;
        public event DocumentCollectionEventHandler DocumentDestroyed;

        public int Count { get { return m_docs.Count; } }

        public Document MdiActiveDocument
        {
            get { return m_active; }
            set
            {
                if (value == m_active)
                    return;
                if (value != null && !m_docs.Contains(value))
                    throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
                m_active = value;
                if (value != null)
                    Raise(DocumentActivated, value);
            }
        }

        // A new drawing, made active.
        public Document Add()
        {
            return Add(new Database(true, false), "Drawing" + (++m_untitled) + ".dwg");
        }

        // Opens a drawing file as a new active document.
        public Document Open(string fileName)
        {
            Database db = new Database(false, false);
            db.ReadDwgFile(fileName, System.IO.FileShare.ReadWrite, false, "");
            return Add(db, db.Filename);
        }

        private Document Add(Database db, string name)
        {
            Document doc = new Document(db, name);
            m_docs.Add(doc);
            Raise(DocumentCreated, doc);
            MdiActiveDocument = doc;
            return doc;
        }

        public void Close(Document doc)
        {
            if (!m_docs.Contains(doc))
                return;
            Raise(DocumentToBeDestroyed, doc);
            m_docs.Remove(doc);
            if (m_active == doc)
                MdiActiveDocument = m_docs.Count == 0 ? null : m_docs[m_docs.Count - 1];
            Raise(DocumentDestroyed, doc);
        }

        private void Raise(DocumentCollectionEventHandler h, Document doc)
        {
            if (h != null)
                h(this, new DocumentCollectionEventArgs(doc));
        }

        public IEnumerator GetEnumerator()
        {
            return m_docs.ToArray().GetEnumerator();
        }
    }
}
