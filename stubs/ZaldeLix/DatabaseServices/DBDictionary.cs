// Stand-in for the CAD host's managed API: named-object dictionaries, layouts and plot settings.
using System;
using System.Collections;
using System.Collections.Generic;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial struct DBDictionaryEntry
    {
        private readonly string m_key;
        private readonly ObjectId m_value;

        public DBDictionaryEntry(string key, ObjectId value)
        {
            m_key = key;
            m_value = value;
        }

        public string Key { get { return m_key; } }
        public ObjectId Value { get { return m_value; } }

        public static explicit operator DictionaryEntry(DBDictionaryEntry e)
        {
            return new DictionaryEntry(e.m_key, e.m_value);
        }
    }

    // Entries are kept sorted by key, keys compare without case.
    public partial class DBDictionary : DBObject, IEnumerable<DBDictionaryEntry>
    {
        internal List<DBDictionaryEntry> m_entries = new List<DBDictionaryEntry>();

        public int Count
        {
            get { return Live().Count; }
        }

        public bool Contains(string key)
        {
            return IndexOf(key) >= 0;
        }

        public bool Contains(ObjectId id)
        {
            foreach (DBDictionaryEntry e in Live())
                if (e.Value == id)
                    return true;
            return false;
        }

        public ObjectId GetAt(string key)
        {
            int i = IndexOf(key);
            if (i < 0)
                throw new Runtime.Exception(Runtime.ErrorStatus.KeyNotFound, key);
            return m_entries[i].Value;
        }

        // Adds the object under the key (replacing what the key held); a new object becomes resident.
        public ObjectId SetAt(string key, DBObject value)
        {
            if (value == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectPointer);
            Database db = Database;
            if (db == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
            key = AnonymousKey(key);
            ObjectId id = value.ObjectId.IsNull ? db.AddObject(value, m_id) : value.ObjectId;
            int i = IndexOf(key);
            if (i >= 0)
                m_entries.RemoveAt(i);
            int at = 0;
            while (at < m_entries.Count && string.Compare(m_entries[at].Key, key, StringComparison.OrdinalIgnoreCase) < 0)
                at++;
            m_entries.Insert(at, new DBDictionaryEntry(key, id));
            return id;
        }

        public string NameAt(ObjectId id)
        {
            foreach (DBDictionaryEntry e in Live())
                if (e.Value == id)
                    return e.Key;
            throw new Runtime.Exception(Runtime.ErrorStatus.KeyNotFound);
        }

        private int IndexOf(string key)
        {
            for (int i = 0; i < m_entries.Count; i++)
                if (string.Equals(m_entries[i].Key, key, StringComparison.OrdinalIgnoreCase) && !m_entries[i].Value.IsErased && m_entries[i].Value.IsValid)
                    return i;
            return -1;
        }

        private List<DBDictionaryEntry> Live()
        {
            return m_entries.FindAll(e => e.Value.IsValid && !e.Value.IsErased);
        }

        public IEnumerator<DBDictionaryEntry> GetEnumerator() { return Live().GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public partial class PlotSettings : DBObject
    {
        private string m_plotConfigurationName = "None";
        private string m_plotSettingsName = "";

        public PlotSettings() { }

        public string PlotConfigurationName
        {
            get { return m_plotConfigurationName; }
            // This stub lets the device name be set directly and stores null as an empty string.
            // In the host API this property is read-only, and the device is chosen through the
            // plot settings validator.
            set { m_plotConfigurationName = value ?? ""; }
        }

        public string PlotSettingsName
        {
            get { return m_plotSettingsName; }
            set { m_plotSettingsName = value ?? ""; }
        }
    }

    public partial class Layout : PlotSettings
    {
        private string m_layoutName = "";
        private int m_tabOrder;
        private ObjectId m_btrId;

        public string LayoutName
        {
            get { return m_layoutName; }
            set { m_layoutName = value ?? ""; }
        }

        public int TabOrder
        {
            get { return m_tabOrder; }
            set { m_tabOrder = value; }
        }

        public ObjectId BlockTableRecordId
        {
            get { return m_btrId; }
            set { m_btrId = value; }
        }
    }
}
