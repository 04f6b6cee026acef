// Stand-in for the CAD host's managed API: the host's own helpers the ribbon feeds call (command state and
// undo history of the documents, preview bitmaps kept by handle, reserved names, UCS count, display calls), and
// the host's UNDO n and MREDO n, which the ribbon's undo and redo buttons type. The stand-in keeps the commands'
// names only: undoing moves a name to the redo list, the drawing itself is not rolled back.
using System;
using System.Collections.Generic;
using System.Drawing;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Runtime;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
    public enum ReservedStringEnumType
    {
        ByLayer,
        ByBlock,
    }

    public static partial class Utilities
    {
        private class DocState
        {
            public int Running;
            public readonly List<string> Undo = new List<string>();
            public readonly List<string> Redo = new List<string>();
        }

        private static readonly Dictionary<Document, DocState> s_docs = new Dictionary<Document, DocState>();
        private static readonly Dictionary<IntPtr, Bitmap> s_bitmaps = new Dictionary<IntPtr, Bitmap>();
        private static long s_nextBitmap = 1;

        // The state of the active document; every open document is watched from its first look on.
        private static DocState Active()
        {
            foreach (Document doc in Application.DocumentManager)
            {
                if (s_docs.ContainsKey(doc))
                    continue;
                DocState state = new DocState();
                s_docs[doc] = state;
                doc.CommandWillStart += (s, e) => state.Running++;
                doc.CommandCancelled += (s, e) => state.Running = Math.Max(0, state.Running - 1);
                doc.CommandFailed += (s, e) => state.Running = Math.Max(0, state.Running - 1);
                doc.CommandEnded += (s, e) => Ended(state, e.GlobalCommandName);
            }
            Document active = Application.DocumentManager.MdiActiveDocument;
            return active == null ? new DocState() : s_docs[active];
        }

        // UNDO and MREDO move the names themselves (Undo below); any other command goes onto the undo list and clears redo.
        private static void Ended(DocState state, string name)
        {
            state.Running = Math.Max(0, state.Running - 1);
            string cmd = (name ?? "").ToUpperInvariant();
            if (cmd != "UNDO" && cmd != "MREDO")
            {
                state.Undo.Add(cmd);
                state.Redo.Clear();
            }
        }

        // Takes the last count commands back onto the redo list, or (redo) brings them back.
        internal static void Undo(int count, bool redo)
        {
            DocState state = Active();
            for (int i = 0; i < count; i++)
            {
                if (redo)
                    Move(state.Redo, state.Undo);
                else
                    Move(state.Undo, state.Redo);
            }
        }

        private static void Move(List<string> from, List<string> to)
        {
            if (from.Count == 0)
                return;
            to.Add(from[from.Count - 1]);
            from.RemoveAt(from.Count - 1);
        }

        private static List<string> Last(List<string> list, int max)
        {
            List<string> res = new List<string>();
            for (int i = list.Count - 1; i >= 0 && res.Count < max; i--)
                res.Add(list[i]);
            return res;
        }

        // True while a command runs in the active document.
        public static bool GetCommandStatus() { return Active().Running > 0; }

        // Whether the host shows its ribbon interface (RIBBONSTATE).
        public static bool IsRibbonApp() { return Convert.ToInt32(Application.GetSystemVariable("RIBBONSTATE")) != 0; }

        public static bool IsUndoAvailable() { return Active().Undo.Count > 0; }

        public static bool IsMultiRedoAvailable() { return Active().Redo.Count > 0; }

        // Command names, the most recent first.
        public static List<string> GetUndoCommandNames(int maxItems) { return Last(Active().Undo, maxItems); }

        public static List<string> GetRedoCommandNames(int maxItems) { return Last(Active().Redo, maxItems); }

        public static string GetReservedString(ReservedStringEnumType type, bool localized)
        {
            return type == ReservedStringEnumType.ByBlock ? "ByBlock" : "ByLayer";
        }

        public static int NumberofSavedUCS()
        {
            Database db = HostApplicationServices.WorkingDatabase;
            int count = 0;
            foreach (ObjectId id in (SymbolTable)db.Find(db.UcsTableId.Value))
                count++;
            return count;
        }

        // VIEWRES circle zoom percent.
        public static int CircleSide() { return Convert.ToInt32(Application.GetSystemVariable("VIEWRES")); }

        // The stand-in has no display to regenerate.
        public static void RegenLayers(ObjectId[] layerIds, int flag) { }

        public static void UpdateDimension(ObjectId dimId) { }

        // A linetype preview: its dash pattern along a line.
        public static IntPtr DrawLTypeBitmap(ObjectId linetypeId)
        {
            LinetypeTableRecord ltype = linetypeId.IsValid ? linetypeId.Database.Find(linetypeId.Value) as LinetypeTableRecord : null;
            return Keep(g =>
            {
                float x = 0, scale = ltype != null && ltype.PatternLength > 0 ? (float)(20 / ltype.PatternLength) : 1;
                for (int i = 0; x < 80; i = ltype == null || ltype.NumDashes == 0 ? 0 : (i + 1) % ltype.NumDashes)
                {
                    double dash = ltype == null || ltype.NumDashes == 0 ? 80 : ltype.DashLengthAt(i);
                    float len = Math.Max(1, (float)Math.Abs(dash) * scale);
                    if (dash >= 0)
                        g.DrawLine(Pens.Black, x, 8, x + len, 8);
                    x += len;
                }
            });
        }

        // A lineweight preview: a line as thick as the weight (hundredths of a millimetre).
        public static IntPtr DrawLWeightBitmap(LineWeight weight)
        {
            float width = Math.Max(1, (int)weight / 25f);
            return Keep(g => { using (Pen pen = new Pen(Color.Black, width)) g.DrawLine(pen, 0, 8, 80, 8); });
        }

        // A text style preview: the sample text in the style's font.
        public static IntPtr DrawTextStyleBitmap(string styleName, string sample)
        {
            string face = "Arial";
            Database db = HostApplicationServices.WorkingDatabase;
            ObjectId id = db.TableRecord(db.TextStyleTableId, styleName);
            TextStyleTableRecord style = id.IsNull ? null : db.Find(id.Value) as TextStyleTableRecord;
            if (style != null && !string.IsNullOrEmpty(style.Font.TypeFace))
                face = style.Font.TypeFace;
            return Keep(g => { using (Font font = new Font(face, 9)) g.DrawString(sample, font, Brushes.Black, 0, 0); });
        }

        public static void ReleaseBitmap(IntPtr hBitmap)
        {
            Bitmap bmp;
            if (s_bitmaps.TryGetValue(hBitmap, out bmp))
            {
                bmp.Dispose();
                s_bitmaps.Remove(hBitmap);
            }
        }

        private static IntPtr Keep(Action<Graphics> draw)
        {
            Bitmap bmp = new Bitmap(80, 16);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                draw(g);
            }
            IntPtr handle = new IntPtr(s_nextBitmap++);
            s_bitmaps[handle] = bmp;
            return handle;
        }
    }

    internal static class HostCommands
    {
        [CommandMethod("ZALDELIX", "UNDO", CommandFlags.Modal)]
        public static void Undo()
        {
            Utilities.Undo(Count("Enter the number of operations to undo <1>: "), false);
        }

        [CommandMethod("ZALDELIX", "MREDO", CommandFlags.Modal)]
        public static void MRedo()
        {
            Utilities.Undo(Count("Enter number of actions <1>: "), true);
        }

        // The count typed (an empty answer is 1); none when the prompt was cancelled.
        private static int Count(string message)
        {
            PromptResult res = Application.DocumentManager.MdiActiveDocument.Editor.GetString(message);
            int count;
            return res.Status != PromptStatus.OK ? 0 : int.TryParse(res.StringResult, out count) ? count : 1;
        }
    }

    public sealed partial class Application
    {
        static Application()
        {
            s_vars["VIEWRES"] = 1000;
            s_vars["RIBBONSTATE"] = (short)1;
        }
    }
}

namespace EvnoTec.ZaldeLix.Internal
{
    // Window focus and display refresh: the stand-in has no drawing window, only the focus's state.
    public static partial class Utils
    {
        public static void SetFocusToDwgView() { ApplicationServices.Application.ViewHasFocus = true; }

        public static void SynchZcadDisplay() { }
    }
}
