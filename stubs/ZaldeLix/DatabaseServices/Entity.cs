// Stand-in for the CAD host's managed API: entities (common properties, extents, transforms) and curves.
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Colors;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public abstract partial class Entity : DBObject
    {
        private Color m_color = Color.FromColorIndex(ColorMethod.ByLayer, 256);
        private ObjectId m_layerId, m_linetypeId;
        private LineWeight m_lineWeight = LineWeight.ByLayer;
        private double m_linetypeScale = 1;
        private bool m_visible = true;

        public Color Color
        {
            get { return m_color; }
            set { m_color = value ?? Color.FromColorIndex(ColorMethod.ByLayer, 256); }
        }

        public int ColorIndex
        {
            get { return m_color.ColorIndex; }
            set { m_color = Color.FromColorIndex(ColorMethod.ByAci, (short)value); }
        }

        public ObjectId LayerId
        {
            get { return m_layerId; }
            set { m_layerId = value; }
        }

        public ObjectId LinetypeId
        {
            get { return m_linetypeId; }
            set { m_linetypeId = value; }
        }

        public LineWeight LineWeight
        {
            get { return m_lineWeight; }
            set { m_lineWeight = value; }
        }

        public bool Visible
        {
            get { return m_visible; }
            set { m_visible = value; }
        }

        public void SetDatabaseDefaults()
        {
            SetDatabaseDefaults(HostApplicationServices.WorkingDatabase);
        }

        // Current layer, linetype, colour and line weight of the database.
        public void SetDatabaseDefaults(Database db)
        {
            if (db == null)
                return;
            m_layerId = db.Clayer;
            m_linetypeId = db.Celtype;
            m_color = db.Cecolor;
            m_lineWeight = db.Celweight;
            m_linetypeScale = db.Celtscale;
        }

        internal bool IsOnLockedLayer()
        {
            LayerTableRecord rec = m_layerId.IsValid ? m_layerId.Database.Find(m_layerId.Value) as LayerTableRecord : null;
            return rec != null && rec.IsLocked;
        }

        // Points whose box is the entity's extents; none means no extents.
        internal virtual IEnumerable<Point3d> ExtentPoints()
        {
            yield break;
        }

        public Extents3d? Bounds
        {
            get
            {
                List<Point3d> pts = new List<Point3d>(ExtentPoints());
                return pts.Count == 0 ? (Extents3d?)null : Extents3d.FromPoints(pts);
            }
        }

        public void TransformBy(Matrix3d transform)
        {
            // There is no open-for-write check: the stub transforms the geometry and then marks
            // the entity written in the top transaction, if there is one. The host API throws when
            // an entity opened only for reading is modified.
            TransformGeometry(transform);
            Database db = Database;
            if (db != null && db.TransactionManager.TopTransaction != null)
                db.TransactionManager.TopTransaction.MarkWritten(this);
        }

        internal virtual void TransformGeometry(Matrix3d m)
        {
            throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable);
        }

        public Entity GetTransformedCopy(Matrix3d transform)
        {
            Entity copy = (Entity)Clone();
            copy.TransformGeometry(transform);
            return copy;
        }

        // Breaks the entity into simpler ones (not added to any database).
        public virtual void Explode(DBObjectCollection entitySet)
        {
            throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable);
        }

        // The copy carries the properties of this entity.
        internal T WithPropertiesOf<T>(T target) where T : Entity
        {
            target.m_color = m_color;
            target.m_layerId = m_layerId;
            target.m_linetypeId = m_linetypeId;
            target.m_lineWeight = m_lineWeight;
            target.m_linetypeScale = m_linetypeScale;
            target.m_visible = m_visible;
            return target;
        }

        // In-plane rotation of a transform (angle of the mapped X axis) and whether it mirrors.
        internal static double RotationOf(Matrix3d m)
        {
            Vector3d x = Vector3d.XAxis.TransformBy(m);
            return Math.Atan2(x.Y, x.X);
        }

        internal static bool Mirrors(Matrix3d m)
        {
            return m.Determinant < 0;
        }
    }

    public abstract partial class Curve : Entity
    {
        public abstract double StartParam { get; }
        public abstract double EndParam { get; }
        public abstract Point3d GetPointAtParameter(double value);
        public abstract double GetDistanceAtParameter(double value);
        public abstract double GetParameterAtDistance(double dist);

        // Parameter of the nearest point of the curve.
        internal abstract double ClosestParameter(Point3d point);

        public Point3d StartPoint { get { return GetPointAtParameter(StartParam); } }
        public Point3d EndPoint { get { return GetPointAtParameter(EndParam); } }

        public double GetParameterAtPoint(Point3d point)
        {
            double t = ClosestParameter(point);
            Point3d p = GetPointAtParameter(t);
            if (p.DistanceTo(point) > 1e-6 * Math.Max(1, Math.Abs(point.X) + Math.Abs(point.Y)))
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput, "Point is not on the curve");
            return t;
        }

        public virtual double Area
        {
            get { return 0; }
        }

        // The curve as a spline.
        public Spline Spline
        {
            get { return ToSpline(); }
        }

        internal virtual Spline ToSpline()
        {
            throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable);
        }

        internal static double Clamp(double v, double lo, double hi)
        {
            return v < lo ? lo : v > hi ? hi : v;
        }

        internal static double NormAngle(double a)
        {
            a %= 2 * Math.PI;
            return a < 0 ? a + 2 * Math.PI : a;
        }
    }

    public partial class Line : Curve
    {
        private Point3d m_start, m_end;

        public Line() { }

        public Line(Point3d pointer1, Point3d pointer2)
        {
            m_start = pointer1;
            m_end = pointer2;
        }

        public new Point3d StartPoint
        {
            get { return m_start; }
            set { m_start = value; }
        }

        public new Point3d EndPoint
        {
            get { return m_end; }
            set { m_end = value; }
        }

        public double Length { get { return m_start.DistanceTo(m_end); } }

        public override double StartParam { get { return 0; } }
        public override double EndParam { get { return Length; } }

        public override Point3d GetPointAtParameter(double value)
        {
            double len = Length;
            return len == 0 ? m_start : m_start + (m_end - m_start) * (value / len);
        }

        public override double GetDistanceAtParameter(double value) { return value; }
        public override double GetParameterAtDistance(double dist) { return dist; }

        internal override double ClosestParameter(Point3d point)
        {
            double len = Length;
            if (len == 0)
                return 0;
            return Clamp((point - m_start).DotProduct(m_end - m_start) / len, 0, len);
        }

        internal override IEnumerable<Point3d> ExtentPoints()
        {
            yield return m_start;
            yield return m_end;
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            m_start = m_start.TransformBy(m);
            m_end = m_end.TransformBy(m);
        }

        public override void Explode(DBObjectCollection entitySet)
        {
            entitySet.Add(WithPropertiesOf(new Line(m_start, m_end)));
        }
    }

    public partial class Circle : Curve
    {
        private Point3d m_center;
        private double m_radius;

        public Point3d Center
        {
            get { return m_center; }
            set { m_center = value; }
        }

        public double Radius
        {
            get { return m_radius; }
            set { m_radius = value; }
        }

        public override double StartParam { get { return 0; } }
        public override double EndParam { get { return 2 * Math.PI; } }
        public override double Area { get { return Math.PI * m_radius * m_radius; } }

        public override Point3d GetPointAtParameter(double value)
        {
            return new Point3d(m_center.X + m_radius * Math.Cos(value), m_center.Y + m_radius * Math.Sin(value), m_center.Z);
        }

        public override double GetDistanceAtParameter(double value) { return value * m_radius; }
        public override double GetParameterAtDistance(double dist) { return m_radius == 0 ? 0 : dist / m_radius; }

        internal override double ClosestParameter(Point3d point)
        {
            return NormAngle(Math.Atan2(point.Y - m_center.Y, point.X - m_center.X));
        }

        internal override IEnumerable<Point3d> ExtentPoints()
        {
            yield return new Point3d(m_center.X - m_radius, m_center.Y - m_radius, m_center.Z);
            yield return new Point3d(m_center.X + m_radius, m_center.Y + m_radius, m_center.Z);
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            m_center = m_center.TransformBy(m);
            // The radius is multiplied by m.GetScale() without checking that the matrix scales
            // evenly, and the circle has no normal to turn. The host's circle rejects non-uniform
            // scaling with an error and rotates its normal with the transform.
            m_radius *= m.GetScale();
        }
    }

    // A circular arc counter-clockwise from StartAngle to EndAngle (parameters are the angles).
    public partial class Arc : Curve
    {
        private Point3d m_center;
        private double m_radius, m_startAngle, m_endAngle;

        public Arc(Point3d center, double radius, double startAngle, double endAngle)
        {
            m_center = center;
            m_radius = radius;
            StartAngle = startAngle;
            EndAngle = endAngle;
        }

        public Point3d Center
        {
            get { return m_center; }
            set { m_center = value; }
        }

        public double Radius
        {
            get { return m_radius; }
            set { m_radius = value; }
        }

        public double StartAngle
        {
            get { return m_startAngle; }
            set { m_startAngle = NormAngle(value); }
        }

        public double EndAngle
        {
            get { return m_endAngle; }
            set { m_endAngle = NormAngle(value); }
        }

        public double TotalAngle
        {
            get
            {
                double sweep = NormAngle(m_endAngle - m_startAngle);
                return sweep == 0 ? 2 * Math.PI : sweep;
            }
        }

        public override double StartParam { get { return m_startAngle; } }
        public override double EndParam { get { return m_startAngle + TotalAngle; } }

        public override Point3d GetPointAtParameter(double value)
        {
            return new Point3d(m_center.X + m_radius * Math.Cos(value), m_center.Y + m_radius * Math.Sin(value), m_center.Z);
        }

        public override double GetDistanceAtParameter(double value) { return (value - m_startAngle) * m_radius; }
        public override double GetParameterAtDistance(double dist) { return m_startAngle + (m_radius == 0 ? 0 : dist / m_radius); }

        internal override double ClosestParameter(Point3d point)
        {
            double a = NormAngle(Math.Atan2(point.Y - m_center.Y, point.X - m_center.X) - m_startAngle);
            double sweep = TotalAngle;
            if (a <= sweep)
                return m_startAngle + a;
            return (a - sweep) < (2 * Math.PI - a) ? m_startAngle + sweep : m_startAngle;
        }

        internal override IEnumerable<Point3d> ExtentPoints()
        {
            yield return StartPoint;
            yield return EndPoint;
            for (int q = 0; q < 4; q++)
            {
                double a = q * Math.PI / 2;
                if (NormAngle(a - m_startAngle) <= TotalAngle)
                    yield return GetPointAtParameter(a);
            }
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            double rot = RotationOf(m);
            m_center = m_center.TransformBy(m);
            // As with the circle, nothing checks that the transform scales evenly. The host's arc
            // rejects non-uniform scaling with an error.
            m_radius *= m.GetScale();
            if (Mirrors(m))
            {
                double s = m_startAngle, e = m_endAngle;
                Vector3d vs = new Vector3d(Math.Cos(s), Math.Sin(s), 0).TransformBy(m);
                Vector3d ve = new Vector3d(Math.Cos(e), Math.Sin(e), 0).TransformBy(m);
                StartAngle = Math.Atan2(ve.Y, ve.X);
                EndAngle = Math.Atan2(vs.Y, vs.X);
            }
            else
            {
                StartAngle = m_startAngle + rot;
                EndAngle = m_endAngle + rot;
            }
        }
    }
}
