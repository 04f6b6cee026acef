/*
 * xUnit builds a new instance for each test, so the fields, constructor and Dispose bracket every
 * test. The field initializers make a ZwDocNet and a new document. The constructor registers the
 * instance for every message id, and Dispose unregisters it, drops ZwDocNet's document and context
 * reactors and closes the document. Add and AddRecord write entities and table records in
 * committed transactions, and Select sets the implied selection that the feeds read. Each test
 * then calls a feed's getters and setters and checks the drawing, the system variables, or the
 * messages heard during one idle.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.GraphicsSystem;
using EvnoTec.ZaldeLix.Runtime;
using GarreBex;
using Xunit;
using ZwRibbonBase;

namespace GarreBex.Tests
{
    // The drawing feeds of the ribbon (the *Net classes and ZwDocNet) against the host stand-in: each test works on
    // a new drawing made active while a ZwDocNet listens, and hears the messages the ribbon would get.
    // LayerInfo, LayerMetaInfo, ViewCoord (built by the UCS and view classes' constructors), ViewportListInfo and
    // ShadeModelInfo hold WPF types, which do not load under Mono: the methods that build or take them (the layer list,
    // SetLayer, ModifyLayer, the colour list and setter, every UCS and view method, the viewport and shade-mode lists
    // with their command strings) are not run here.
    public class DrawingFeedTests : IDisposable, IZwWpfMsg
    {
        /// <summary>
        /// These three go out on every idle, so Heard drops them and leaves only the messages
        /// caused by the change under test.
        /// </summary>
        private static readonly MsgType[] s_everyIdle = { MsgType.eUpdateCCState, MsgType.eUpdateUndoRedoButton, MsgType.eUpdatePlotButton };
        private readonly ZwDocNet m_docNet = new ZwDocNet();
        /// <summary>
        /// Field initializers run in declaration order, so m_docNet already exists when this
        /// document is added.
        /// </summary>
        private readonly Document m_doc = Application.DocumentManager.Add();
        private readonly List<MsgType> m_msgs = new List<MsgType>();

        public DrawingFeedTests()
        {
            // The range from int.MinValue to int.MaxValue registers for every message id, so
            // OnMessage hears all of them.
            ZwWpfHelp.m_MsgCenter.RegistObject(this, int.MinValue, int.MaxValue);
        }

        public void Dispose()
        {
            ZwWpfHelp.m_MsgCenter.UnRegist(this);
            // ZwDocNet's reactors are removed before the document closes.
            m_docNet.unRegDocReactor(m_doc);
            m_docNet.unRegCtxReactor();
            Application.DocumentManager.Close(m_doc);
        }

        public void SendMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam) { }

        public void PostMessage(object sender, object oTarget, MsgType nId, object wParam, object lParam) { }

        public void OnMessage(MsgType nId, object wParam, object lParam)
        {
            m_msgs.Add(nId);
        }

        [CommandMethod("FEEDTEST", "FEEDTEST", CommandFlags.Modal)]
        public static void FeedTest() { }

        /// <summary>
        /// Waits at a prompt. Answering with *Cancel* ends the command without a normal end, and
        /// the undo test expects the command then to stay off the history.
        /// </summary>
        [CommandMethod("FEEDTEST", "FEEDPROMPT", CommandFlags.Modal)]
        public static void FeedPrompt()
        {
            Application.DocumentManager.MdiActiveDocument.Editor.GetString("Name: ");
        }

        private Database Db { get { return m_doc.Database; } }

        // The messages of one idle, but those every idle sends (as numbers: several ids have two names).
        private List<int> Idle()
        {
            return Heard(Application.RaiseIdle);
        }

        // The messages heard while something runs (the command line is idle at its prompt), but those of every idle.
        private List<int> Heard(Action run)
        {
            m_msgs.Clear();
            run();
            // Both sides of each assertion become ints in the order sent, so two names for the
            // same id compare equal.
            return Ids(m_msgs.Where(m => !s_everyIdle.Contains(m)).ToArray());
        }

        private static List<int> Ids(params MsgType[] ids)
        {
            return ids.Select(m => (int)m).ToList();
        }

        private ObjectId Add(Entity ent, string layer = null)
        {
            using (Transaction tr = Db.TransactionManager.StartTransaction())
            {
                // With no layer name the entity goes on the current layer; otherwise the name is
                // looked up in the layer table.
                ent.LayerId = layer == null ? Db.Clayer : ((LayerTable)tr.GetObject(Db.LayerTableId, OpenMode.ForRead))[layer];
                // The entity is appended to the current space and registered with the transaction
                // before the commit makes it part of the drawing.
                ObjectId id = ((BlockTableRecord)tr.GetObject(Db.CurrentSpaceId, OpenMode.ForWrite)).AppendEntity(ent);
                tr.AddNewlyCreatedDBObject(ent, true);
                tr.Commit();
                return id;
            }
        }

        private ObjectId AddRecord(ObjectId tableId, SymbolTableRecord rec)
        {
            using (Transaction tr = Db.TransactionManager.StartTransaction())
            {
                ObjectId id = ((SymbolTable)tr.GetObject(tableId, OpenMode.ForWrite)).Add(rec);
                tr.Commit();
                return id;
            }
        }

        private void Select(params ObjectId[] ids)
        {
            // The implied (pickfirst) selection is what the feeds read as the selected objects.
            m_doc.Editor.SetImpliedSelection(ids);
        }

        private T Open<T>(ObjectId id) where T : DBObject
        {
            // Opens outside any transaction, to read back what the committed setters wrote.
            return (T)id.Open(OpenMode.ForRead);
        }

        [Fact]
        public void LayerShownIsTheCommonLayerOfTheSelectionElseTheCurrentOne()
        {
            AddRecord(Db.LayerTableId, new LayerTableRecord { Name = "Walls" });
            ObjectId a = Add(new Line(), "Walls"), b = Add(new Line(), "Walls"), c = Add(new Line());
            ZwLayerNet layers = new ZwLayerNet();

            // With nothing selected, the shown layer is the current one, "0".
            Assert.Equal("0", layers.GetLayerNameByLayerId(layers.GetDisplayLayerId()));
            Select(a, b);
            Assert.Equal("Walls", layers.GetLayerNameByLayerId(layers.GetDisplayLayerId()));
            Select(a, c);
            // Lines on different layers have no common layer, so a null id comes back.
            Assert.True(layers.GetDisplayLayerId().IsNull);
        }

        [Fact]
        public void ColourShownIsTheCommonColourOfTheSelection()
        {
            ObjectId red = Add(new Line { ColorIndex = 1 }), red2 = Add(new Line { ColorIndex = 1 }), green = Add(new Line { ColorIndex = 3 });
            ZwColorNet colors = new ZwColorNet();

            // With nothing selected, no colour is shown.
            Assert.Null(colors.GetColorOfSelectedObjects());
            Select(red, red2);
            Assert.Equal(1, colors.GetColorOfSelectedObjects().ColorIndex);
            Select(red, green);
            Assert.Null(colors.GetColorOfSelectedObjects());
        }

        [Fact]
        public void LinetypesListCurrentAndSetter()
        {
            AddRecord(Db.LinetypeTableId, new LinetypeTableRecord { Name = "Dashed" });
            ZwLineTypeNet linetypes = new ZwLineTypeNet();
            List<LineTypeInfo> list = linetypes.GetAllLineTypesFromDb();
            Assert.Equal(new[] { "ByLayer", "ByBlock", "Continuous", "Dashed" }, list.Select(i => i.LtypeName));
            Assert.DoesNotContain(IntPtr.Zero, list.Select(i => i.hBitmap));
            Assert.Equal("ByLayer", linetypes.GetDisplayLineType().LtypeName);

            // nothing selected: the choice becomes CELTYPE; else it goes to the selected objects
            linetypes.SetLineTypeOfSelectedObjects(list[3]);
            Assert.Equal("Dashed", Application.GetSystemVariable("CELTYPE"));
            ObjectId line = Add(new Line());
            Select(line);
            linetypes.SetLineTypeOfSelectedObjects(list[2]);
            // A selected object's linetype wins over CELTYPE for the shown value, and CELTYPE
            // keeps "Dashed".
            Assert.Equal("Continuous", linetypes.GetDisplayLineType().LtypeName);
            Assert.Equal(Db.ContinuousLinetype, Open<Line>(line).LinetypeId);
            Assert.Equal("Dashed", Application.GetSystemVariable("CELTYPE"));
        }

        [Fact]
        public void LineWeightsListCurrentAndSetter()
        {
            ZwLineWeightNet weights = new ZwLineWeightNet();
            List<LineWeightInfo> list = weights.GetAllLineWeights();
            Assert.Equal(new[] { "ByLayer", "ByBlock", "Default" }, list.Take(3).Select(i => i.LWName));
            // 27 entries, the first three being ByLayer, ByBlock and Default.
            Assert.Equal(27, list.Count);
            Assert.Equal((int)LineWeight.ByLayer, weights.GetDisplayLineWeight());

            LineWeightInfo w030 = list.First(i => i.LWValue == 30);
            weights.SetLineWeight(w030);
            // The expected value must be a short: both sides are compared as objects, and a boxed
            // int would not equal the boxed short the host keeps.
            Assert.Equal((short)30, Application.GetSystemVariable("CELWEIGHT"));
            ObjectId a = Add(new Line()), b = Add(new Line());
            Select(a, b);
            weights.SetLineWeight(list.First(i => i.LWValue == 50));
            Assert.Equal(50, weights.GetDisplayLineWeight());
            // A weight value of 50 maps to LineWeight050 on the selected line.
            Assert.Equal(LineWeight.LineWeight050, Open<Line>(b).LineWeight);
        }

        [Fact]
        public void TextStyleAndSizeListCurrentAndSetter()
        {
            // Size 3.5, width 0.8 and flag bits 2. The assertion on the changed text expects these
            // to become its height and width factor and to mirror it in X.
            ObjectId notes = AddRecord(Db.TextStyleTableId, new TextStyleTableRecord { Name = "Notes", TextSize = 3.5, XScale = 0.8, FlagBits = 2 });
            ZwTextStyleNet styles = new ZwTextStyleNet();
            List<FontMetaInfo> list = styles.GetAllTextStylesFromDb();
            Assert.Equal(new[] { "Standard", "Notes" }, list.Select(i => i.sName));
            Assert.DoesNotContain(IntPtr.Zero, list.Select(i => i.bmpHandle));
            Assert.Equal("Standard", styles.GetDisplayTextStyle().sName);

            // Nothing is selected yet, so this sets TEXTSTYLE only.
            styles.SetDefaultTextStyleId(notes);
            Assert.Equal("Notes", Application.GetSystemVariable("TEXTSTYLE"));
            ObjectId text = Add(new DBText { TextStyle = Open<TextStyleTable>(Db.TextStyleTableId)["Standard"], Height = 2.5 });
            Select(text);
            // The selected text's own style, Standard, wins over TEXTSTYLE for the shown value.
            Assert.Equal("Standard", styles.GetDisplayTextStyle().sName);
            styles.SetTextStyleIdOfSelectedObjects(notes);
            DBText changed = Open<DBText>(text);
            Assert.Equal(notes, changed.TextStyle);
            Assert.Equal(new object[] { 3.5, 0.8, true }, new object[] { changed.Height, changed.WidthFactor, changed.IsMirroredInX });

            ZwFontSizeNet size = new ZwFontSizeNet();
            // The size goes in as text; the drawing's Textsize becomes 3.125, and the same text
            // comes back from the getter.
            size.SetDisplayTextSize("3.125");
            Assert.Equal(3.125, Db.Textsize);
            Assert.Equal("3.125", size.GetDisplayTextSize());
        }

        [Fact]
        public void DimStyleListCurrentAndSetter()
        {
            ObjectId iso = AddRecord(Db.DimStyleTableId, new DimStyleTableRecord { Name = "ISO-25", Dimtxt = 3.5 });
            ZwDimStyleNet dims = new ZwDimStyleNet();
            Assert.Equal(new[] { "Standard", "ISO-25" }, dims.GetAllDimStylesFromDb().Select(i => i.sName));
            Assert.Equal("Standard", dims.GetDisplayDimStyle().sName);

            // With nothing selected, the style becomes the current DIMSTYLE.
            dims.SetDimStyle(iso);
            Assert.Equal("ISO-25", Application.GetSystemVariable("DIMSTYLE"));
            ObjectId dim = Add(new Dimension { DimensionStyle = Open<DimStyleTable>(Db.DimStyleTableId)["Standard"] });
            Select(dim);
            Assert.Equal("Standard", dims.GetDisplayDimStyle().sName);
            dims.SetDimStyle(iso);
            Assert.Equal("ISO-25", dims.GetDisplayDimStyle().sName);
            // Restyling the selected dimension copies the style's text height into its data.
            Assert.Equal(3.5, Open<Dimension>(dim).DimstyleData.Dimtxt);
        }

        [Fact]
        public void TableAndMLeaderStylesListCurrentAndSetter()
        {
            // The drawing already has a "Standard" style of each kind. Here a second one is added
            // straight into each dictionary.
            using (Transaction tr = Db.TransactionManager.StartTransaction())
            {
                ((DBDictionary)tr.GetObject(Db.TableStyleDictionaryId, OpenMode.ForWrite)).SetAt("Parts", new TableStyle());
                ((DBDictionary)tr.GetObject(Db.MLeaderStyleDictionaryId, OpenMode.ForWrite)).SetAt("Callout", new MLeaderStyle());
                tr.Commit();
            }
            zwTableStyleNet tables = new zwTableStyleNet();
            ZwMleaderStyleNet mleaders = new ZwMleaderStyleNet();
            // "Standard", made with the drawing, comes after the added names, so the lists are not
            // in the order the styles were added.
            Assert.Equal(new[] { "Parts", "Standard" }, tables.GetAllTableStyle().Values);
            Assert.Equal(new[] { "Callout", "Standard" }, mleaders.GetAllMleaderStyle().Values);
            Assert.Equal("Standard", tables.GetCurTableStyleName());

            tables.SetCurTableStyleId("Parts");
            mleaders.SetCurMLeaderStyleId("Callout");
            Assert.Equal("Parts", Application.GetSystemVariable("CTABLESTYLE"));
            Assert.Equal("Callout", mleaders.GetCurMLeaderStyleName());

            ObjectId table = Add(new Table { TableStyle = Open<DBDictionary>(Db.TableStyleDictionaryId).GetAt("Standard") });
            Select(table);
            // With only a table selected, IsAllTableStyle is true and the current name is read
            // from that table.
            Assert.True(tables.IsAllTableStyle());
            Assert.Equal("Standard", tables.GetCurTableStyleName());
            tables.SetCurTableStyleId("Parts");
            Assert.Equal("Parts", tables.GetCurTableStyleName());

            ObjectId mleader = Add(new MLeader { MLeaderStyle = Open<DBDictionary>(Db.MLeaderStyleDictionaryId).GetAt("Standard") });
            Select(mleader);
            Assert.Equal("Standard", mleaders.GetCurMLeaderStyleName());
            mleaders.SetCurMLeaderStyleId("Callout");
            Assert.Equal("Callout", mleaders.GetCurMLeaderStyleName());
        }

        [Fact]
        public void ViewportVisualStyleAndCircleSidesFollowTheDrawing()
        {
            ZwViewportNet viewports = new ZwViewportNet();
            // The viewport box is enabled in model space (TILEMODE on) and disabled once TILEMODE
            // is 0.
            Assert.True(viewports.EnableofVpBox());
            Application.SetSystemVariable("TILEMODE", 0);
            Assert.False(viewports.EnableofVpBox());

            int cvport = Convert.ToInt32(Application.GetSystemVariable("CVPORT"));
            // The current viewport's view is found through CVPORT; flat shading on it reads back
            // as 3.
            m_doc.GraphicsManager.GetGsView(cvport, true).Mode = RenderMode.FlatShaded;
            Assert.Equal(3, new ZwVisualStyleNet().GetDisplayShModeInfo());

            Application.SetSystemVariable("VIEWRES", 500);
            Assert.Equal(500, new ZwCirclSideNet().GetCurCircleSide());
            Application.SetSystemVariable("VIEWRES", 1000);
        }

        [Fact]
        public void UndoAvailabilityIsNotifiedAndTheHistoryListsTheHostsNames()
        {
            ZwRedoUndoNet undo = new ZwRedoUndoNet();
            CommandLine.Register(typeof(DrawingFeedTests).Assembly);
            // Before any command has ended, the undo list is empty and no enable message goes out.
            Assert.DoesNotContain((int)MsgType.RIBBON_UNDO_ENABLE, Idle());

            try
            {
                Application.SendCommandString("FEEDTEST");
                // FEEDTEST's end puts its name on the undo list, so the next idle announces that
                // undo is available.
                Assert.Contains((int)MsgType.RIBBON_UNDO_ENABLE, Idle());
                undo.SetUndoEnabled(true);
                // Once the ribbon's flag is set to match, the idle stops resending the enable
                // message: it goes out only on a change.
                Assert.DoesNotContain((int)MsgType.RIBBON_UNDO_ENABLE, Idle());
                Application.SendCommandString("FEEDPROMPT *Cancel*");
                Assert.Equal(new[] { "FEEDTEST" }, undo.GetUndoHistory());

                // the undo button types UNDO 1: the name moves to the redo list, and the ribbon hears of both buttons and,
                // as the command ends, of the UCS, visual style and circle sides
                Assert.Equal(Ids(MsgType.RIBBON_REDO_ENABLE, MsgType.RIBBON_UNDO_ENABLE, MsgType.UpdateVisualState, MsgType.UpdateUCSInfoResult,
                    MsgType.SetCircleSlides), Heard(() => Application.SendCommandString("^C^C_.undo 1")));
                Assert.Empty(undo.GetUndoHistory());
                Assert.Equal(new[] { "FEEDTEST" }, undo.GetRedoHistory());
                // MREDO 1 moves the name back, leaving the redo list empty.
                Application.SendCommandString("^C^C_.mredo 1");
                Assert.Equal(new[] { "FEEDTEST" }, undo.GetUndoHistory());
                Assert.Empty(undo.GetRedoHistory());
            }
            finally
            {
                // Both flags go back to off whatever the assertions did, the state the test
                // started from.
                undo.SetUndoEnabled(false);
                undo.SetRedoEnabled(false);
            }
        }

        [Fact]
        public void HostEventsBecomeRibbonMessagesOnTheNextIdle()
        {
            // The first idle on a new document sends the full set of initialising messages, and
            // the second sends only the toolbar and tab visibility.
            Assert.Equal(Ids(MsgType.UpdateLayerListContent, MsgType.UpdateVpLayerListContent, MsgType.InitTableStyleInfo,
                MsgType.InitMLeaderStyleInfo, MsgType.UpdateBtnVisualState, MsgType.InitUCSInfo, MsgType.InitViewInfo,
                MsgType.RefreshViewportInfo, MsgType.SetCircleSlides, MsgType.SetCurSysVarButtonState, MsgType.SetChangedSysVarState), Idle());
            Assert.Equal(Ids(MsgType.SetToolbarAndLeftPanelVisible, MsgType.SetAllTheTabItemVisible), Idle());

            ObjectId walls = AddRecord(Db.LayerTableId, new LayerTableRecord { Name = "Walls" });
            Db.Clayer = walls;
            // Changing the current layer refreshes the colour, lineweight and linetype boxes and
            // the layer list's current entry.
            Assert.Equal(Ids(MsgType.UpdateColorComboBx, MsgType.UpdateLWWithCurLW, MsgType.UpdateLayerListCurSel, MsgType.UpdataLinetypeList), Idle());

            ObjectId text = Add(new DBText());
            Select(text);
            // A new selection updates the layer list's selection and refreshes the table and
            // multileader style lists.
            Assert.Equal(Ids(MsgType.UpdateLayerListSelection, MsgType.TableStyleRefresh, MsgType.MLeaderStyleRefresh), Idle());
            using (Transaction tr = Db.TransactionManager.StartTransaction())
            {
                ((DBText)tr.GetObject(text, OpenMode.ForWrite)).Height = 5;
                tr.Commit();
            }
            // Editing a selected object is reported once; the next idle is empty, so nothing is
            // sent twice for one change.
            Assert.Equal(Ids(MsgType.ObjectInPickfirstModified, MsgType.UpdateTextStyle), Idle());
            Assert.Empty(Idle());

            // the ribbon hides its tabs as an int; the host keeps the variable's own type, which ZwDocNet reads
            Application.SetSystemVariable("ZWRIBBONTABHIDE", 1);
            Assert.Equal(Ids(MsgType.SetAllTheTabItemVisible), Idle());
            // The variable is reset, so later tests start with tabs shown.
            Application.SetSystemVariable("ZWRIBBONTABHIDE", 0);
        }

        [Fact]
        public void ChangedRecordsAndSpaceSwitchBecomeRefreshMessages()
        {
            // Two idles use up the messages a new document sends first, so the assertions below
            // see only the changes.
            Idle();
            Idle();
            using (Transaction tr = Db.TransactionManager.StartTransaction())
            {
                ((LayerTableRecord)tr.GetObject(Db.Clayer, OpenMode.ForWrite)).IsLocked = true;
                tr.Commit();
            }
            // Locking the current layer refreshes the layer content and the colour, lineweight and
            // linetype boxes.
            Assert.Equal(Ids(MsgType.UpdateLayercontent, MsgType.UpdateColorComboBx, MsgType.UpdateLWWithCurLW, MsgType.UpdataLinetypeList), Idle());
            using (Transaction tr = Db.TransactionManager.StartTransaction())
            {
                ((DBDictionary)tr.GetObject(Db.TableStyleDictionaryId, OpenMode.ForWrite)).SetAt("Parts", new TableStyle());
                tr.Commit();
            }
            // A new table style makes the list be rebuilt.
            Assert.Equal(Ids(MsgType.InitTableStyleInfo), Idle());
            // Leaving model space sends the space-switch refreshes: visual state, UCS, views,
            // layer lists, colour and viewports.
            Application.SetSystemVariable("TILEMODE", 0);
            Assert.Equal(Ids(MsgType.UpdateVisualState, MsgType.UpdateUCSInfoResult, MsgType.RefreshViewInfo, MsgType.UpdateLayerListCurSel,
                MsgType.UpdateVpLayerListContent, MsgType.Color_RefreshForModelSwitch, MsgType.RefreshViewportInfo), Idle());
        }

        [Fact]
        public void SetterThatFailsOnOneSelectedObjectLeavesTheDrawingAsItWas()
        {
            ObjectId kept = Add(new Line()), erased = Add(new Line());
            ObjectId before = Open<Line>(kept).LinetypeId;
            // The selection is set before the erase, so it still holds the erased line's id when
            // the setter runs.
            Select(kept, erased);
            using (Transaction tr = Db.TransactionManager.StartTransaction())
            {
                tr.GetObject(erased, OpenMode.ForWrite).Erase();
                tr.Commit();
            }

            ZwLineTypeNet linetypes = new ZwLineTypeNet();
            linetypes.SetLineTypeOfSelectedObjects(linetypes.GetLineTypeInfoFromId(Db.ContinuousLinetype));
            // The setter fails on the erased line, and the kept line keeps its linetype.
            Assert.Equal(before, Open<Line>(kept).LinetypeId);
            // CELTYPE stays "ByLayer": with objects selected, the failed setter does not fall back
            // to setting the current linetype.
            Assert.Equal("ByLayer", Application.GetSystemVariable("CELTYPE"));
        }
    }
}
