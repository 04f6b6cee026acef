// Stand-in for the CAD host's managed API: block references and text entities.
using System;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.DatabaseServices
{
    public partial class BlockReference : Entity
    {
        private Point3d m_position;
        private ObjectId m_btrId;
        private double m_rotation;
        private Scale3d m_scale = new Scale3d(1);

        public BlockReference(Point3d position, ObjectId blockTableRecord)
        {
            m_position = position;
            m_btrId = blockTableRecord;
        }

        public Point3d Position
        {
            get { return m_position; }
            set { m_position = value; }
        }

        public double Rotation
        {
            get { return m_rotation; }
            set { m_rotation = Curve.NormAngle(value); }
        }

        public Scale3d ScaleFactors
        {
            get { return m_scale; }
            set { m_scale = value; }
        }

        internal BlockTableRecord Block()
        {
            return m_btrId.IsValid ? m_btrId.Database.Find(m_btrId.Value) as BlockTableRecord : null;
        }

        // Block coordinates to world: base point to origin, scale, rotate, move to the position.
        public Matrix3d BlockTransform
        {
            get
            {
                BlockTableRecord btr = Block();
                Point3d origin = btr == null ? Point3d.Origin : btr.Origin;
                Matrix3d scale = new Matrix3d(new double[] { m_scale.X, 0, 0, 0, 0, m_scale.Y, 0, 0, 0, 0, m_scale.Z, 0, 0, 0, 0, 1 });
                return Matrix3d.Displacement(m_position.GetAsVector())
                    * Matrix3d.Rotation(m_rotation, Vector3d.ZAxis, Point3d.Origin)
                    * scale
                    * Matrix3d.Displacement(Point3d.Origin - origin);
            }
        }

        internal IEnumerable<Entity> BlockEntities()
        {
            BlockTableRecord btr = Block();
            if (btr != null && btr.IsFromExternalReference)
            {
                Database xdb = btr.XrefDatabase();
                btr = xdb == null ? null : xdb.Find(xdb.TableRecord(xdb.BlockTableId, DatabaseServices.BlockTableRecord.ModelSpace).Value) as BlockTableRecord;
            }
            if (btr == null)
                yield break;
            foreach (ObjectId id in btr)
            {
                Entity ent = id.Database.Find(id.Value) as Entity;
                if (ent != null)
                    yield return ent;
            }
        }

        internal override IEnumerable<Point3d> ExtentPoints()
        {
            Matrix3d m = BlockTransform;
            foreach (Entity ent in BlockEntities())
            {
                Extents3d? e = ent.Bounds;
                if (e.HasValue)
                    foreach (Point3d p in Extents3d.Corners(e.Value.MinPoint, e.Value.MaxPoint, m))
                        yield return p;
            }
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            Vector3d x = new Vector3d(Math.Cos(m_rotation), Math.Sin(m_rotation), 0).TransformBy(m);
            double s = m.GetScale();
            m_position = m_position.TransformBy(m);
            m_rotation = Curve.NormAngle(Math.Atan2(x.Y, x.X));
            m_scale = new Scale3d(m_scale.X * s, m_scale.Y * s * (Mirrors(m) ? -1 : 1), m_scale.Z * s);
        }

        // Copies of the block's entities placed as this reference shows them.
        public override void Explode(DBObjectCollection entitySet)
        {
            Matrix3d m = BlockTransform;
            foreach (Entity ent in BlockEntities())
            {
                Entity copy = (Entity)ent.Clone();
                copy.TransformGeometry(m);
                entitySet.Add(copy);
            }
        }
    }

    public partial class DBText : Entity
    {
        private Point3d m_position;
        private string m_text = "";
        private double m_height = 2.5, m_rotation, m_widthFactor = 1, m_oblique;
        private ObjectId m_style;
        private bool m_mirrorX, m_mirrorY;

        public double Height
        {
            get { return m_height; }
            set { m_height = value; }
        }

        public double WidthFactor
        {
            get { return m_widthFactor; }
            set { m_widthFactor = value; }
        }

        public double Oblique
        {
            get { return m_oblique; }
            set { m_oblique = value; }
        }

        public ObjectId TextStyle
        {
            get { return m_style; }
            set { m_style = value; }
        }

        public bool IsMirroredInX
        {
            get { return m_mirrorX; }
            set { m_mirrorX = value; }
        }

        public bool IsMirroredInY
        {
            get { return m_mirrorY; }
            set { m_mirrorY = value; }
        }

        // A box as wide as the characters (each about a text height times the width factor).
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            // Example: "ABCD" at height 2.5 and width factor 1 gives a 10 by 2.5 box from the
            // position, turned by the rotation. Style, oblique, alignment and the mirror flags
            // play no part. The host measures the glyphs of the text style, so its extents differ
            // from this box for most strings.
            double w = m_text.Length * m_height * m_widthFactor;
            Matrix3d m = Matrix3d.Displacement(m_position.GetAsVector()) * Matrix3d.Rotation(m_rotation, Vector3d.ZAxis, Point3d.Origin);
            return Extents3d.Corners(Point3d.Origin, new Point3d(w, m_height, 0), m);
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            m_rotation += RotationOf(m);
            m_position = m_position.TransformBy(m);
            m_height *= m.GetScale();
        }
    }

    public partial class MText : Entity
    {
        private Point3d m_location;
        private string m_contents = "";
        private double m_textHeight = 2.5, m_width, m_rotation;
        private ObjectId m_style;

        public double TextHeight
        {
            get { return m_textHeight; }
            set { m_textHeight = value; }
        }

        public ObjectId TextStyle
        {
            get { return m_style; }
            set { m_style = value; }
        }

        // Top-left attached box: the given width (or the longest line) by the number of lines.
        internal override IEnumerable<Point3d> ExtentPoints()
        {
            // Only \P and newline split lines here, format codes count as characters, and nothing
            // wraps at the width; the host lays out formatted text with wrapping. Example:
            // "AB\PCDE" at height 2.5 with no width gives a box 7.5 wide and 2 × 2.5 × 5/3 ≈ 8.33
            // high below the location.
            string[] lines = m_contents.Split(new[] { "\\P", "\n" }, StringSplitOptions.None);
            int longest = 0;
            foreach (string l in lines)
                longest = Math.Max(longest, l.Length);
            double w = m_width > 0 ? m_width : longest * m_textHeight;
            double h = lines.Length * m_textHeight * 5 / 3;
            Matrix3d m = Matrix3d.Displacement(m_location.GetAsVector()) * Matrix3d.Rotation(m_rotation, Vector3d.ZAxis, Point3d.Origin);
            return Extents3d.Corners(new Point3d(0, -h, 0), new Point3d(w, 0, 0), m);
        }

        internal override void TransformGeometry(Matrix3d m)
        {
            m_rotation += RotationOf(m);
            m_location = m_location.TransformBy(m);
            m_textHeight *= m.GetScale();
            m_width *= m.GetScale();
        }
    }
}
