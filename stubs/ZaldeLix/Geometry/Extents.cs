// Stand-in for the CAD host's managed API: extents, point collections and 2d curve segments.
using System;
using System.Collections;
using System.Collections.Generic;

namespace EvnoTec.ZaldeLix.Geometry
{
    public partial struct Extents3d
    {
        private Point3d m_min, m_max;

        public Extents3d(Point3d min, Point3d max)
        {
            if (min.X > max.X || min.Y > max.Y || min.Z > max.Z)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidExtents);
            m_min = min;
            m_max = max;
        }

        public Point3d MinPoint { get { return m_min; } }
        public Point3d MaxPoint { get { return m_max; } }

        public void AddPoint(Point3d p)
        {
            m_min = new Point3d(Math.Min(m_min.X, p.X), Math.Min(m_min.Y, p.Y), Math.Min(m_min.Z, p.Z));
            m_max = new Point3d(Math.Max(m_max.X, p.X), Math.Max(m_max.Y, p.Y), Math.Max(m_max.Z, p.Z));
        }

        public void AddExtents(Extents3d e)
        {
            AddPoint(e.m_min);
            AddPoint(e.m_max);
        }

        internal static IEnumerable<Point3d> Corners(Point3d a, Point3d b, Matrix3d m)
        {
            for (int i = 0; i < 8; i++)
                yield return new Point3d((i & 1) == 0 ? a.X : b.X, (i & 2) == 0 ? a.Y : b.Y, (i & 4) == 0 ? a.Z : b.Z).TransformBy(m);
        }

        internal static Extents3d FromPoints(IEnumerable<Point3d> points)
        {
            bool first = true;
            Extents3d e = new Extents3d();
            foreach (Point3d p in points)
            {
                if (first)
                {
                    e.m_min = e.m_max = p;
                    first = false;
                }
                else
                    e.AddPoint(p);
            }
            return e;
        }

        public bool IsEqualTo(Extents3d e) { return m_min.IsEqualTo(e.m_min) && m_max.IsEqualTo(e.m_max); }

        public static bool operator ==(Extents3d a, Extents3d b) { return a.IsEqualTo(b); }
        public static bool operator !=(Extents3d a, Extents3d b) { return !a.IsEqualTo(b); }
        public override bool Equals(object obj) { return obj is Extents3d && IsEqualTo((Extents3d)obj); }
        public override int GetHashCode() { return m_min.GetHashCode() ^ m_max.GetHashCode(); }

        public override string ToString()
        {
            return "(" + m_min + "," + m_max + ")";
        }
    }

    public partial class Point3dCollection : IList<Point3d>, IList
    {
        private readonly List<Point3d> m_points = new List<Point3d>();

        public Point3dCollection() { }

        public Point3dCollection(Point3d[] points)
        {
            m_points.AddRange(points);
        }

        public Point3d this[int index]
        {
            get { return m_points[index]; }
            set { m_points[index] = value; }
        }

        object IList.this[int index]
        {
            get { return m_points[index]; }
            set { m_points[index] = (Point3d)value; }
        }

        public int Count { get { return m_points.Count; } }
        public bool IsReadOnly { get { return false; } }
        bool IList.IsFixedSize { get { return false; } }
        bool ICollection.IsSynchronized { get { return false; } }
        object ICollection.SyncRoot { get { return m_points; } }

        public int Add(Point3d value)
        {
            m_points.Add(value);
            return m_points.Count - 1;
        }

        void ICollection<Point3d>.Add(Point3d item) { Add(item); }
        int IList.Add(object value) { return Add((Point3d)value); }
        public void Clear() { m_points.Clear(); }
        public bool Contains(Point3d value) { return m_points.Contains(value); }
        bool IList.Contains(object value) { return value is Point3d && Contains((Point3d)value); }
        public void CopyTo(Point3d[] array, int index) { m_points.CopyTo(array, index); }
        void ICollection.CopyTo(Array array, int index) { ((ICollection)m_points).CopyTo(array, index); }
        public int IndexOf(Point3d value) { return m_points.IndexOf(value); }
        int IList.IndexOf(object value) { return value is Point3d ? IndexOf((Point3d)value) : -1; }
        public void Insert(int index, Point3d value) { m_points.Insert(index, value); }
        void IList.Insert(int index, object value) { Insert(index, (Point3d)value); }
        public bool Remove(Point3d value) { return m_points.Remove(value); }
        void IList.Remove(object value) { if (value is Point3d) Remove((Point3d)value); }
        public void RemoveAt(int index) { m_points.RemoveAt(index); }
        public IEnumerator<Point3d> GetEnumerator() { return m_points.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return m_points.GetEnumerator(); }
    }

    public partial class Point2dCollection : IList<Point2d>
    {
        private readonly List<Point2d> m_points = new List<Point2d>();

        public Point2d this[int index]
        {
            get { return m_points[index]; }
            set { m_points[index] = value; }
        }

        public int Count { get { return m_points.Count; } }
        public bool IsReadOnly { get { return false; } }

        public int Add(Point2d value)
        {
            m_points.Add(value);
            return m_points.Count - 1;
        }

        void ICollection<Point2d>.Add(Point2d item) { Add(item); }
        public void Clear() { m_points.Clear(); }
        public bool Contains(Point2d value) { return m_points.Contains(value); }
        public void CopyTo(Point2d[] array, int index) { m_points.CopyTo(array, index); }
        public int IndexOf(Point2d value) { return m_points.IndexOf(value); }
        public void Insert(int index, Point2d value) { m_points.Insert(index, value); }
        public bool Remove(Point2d value) { return m_points.Remove(value); }
        public void RemoveAt(int index) { m_points.RemoveAt(index); }
        public IEnumerator<Point2d> GetEnumerator() { return m_points.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return m_points.GetEnumerator(); }
    }

    // A circular arc in the plane. Angles are measured from the reference vector, counter-clockwise
    // unless the arc runs clockwise; EndAngle > StartAngle always.
    public partial class CircularArc2d
    {
        private Point2d m_center;
        private double m_radius, m_start, m_end;
        private Vector2d m_ref;
        private bool m_clockwise;

        public CircularArc2d(Point2d center, double radius, double startAngle, double endAngle, Vector2d referenceVector, bool isClockWise)
        {
            m_center = center;
            m_radius = radius;
            m_start = startAngle;
            m_end = endAngle;
            m_ref = referenceVector.GetNormal();
            m_clockwise = isClockWise;
        }

        public double Radius { get { return m_radius; } }
        public double StartAngle { get { return m_start; } }
        public double EndAngle { get { return m_end; } }
    }
}
