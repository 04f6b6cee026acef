// Stand-in for the CAD host's managed API: 4x4 transform matrix, coordinate systems and planes.
using System;

namespace EvnoTec.ZaldeLix.Geometry
{
    public partial struct Matrix3d
    {
        // Row-major 4x4; null stands for the identity (the default value).
        private readonly double[] m_e;

        public Matrix3d(double[] data)
        {
            if (data == null || data.Length != 16)
                throw new ArgumentException("16 values expected", "data");
            m_e = (double[])data.Clone();
        }

        public double this[int row, int column]
        {
            get { return m_e == null ? (row == column ? 1.0 : 0.0) : m_e[row * 4 + column]; }
        }

        public static Matrix3d Identity
        {
            get { return new Matrix3d(new double[] { 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1 }); }
        }

        public static Matrix3d Displacement(Vector3d v)
        {
            return new Matrix3d(new double[] { 1, 0, 0, v.X, 0, 1, 0, v.Y, 0, 0, 1, v.Z, 0, 0, 0, 1 });
        }

        // Rotation by angle (radians, counter-clockwise looking down the axis) about the axis through center.
        public static Matrix3d Rotation(double angle, Vector3d axis, Point3d center)
        {
            Vector3d u = axis.GetNormal();
            double c = Math.Cos(angle), s = Math.Sin(angle), t = 1 - c;
            double x = u.X, y = u.Y, z = u.Z;
            double[] r = {
                t * x * x + c, t * x * y - s * z, t * x * z + s * y,
                t * x * y + s * z, t * y * y + c, t * y * z - s * x,
                t * x * z - s * y, t * y * z + s * x, t * z * z + c };
            double tx = center.X - (r[0] * center.X + r[1] * center.Y + r[2] * center.Z);
            double ty = center.Y - (r[3] * center.X + r[4] * center.Y + r[5] * center.Z);
            double tz = center.Z - (r[6] * center.X + r[7] * center.Y + r[8] * center.Z);
            return new Matrix3d(new double[] { r[0], r[1], r[2], tx, r[3], r[4], r[5], ty, r[6], r[7], r[8], tz, 0, 0, 0, 1 });
        }

        // The matrix that maps the "from" coordinate system onto the "to" one.
        public static Matrix3d AlignCoordinateSystem(Point3d fromOrigin, Vector3d fromXAxis, Vector3d fromYAxis, Vector3d fromZAxis,
            Point3d toOrigin, Vector3d toXAxis, Vector3d toYAxis, Vector3d toZAxis)
        {
            Matrix3d from = FromAxes(fromOrigin, fromXAxis, fromYAxis, fromZAxis);
            Matrix3d to = FromAxes(toOrigin, toXAxis, toYAxis, toZAxis);
            return to * from.Inverse();
        }

        private static Matrix3d FromAxes(Point3d o, Vector3d x, Vector3d y, Vector3d z)
        {
            return new Matrix3d(new double[] { x.X, y.X, z.X, o.X, x.Y, y.Y, z.Y, o.Y, x.Z, y.Z, z.Z, o.Z, 0, 0, 0, 1 });
        }

        public CoordinateSystem3d CoordinateSystem3d
        {
            get
            {
                return new CoordinateSystem3d(new Point3d(this[0, 3], this[1, 3], this[2, 3]),
                    new Vector3d(this[0, 0], this[1, 0], this[2, 0]), new Vector3d(this[0, 1], this[1, 1], this[2, 1]));
            }
        }

        public double Determinant
        {
            get
            {
                return this[0, 0] * (this[1, 1] * this[2, 2] - this[1, 2] * this[2, 1])
                     - this[0, 1] * (this[1, 0] * this[2, 2] - this[1, 2] * this[2, 0])
                     + this[0, 2] * (this[1, 0] * this[2, 1] - this[1, 1] * this[2, 0]);
            }
        }

        // Uniform scale part of the matrix (length of the transformed X axis).
        public double GetScale()
        {
            return new Vector3d(this[0, 0], this[1, 0], this[2, 0]).Length;
        }

