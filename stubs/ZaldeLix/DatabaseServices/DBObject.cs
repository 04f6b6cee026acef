// Stand-in for the CAD host's managed API: the base of every object a drawing database holds.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial class DBObject : GraphicsInterface.Drawable, IDisposable
    {
        internal ObjectId m_id;
        internal ObjectId m_ownerId;
        internal bool m_erased;
        internal bool m_openedForWrite;
        internal TypedValue[] m_xdata = new TypedValue[0];

        public ObjectId ObjectId { get { return m_id; } }
        public ObjectId Id { get { return m_id; } }
        public ObjectId OwnerId { get { return m_ownerId; } }
        public Database Database { get { return m_id.Database; } }
        public bool IsErased { get { return m_erased; } }

        // True while the object is open for write (what was changed is reported on commit/close).
        public bool IsModified { get { return m_openedForWrite; } }

        public Runtime.RXClass GetRXClass()
        {
            return Runtime.RXClass.GetClass(GetType());
        }

        public void UpgradeOpen()
        {
            Database db = Database;
            Transaction tr = db == null ? null : db.TransactionManager.TopTransaction;
            if (tr != null)
                tr.MarkWritten(this);
            m_openedForWrite = true;
        }

        public void Erase()
        {
            Erase(true);
        }

        public void Erase(bool erasing)
        {
            if (m_erased == erasing)
                return;
            Database db = Database;
            if (db == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
            Transaction tr = db.TransactionManager.TopTransaction;
            if (tr != null)
                tr.MarkWritten(this);
            m_erased = erasing;
            db.OnObjectErased(this, erasing);
        }

        // Ends an Open(): an object opened for write reports its change.
        public void Close()
        {
            if (m_openedForWrite && Database != null && Database.TransactionManager.TopTransaction == null)
            {
                Database.OnObjectModified(this);
                m_openedForWrite = false;
            }
        }

        /// <summary>
        /// Dispose does nothing in this stub. Nothing is released, and the object stays in its
        /// database and can still be read and changed afterwards.
        /// </summary>
        public virtual void Dispose()
        {
        }

        // A copy that belongs to no database yet.
        public virtual object Clone()
        {
            DBObject copy = Snapshot();
            copy.m_id = ObjectId.Null;
            copy.m_ownerId = ObjectId.Null;
            copy.m_erased = false;
            copy.m_openedForWrite = false;
            copy.m_extensionDictionary = ObjectId.Null;
            return copy;
        }

        // Extended data: setting it replaces the data of each application the buffer names.
        public ResultBuffer XData
        {
            get { return m_xdata.Length == 0 ? null : new ResultBuffer(m_xdata); }
            set
            {
                if (value == null)
                    return;
                List<TypedValue> current = new List<TypedValue>(m_xdata);
                foreach (KeyValuePair<string, List<TypedValue>> app in ResultBuffer.SplitXData(value.AsArray()))
                {
                    RemoveApp(current, app.Key);
                    if (app.Value.Count > 1)
                        current.AddRange(app.Value);
                }
                m_xdata = current.ToArray();
            }
        }

        private static void RemoveApp(List<TypedValue> values, string app)
        {
            List<TypedValue> kept = new List<TypedValue>();
            foreach (KeyValuePair<string, List<TypedValue>> a in ResultBuffer.SplitXData(values.ToArray()))
                if (!string.Equals(a.Key, app, StringComparison.OrdinalIgnoreCase))
                    kept.AddRange(a.Value);
            values.Clear();
            values.AddRange(kept);
        }

        // A copy of every field (lists and arrays copied too), used for undo on abort and for Clone.
        internal DBObject Snapshot()
        {
            DBObject copy = (DBObject)MemberwiseClone();
            foreach (FieldInfo f in AllFields(GetType()))
                f.SetValue(copy, CopyValue(f.GetValue(this)));
            return copy;
        }

        internal void RestoreFrom(DBObject snapshot)
        {
            foreach (FieldInfo f in AllFields(GetType()))
                f.SetValue(this, CopyValue(f.GetValue(snapshot)));
        }

        internal static IEnumerable<FieldInfo> AllFields(Type type)
        {
            for (Type t = type; t != null && t != typeof(object); t = t.BaseType)
                foreach (FieldInfo f in t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                    if (!typeof(Delegate).IsAssignableFrom(f.FieldType))
                        yield return f;
        }

        private static object CopyValue(object value)
        {
            if (value is Array)
                return ((Array)value).Clone();
            if (value is IList && value.GetType().IsGenericType)
                return Activator.CreateInstance(value.GetType(), value);
            return value;
        }
    }

    public partial class ObjectEventArgs : EventArgs
    {
        private readonly DBObject m_obj;

        public ObjectEventArgs(DBObject obj)
        {
            m_obj = obj;
        }

        public DBObject DBObject { get { return m_obj; } }
    }

    public partial class ObjectErasedEventArgs : ObjectEventArgs
    {
        private readonly bool m_erased;

        public ObjectErasedEventArgs(DBObject obj, bool erased)
            : base(obj)
        {
            m_erased = erased;
        }
    }

    public delegate void ObjectEventHandler(object sender, ObjectEventArgs e);

    public delegate void ObjectErasedEventHandler(object sender, ObjectErasedEventArgs e);
}

namespace EvnoTec.ZaldeLix.Runtime
{
    public partial class RXObject
    {
    }
}
