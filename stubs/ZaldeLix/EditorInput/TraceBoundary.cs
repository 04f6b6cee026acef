// Stand-in for the CAD host's managed API: boundary tracing. The visible curves of the current space
// are split where they meet; the smallest closed region around the seed point becomes a polyline.
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed partial class Editor
    {
        // The closed polyline round the smallest region that holds the point (world XY), or an
        // empty collection when no curves enclose it. Islands are not traced.
        public DBObjectCollection TraceBoundary(Point3d seedPoint, bool detectIslands)
        {
            DBObjectCollection result = new DBObjectCollection();
            Database db = m_doc.Database;
            List<BoundarySegment> segs = new List<BoundarySegment>();
            BlockTableRecord space = db.Find(db.CurrentSpaceId.Value) as BlockTableRecord;
            foreach (ObjectId id in space)
            {
                Entity ent = db.Find(id.Value) as Entity;
                if (ent != null && ent.Visible && !OnHiddenLayer(ent))
                    BoundarySegment.Collect(ent, segs, 0);
            }
            Polyline pl = BoundaryTracer.Trace(segs, new Point2d(seedPoint.X, seedPoint.Y));
            if (pl != null)
            {
                pl.SetDatabaseDefaults(db);
                result.Add(pl);
            }
            return result;
        }

        private static bool OnHiddenLayer(Entity ent)
        {
            LayerTableRecord layer = ent.LayerId.IsValid ? ent.LayerId.Database.Find(ent.LayerId.Value) as LayerTableRecord : null;
            return layer != null && (layer.IsOff || layer.IsFrozen);
        }
    }

    // A straight piece or a counter-clockwise arc piece in the XY plane.
    internal sealed class BoundarySegment
    {
        public Point2d A, B;
        public bool IsArc;
        public Point2d Center;
        public double Radius, Start, Sweep;

        public static BoundarySegment Line(Point2d a, Point2d b)
        {
            return new BoundarySegment { A = a, B = b };
        }

        public static BoundarySegment Arc(Point2d c, double r, double start, double sweep)
        {
            BoundarySegment s = new BoundarySegment { IsArc = true, Center = c, Radius = r, Start = start, Sweep = sweep };
            s.A = s.At(0);
            s.B = s.At(1);
            return s;
        }

        public Point2d At(double t)
        {
            if (!IsArc)
                return new Point2d(A.X + (B.X - A.X) * t, A.Y + (B.Y - A.Y) * t);
            double ang = Start + Sweep * t;
            return new Point2d(Center.X + Radius * Math.Cos(ang), Center.Y + Radius * Math.Sin(ang));
        }

        // Direction of travel at parameter t.
        public double TangentAngle(double t)
        {
            if (!IsArc)
                return Math.Atan2(B.Y - A.Y, B.X - A.X);
            return Start + Sweep * t + Math.PI / 2;
        }

        public double Length { get { return IsArc ? Radius * Sweep : A.GetDistanceTo(B); } }

        // Parameter 0..1 of a point on the segment.
        public double ParamOf(Point2d p)
        {
            if (!IsArc)
            {
                Vector2d ab = A.GetVectorTo(B);
                double len2 = ab.DotProduct(ab);
                return len2 == 0 ? 0 : A.GetVectorTo(p).DotProduct(ab) / len2;
            }
            double a = Curve.NormAngle(Math.Atan2(p.Y - Center.Y, p.X - Center.X) - Start);
            if (a > Sweep + 1e-9 && a > Math.PI + Sweep / 2)
                a -= 2 * Math.PI;
            return a / Sweep;
        }

        public BoundarySegment Part(double t0, double t1)
        {
            return IsArc ? Arc(Center, Radius, Start + Sweep * t0, Sweep * (t1 - t0)) : Line(At(t0), At(t1));
        }

        // Curves of the entity as segments (block references through their parts).
        public static void Collect(Entity ent, List<BoundarySegment> segs, int depth)
        {
            if (ent is Line)
            {
                Line l = (Line)ent;
                segs.Add(Line(new Point2d(l.StartPoint.X, l.StartPoint.Y), new Point2d(l.EndPoint.X, l.EndPoint.Y)));
            }
            else if (ent is Arc)
            {
                Arc a = (Arc)ent;
                segs.Add(Arc(new Point2d(a.Center.X, a.Center.Y), a.Radius, a.StartAngle, a.TotalAngle));
            }
            else if (ent is Circle)
            {
                Circle c = (Circle)ent;
                Point2d center = new Point2d(c.Center.X, c.Center.Y);
                segs.Add(Arc(center, c.Radius, 0, Math.PI));
                segs.Add(Arc(center, c.Radius, Math.PI, Math.PI));
            }
            else if (ent is Polyline || ent is BlockReference)
            {
                if (depth > 8)
                    return;
                DBObjectCollection parts = new DBObjectCollection();
                ent.Explode(parts);
                foreach (DBObject o in parts)
                    if (o is Entity)
                        Collect((Entity)o, segs, depth + 1);
            }
            else if (ent is Curve)
            {
                Curve c = (Curve)ent;
                const int n = 64;
                Point3d prev = c.GetPointAtParameter(c.StartParam);
                for (int i = 1; i <= n; i++)
                {
                    Point3d p = c.GetPointAtParameter(c.StartParam + (c.EndParam - c.StartParam) * i / n);
                    segs.Add(Line(new Point2d(prev.X, prev.Y), new Point2d(p.X, p.Y)));
                    prev = p;
                }
            }
        }
    }

    internal static class BoundaryTracer
    {
        private sealed class HalfEdge
        {
            public int From, To;
            public BoundarySegment Seg;
            public bool Forward;
            public double Angle;
            public HalfEdge Twin, Next;
            public bool Used;
        }

        public static Polyline Trace(List<BoundarySegment> segs, Point2d seed)
        {
            if (segs.Count == 0)
                return null;
            double scale = 1;
            foreach (BoundarySegment s in segs)
                scale = Math.Max(scale, Math.Max(Math.Abs(s.A.X) + Math.Abs(s.A.Y), Math.Abs(s.B.X) + Math.Abs(s.B.Y)));
            double tol = 1e-8 * scale;

            // Split every segment where another one meets it.
            List<double>[] cuts = new List<double>[segs.Count];
            for (int i = 0; i < segs.Count; i++)
                cuts[i] = new List<double> { 0, 1 };
            for (int i = 0; i < segs.Count; i++)
                for (int j = i + 1; j < segs.Count; j++)
                    foreach (Point2d p in Intersections(segs[i], segs[j], tol))
                    {
                        cuts[i].Add(Clamp01(segs[i].ParamOf(p)));
                        cuts[j].Add(Clamp01(segs[j].ParamOf(p)));
                    }

            List<Point2d> vertices = new List<Point2d>();
            List<HalfEdge> edges = new List<HalfEdge>();
            for (int i = 0; i < segs.Count; i++)
            {
                cuts[i].Sort();
                for (int k = 0; k + 1 < cuts[i].Count; k++)
                {
                    double t0 = cuts[i][k], t1 = cuts[i][k + 1];
                    BoundarySegment part = segs[i].Part(t0, t1);
                    if (part.Length <= tol * 10)
                        continue;
                    int a = Vertex(vertices, part.A, tol * 100), b = Vertex(vertices, part.B, tol * 100);
                    if (a == b || Duplicate(edges, a, b, part))
                        continue;
                    HalfEdge f = new HalfEdge { From = a, To = b, Seg = part, Forward = true, Angle = part.TangentAngle(0) };
                    HalfEdge r = new HalfEdge { From = b, To = a, Seg = part, Forward = false, Angle = part.TangentAngle(1) + Math.PI };
                    f.Twin = r;
                    r.Twin = f;
                    edges.Add(f);
                    edges.Add(r);
                }
            }

            // Drop dangling pieces: ends that meet nothing cannot bound a region.
            bool pruned = true;
            while (pruned)
            {
                pruned = false;
                int[] degree = new int[vertices.Count];
                foreach (HalfEdge e in edges)
                    degree[e.From]++;
                int before = edges.Count;
                edges.RemoveAll(e => degree[e.From] < 2 || degree[e.To] < 2);
                pruned = edges.Count != before;
            }

            // Around each vertex the next edge of a face is the one just clockwise of the way back.
            Dictionary<int, List<HalfEdge>> outgoing = new Dictionary<int, List<HalfEdge>>();
            foreach (HalfEdge e in edges)
            {
                e.Angle = Curve.NormAngle(e.Angle);
                List<HalfEdge> list;
                if (!outgoing.TryGetValue(e.From, out list))
                    outgoing[e.From] = list = new List<HalfEdge>();
                list.Add(e);
            }
            foreach (List<HalfEdge> list in outgoing.Values)
                list.Sort((x, y) => x.Angle.CompareTo(y.Angle));
            foreach (HalfEdge e in edges)
            {
                List<HalfEdge> around = outgoing[e.To];
                int i = around.IndexOf(e.Twin);
                e.Next = around[(i - 1 + around.Count) % around.Count];
            }

            List<HalfEdge> best = null;
            double bestArea = double.MaxValue;
            foreach (HalfEdge start in edges)
            {
                if (start.Used)
                    continue;
                List<HalfEdge> face = new List<HalfEdge>();
                HalfEdge e = start;
                while (e != null && !e.Used)
                {
                    e.Used = true;
                    face.Add(e);
                    e = e.Next;
                }
                if (e != start)
                    continue;
                double area = Area(face, vertices);
                if (area > tol && area < bestArea && Contains(face, seed))
                {
                    bestArea = area;
                    best = face;
                }
            }
            if (best == null)
                return null;

            Polyline pl = new Polyline();
            foreach (HalfEdge e in best)
            {
                double bulge = e.Seg.IsArc ? Math.Tan(e.Seg.Sweep / 4) * (e.Forward ? 1 : -1) : 0;
                pl.AddVertexAt(pl.NumberOfVertices, vertices[e.From], bulge, 0, 0);
            }
            pl.Closed = true;
            return pl;
        }

        private static double Clamp01(double t)
        {
            return t < 0 ? 0 : t > 1 ? 1 : t;
        }

        private static int Vertex(List<Point2d> vertices, Point2d p, double tol)
        {
            for (int i = 0; i < vertices.Count; i++)
                if (vertices[i].GetDistanceTo(p) <= tol)
                    return i;
            vertices.Add(p);
            return vertices.Count - 1;
        }

        private static bool Duplicate(List<HalfEdge> edges, int a, int b, BoundarySegment part)
        {
            Point2d mid = part.At(0.5);
            foreach (HalfEdge e in edges)
                if (e.Forward && ((e.From == a && e.To == b) || (e.From == b && e.To == a)) && e.Seg.At(0.5).GetDistanceTo(mid) < 1e-6 * Math.Max(1, part.Length))
                    return true;
            return false;
        }

        private static double Area(List<HalfEdge> face, List<Point2d> vertices)
        {
            double a = 0;
            foreach (HalfEdge e in face)
            {
                Point2d p = vertices[e.From], q = vertices[e.To];
                a += (p.X * q.Y - q.X * p.Y) / 2;
                if (e.Seg.IsArc)
                {
                    double sweep = e.Forward ? e.Seg.Sweep : -e.Seg.Sweep;
                    a += e.Seg.Radius * e.Seg.Radius * (sweep - Math.Sin(sweep)) / 2;
                }
            }
            return a;
        }

        private static bool Contains(List<HalfEdge> face, Point2d p)
        {
            List<Point2d> poly = new List<Point2d>();
            foreach (HalfEdge e in face)
            {
                int n = e.Seg.IsArc ? 32 : 1;
                for (int i = 0; i < n; i++)
                    poly.Add(e.Seg.At(e.Forward ? (double)i / n : 1 - (double)i / n));
            }
            bool inside = false;
            for (int i = 0, j = poly.Count - 1; i < poly.Count; j = i++)
                if ((poly[i].Y > p.Y) != (poly[j].Y > p.Y)
                    && p.X < (poly[j].X - poly[i].X) * (p.Y - poly[i].Y) / (poly[j].Y - poly[i].Y) + poly[i].X)
                    inside = !inside;
            return inside;
        }

        // Points where the two segments meet (touching ends included).
        private static IEnumerable<Point2d> Intersections(BoundarySegment s, BoundarySegment t, double tol)
        {
            List<Point2d> pts = new List<Point2d>();
            if (!s.IsArc && !t.IsArc)
            {
                Vector2d r = s.A.GetVectorTo(s.B), q = t.A.GetVectorTo(t.B);
                double den = r.X * q.Y - r.Y * q.X;
                Vector2d w = s.A.GetVectorTo(t.A);
                if (Math.Abs(den) > 1e-12 * r.Length * q.Length)
                {
                    double u = (w.X * q.Y - w.Y * q.X) / den, v = (w.X * r.Y - w.Y * r.X) / den;
                    double eu = tol / Math.Max(r.Length, 1e-300), ev = tol / Math.Max(q.Length, 1e-300);
                    if (u >= -eu && u <= 1 + eu && v >= -ev && v <= 1 + ev)
                        pts.Add(s.At(Clamp01(u)));
                }
                else
                {
                    // Overlapping collinear pieces meet at each other's ends.
                    foreach (Point2d p in new[] { t.A, t.B })
                        if (OnSegment(s, p, tol)) pts.Add(p);
                    foreach (Point2d p in new[] { s.A, s.B })
                        if (OnSegment(t, p, tol)) pts.Add(p);
                }
            }
            else if (s.IsArc && t.IsArc)
            {
                double d = s.Center.GetDistanceTo(t.Center);
                if (d < tol)
                {
                    foreach (Point2d p in new[] { t.A, t.B })
                        if (OnSegment(s, p, tol)) pts.Add(p);
                    foreach (Point2d p in new[] { s.A, s.B })
                        if (OnSegment(t, p, tol)) pts.Add(p);
                }
                else if (d <= s.Radius + t.Radius + tol && d >= Math.Abs(s.Radius - t.Radius) - tol)
                {
                    double a = (s.Radius * s.Radius - t.Radius * t.Radius + d * d) / (2 * d);
                    double h = Math.Sqrt(Math.Max(0, s.Radius * s.Radius - a * a));
                    Vector2d dir = s.Center.GetVectorTo(t.Center) / d;
                    Point2d m = s.Center + dir * a;
                    Vector2d perp = new Vector2d(-dir.Y, dir.X);
                    foreach (Point2d p in h < tol ? new[] { m } : new[] { m + perp * h, m - perp * h })
                        if (OnSegment(s, p, tol) && OnSegment(t, p, tol)) pts.Add(p);
                }
            }
            else
            {
                BoundarySegment line = s.IsArc ? t : s, arc = s.IsArc ? s : t;
                Vector2d dv = line.A.GetVectorTo(line.B);
                Vector2d f = arc.Center.GetVectorTo(line.A);
                double A = dv.DotProduct(dv), B = 2 * f.DotProduct(dv), C = f.DotProduct(f) - arc.Radius * arc.Radius;
                double disc = B * B - 4 * A * C;
                if (A > 0 && disc >= -tol * tol * A * 4)
                {
                    double sq = Math.Sqrt(Math.Max(0, disc));
                    foreach (double u in sq == 0 ? new[] { -B / (2 * A) } : new[] { (-B - sq) / (2 * A), (-B + sq) / (2 * A) })
                    {
                        Point2d p = line.At(u);
                        if (OnSegment(line, p, tol) && OnSegment(arc, p, tol))
                            pts.Add(p);
                    }
                }
            }
            return pts;
        }

        private static bool OnSegment(BoundarySegment s, Point2d p, double tol)
        {
            if (!s.IsArc)
            {
                double len = s.Length;
                double t = s.ParamOf(p);
                return t >= -tol / Math.Max(len, 1e-300) && t <= 1 + tol / Math.Max(len, 1e-300) && s.At(Clamp01(t)).GetDistanceTo(p) <= tol * 10;
            }
            if (Math.Abs(s.Center.GetDistanceTo(p) - s.Radius) > tol * 10)
                return false;
            double a = Curve.NormAngle(Math.Atan2(p.Y - s.Center.Y, p.X - s.Center.X) - s.Start);
            double e = tol / Math.Max(s.Radius, 1e-300);
            return a <= s.Sweep + e || a >= 2 * Math.PI - e;
        }
    }
}
