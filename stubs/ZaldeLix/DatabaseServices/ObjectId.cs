// Stand-in for the CAD host's managed API: object ids and the collections of ids and objects.
using System;
using System.Collections;
using System.Collections.Generic;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum OpenMode
    {
        ForRead = 0,
        ForWrite = 1,
    }

    // Names an object of a database by its handle; the default value is the null id.
    public partial struct ObjectId : IComparable<ObjectId>
    {
        private readonly Database m_db;
        private readonly long m_handle;

        internal ObjectId(Database db, long handle)
        {
            m_db = db;
            m_handle = handle;
        }

        public static ObjectId Null { get { return new ObjectId(); } }

        public bool IsNull { get { return m_db == null || m_handle == 0; } }

        public bool IsValid { get { return !IsNull && m_db.Contains(m_handle); } }

        public bool IsErased
        {
            get
            {
                DBObject obj = IsNull ? null : m_db.Find(m_handle);
                return obj != null && obj.IsErased;
            }
        }

        public Database Database { get { return m_db; } }

        internal long Value { get { return m_handle; } }

        // Opens the object outside a transaction; the caller closes it with DBObject.Close.
        public DBObject Open(OpenMode mode)
        {
            return Open(mode, false);
        }

        public DBObject Open(OpenMode mode, bool openErased)
        {
            DBObject obj = Database.Resolve(this, openErased);
            if (mode == OpenMode.ForWrite)
                obj.m_openedForWrite = true;
            return obj;
        }

        public int CompareTo(ObjectId other)
        {
            return m_handle.CompareTo(other.m_handle);
        }

        public static bool operator ==(ObjectId a, ObjectId b)
        {
            if (a.IsNull || b.IsNull)
                return a.IsNull && b.IsNull;
            return a.m_db == b.m_db && a.m_handle == b.m_handle;
        }

        public static bool operator !=(ObjectId a, ObjectId b) { return !(a == b); }

        public override bool Equals(object obj) { return obj is ObjectId && this == (ObjectId)obj; }

        public override int GetHashCode() { return IsNull ? 0 : m_handle.GetHashCode(); }

        public override string ToString()
        {
            return "(" + m_handle + ")";
        }
    }

    public partial struct Handle
    {
        private readonly long m_value;

        public override string ToString() { return m_value.ToString("X"); }
    }

    public partial class ObjectIdCollection : IList<ObjectId>, IList
    {
        private readonly List<ObjectId> m_ids = new List<ObjectId>();

        public ObjectIdCollection() { }

        public ObjectId this[int index]
        {
            get { return m_ids[index]; }
            set { m_ids[index] = value; }
        }

        object IList.this[int index]
        {
            get { return m_ids[index]; }
            set { m_ids[index] = (ObjectId)value; }
        }

        public int Count { get { return m_ids.Count; } }
        public bool IsReadOnly { get { return false; } }
        bool IList.IsFixedSize { get { return false; } }
        bool ICollection.IsSynchronized { get { return false; } }
        object ICollection.SyncRoot { get { return m_ids; } }

        public int Add(ObjectId value)
        {
            m_ids.Add(value);
            return m_ids.Count - 1;
        }

        void ICollection<ObjectId>.Add(ObjectId item) { Add(item); }
        int IList.Add(object value) { return Add((ObjectId)value); }
        public void Clear() { m_ids.Clear(); }
        public bool Contains(ObjectId value) { return m_ids.Contains(value); }
        bool IList.Contains(object value) { return value is ObjectId && Contains((ObjectId)value); }
        public void CopyTo(ObjectId[] array, int index) { m_ids.CopyTo(array, index); }
        void ICollection.CopyTo(Array array, int index) { ((ICollection)m_ids).CopyTo(array, index); }
        public int IndexOf(ObjectId value) { return m_ids.IndexOf(value); }
        int IList.IndexOf(object value) { return value is ObjectId ? IndexOf((ObjectId)value) : -1; }
        public void Insert(int index, ObjectId value) { m_ids.Insert(index, value); }
        void IList.Insert(int index, object value) { Insert(index, (ObjectId)value); }
        public bool Remove(ObjectId value) { return m_ids.Remove(value); }
        void IList.Remove(object value) { if (value is ObjectId) Remove((ObjectId)value); }
        public void RemoveAt(int index) { m_ids.RemoveAt(index); }
        public IEnumerator<ObjectId> GetEnumerator() { return m_ids.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return m_ids.GetEnumerator(); }
    }

    public partial class DBObjectCollection : IList<DBObject>, IList, IDisposable
    {
        private readonly List<DBObject> m_objects = new List<DBObject>();

        public DBObject this[int index]
        {
            get { return m_objects[index]; }
            set { m_objects[index] = value; }
        }

        object IList.this[int index]
        {
            get { return m_objects[index]; }
            set { m_objects[index] = (DBObject)value; }
        }

        public int Count { get { return m_objects.Count; } }
        public bool IsReadOnly { get { return false; } }
        bool IList.IsFixedSize { get { return false; } }
        bool ICollection.IsSynchronized { get { return false; } }
        object ICollection.SyncRoot { get { return m_objects; } }

        public int Add(DBObject value)
        {
            m_objects.Add(value);
            return m_objects.Count - 1;
        }

        void ICollection<DBObject>.Add(DBObject item) { Add(item); }
        int IList.Add(object value) { return Add((DBObject)value); }
        public void Clear() { m_objects.Clear(); }
        public bool Contains(DBObject value) { return m_objects.Contains(value); }
        bool IList.Contains(object value) { return Contains(value as DBObject); }
        public void CopyTo(DBObject[] array, int index) { m_objects.CopyTo(array, index); }
        void ICollection.CopyTo(Array array, int index) { ((ICollection)m_objects).CopyTo(array, index); }
        public int IndexOf(DBObject value) { return m_objects.IndexOf(value); }
        int IList.IndexOf(object value) { return IndexOf(value as DBObject); }
        public void Insert(int index, DBObject value) { m_objects.Insert(index, value); }
        void IList.Insert(int index, object value) { Insert(index, (DBObject)value); }
        public bool Remove(DBObject value) { return m_objects.Remove(value); }
        void IList.Remove(object value) { Remove(value as DBObject); }
        public void RemoveAt(int index) { m_objects.RemoveAt(index); }
        public IEnumerator<DBObject> GetEnumerator() { return m_objects.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return m_objects.GetEnumerator(); }
        public void Dispose() { }
    }
}
