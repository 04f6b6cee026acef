// Stand-in for the CAD host's managed API: the application (documents, system variables, modal windows, events).
using System;
using System.Collections.Generic;
using System.Globalization;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public partial class SystemVariableChangedEventArgs : EventArgs
    {
        private readonly string m_name;
        private readonly bool m_changed;

        public SystemVariableChangedEventArgs(string name, bool changed)
        {
            m_name = name;
            m_changed = changed;
        }

        public string Name { get { return m_name; } }
        public bool Changed { get { return m_changed; } }
    }

    public delegate void SystemVariableChangedEventHandler(object sender, SystemVariableChangedEventArgs e);

    public sealed partial class Application
    {
        private static DocumentCollection s_documents;
        private static readonly Dictionary<string, object> s_vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "FIELDEVAL", (short)31 }, { "ATTMODE", (short)1 }, { "UCSICON", (short)3 }, { "LWDEFAULT", 25 },
            { "LWUNITS", (short)1 }, { "FACETRES", 0.5 }, { "CVPORT", (short)2 }, { "DOCUMENTSTATUS", 0 },
            { "ZWAPPPLUSHIDE", (short)0 }, { "ZWRIBBONTABHIDE", (short)0 }, { "FILEDIA", (short)1 }, { "CMDECHO", (short)1 },
        };

        public static event SystemVariableChangedEventHandler SystemVariableChanged;
        public static event EventHandler Idle;

        public static DocumentCollection DocumentManager
        {
            get
            {
                if (s_documents == null)
                    s_documents = new DocumentCollection();
                return s_documents;
            }
        }

        // Raises Idle, as the host does when it has nothing to do.
        public static void RaiseIdle()
        {
            EventHandler h = Idle;
            if (h != null)
                h(null, EventArgs.Empty);
        }

        internal static void OnSystemVariableChanged(Database db, string name)
        {
            if (db != HostApplicationServices.WorkingDatabase)
                return;
            SystemVariableChangedEventHandler h = SystemVariableChanged;
            if (h != null)
                h(null, new SystemVariableChangedEventArgs(name.ToUpperInvariant(), true));
        }

        // Header variables come from the working database, the rest are the application's.
        public static object GetSystemVariable(string name)
        {
            Database db = HostApplicationServices.WorkingDatabase;
            Document doc = DocumentManager.MdiActiveDocument;
            switch (name.ToUpperInvariant())
            {
                case "DWGNAME":
                    return doc == null ? "" : System.IO.Path.GetFileName(doc.Name);
                case "DWGPREFIX":
                    {
                        string dir = doc == null ? "" : System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(doc.Name));
                        return dir.EndsWith("\\") || dir.EndsWith("/") ? dir : dir + "\\";
                    }
                case "CLAYER": return RecordName(db.Clayer);
                case "CELTYPE": return RecordName(db.Celtype);
                case "TEXTSTYLE": return RecordName(db.Textstyle);
                case "DIMSTYLE": return RecordName(db.Dimstyle);
                case "CECOLOR": return db.Cecolor.ToString();
                case "CELWEIGHT": return (short)db.Celweight;
                case "CELTSCALE": return db.Celtscale;
                case "TEXTSIZE": return db.Textsize;
                case "TILEMODE": return (short)(db.TileMode ? 1 : 0);
                case "INSBASE": return db.Insbase;
                case "UCSORG": return db.Ucsorg;
                case "UCSXDIR": return db.Ucsxdir;
                case "UCSYDIR": return db.Ucsydir;
                case "UCSNAME": return RecordName(db.UcsName);
                case "WORLDUCS": return (short)(db.Ucsorg.IsEqualTo(Point3d.Origin) && db.Ucsxdir == Vector3d.XAxis && db.Ucsydir == Vector3d.YAxis ? 1 : 0);
                case "MEASUREMENT": return (short)db.Measurement;
                case "LWDISPLAY": return (short)(db.LineWeightDisplay ? 1 : 0);
                case "CTABLESTYLE": return DictionaryName(db, db.TableStyleDictionaryId, db.Tablestyle);
                case "CMLEADERSTYLE": return DictionaryName(db, db.MLeaderStyleDictionaryId, db.MLeaderstyle);
            }
            object v;
            if (s_vars.TryGetValue(name, out v))
                return v;
            throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Unknown system variable " + name);
        }

        public static void SetSystemVariable(string name, object value)
        {
            Database db = HostApplicationServices.WorkingDatabase;
            switch (name.ToUpperInvariant())
            {
                case "CLAYER": db.Clayer = Record(db, db.LayerTableId, value); return;
                case "CELTYPE": db.Celtype = Record(db, db.LinetypeTableId, value); return;
                case "TEXTSTYLE": db.Textstyle = Record(db, db.TextStyleTableId, value); return;
                case "DIMSTYLE": db.Dimstyle = Record(db, db.DimStyleTableId, value); return;
                case "CELWEIGHT": db.Celweight = (LineWeight)Convert.ToInt32(value, CultureInfo.InvariantCulture); return;
                case "CELTSCALE": db.Celtscale = Convert.ToDouble(value, CultureInfo.InvariantCulture); return;
                case "TEXTSIZE": db.Textsize = Convert.ToDouble(value, CultureInfo.InvariantCulture); return;
                case "TILEMODE": db.TileMode = Convert.ToInt32(value, CultureInfo.InvariantCulture) != 0; return;
                case "INSBASE": db.Insbase = (Point3d)value; return;
                case "MEASUREMENT": db.Measurement = (MeasurementValue)Convert.ToInt32(value, CultureInfo.InvariantCulture); return;
                case "LWDISPLAY": db.LineWeightDisplay = Convert.ToInt32(value, CultureInfo.InvariantCulture) != 0; return;
                case "DWGNAME":
                case "DWGPREFIX":
                    throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, name + " is read-only");
            }
            object old;
            if (!s_vars.TryGetValue(name, out old))
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Unknown system variable " + name);
            // A variable keeps its own type, whatever number type it is given.
            if (value is IConvertible)
                value = Convert.ChangeType(value, old.GetType(), CultureInfo.InvariantCulture);
            if (Equals(old, value))
                return;
            s_vars[name] = value;
            SystemVariableChangedEventHandler h = SystemVariableChanged;
            if (h != null)
                h(null, new SystemVariableChangedEventArgs(name.ToUpperInvariant(), true));
        }

        // The host's localized string table entry for a resource id; the stand-in host ships no string table.
        public static string GetResourceString(uint id)
        {
            return null;
        }

        private static string RecordName(ObjectId id)
        {
            SymbolTableRecord rec = id.IsValid ? id.Database.Find(id.Value) as SymbolTableRecord : null;
            return rec == null ? "" : rec.Name;
        }

        private static string DictionaryName(Database db, ObjectId dictId, ObjectId id)
        {
            DBDictionary dict = dictId.IsValid ? db.Find(dictId.Value) as DBDictionary : null;
            return dict != null && dict.Contains(id) ? dict.NameAt(id) : "";
        }

        private static ObjectId Record(Database db, ObjectId tableId, object name)
        {
            ObjectId id = db.TableRecord(tableId, Convert.ToString(name));
            if (id.IsNull)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "No such name: " + name);
            return id;
        }
    }
}
