// Stand-in for the CAD host's managed API: the editor of a document. Prompts are written to standard
// output and answered from standard input as a user types them ("x,y[,z]", a number, a keyword, an
// empty line); the end of the input cancels.
using System;
using System.Globalization;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;

namespace EvnoTec.ZaldeLix.EditorInput
{
    public sealed partial class Editor
    {
        private readonly Document m_doc;
        private ObjectId[] m_implied = new ObjectId[0];

        internal Editor(Document doc)
        {
            m_doc = doc;
        }

        // The current UCS (user coordinates to world), kept in UCSORG/UCSXDIR/UCSYDIR of the drawing.
        public Matrix3d CurrentUserCoordinateSystem
        {
            get
            {
                Database db = m_doc.Database;
                Vector3d x = db.Ucsxdir, y = db.Ucsydir;
                return Matrix3d.AlignCoordinateSystem(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis,
                    db.Ucsorg, x, y, x.CrossProduct(y));
            }
            set
            {
                CoordinateSystem3d cs = value.CoordinateSystem3d;
                Database db = m_doc.Database;
                db.Ucsorg = cs.Origin;
                db.Ucsxdir = cs.Xaxis.GetNormal();
                db.Ucsydir = cs.Yaxis.GetNormal();
            }
        }

        public ObjectId CurrentViewportObjectId
        {
            get
            {
                Database db = m_doc.Database;
                return db.TableRecord(db.ViewportTableId, "*Active");
            }
        }

        public ViewTableRecord GetCurrentView()
        {
            // The current view is unnamed.
            ViewTableRecord view = new ViewTableRecord { Name = "" };
            ViewportTableRecord vp = CurrentViewportObjectId.IsValid ? m_doc.Database.Find(CurrentViewportObjectId.Value) as ViewportTableRecord : null;
            if (vp != null)
            {
                view.CenterPoint = vp.CenterPoint;
                view.Height = vp.Height;
                view.Width = vp.Width;
                view.Target = vp.Target;
                view.ViewDirection = vp.ViewDirection;
            }
            view.IsPaperspaceView = !m_doc.Database.TileMode;
            return view;
        }

        /// <summary>
        /// This does nothing here, whereas the host redraws the display.
        /// </summary>
        public void UpdateScreen() { }

        public void WriteMessage(string message)
        {
            Console.Out.Write(message);
            Console.Out.Flush();
        }

        // ---- implied selection ----

        public PromptSelectionResult SelectImplied()
        {
            return m_implied.Length == 0
                ? new PromptSelectionResult(PromptStatus.Error, null)
                : new PromptSelectionResult(PromptStatus.OK, SelectionSet.FromObjectIds(m_implied));
        }

        public void SetImpliedSelection(ObjectId[] selectedObjects)
        {
            m_implied = selectedObjects == null ? new ObjectId[0] : (ObjectId[])selectedObjects.Clone();
            m_doc.OnImpliedSelectionChanged();
        }

        public void SetImpliedSelection(SelectionSet selectionSet)
        {
            SetImpliedSelection(selectionSet == null ? null : selectionSet.GetObjectIds());
        }

        // ---- prompts ----

        // One answer line; null when the input has ended or the user typed *Cancel*.
        internal string Ask(string message)
        {
            WriteMessage(message);
            string line = Console.In.ReadLine();
            if (line == null || line.Trim().Equals("*Cancel*", StringComparison.OrdinalIgnoreCase))
            {
                Console.Out.WriteLine("*Cancel*");
                m_doc.m_promptCancelled = true;
                return null;
            }
            return line.Trim();
        }

