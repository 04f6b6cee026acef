// Stand-in for the CAD host's managed API: the in-memory drawing database (objects by handle,
// symbol tables, named dictionaries, header variables) and its events.
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum MeasurementValue
    {
        English = 0,
        Metric = 1,
    }

    public enum DwgVersion
    {
        AC1015 = 23,
        AC1021 = 27,
        AC1024 = 29,
        AC1027 = 31,
        AC1800 = 27,
        Current = 31,
    }

    public partial class Database : IDisposable
    {
        private readonly Dictionary<long, DBObject> m_objects = new Dictionary<long, DBObject>();
        private long m_nextHandle = 1;
        private TransactionManager m_transactionManager;
        private readonly Dictionary<string, object> m_vars = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private DimStyleTableRecord m_dimstyleData;

        private ObjectId m_blockTableId, m_layerTableId, m_linetypeTableId, m_textStyleTableId, m_dimStyleTableId,
            m_regAppTableId, m_ucsTableId, m_viewTableId, m_viewportTableId, m_namedObjectsDictionaryId;

        public Database()
            : this(true, false)
        {
        }

        /// <summary>
        /// The stub ignores noDocument. Only buildDefaultDrawing has an effect: it decides whether
        /// the default tables, styles, spaces and dictionaries are created.
        /// </summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            m_transactionManager = new TransactionManager(this);
            if (buildDefaultDrawing)
                BuildDefaultDrawing();
        }

        public event ObjectEventHandler ObjectAppended;
        public event ObjectEventHandler ObjectModified;
        public event ObjectErasedEventHandler ObjectErased;

        public TransactionManager TransactionManager { get { return m_transactionManager; } }

        public string Filename { get; internal set; }
        public string OriginalFileName { get; internal set; }
        public DwgVersion OriginalFileVersion { get; internal set; }

        public ObjectId BlockTableId { get { return m_blockTableId; } }
        public ObjectId LayerTableId { get { return m_layerTableId; } }
        public ObjectId LinetypeTableId { get { return m_linetypeTableId; } }
        public ObjectId TextStyleTableId { get { return m_textStyleTableId; } }
        public ObjectId DimStyleTableId { get { return m_dimStyleTableId; } }
        public ObjectId RegAppTableId { get { return m_regAppTableId; } }
        public ObjectId UcsTableId { get { return m_ucsTableId; } }
        public ObjectId ViewTableId { get { return m_viewTableId; } }
        public ObjectId ViewportTableId { get { return m_viewportTableId; } }
        public ObjectId NamedObjectsDictionaryId { get { return m_namedObjectsDictionaryId; } }

        public ObjectId GroupDictionaryId { get { return NamedDictionary("ACAD_GROUP"); } }
        public ObjectId LayoutDictionaryId { get { return NamedDictionary("ACAD_LAYOUT"); } }
        public ObjectId TableStyleDictionaryId { get { return NamedDictionary("ACAD_TABLESTYLE"); } }
        public ObjectId MLeaderStyleDictionaryId { get { return NamedDictionary("ACAD_MLEADERSTYLE"); } }

        public ObjectId LayerZero { get { return TableRecord(m_layerTableId, "0"); } }
        public ObjectId ByLayerLinetype { get { return TableRecord(m_linetypeTableId, "ByLayer"); } }
        public ObjectId ByBlockLinetype { get { return TableRecord(m_linetypeTableId, "ByBlock"); } }
        public ObjectId ContinuousLinetype { get { return TableRecord(m_linetypeTableId, "Continuous"); } }

        // Model space while TILEMODE is on, else paper space.
        public ObjectId CurrentSpaceId
        {
            get { return TableRecord(m_blockTableId, TileMode ? BlockTableRecord.ModelSpace : BlockTableRecord.PaperSpace); }
        }

        public ObjectId Clayer
        {
            get { return GetVar("CLAYER", ObjectId.Null); }
            set { SetVar("CLAYER", value); }
        }

        public ObjectId Celtype
        {
            get { return GetVar("CELTYPE", ObjectId.Null); }
            set { SetVar("CELTYPE", value); }
        }

        public Color Cecolor
        {
            get { return GetVar("CECOLOR", Color.FromColorIndex(ColorMethod.ByLayer, 256)); }
            set { SetVar("CECOLOR", value); }
        }

        public LineWeight Celweight
        {
            get { return GetVar("CELWEIGHT", LineWeight.ByLayer); }
            set { SetVar("CELWEIGHT", value); }
        }

        public double Celtscale
        {
            get { return GetVar("CELTSCALE", 1.0); }
            set { SetVar("CELTSCALE", value); }
        }

        public ObjectId Textstyle
        {
            get { return GetVar("TEXTSTYLE", ObjectId.Null); }
            set { SetVar("TEXTSTYLE", value); }
        }

        public double Textsize
        {
            get { return GetVar("TEXTSIZE", 2.5); }
            set { SetVar("TEXTSIZE", value); }
        }

        public ObjectId Dimstyle
        {
            get { return GetVar("DIMSTYLE", ObjectId.Null); }
            set { SetVar("DIMSTYLE", value); }
        }

        // The current dimension settings (a copy of a style's record).
        public DimStyleTableRecord DimstyleData
        {
            set { m_dimstyleData = value == null ? null : (DimStyleTableRecord)value.Clone(); }
        }

        public ObjectId Tablestyle
        {
            get { return GetVar("CTABLESTYLE", ObjectId.Null); }
            set { SetVar("CTABLESTYLE", value); }
        }

        public ObjectId MLeaderstyle
        {
            get { return GetVar("CMLEADERSTYLE", ObjectId.Null); }
            set { SetVar("CMLEADERSTYLE", value); }
        }

        public bool TileMode
        {
            get { return GetVar("TILEMODE", true); }
            set { SetVar("TILEMODE", value); }
        }

        public Point3d Insbase
        {
            get { return GetVar("INSBASE", Point3d.Origin); }
            set { SetVar("INSBASE", value); }
        }

        public Point3d Ucsorg
        {
            get { return GetVar("UCSORG", Point3d.Origin); }
            set { SetVar("UCSORG", value); }
        }

        public Vector3d Ucsxdir
        {
            get { return GetVar("UCSXDIR", Vector3d.XAxis); }
            set { SetVar("UCSXDIR", value); }
        }

        public Vector3d Ucsydir
        {
            get { return GetVar("UCSYDIR", Vector3d.YAxis); }
            set { SetVar("UCSYDIR", value); }
        }

        public ObjectId UcsName
        {
            get { return GetVar("UCSNAME", ObjectId.Null); }
            set { SetVar("UCSNAME", value); }
        }

        public MeasurementValue Measurement
        {
            get { return GetVar("MEASUREMENT", MeasurementValue.Metric); }
            set { SetVar("MEASUREMENT", value); }
        }

        public bool LineWeightDisplay
        {
            get { return GetVar("LWDISPLAY", false); }
            set { SetVar("LWDISPLAY", value); }
        }

        // The parent style of a dimension child style ("Parent$n"), or the id itself.
        public ObjectId GetDimensionStyleParentId(ObjectId childStyle)
        {
            DimStyleTableRecord rec = Resolve(childStyle, false) as DimStyleTableRecord;
            if (rec == null)
                return childStyle;
            int i = rec.Name.IndexOf('$');
            if (i <= 0)
                return childStyle;
            ObjectId parent = TableRecord(m_dimStyleTableId, rec.Name.Substring(0, i));
            return parent.IsNull ? childStyle : parent;
        }

        // The child style a parent style holds for a kind of dimension, or the parent itself.
        public ObjectId GetDimensionStyleChildId(Runtime.RXClass dimClass, ObjectId parentStyle)
        {
            DimStyleTableRecord rec = Resolve(parentStyle, false) as DimStyleTableRecord;
            if (rec == null || dimClass == null)
                return parentStyle;
            string n = dimClass.ManagedType.Name;
            string suffix = n.Contains("Angular") ? "$2" : n.Contains("Diametric") ? "$3" : n.Contains("Radial") ? "$4"
                : n.Contains("Ordinate") ? "$6" : (n.Contains("Leader") || n.Contains("FeatureControlFrame")) ? "$7"
                : (n.Contains("Rotated") || n.Contains("Aligned")) ? "$0" : null;
            if (suffix == null)
                return parentStyle;
            ObjectId child = TableRecord(m_dimStyleTableId, rec.Name + suffix);
            return child.IsNull ? parentStyle : child;
        }

        /// <summary>
        /// Disposing a database does nothing in this stub, so its objects and header variables stay
        /// in memory.
        /// </summary>
        public void Dispose()
        {
        }

        // ---- object store ----

        internal bool Contains(long handle)
        {
            return m_objects.ContainsKey(handle);
        }

        internal DBObject Find(long handle)
        {
            DBObject obj;
            m_objects.TryGetValue(handle, out obj);
            return obj;
        }

        internal IEnumerable<DBObject> Objects
        {
            get { return m_objects.Values; }
        }

        internal static DBObject Resolve(ObjectId id, bool openErased)
        {
            if (id.IsNull)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
            DBObject obj = id.Database.Find(id.Value);
            if (obj == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.WasErased);
            if (obj.IsErased && !openErased)
                throw new Runtime.Exception(Runtime.ErrorStatus.WasErased);
            return obj;
        }

        // Makes the object resident with a new handle, owned by the given object.
        internal ObjectId AddObject(DBObject obj, ObjectId owner)
        {
            if (obj == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectPointer);
            if (!obj.m_id.IsNull)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Object already in a database");
            return AddObject(obj, owner, m_nextHandle);
        }

        internal ObjectId AddObject(DBObject obj, ObjectId owner, long handle)
        {
            obj.m_id = new ObjectId(this, handle);
            obj.m_ownerId = owner;
            m_objects[handle] = obj;
            if (handle >= m_nextHandle)
                m_nextHandle = handle + 1;
            Transaction tr = m_transactionManager.TopTransaction;
            if (tr != null)
                tr.Created(obj);
            obj.OnAdded(this);
            ObjectEventHandler h = ObjectAppended;
            if (h != null)
                h(this, new ObjectEventArgs(obj));
            return obj.m_id;
        }

        internal void RemoveObject(DBObject obj)
        {
            m_objects.Remove(obj.m_id.Value);
            obj.m_id = ObjectId.Null;
            obj.m_ownerId = ObjectId.Null;
        }

        // Drops every object (before a drawing is read in).
        internal void Clear()
        {
            m_objects.Clear();
            m_vars.Clear();
            m_nextHandle = 1;
        }

        internal void OnObjectModified(DBObject obj)
        {
            ObjectEventHandler h = ObjectModified;
            if (h != null)
                h(this, new ObjectEventArgs(obj));
        }

        internal void OnObjectErased(DBObject obj, bool erased)
        {
            ObjectErasedEventHandler h = ObjectErased;
            if (h != null)
                h(this, new ObjectErasedEventArgs(obj, erased));
        }

        // ---- header variables ----

        internal T GetVar<T>(string name, T defaultValue)
        {
            object v;
            return m_vars.TryGetValue(name, out v) && v is T ? (T)v : defaultValue;
        }

        internal IEnumerable<KeyValuePair<string, object>> Vars
        {
            get { return m_vars; }
        }

        // Sets a header variable; a change is reported as a system variable change.
        internal void SetVar(string name, object value)
        {
            object old;
            if (m_vars.TryGetValue(name, out old) && Equals(old, value))
                return;
            m_vars[name] = value;
            ApplicationServices.Application.OnSystemVariableChanged(this, name);
        }

        internal void SetVarQuietly(string name, object value)
        {
            m_vars[name] = value;
        }

        internal ObjectId TableRecord(ObjectId tableId, string name)
        {
            SymbolTable table = tableId.IsNull ? null : Find(tableId.Value) as SymbolTable;
            return table == null ? ObjectId.Null : table.Lookup(name);
        }

        internal ObjectId NamedDictionary(string name)
        {
            DBDictionary nod = m_namedObjectsDictionaryId.IsNull ? null : Find(m_namedObjectsDictionaryId.Value) as DBDictionary;
            return nod != null && nod.Contains(name) ? nod.GetAt(name) : ObjectId.Null;
        }

        internal void SetRootIds(ObjectId blockTable, ObjectId layerTable, ObjectId linetypeTable, ObjectId textStyleTable, ObjectId dimStyleTable,
            ObjectId regAppTable, ObjectId ucsTable, ObjectId viewTable, ObjectId viewportTable, ObjectId namedObjects)
        {
            m_blockTableId = blockTable;
            m_layerTableId = layerTable;
            m_linetypeTableId = linetypeTable;
            m_textStyleTableId = textStyleTable;
            m_dimStyleTableId = dimStyleTable;
            m_regAppTableId = regAppTable;
            m_ucsTableId = ucsTable;
            m_viewTableId = viewTable;
            m_viewportTableId = viewportTable;
            m_namedObjectsDictionaryId = namedObjects;
        }

        // Tables, the two spaces with their layouts, layer 0, the three basic linetypes, the
        // Standard styles and the named dictionaries a new drawing has.
        private void BuildDefaultDrawing()
        {
            ObjectId root = ObjectId.Null;
            SetRootIds(
                AddObject(new BlockTable(), root), AddObject(new LayerTable(), root), AddObject(new LinetypeTable(), root),
                AddObject(new TextStyleTable(), root), AddObject(new DimStyleTable(), root), AddObject(new RegAppTable(), root),
                AddObject(new UcsTable(), root), AddObject(new ViewTable(), root), AddObject(new ViewportTable(), root),
                AddObject(new DBDictionary(), root));
            DBDictionary nod = (DBDictionary)Find(m_namedObjectsDictionaryId.Value);
            foreach (string name in new[] { "ACAD_GROUP", "ACAD_LAYOUT", "ACAD_PLOTSETTINGS", "ACAD_TABLESTYLE", "ACAD_MLEADERSTYLE" })
                nod.SetAt(name, new DBDictionary());

            LayerTable layers = (LayerTable)Find(m_layerTableId.Value);
            LinetypeTable linetypes = (LinetypeTable)Find(m_linetypeTableId.Value);
            ObjectId continuous = ObjectId.Null;
            foreach (string name in new[] { "ByBlock", "ByLayer", "Continuous" })
            {
                LinetypeTableRecord lt = new LinetypeTableRecord();
                lt.Name = name;
                lt.AsciiDescription = name == "Continuous" ? "Solid line" : "";
                continuous = linetypes.Add(lt);
            }
            LayerTableRecord zero = new LayerTableRecord();
            zero.Name = "0";
            zero.LinetypeObjectId = continuous;
            SetVarQuietly("CLAYER", layers.Add(zero));
            SetVarQuietly("CELTYPE", TableRecord(m_linetypeTableId, "ByLayer"));

            TextStyleTableRecord standard = new TextStyleTableRecord();
            standard.Name = "Standard";
            standard.FileName = "txt.shx";
            standard.XScale = 1;
            SetVarQuietly("TEXTSTYLE", ((TextStyleTable)Find(m_textStyleTableId.Value)).Add(standard));
            DimStyleTableRecord dimStandard = new DimStyleTableRecord();
            dimStandard.Name = "Standard";
            SetVarQuietly("DIMSTYLE", ((DimStyleTable)Find(m_dimStyleTableId.Value)).Add(dimStandard));
            AddStandardStyles();
            RegAppTableRecord acad = new RegAppTableRecord();
            acad.Name = "ACAD";
            ((RegAppTable)Find(m_regAppTableId.Value)).Add(acad);
            ViewportTableRecord active = new ViewportTableRecord();
            active.Name = "*Active";
            ((ViewportTable)Find(m_viewportTableId.Value)).Add(active);

            BlockTable blocks = (BlockTable)Find(m_blockTableId.Value);
            DBDictionary layouts = (DBDictionary)Find(LayoutDictionaryId.Value);
            int tab = 0;
            foreach (string space in new[] { BlockTableRecord.ModelSpace, BlockTableRecord.PaperSpace })
            {
                BlockTableRecord btr = new BlockTableRecord();
                btr.Name = space;
                ObjectId btrId = blocks.Add(btr);
                Layout layout = new Layout();
                layout.LayoutName = space == BlockTableRecord.ModelSpace ? "Model" : "Layout1";
                layout.TabOrder = tab++;
                layout.BlockTableRecordId = btrId;
                btr.LayoutId = layouts.SetAt(layout.LayoutName, layout);
            }
        }
    }
}
