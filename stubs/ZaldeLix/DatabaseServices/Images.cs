// Stand-in for the CAD host's managed API: raster image definitions and images (with clip boundary),
// groups, extension dictionaries and spatial filters of block references.
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial class RasterImageDef : DBObject
    {
        private string m_sourceFileName = "";
        private string m_activeFileName = "";
        private bool m_loaded;
        private Vector2d m_size;
        private Vector2d m_resolution = new Vector2d(1, 1);

        public string SourceFileName
        {
            get { return m_sourceFileName; }
            set { m_sourceFileName = value ?? ""; }
        }

        public string ActiveFileName
        {
            get { return m_activeFileName.Length > 0 ? m_activeFileName : m_sourceFileName; }
            set { m_activeFileName = value ?? ""; }
        }

        // Pixel size of the image.
        public Vector2d Size { get { return m_size; } }

        // Millimetres per pixel from the image's own resolution (1 when it has none).
        public Vector2d ResolutionMMPerPixel
        {
            get { return m_resolution; }
            set { m_resolution = value; }
        }

        // Reads the image file (found like any other file of the drawing) for its size and resolution.
        public void Load()
        {
            Database db = Database ?? HostApplicationServices.WorkingDatabase;
            string path = HostApplicationServices.Current.FindFile(ActiveFileName, db, FindFileHint.EmbeddedImageFile);
            try
            {
                using (System.Drawing.Image img = System.Drawing.Image.FromFile(path))
                {
                    m_size = new Vector2d(img.Width, img.Height);
                    m_resolution = new Vector2d(img.HorizontalResolution > 0 ? 25.4 / img.HorizontalResolution : 1,
                        img.VerticalResolution > 0 ? 25.4 / img.VerticalResolution : 1);
                }
            }
            catch (Exception e)
            {
                throw new Runtime.Exception(Runtime.ErrorStatus.FilerError, "Cannot read image " + path + ": " + e.Message);
            }
            m_activeFileName = path;
            m_loaded = true;
        }

        public static ObjectId GetImageDictionary(Database database)
        {
            return database.NamedDictionary("ACAD_IMAGE_DICT");
        }

        public static ObjectId CreateImageDictionary(Database database)
        {
            ObjectId id = GetImageDictionary(database);
            if (!id.IsNull)
                return id;
            DBDictionary nod = (DBDictionary)database.Find(database.NamedObjectsDictionaryId.Value);
            return nod.SetAt("ACAD_IMAGE_DICT", new DBDictionary());
        }
    }

    public enum ClipBoundaryType
    {
        Rectangle = 1,
        Poly = 2,
    }

    // The picture spans Orientation.Origin + u*Xaxis + v*Yaxis for u, v in 0..1.
    public partial class RasterImage : Entity
    {
        private ObjectId m_defId;
        private Point3d m_origin;
        private Vector3d m_u = Vector3d.XAxis, m_v = Vector3d.YAxis;
        private Vector2d m_pixels = new Vector2d(1, 1);
        private Point2d[] m_clip = new Point2d[0];
        private ClipBoundaryType m_clipType;
        private bool m_clipped;

        public ObjectId ImageDefId
        {
            get { return m_defId; }
            set
            {
                m_defId = value;
                RasterImageDef def = value.IsValid ? value.Database.Find(value.Value) as RasterImageDef : null;
                if (def != null && def.Size.X > 0)
                    m_pixels = def.Size;
            }
        }

        // Pixel size of the image.
        public double ImageWidth { get { return m_pixels.X; } }
        public double ImageHeight { get { return m_pixels.Y; } }

        public CoordinateSystem3d Orientation
        {
            get { return new CoordinateSystem3d(m_origin, m_u, m_v); }
            set
            {
                m_origin = value.Origin;
                m_u = value.Xaxis;
                m_v = value.Yaxis;
            }
        }

        // Angle of the image's bottom edge; setting it turns the image about its origin.
        public double Rotation
        {
            get { return Curve.NormAngle(Math.Atan2(m_u.Y, m_u.X)); }
            set
            {
                Matrix3d r = Matrix3d.Rotation(value - Rotation, Vector3d.ZAxis, m_origin);
                m_u = m_u.TransformBy(r);
                m_v = m_v.TransformBy(r);
            }
        }

        // Pixel coordinates (x right, y up from the lower-left corner) to the drawing.
        public Matrix3d GetPixelToModelTransform()
        {
            Vector3d du = m_u / m_pixels.X, dv = m_v / m_pixels.Y, n = m_u.CrossProduct(m_v).GetNormal();
            return new Matrix3d(new double[] { du.X, dv.X, n.X, m_origin.X, du.Y, dv.Y, n.Y, m_origin.Y, du.Z, dv.Z, n.Z, m_origin.Z, 0, 0, 0, 1 });
        }

        // The clip boundary in pixel coordinates.
        public void SetClipBoundary(ClipBoundaryType type, Point2dCollection vertices)
        {
            if (vertices == null || vertices.Count < (type == ClipBoundaryType.Rectangle ? 2 : 3))
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Too few clip vertices");
            m_clipType = type;
            m_clip = new Point2d[vertices.Count];
            vertices.CopyTo(m_clip, 0);
        }

        public bool IsClipped
        {
            get { return m_clipped; }
            set { m_clipped = value; }
        }

        internal override IEnumerable<Point3d> ExtentPoints()
        {
            yield return m_origin;
            yield return m_origin + m_u;
            yield return m_origin + m_v;
            yield return m_origin + m_u + m_v;
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            m_origin = m_origin.TransformBy(m);
            m_u = m_u.TransformBy(m);
            m_v = m_v.TransformBy(m);
        }
    }

    public partial class Group : DBObject
    {
        internal List<ObjectId> m_entities = new List<ObjectId>();
        private string m_description = "";
        private bool m_selectable = true, m_anonymous;

        public Group(string grpDesc, bool selectable)
        {
            m_description = grpDesc ?? "";
            m_selectable = selectable;
        }

        public void SetAnonymous() { m_anonymous = true; }

        public void Append(ObjectId id)
        {
            if (id.IsNull)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
            if (!m_entities.Contains(id))
                m_entities.Add(id);
        }

        public void Append(ObjectIdCollection ids)
        {
            foreach (ObjectId id in ids)
                Append(id);
        }

        public ObjectId[] GetAllEntityIds()
        {
            return m_entities.FindAll(id => id.IsValid && !id.IsErased).ToArray();
        }
    }

    public partial class DBDictionary
    {
        private int m_anonymousCount;

        // "*" names an anonymous entry "*A1", "*A2", ...
        internal string AnonymousKey(string key)
        {
            if (key != "*")
                return key;
            string name;
            do
                name = "*A" + (++m_anonymousCount);
            while (Contains(name));
            return name;
        }
    }

    public partial class DBObject
    {
        internal ObjectId m_extensionDictionary;

        public ObjectId ExtensionDictionary { get { return m_extensionDictionary; } }

        public void CreateExtensionDictionary()
        {
            if (!m_extensionDictionary.IsNull)
                return;
            Database db = Database;
            if (db == null)
                throw new Runtime.Exception(Runtime.ErrorStatus.NullObjectId);
            m_extensionDictionary = db.AddObject(new DBDictionary(), m_id);
        }
    }
}

namespace EvnoTec.ZaldeLix.DatabaseServices.Filters
{
    // The clip of a block reference: a polygon in the block's own coordinates.
    public partial struct SpatialFilterDefinition
    {
        private readonly Point2d[] m_points;
        private readonly Vector3d m_normal;
        private readonly double m_elevation, m_front, m_back;
        private readonly bool m_enabled;

        public SpatialFilterDefinition(Point2dCollection points, Vector3d normal, double elevation, double frontClip, double backClip, bool enabled)
        {
            m_points = new Point2d[points.Count];
            points.CopyTo(m_points, 0);
            m_normal = normal;
            m_elevation = elevation;
            m_front = frontClip;
            m_back = backClip;
            m_enabled = enabled;
        }

        public Point2dCollection GetPoints()
        {
            Point2dCollection pts = new Point2dCollection();
            if (m_points != null)
                foreach (Point2d p in m_points)
                    pts.Add(p);
            return pts;
        }
    }

    public partial class Filter : DBObject { }

    public partial class SpatialFilter : Filter
    {
        private SpatialFilterDefinition m_definition;

        public SpatialFilterDefinition Definition
        {
            get { return m_definition; }
            set { m_definition = value; }
        }
    }
}
