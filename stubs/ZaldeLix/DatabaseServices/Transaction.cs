// Stand-in for the CAD host's managed API: transactions over the in-memory drawing database
// (objects are opened in place; abort puts back what was opened for write and drops what was added).
using System;
using System.Collections.Generic;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial class Transaction : IDisposable
    {
        private readonly TransactionManager m_manager;
        private readonly Dictionary<DBObject, DBObject> m_snapshots = new Dictionary<DBObject, DBObject>();
        private readonly List<DBObject> m_written = new List<DBObject>();
        private readonly List<DBObject> m_created = new List<DBObject>();
        private bool m_done;

        internal Transaction(TransactionManager manager)
        {
            m_manager = manager;
        }

        public DBObject GetObject(ObjectId id, OpenMode mode)
        {
            return GetObject(id, mode, false, false);
        }

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased)
        {
            return GetObject(id, mode, openErased, false);
        }

        public virtual DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            DBObject obj = Database.Resolve(id, openErased);
            if (mode == OpenMode.ForWrite)
            {
                Entity ent = obj as Entity;
                if (ent != null && !forceOpenOnLockedLayer && ent.IsOnLockedLayer())
                    throw new Runtime.Exception(Runtime.ErrorStatus.OnLockedLayer);
                MarkWritten(obj);
            }
            return obj;
        }

        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (obj == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectPointer);
            if (!add)
            {
                m_created.Remove(obj);
                return;
            }
            if (!m_created.Contains(obj))
                m_created.Add(obj);
        }

        internal void Created(DBObject obj)
        {
            if (!m_created.Contains(obj))
                m_created.Add(obj);
        }

        internal void MarkWritten(DBObject obj)
        {
            if (!m_snapshots.ContainsKey(obj) && !m_created.Contains(obj))
                m_snapshots[obj] = obj.Snapshot();
            if (!m_written.Contains(obj))
                m_written.Add(obj);
            obj.m_openedForWrite = true;
        }

        public void Commit()
        {
            if (m_done)
                throw new InvalidOperationException("Transaction already ended");
            m_done = true;
            Transaction outer = m_manager.Pop(this);
            if (outer != null)
            {
                foreach (KeyValuePair<DBObject, DBObject> s in m_snapshots)
                    if (!outer.m_snapshots.ContainsKey(s.Key))
                        outer.m_snapshots[s.Key] = s.Value;
                foreach (DBObject o in m_created)
                    outer.Created(o);
                foreach (DBObject o in m_written)
                    if (!outer.m_written.Contains(o))
                        outer.m_written.Add(o);
                return;
            }
            foreach (DBObject o in m_written)
            {
                if (o.Database != null && !m_created.Contains(o))
                    o.Database.OnObjectModified(o);
                o.m_openedForWrite = false;
            }
            foreach (DBObject o in m_created)
                o.m_openedForWrite = false;
        }

        public void Abort()
        {
            if (m_done)
                return;
            m_done = true;
            m_manager.Pop(this);
            foreach (KeyValuePair<DBObject, DBObject> s in m_snapshots)
                s.Key.RestoreFrom(s.Value);
            foreach (DBObject o in m_written)
                o.m_openedForWrite = false;
            for (int i = m_created.Count - 1; i >= 0; i--)
                if (m_created[i].Database != null)
                    m_created[i].Database.RemoveObject(m_created[i]);
        }

        public void Dispose()
        {
            if (!m_done)
                Abort();
        }
    }

    public partial class TransactionManager
    {
        private readonly Database m_db;
        private readonly List<Transaction> m_stack = new List<Transaction>();

        internal TransactionManager(Database db)
        {
            m_db = db;
        }

        public Transaction TopTransaction
        {
            get { return m_stack.Count == 0 ? null : m_stack[m_stack.Count - 1]; }
        }

        public Transaction StartTransaction()
        {
            Transaction tr = new Transaction(this);
            m_stack.Add(tr);
            return tr;
        }

        /// <summary>
        /// Ending a transaction that is not the top one silently drops it and every transaction
        /// started after it, without ending them, where the host refuses to end a transaction that
        /// is not on top of the stack.
        /// </summary>
        internal Transaction Pop(Transaction tr)
        {
            int i = m_stack.LastIndexOf(tr);
            if (i >= 0)
                m_stack.RemoveRange(i, m_stack.Count - i);
            return TopTransaction;
        }
    }
}
