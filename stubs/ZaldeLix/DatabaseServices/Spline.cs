// Stand-in for the CAD host's managed API: NURBS spline (control points, knots, weights).
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial class Spline : Curve
    {
        private int m_degree = 3;
        private Point3d[] m_points = new Point3d[0];
        private double[] m_knots = new double[0];
        private double[] m_weights = new double[0];

        public override double StartParam { get { return m_knots.Length == 0 ? 0 : m_knots[m_degree]; } }
        public override double EndParam { get { return m_knots.Length == 0 ? 0 : m_knots[m_knots.Length - m_degree - 1]; } }

        // de Boor's algorithm in homogeneous coordinates.
        public override Point3d GetPointAtParameter(double t)
        {
            if (m_points.Length == 0)
                throw new Runtime.Exception(Runtime.ErrorStatus.InvalidInput);
            int p = m_degree;
            t = Clamp(t, StartParam, EndParam);
            int k = p;
            while (k < m_points.Length - 1 && t >= m_knots[k + 1])
                k++;
            double[,] d = new double[p + 1, 4];
            for (int j = 0; j <= p; j++)
            {
                int i = Math.Max(0, Math.Min(m_points.Length - 1, j + k - p));
                double w = m_weights[i];
                d[j, 0] = m_points[i].X * w;
                d[j, 1] = m_points[i].Y * w;
                d[j, 2] = m_points[i].Z * w;
                d[j, 3] = w;
            }
            for (int r = 1; r <= p; r++)
                for (int j = p; j >= r; j--)
                {
                    double lo = m_knots[j + k - p], hi = m_knots[j + 1 + k - r];
                    double alpha = hi == lo ? 0 : (t - lo) / (hi - lo);
                    for (int c = 0; c < 4; c++)
                        d[j, c] = (1 - alpha) * d[j - 1, c] + alpha * d[j, c];
                }
            return new Point3d(d[p, 0] / d[p, 3], d[p, 1] / d[p, 3], d[p, 2] / d[p, 3]);
        }

        private const int Samples = 256;

        private double Step { get { return (EndParam - StartParam) / Samples; } }

        public override double GetDistanceAtParameter(double value)
        {
            double s = 0;
            double t0 = StartParam, step = Step;
            Point3d prev = GetPointAtParameter(t0);
            for (double t = t0 + step; t < value - 1e-12; t += step)
            {
                Point3d p = GetPointAtParameter(t);
                s += prev.DistanceTo(p);
                prev = p;
            }
            return s + prev.DistanceTo(GetPointAtParameter(value));
        }

        public override double GetParameterAtDistance(double dist)
        {
            double s = 0, step = Step;
            Point3d prev = GetPointAtParameter(StartParam);
            for (double t = StartParam + step; t <= EndParam + 1e-12; t += step)
            {
                Point3d p = GetPointAtParameter(t);
                double len = prev.DistanceTo(p);
                if (s + len >= dist)
                    return t - step + (len == 0 ? 0 : step * (dist - s) / len);
                s += len;
                prev = p;
            }
            return EndParam;
        }

        internal override double ClosestParameter(Point3d point)
        {
            double best = StartParam, bestD = double.MaxValue, step = Step;
            for (int i = 0; i <= Samples; i++)
            {
                double t = StartParam + i * step;
                double d = GetPointAtParameter(t).DistanceTo(point);
                if (d < bestD)
                {
                    bestD = d;
                    best = t;
                }
            }
            // Refine by bisection of the neighbourhood.
            double lo = Math.Max(StartParam, best - step), hi = Math.Min(EndParam, best + step);
            for (int i = 0; i < 60; i++)
            {
                double m1 = lo + (hi - lo) / 3, m2 = hi - (hi - lo) / 3;
                if (GetPointAtParameter(m1).DistanceTo(point) < GetPointAtParameter(m2).DistanceTo(point))
                    hi = m2;
                else
                    lo = m1;
            }
            return (lo + hi) / 2;
        }

        internal override IEnumerable<Point3d> ExtentPoints()
        {
            if (m_points.Length == 0)
                yield break;
            for (int i = 0; i <= Samples; i++)
                yield return GetPointAtParameter(StartParam + i * Step);
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            for (int i = 0; i < m_points.Length; i++)
                m_points[i] = m_points[i].TransformBy(m);
        }

        internal override Spline ToSpline()
        {
            return (Spline)Clone();
        }

        // Straight segments through points of the spline, finer where it turns.
        public Curve ToPolyline()
        {
            Polyline pl = new Polyline();
            int n = Math.Max(8, (m_points.Length - 1) * 16);
            for (int i = 0; i <= n; i++)
            {
                Point3d p = GetPointAtParameter(StartParam + (EndParam - StartParam) * i / n);
                pl.AddVertexAt(pl.NumberOfVertices, new Point2d(p.X, p.Y), 0, 0, 0);
            }
            return WithPropertiesOf(pl);
        }
    }
}

namespace EvnoTec.ZaldeLix.Geometry
{
    public partial class DoubleCollection : List<double> { }
}
