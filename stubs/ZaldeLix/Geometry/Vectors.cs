// Stand-in for the CAD host's managed API: 2d/3d points and vectors with their math.
using System;

namespace EvnoTec.ZaldeLix.Geometry
{
    public partial struct Point2d
    {
        private readonly double m_x, m_y;

        public Point2d(double x, double y)
        {
            m_x = x;
            m_y = y;
        }

        public double X { get { return m_x; } }
        public double Y { get { return m_y; } }

        public Vector2d GetVectorTo(Point2d point)
        {
            return new Vector2d(point.m_x - m_x, point.m_y - m_y);
        }

        public double GetDistanceTo(Point2d point)
        {
            return GetVectorTo(point).Length;
        }

        public bool IsEqualTo(Point2d other) { return IsEqualTo(other, Tolerance.Global); }

        public bool IsEqualTo(Point2d other, Tolerance tol)
        {
            return GetDistanceTo(other) <= tol.EqualPoint;
        }

        public static Point2d operator +(Point2d p, Vector2d v) { return new Point2d(p.m_x + v.X, p.m_y + v.Y); }
        public static Point2d operator -(Point2d p, Vector2d v) { return new Point2d(p.m_x - v.X, p.m_y - v.Y); }
        public static bool operator ==(Point2d a, Point2d b) { return a.IsEqualTo(b); }
        public static bool operator !=(Point2d a, Point2d b) { return !a.IsEqualTo(b); }

        public override bool Equals(object obj) { return obj is Point2d && this == (Point2d)obj; }
        public override int GetHashCode() { return m_x.GetHashCode() ^ (m_y.GetHashCode() << 1); }