        public Matrix3d Inverse()
        {
            double[] a = new double[16];
            double[] inv = new double[16];
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                {
                    a[i * 4 + j] = this[i, j];
                    inv[i * 4 + j] = i == j ? 1 : 0;
                }
            for (int col = 0; col < 4; col++)
            {
                int pivot = col;
                for (int r = col + 1; r < 4; r++)
                    if (Math.Abs(a[r * 4 + col]) > Math.Abs(a[pivot * 4 + col]))
                        pivot = r;
                if (Math.Abs(a[pivot * 4 + col]) < 1e-300)
                    throw new Runtime.Exception(Runtime.ErrorStatus.DegenerateGeometry, "Matrix is singular");
                if (pivot != col)
                    for (int k = 0; k < 4; k++)
                    {
                        double t = a[col * 4 + k]; a[col * 4 + k] = a[pivot * 4 + k]; a[pivot * 4 + k] = t;
                        t = inv[col * 4 + k]; inv[col * 4 + k] = inv[pivot * 4 + k]; inv[pivot * 4 + k] = t;
                    }
                double p = a[col * 4 + col];
                for (int k = 0; k < 4; k++)
                {
                    a[col * 4 + k] /= p;
                    inv[col * 4 + k] /= p;
                }
                for (int r = 0; r < 4; r++)
                {
                    if (r == col)
                        continue;
                    double f = a[r * 4 + col];
                    if (f == 0)
                        continue;
                    for (int k = 0; k < 4; k++)
                    {
                        a[r * 4 + k] -= f * a[col * 4 + k];
                        inv[r * 4 + k] -= f * inv[col * 4 + k];
                    }
                }
            }
            return new Matrix3d(inv);
        }

        public double[] ToArray()
        {
            double[] r = new double[16];
            for (int i = 0; i < 16; i++)
                r[i] = this[i / 4, i % 4];
            return r;
        }

        internal Point3d Apply(Point3d p)
        {
            double w = this[3, 0] * p.X + this[3, 1] * p.Y + this[3, 2] * p.Z + this[3, 3];
            if (w == 0)
                w = 1;
            return new Point3d(
                (this[0, 0] * p.X + this[0, 1] * p.Y + this[0, 2] * p.Z + this[0, 3]) / w,
                (this[1, 0] * p.X + this[1, 1] * p.Y + this[1, 2] * p.Z + this[1, 3]) / w,
                (this[2, 0] * p.X + this[2, 1] * p.Y + this[2, 2] * p.Z + this[2, 3]) / w);
        }

        internal Vector3d Apply(Vector3d v)
        {
            return new Vector3d(
                this[0, 0] * v.X + this[0, 1] * v.Y + this[0, 2] * v.Z,
                this[1, 0] * v.X + this[1, 1] * v.Y + this[1, 2] * v.Z,
                this[2, 0] * v.X + this[2, 1] * v.Y + this[2, 2] * v.Z);
        }

        public static Matrix3d operator *(Matrix3d a, Matrix3d b)
        {
            double[] r = new double[16];
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                {
                    double s = 0;
                    for (int k = 0; k < 4; k++)
                        s += a[i, k] * b[k, j];
                    r[i * 4 + j] = s;
                }
            return new Matrix3d(r);
        }

        public bool IsEqualTo(Matrix3d m)
        {
            for (int i = 0; i < 4; i++)
                for (int j = 0; j < 4; j++)
                    if (Math.Abs(this[i, j] - m[i, j]) > 1e-10)
                        return false;
            return true;
        }

        public static bool operator ==(Matrix3d a, Matrix3d b) { return a.IsEqualTo(b); }
        public static bool operator !=(Matrix3d a, Matrix3d b) { return !a.IsEqualTo(b); }
        public override bool Equals(object obj) { return obj is Matrix3d && IsEqualTo((Matrix3d)obj); }
        public override int GetHashCode() { return 0; }

        public override string ToString()
        {
            return "(" + string.Join(",", Array.ConvertAll(ToArray(), d => d.ToString(System.Globalization.CultureInfo.InvariantCulture))) + ")";
        }
    }

    public partial struct CoordinateSystem3d
    {
        private readonly Point3d m_origin;
        private readonly Vector3d m_x, m_y;

        public CoordinateSystem3d(Point3d origin, Vector3d xAxis, Vector3d yAxis)
        {
            m_origin = origin;
            m_x = xAxis;
            m_y = yAxis;
        }

        public Point3d Origin { get { return m_origin; } }
        public Vector3d Xaxis { get { return m_x; } }
        public Vector3d Yaxis { get { return m_y; } }
    }

    public partial class Plane
    {
        private Point3d m_origin;
        private Vector3d m_normal;

        public Plane()
            : this(Point3d.Origin, Vector3d.ZAxis)
        {
        }

        public Plane(Point3d origin, Vector3d normal)
        {
            m_origin = origin;
            m_normal = normal.GetNormal();
        }

        // Origin and axes of the plane (X by the arbitrary-axis rule for its normal).
        public CoordinateSystem3d GetCoordinateSystem()
        {
            Vector3d x = m_normal.GetPerpendicularVector();
            Vector3d y = m_normal.CrossProduct(x).GetNormal();
            return new CoordinateSystem3d(m_origin, x, y);
        }
    }
}
