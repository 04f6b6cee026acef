// Stand-in for the CAD host's managed API: the lightweight polyline (straight and bulged arc segments).
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public enum SegmentType
    {
        Line = 0,
        Arc = 1,
        Coincident = 2,
        Point = 3,
        Empty = 4,
    }

    // Vertex i starts segment i; the parameter runs 0..n-1 (0..n when closed), and inside an arc
    // segment it grows with the swept angle.
    public partial class Polyline : Curve
    {
        [Serializable]
        internal struct Vertex
        {
            public Point2d Point;
            public double Bulge, StartWidth, EndWidth;
        }

        internal List<Vertex> m_vertices = new List<Vertex>();
        private bool m_closed;
        private double m_elevation, m_constantWidth;

        public Polyline() { }

        /// <summary>
        /// The vertex count is ignored here; in the host API it only reserves room for vertices, so
        /// either way the polyline starts with no vertices.
        /// </summary>
        public Polyline(int vertices) { }

        public void AddVertexAt(int index, Point2d pt, double bulge, double startWidth, double endWidth)
        {
            if (index < 0 || index > m_vertices.Count)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidIndex);
            m_vertices.Insert(index, new Vertex { Point = pt, Bulge = bulge, StartWidth = startWidth, EndWidth = endWidth });
        }

        public int NumberOfVertices { get { return m_vertices.Count; } }

        public bool Closed
        {
            get { return m_closed; }
            set { m_closed = value; }
        }

        public bool IsOnlyLines
        {
            get
            {
                foreach (Vertex v in m_vertices)
                    if (v.Bulge != 0)
                        return false;
                return true;
            }
        }

        private void CheckIndex(int index)
        {
            if (index < 0 || index >= m_vertices.Count)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidIndex);
        }

        public Point2d GetPoint2dAt(int index)
        {
            CheckIndex(index);
            return m_vertices[index].Point;
        }

        public Point3d GetPoint3dAt(int index)
        {
            Point2d p = GetPoint2dAt(index);
            return new Point3d(p.X, p.Y, m_elevation);
        }

        public double GetBulgeAt(int index)
        {
            CheckIndex(index);
            return m_vertices[index].Bulge;
        }

        private int SegmentCount
        {
            get { return m_vertices.Count < 2 ? 0 : (m_closed ? m_vertices.Count : m_vertices.Count - 1); }
        }

        public SegmentType GetSegmentType(int index)
        {
            CheckIndex(index);
            if (m_vertices.Count == 1)
                return SegmentType.Point;
            if (index >= SegmentCount)
                return SegmentType.Empty;
            Point2d a = m_vertices[index].Point, b = m_vertices[(index + 1) % m_vertices.Count].Point;
            if (a.IsEqualTo(b))
                return SegmentType.Coincident;
            return m_vertices[index].Bulge != 0 ? SegmentType.Arc : SegmentType.Line;
        }

        public CircularArc2d GetArcSegment2dAt(int index)
        {
            if (GetSegmentType(index) != SegmentType.Arc)
                throw new Runtime.Exception(Runtime.ErrorStatus.NotApplicable);
            Point2d a = m_vertices[index].Point, b = m_vertices[(index + 1) % m_vertices.Count].Point;
            Point2d c;
            double r, sweep;
            ArcOf(a, b, m_vertices[index].Bulge, out c, out r, out sweep);
            double a0 = NormAngle(Math.Atan2(a.Y - c.Y, a.X - c.X));
            bool cw = sweep < 0;
            double start = cw ? NormAngle(-a0) : a0;
            return new CircularArc2d(c, r, start, start + Math.Abs(sweep), Vector2d.XAxis, cw);
        }

        // Centre, radius and signed swept angle (positive counter-clockwise) of a bulged segment.
        internal static void ArcOf(Point2d a, Point2d b, double bulge, out Point2d center, out double radius, out double sweep)
        {
            sweep = 4 * Math.Atan(bulge);
            double chord = a.GetDistanceTo(b);
            radius = chord / (2 * Math.Abs(Math.Sin(sweep / 2)));
            Point2d mid = new Point2d((a.X + b.X) / 2, (a.Y + b.Y) / 2);
            Vector2d dir = a.GetVectorTo(b).GetNormal();
            Vector2d left = new Vector2d(-dir.Y, dir.X);
            // Distance from the chord midpoint to the centre, toward the left for a counter-clockwise bulge.
            double h = (chord / 2) * (1 - bulge * bulge) / (2 * bulge);
            center = mid + left * h;
        }

        private Point2d SegmentPoint(int seg, double t)
        {
            Vertex v = m_vertices[seg];
            Point2d a = v.Point, b = m_vertices[(seg + 1) % m_vertices.Count].Point;
            if (v.Bulge == 0 || a.IsEqualTo(b))
                return new Point2d(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t);
            Point2d c;
            double r, sweep;
            ArcOf(a, b, v.Bulge, out c, out r, out sweep);
            double ang = Math.Atan2(a.Y - c.Y, a.X - c.X) + sweep * t;
            return new Point2d(c.X + r * Math.Cos(ang), c.Y + r * Math.Sin(ang));
        }

        private double SegmentLength(int seg)
        {
            Vertex v = m_vertices[seg];
            Point2d a = v.Point, b = m_vertices[(seg + 1) % m_vertices.Count].Point;
            if (v.Bulge == 0 || a.IsEqualTo(b))
                return a.GetDistanceTo(b);
            Point2d c;
            double r, sweep;
            ArcOf(a, b, v.Bulge, out c, out r, out sweep);
            return Math.Abs(sweep) * r;
        }

        public override double StartParam { get { return 0; } }
        public override double EndParam { get { return Math.Max(0, SegmentCount); } }

        public override Point3d GetPointAtParameter(double value)
        {
            if (m_vertices.Count == 0)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            int n = SegmentCount;
            if (n == 0)
                return GetPoint3dAt(0);
            // Parameters outside 0..EndParam are clamped here, so for example -1 gives the first
            // vertex and n + 5 gives the end point, whereas the host API throws for a parameter
            // out of range.
            value = Clamp(value, 0, n);
            int seg = Math.Min((int)Math.Floor(value), n - 1);
            Point2d p = SegmentPoint(seg, value - seg);
            return new Point3d(p.X, p.Y, m_elevation);
        }

        public override double GetDistanceAtParameter(double value)
        {
            int n = SegmentCount;
            // As in GetPointAtParameter, an out-of-range parameter is clamped here rather than
            // rejected as the host API does, so a parameter above EndParam gives the full length.
            value = Clamp(value, 0, n);
            double s = 0;
            int seg = 0;
            for (; seg < n && seg + 1 <= value; seg++)
                s += SegmentLength(seg);
            if (seg < n)
                s += SegmentLength(seg) * (value - seg);
            return s;
        }

        /// <summary>
        /// Distances outside the curve's length are not rejected here as they are in the host API:
        /// a distance beyond the total length returns EndParam, and a negative one runs through the
        /// first segment's formula, so -1 on a first segment of length 10 gives -0.1.
        /// </summary>
        public override double GetParameterAtDistance(double dist)
        {
            int n = SegmentCount;
            double s = 0;
            for (int seg = 0; seg < n; seg++)
            {
                double len = SegmentLength(seg);
                if (dist <= s + len)
                    return seg + (len == 0 ? 0 : (dist - s) / len);
                s += len;
            }
            return n;
        }

        internal override double ClosestParameter(Point3d point)
        {
            Point2d q = new Point2d(point.X, point.Y);
            double bestT = 0, bestD = double.MaxValue;
            int n = SegmentCount;
            if (n == 0)
                return 0;
            for (int seg = 0; seg < n; seg++)
            {
                double t = ClosestOnSegment(seg, q);
                double d = SegmentPoint(seg, t).GetDistanceTo(q);
                if (d < bestD - 1e-12)
                {
                    bestD = d;
                    bestT = seg + t;
                }
            }
            return bestT;
        }

        private double ClosestOnSegment(int seg, Point2d q)
        {
            Vertex v = m_vertices[seg];
            Point2d a = v.Point, b = m_vertices[(seg + 1) % m_vertices.Count].Point;
            if (a.IsEqualTo(b))
                return 0;
            if (v.Bulge == 0)
            {
                Vector2d ab = a.GetVectorTo(b);
                return Clamp(a.GetVectorTo(q).DotProduct(ab) / ab.DotProduct(ab), 0, 1);
            }
            Point2d c;
            double r, sweep;
            ArcOf(a, b, v.Bulge, out c, out r, out sweep);
            double a0 = Math.Atan2(a.Y - c.Y, a.X - c.X);
            double aq = Math.Atan2(q.Y - c.Y, q.X - c.X);
            double d = sweep > 0 ? NormAngle(aq - a0) : NormAngle(a0 - aq);
            double total = Math.Abs(sweep);
            if (d <= total)
                return d / total;
            return (d - total) < (2 * Math.PI - d) ? 1 : 0;
        }

        public override double Area
        {
            get
            {
                if (SegmentCount == 0)
                    return 0;
                double a = 0;
                int n = m_vertices.Count;
                for (int i = 0; i < n; i++)
                {
                    Point2d p = m_vertices[i].Point, q = m_vertices[(i + 1) % n].Point;
                    a += p.X * q.Y - q.X * p.Y;
                }
                a /= 2;
                for (int seg = 0; seg < n; seg++)
                {
                    Vertex v = m_vertices[seg];
                    Point2d p = v.Point, q = m_vertices[(seg + 1) % n].Point;
                    if (v.Bulge == 0 || p.IsEqualTo(q))
                        continue;
                    Point2d c;
                    double r, sweep;
                    ArcOf(p, q, v.Bulge, out c, out r, out sweep);
                    a += 0.5 * r * r * (sweep - Math.Sin(sweep));
                }
                return Math.Abs(a);
            }
        }

        internal override IEnumerable<Point3d> ExtentPoints()
        {
            for (int i = 0; i < m_vertices.Count; i++)
                yield return GetPoint3dAt(i);
            for (int seg = 0; seg < SegmentCount; seg++)
            {
                Vertex v = m_vertices[seg];
                Point2d a = v.Point, b = m_vertices[(seg + 1) % m_vertices.Count].Point;
                if (v.Bulge == 0 || a.IsEqualTo(b))
                    continue;
                Point2d c;
                double r, sweep;
                ArcOf(a, b, v.Bulge, out c, out r, out sweep);
                double a0 = Math.Atan2(a.Y - c.Y, a.X - c.X);
                for (int q = 0; q < 4; q++)
                {
                    double ang = q * Math.PI / 2;
                    double d = sweep > 0 ? NormAngle(ang - a0) : NormAngle(a0 - ang);
                    if (d <= Math.Abs(sweep))
                        yield return new Point3d(c.X + r * Math.Cos(ang), c.Y + r * Math.Sin(ang), m_elevation);
                }
            }
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            bool mirror = Mirrors(m);
            double scale = m.GetScale();
            for (int i = 0; i < m_vertices.Count; i++)
            {
                Vertex v = m_vertices[i];
                Point3d p = new Point3d(v.Point.X, v.Point.Y, m_elevation).TransformBy(m);
                v.Point = new Point2d(p.X, p.Y);
                if (mirror)
                    v.Bulge = -v.Bulge;
                v.StartWidth *= scale;
                v.EndWidth *= scale;
                m_vertices[i] = v;
            }
            m_elevation = new Point3d(0, 0, m_elevation).TransformBy(m).Z;
            m_constantWidth *= scale;
        }

        // One line or arc per segment.
        public override void Explode(DBObjectCollection entitySet)
        {
            for (int seg = 0; seg < SegmentCount; seg++)
            {
                Vertex v = m_vertices[seg];
                Point2d a = v.Point, b = m_vertices[(seg + 1) % m_vertices.Count].Point;
                if (a.IsEqualTo(b))
                    continue;
                if (v.Bulge == 0)
                {
                    entitySet.Add(WithPropertiesOf(new Line(new Point3d(a.X, a.Y, m_elevation), new Point3d(b.X, b.Y, m_elevation))));
                    continue;
                }
                Point2d c;
                double r, sweep;
                ArcOf(a, b, v.Bulge, out c, out r, out sweep);
                double aa = Math.Atan2(a.Y - c.Y, a.X - c.X), ab = Math.Atan2(b.Y - c.Y, b.X - c.X);
                Point3d center = new Point3d(c.X, c.Y, m_elevation);
                entitySet.Add(WithPropertiesOf(sweep > 0 ? new Arc(center, r, aa, ab) : new Arc(center, r, ab, aa)));
            }
        }
    }
}