        public override string ToString()
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "({0},{1})", m_x, m_y);
        }
    }

    public partial struct Vector2d
    {
        private readonly double m_x, m_y;

        public Vector2d(double x, double y)
        {
            m_x = x;
            m_y = y;
        }

        public double X { get { return m_x; } }
        public double Y { get { return m_y; } }
        public double Length { get { return Math.Sqrt(m_x * m_x + m_y * m_y); } }

        public static Vector2d XAxis { get { return new Vector2d(1, 0); } }

        // Angle from the X axis, 0..2pi.
        public double Angle
        {
            get
            {
                double a = Math.Atan2(m_y, m_x);
                return a < 0 ? a + 2 * Math.PI : a;
            }
        }

        // Unsigned angle between the two vectors, 0..pi.
        public double GetAngleTo(Vector2d v)
        {
            double len = Length * v.Length;
            if (len == 0)
                return 0;
            double c = DotProduct(v) / len;
            return Math.Acos(Math.Max(-1, Math.Min(1, c)));
        }

        public double DotProduct(Vector2d v) { return m_x * v.m_x + m_y * v.m_y; }

        public Vector2d GetNormal()
        {
            double len = Length;
            return len == 0 ? this : new Vector2d(m_x / len, m_y / len);
        }

        public bool IsEqualTo(Vector2d v) { return (this - v).Length <= Tolerance.Global.EqualVector; }

        public static Vector2d operator -(Vector2d a, Vector2d b) { return new Vector2d(a.m_x - b.m_x, a.m_y - b.m_y); }
        public static Vector2d operator *(Vector2d a, double s) { return new Vector2d(a.m_x * s, a.m_y * s); }
        public static Vector2d operator /(Vector2d a, double s) { return new Vector2d(a.m_x / s, a.m_y / s); }
        public static bool operator ==(Vector2d a, Vector2d b) { return a.IsEqualTo(b); }
        public static bool operator !=(Vector2d a, Vector2d b) { return !a.IsEqualTo(b); }

        public override bool Equals(object obj) { return obj is Vector2d && this == (Vector2d)obj; }
        public override int GetHashCode() { return m_x.GetHashCode() ^ (m_y.GetHashCode() << 1); }

        public override string ToString()
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "({0},{1})", m_x, m_y);
        }
    }

    public partial struct Point3d
    {
        private readonly double m_x, m_y, m_z;

        public Point3d(double x, double y, double z)
        {
            m_x = x;
            m_y = y;
            m_z = z;
        }

        public double X { get { return m_x; } }
        public double Y { get { return m_y; } }
        public double Z { get { return m_z; } }

        public static Point3d Origin { get { return new Point3d(0, 0, 0); } }

        public Point3d TransformBy(Matrix3d m)
        {
            return m.Apply(this);
        }

        public Vector3d GetVectorTo(Point3d p)
        {
            return new Vector3d(p.m_x - m_x, p.m_y - m_y, p.m_z - m_z);
        }

        public double DistanceTo(Point3d p)
        {
            return GetVectorTo(p).Length;
        }

        public Vector3d GetAsVector() { return new Vector3d(m_x, m_y, m_z); }

        // The point's coordinates in the plane's own coordinate system.
        public Point2d Convert2d(Plane plane)
        {
            CoordinateSystem3d cs = plane.GetCoordinateSystem();
            Vector3d d = cs.Origin.GetVectorTo(this);
            return new Point2d(d.DotProduct(cs.Xaxis), d.DotProduct(cs.Yaxis));
        }

        public bool IsEqualTo(Point3d p) { return IsEqualTo(p, Tolerance.Global); }

        public bool IsEqualTo(Point3d p, Tolerance tol)
        {
            return DistanceTo(p) <= tol.EqualPoint;
        }

        public static Point3d operator +(Point3d p, Vector3d v) { return new Point3d(p.m_x + v.X, p.m_y + v.Y, p.m_z + v.Z); }
        public static Vector3d operator -(Point3d a, Point3d b) { return new Vector3d(a.m_x - b.m_x, a.m_y - b.m_y, a.m_z - b.m_z); }
        public static bool operator ==(Point3d a, Point3d b) { return a.IsEqualTo(b); }
        public static bool operator !=(Point3d a, Point3d b) { return !a.IsEqualTo(b); }

        public override bool Equals(object obj) { return obj is Point3d && this == (Point3d)obj; }
        public override int GetHashCode() { return m_x.GetHashCode() ^ (m_y.GetHashCode() << 1) ^ (m_z.GetHashCode() << 2); }

        public override string ToString()
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", m_x, m_y, m_z);
        }
    }

    public partial struct Vector3d
    {
        private readonly double m_x, m_y, m_z;

        public Vector3d(double x, double y, double z)
        {
            m_x = x;
            m_y = y;
            m_z = z;
        }

        public double X { get { return m_x; } }
        public double Y { get { return m_y; } }
        public double Z { get { return m_z; } }
        public double Length { get { return Math.Sqrt(m_x * m_x + m_y * m_y + m_z * m_z); } }

        public static Vector3d XAxis { get { return new Vector3d(1, 0, 0); } }
        public static Vector3d YAxis { get { return new Vector3d(0, 1, 0); } }
        public static Vector3d ZAxis { get { return new Vector3d(0, 0, 1); } }

        public Vector3d CrossProduct(Vector3d v)
        {
            return new Vector3d(m_y * v.m_z - m_z * v.m_y, m_z * v.m_x - m_x * v.m_z, m_x * v.m_y - m_y * v.m_x);
        }

        public double DotProduct(Vector3d v) { return m_x * v.m_x + m_y * v.m_y + m_z * v.m_z; }

        public Vector3d GetNormal()
        {
            double len = Length;
            return len == 0 ? this : new Vector3d(m_x / len, m_y / len, m_z / len);
        }

        public Vector3d TransformBy(Matrix3d m)
        {
            return m.Apply(this);
        }

        // Any vector at right angles to this one (the arbitrary-axis rule for a normal).
        public Vector3d GetPerpendicularVector()
        {
            Vector3d n = GetNormal();
            Vector3d x = (Math.Abs(n.m_x) < 1.0 / 64 && Math.Abs(n.m_y) < 1.0 / 64) ? YAxis.CrossProduct(n) : ZAxis.CrossProduct(n);
            return x.GetNormal();
        }

        public bool IsEqualTo(Vector3d v) { return (this - v).Length <= Tolerance.Global.EqualPoint; }

        public static Vector3d operator -(Vector3d a, Vector3d b) { return new Vector3d(a.m_x - b.m_x, a.m_y - b.m_y, a.m_z - b.m_z); }
        public static Vector3d operator -(Vector3d a) { return new Vector3d(-a.m_x, -a.m_y, -a.m_z); }
        public static Vector3d operator *(Vector3d a, double s) { return new Vector3d(a.m_x * s, a.m_y * s, a.m_z * s); }
        public static Vector3d operator /(Vector3d a, double s) { return new Vector3d(a.m_x / s, a.m_y / s, a.m_z / s); }
        public static bool operator ==(Vector3d a, Vector3d b) { return a.IsEqualTo(b); }
        public static bool operator !=(Vector3d a, Vector3d b) { return !a.IsEqualTo(b); }

        public override bool Equals(object obj) { return obj is Vector3d && this == (Vector3d)obj; }
        public override int GetHashCode() { return m_x.GetHashCode() ^ (m_y.GetHashCode() << 1) ^ (m_z.GetHashCode() << 2); }

        public override string ToString()
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", m_x, m_y, m_z);
        }
    }

    public partial struct Scale3d
    {
        private readonly double m_x, m_y, m_z;

        public Scale3d(double factor) : this(factor, factor, factor) { }

        public Scale3d(double x, double y, double z)
        {
            m_x = x;
            m_y = y;
            m_z = z;
        }

        public double X { get { return m_x; } }
        public double Y { get { return m_y; } }
        public double Z { get { return m_z; } }

        public override string ToString()
        {
            return string.Format(System.Globalization.CultureInfo.InvariantCulture, "({0},{1},{2})", m_x, m_y, m_z);
        }
    }
}