        public PromptPointResult GetPoint(string message)
        {
            return GetPoint(new PromptPointOptions(message));
        }

        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                string s = Ask(options.FullMessage);
                if (s == null)
                    return new PromptPointResult(PromptStatus.Cancel, "", Point3d.Origin);
                if (s.Length == 0)
                {
                    if (options.AllowNone)
                        return new PromptPointResult(PromptStatus.None, "", Point3d.Origin);
                    continue;
                }
                Keyword k = options.Keywords.Match(s);
                if (k != null)
                    return new PromptPointResult(PromptStatus.Keyword, k.GlobalName, Point3d.Origin);
                Point3d p;
                if (TryParsePoint(s, options.UseBasePoint ? options.BasePoint : Point3d.Origin, out p))
                    return new PromptPointResult(PromptStatus.OK, "", p);
                if (options.AllowArbitraryInput)
                    return new PromptPointResult(PromptStatus.Keyword, s, Point3d.Origin);
                WriteMessage("\nInvalid point.\n");
            }
        }

        // "x,y[,z]" in the current UCS, or "@dx,dy[,dz]" from the base point.
        internal static bool TryParsePoint(string s, Point3d basePoint, out Point3d p)
        {
            p = Point3d.Origin;
            bool relative = s.StartsWith("@");
            if (relative)
                s = s.Substring(1);
            string[] parts = s.Split(',');
            if (parts.Length < 2 || parts.Length > 3)
                return false;
            double[] v = new double[3];
            for (int i = 0; i < parts.Length; i++)
                if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v[i]))
                    return false;
            p = new Point3d(v[0], v[1], v[2]);
            // A relative point is measured from the options' base point, or from the origin when
            // none is set, whereas the host measures "@" input from the last point entered.
            if (relative)
                p = basePoint + p.GetAsVector();
            return true;
        }

        public PromptDoubleResult GetDouble(PromptDoubleOptions options)
        {
            return GetNumber(options, options.DefaultValue, 1.0);
        }

        // Degrees typed, radians returned.
        public PromptDoubleResult GetAngle(PromptAngleOptions options)
        {
            // The typed number is taken as plain degrees counterclockwise from the X axis, whereas
            // the host reads it in the drawing's angle units, base angle and direction.
            return GetNumber(options, options.DefaultValue, Math.PI / 180);
        }

        // A number as typed, times factor; the default is shown divided by factor.
        private PromptDoubleResult GetNumber(PromptNumericalOptions options, double defaultValue, double factor)
        {
            string message = options.FullMessage;
            if (options.UseDefaultValue)
                message = message.TrimEnd().TrimEnd(':') + " <" + (defaultValue / factor).ToString(CultureInfo.InvariantCulture) + ">: ";
            while (true)
            {
                string s = Ask(message);
                if (s == null)
                    return new PromptDoubleResult(PromptStatus.Cancel, "", 0);
                if (s.Length == 0)
                {
                    if (options.UseDefaultValue)
                        return new PromptDoubleResult(PromptStatus.OK, "", defaultValue);
                    if (options.AllowNone)
                        return new PromptDoubleResult(PromptStatus.None, "", 0);
                    continue;
                }
                Keyword k = options.Keywords.Match(s);
                if (k != null)
                    return new PromptDoubleResult(PromptStatus.Keyword, k.GlobalName, 0);
                double d;
                if (!double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d))
                {
                    if (options.AllowArbitraryInput)
                        return new PromptDoubleResult(PromptStatus.Keyword, s, 0);
                    WriteMessage("\nRequires numeric value.\n");
                    continue;
                }
                if (d == 0 && !options.AllowZero)
                {
                    WriteMessage("\nValue must be nonzero.\n");
                    continue;
                }
                if (d < 0 && !options.AllowNegative)
                {
                    WriteMessage("\nValue must be positive.\n");
                    continue;
                }
                return new PromptDoubleResult(PromptStatus.OK, "", d * factor);
            }
        }

        // Answers with the global name of the keyword typed; an empty line takes the default.
        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            while (true)
            {
                string s = Ask(options.FullMessage);
                if (s == null)
                    return new PromptResult(PromptStatus.Cancel, "");
                if (s.Length == 0)
                {
                    if (!string.IsNullOrEmpty(options.Keywords.Default))
                        return new PromptResult(PromptStatus.OK, options.Keywords.Default);
                    if (options.AllowNone)
                        return new PromptResult(PromptStatus.None, "");
                    continue;
                }
                Keyword k = options.Keywords.Match(s);
                if (k != null)
                    return new PromptResult(PromptStatus.OK, k.GlobalName);
                if (options.AllowArbitraryInput)
                    return new PromptResult(PromptStatus.OK, s);
                WriteMessage("\nInvalid option keyword.\n");
            }
        }

        public PromptResult GetString(string message)
        {
            return GetString(new PromptStringOptions(message));
        }

        public PromptResult GetString(PromptStringOptions options)
        {
            string s = Ask(options.FullMessage);
            if (s == null)
                return new PromptResult(PromptStatus.Cancel, "");
            if (s.Length == 0 && options.UseDefaultValue)
                return new PromptResult(PromptStatus.OK, options.DefaultValue ?? "");
            if (!options.AllowSpaces && s.IndexOf(' ') >= 0)
                s = s.Substring(0, s.IndexOf(' '));
            return new PromptResult(PromptStatus.OK, s);
        }
    }
}
