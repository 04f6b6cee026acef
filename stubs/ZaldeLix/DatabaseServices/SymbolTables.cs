// Stand-in for the CAD host's managed API: symbol tables (blocks, layers, linetypes, styles, ...) and their records.
using System;
using System.Collections;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial class DBObject
    {
        // Called once the object has its id in a database.
        internal virtual void OnAdded(Database db)
        {
        }
    }

    public abstract partial class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        internal List<ObjectId> m_records = new List<ObjectId>();

        public bool IncludingErased { get; set; }

        public bool Has(string name)
        {
            return !Lookup(name).IsNull;
        }

        public ObjectId this[string name]
        {
            get
            {
                ObjectId id = Lookup(name);
                if (id.IsNull)
                    throw new Runtime.Exception(Runtime.ErrorStatus.KeyNotFound, name);
                return id;
            }
        }

        public ObjectId Add(SymbolTableRecord record)
        {
            if (record == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectPointer);
            if (string.IsNullOrEmpty(record.Name))
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "A record needs a name");
            if (Has(record.Name))
                throw new Runtime.Exception(Runtime.ErrorStatus.DuplicateRecordName, record.Name);
            Database db = Database;
            if (db == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
            ObjectId id = db.AddObject(record, m_id);
            m_records.Add(id);
            return id;
        }

        internal ObjectId Lookup(string name)
        {
            if (name == null)
                return ObjectId.Null;
            Database db = Database;
            foreach (ObjectId id in m_records)
            {
                SymbolTableRecord rec = db == null ? null : db.Find(id.Value) as SymbolTableRecord;
                if (rec != null && !rec.IsErased && string.Equals(rec.Name, name, StringComparison.OrdinalIgnoreCase))
                    return id;
            }
            return ObjectId.Null;
        }

        public IEnumerator<ObjectId> GetEnumerator()
        {
            foreach (ObjectId id in m_records.ToArray())
                if (id.IsValid && (IncludingErased || !id.IsErased))
                    yield return id;
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public abstract partial class SymbolTableRecord : DBObject
    {
        private string m_name;

        public string Name
        {
            get { return m_name; }
            set { m_name = value; }
        }

        // A record that comes from an external reference ("xref|name").
        public bool IsDependent
        {
            get { return m_name != null && m_name.IndexOf('|') > 0; }
        }
    }

    public partial class BlockTable : SymbolTable { }
    public partial class LayerTable : SymbolTable { }
    public partial class LinetypeTable : SymbolTable { }
    public partial class TextStyleTable : SymbolTable { }
    public partial class DimStyleTable : SymbolTable { }
    public partial class RegAppTable : SymbolTable { }
    public partial class UcsTable : SymbolTable { }
    public partial class ViewTable : SymbolTable { }
    public partial class ViewportTable : SymbolTable { }

    public partial class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        internal List<ObjectId> m_entities = new List<ObjectId>();
        private ObjectId m_layoutId;
        private string m_pathName = "";
        private bool m_isOverlay;
        private Point3d m_origin;

        public static string ModelSpace { get { return "*Model_Space"; } }
        public static string PaperSpace { get { return "*Paper_Space"; } }

        public bool IncludingErased { get; set; }

        public ObjectId AppendEntity(Entity entity)
        {
            if (entity == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectPointer);
            Database db = Database;
            if (db == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
            if (entity.LayerId.IsNull)
                entity.SetDatabaseDefaults(db);
            ObjectId id = db.AddObject(entity, m_id);
            m_entities.Add(id);
            return id;
        }

        public IEnumerator<ObjectId> GetEnumerator()
        {
            foreach (ObjectId id in m_entities.ToArray())
                if (id.IsValid && (IncludingErased || !id.IsErased))
                    yield return id;
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

        public ObjectId LayoutId
        {
            get { return m_layoutId; }
            set { m_layoutId = value; }
        }

        public bool IsLayout { get { return !m_layoutId.IsNull; } }

        public bool IsAnonymous { get { return Name != null && Name.StartsWith("*") && !IsLayout; } }

        public string PathName
        {
            get { return m_pathName; }
            set { m_pathName = value ?? ""; }
        }

        public bool IsFromExternalReference { get { return m_pathName.Length > 0; } }

        public bool IsFromOverlayReference
        {
            get { return IsFromExternalReference && m_isOverlay; }
            set { m_isOverlay = value; }
        }

        public Point3d Origin
        {
            get { return m_origin; }
            set { m_origin = value; }
        }
    }

    public partial class LayerTableRecord : SymbolTableRecord
    {
        private Color m_color = Color.FromColorIndex(ColorMethod.ByAci, 7);
        private bool m_off, m_frozen, m_locked;
        private LineWeight m_lineWeight = LineWeight.ByLineWeightDefault;
        private ObjectId m_linetypeId;

        public Color Color
        {
            get { return m_color; }
            set { m_color = value; }
        }

        public bool IsOff
        {
            get { return m_off; }
            set { m_off = value; }
        }

        public bool IsFrozen
        {
            get { return m_frozen; }
            set { m_frozen = value; }
        }

        public bool IsLocked
        {
            get { return m_locked; }
            set { m_locked = value; }
        }

        public LineWeight LineWeight
        {
            get { return m_lineWeight; }
            set { m_lineWeight = value; }
        }

        public ObjectId LinetypeObjectId
        {
            get { return m_linetypeId; }
            set { m_linetypeId = value; }
        }
    }

    public partial class LinetypeTableRecord : SymbolTableRecord
    {
        private string m_description = "";
        private double[] m_dashes = new double[0];

        public string AsciiDescription
        {
            get { return m_description; }
            set { m_description = value ?? ""; }
        }

        public int NumDashes
        {
            get { return m_dashes.Length; }
            set { Array.Resize(ref m_dashes, value); }
        }

        public double DashLengthAt(int index) { return m_dashes[index]; }

        public double PatternLength
        {
            get
            {
                double s = 0;
                foreach (double d in m_dashes)
                    s += Math.Abs(d);
                return s;
            }
        }
    }

    public partial class TextStyleTableRecord : SymbolTableRecord
    {
        private string m_fileName = "";
        private string m_bigFontFileName = "";
        private double m_textSize, m_xScale = 1, m_obliquingAngle;
        private byte m_flagBits;
        private bool m_isShapeFile;
        private GraphicsInterface.FontDescriptor m_font;

        public string FileName
        {
            get { return m_fileName; }
            set { m_fileName = value ?? ""; }
        }

        public string BigFontFileName
        {
            get { return m_bigFontFileName; }
            set { m_bigFontFileName = value ?? ""; }
        }

        public double TextSize
        {
            get { return m_textSize; }
            set { m_textSize = value; }
        }

        public double XScale
        {
            get { return m_xScale; }
            set { m_xScale = value; }
        }

        public double ObliquingAngle
        {
            get { return m_obliquingAngle; }
            set { m_obliquingAngle = value; }
        }

        // Bit 2: mirrored in X (backwards), bit 4: mirrored in Y (upside down).
        public byte FlagBits
        {
            get { return m_flagBits; }
            set { m_flagBits = value; }
        }

        // A style that only defines shapes (a .shx shape file), not text.
        public bool IsShapeFile
        {
            get { return m_isShapeFile; }
            set { m_isShapeFile = value; }
        }

        public GraphicsInterface.FontDescriptor Font
        {
            get { return m_font; }
            set { m_font = value; }
        }
    }

    public partial class DimStyleTableRecord : SymbolTableRecord
    {
        private ObjectId m_dimtxsty;
        private double m_dimtxt = 2.5;

        public ObjectId Dimtxsty
        {
            get { return m_dimtxsty; }
            set { m_dimtxsty = value; }
        }

        public double Dimtxt
        {
            get { return m_dimtxt; }
            set { m_dimtxt = value; }
        }
    }

    public partial class RegAppTableRecord : SymbolTableRecord { }

    public partial class UcsTableRecord : SymbolTableRecord { }

    public enum OrthographicView
    {
        NonOrthoView = 0,
        TopView = 1,
        BottomView = 2,
        FrontView = 3,
        BackView = 4,
        LeftView = 5,
        RightView = 6,
    }

    public abstract partial class AbstractViewTableRecord : SymbolTableRecord
    {
        private Point2d m_center;
        private double m_height = 10, m_width = 10;
        private Point3d m_target;
        private Vector3d m_direction = Vector3d.ZAxis;

        public Point2d CenterPoint
        {
            get { return m_center; }
            set { m_center = value; }
        }

        public double Height
        {
            get { return m_height; }
            set { m_height = value; }
        }

        public double Width
        {
            get { return m_width; }
            set { m_width = value; }
        }

        public Point3d Target
        {
            get { return m_target; }
            set { m_target = value; }
        }

        public Vector3d ViewDirection
        {
            get { return m_direction; }
            set { m_direction = value; }
        }

        // The standard view the direction looks along, if any.
        public OrthographicView ViewOrthographic
        {
            get
            {
                Vector3d d = m_direction.GetNormal();
                if (d == Vector3d.ZAxis) return OrthographicView.TopView;
                if (d == -Vector3d.ZAxis) return OrthographicView.BottomView;
                if (d == -Vector3d.YAxis) return OrthographicView.FrontView;
                if (d == Vector3d.YAxis) return OrthographicView.BackView;
                if (d == -Vector3d.XAxis) return OrthographicView.LeftView;
                if (d == Vector3d.XAxis) return OrthographicView.RightView;
                return OrthographicView.NonOrthoView;
            }
        }
    }

    public partial class ViewTableRecord : AbstractViewTableRecord
    {
        private bool m_paperspace;

        public bool IsPaperspaceView
        {
            get { return m_paperspace; }
            set { m_paperspace = value; }
        }
    }

    public partial class ViewportTableRecord : AbstractViewTableRecord { }
}

namespace EvnoTec.ZaldeLix.GraphicsInterface
{
    [Serializable]
    public partial struct FontDescriptor
    {
        private readonly string m_typeFace;

        public string TypeFace { get { return m_typeFace ?? ""; } }
    }
}
