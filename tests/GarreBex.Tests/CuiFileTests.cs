/*
 * Tests loading and saving of CUI customization files. Each test works on its own copy of
 * Data/Sample.cuix, loaded through ZaldeLixCUIFile. Describe turns a loaded file into text, one
 * line per object. That text is compared with a fixed expectation, or with the text of the same
 * file after it is saved and loaded again. Two more tests check that a missing file and a file
 * that is not an archive both fail to load, and that a newly created empty file loads with a
 * single macro group. The assembly attribute turns off parallel runs for every test class in this
 * assembly, so tests that share the host's document manager and message center run one at a time.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using GarreBex;
using Xunit;
using ZwRibbonBase;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarreBex.Tests
{
    // The CUI file jobs on Data/Sample.cuix: load, save and load again, a new empty file.
    public class CuiFileTests
    {
        // A copy of a sample file under a name of its own: a loaded CUI file unzips to %TEMP%\<name>.
        internal static string CopySample(string sample, string name)
        {
            // Each copy gets its own GUID folder. Copies with the same name, such as the several
            // called "Unused", therefore never overwrite each other.
            string dir = Path.Combine(Path.GetTempPath(), "GarreBexTests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string path = Path.Combine(dir, name + Path.GetExtension(sample));
            // The samples are read from the Data folder next to the test assembly.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", sample), path);
            return path;
        }

        // What a CUI file holds, one line per object.
        internal static string Describe(ZwCUIFile file)
        {
            // The sections are written in a fixed order: configs, workspaces, macros, QAT, tabs,
            // panels, context tabs. The expected text in the load test follows that same order.
            StringBuilder sb = new StringBuilder();
            foreach (ZwWorkSpaceConfig c in file.m_WorkSpaceConfig)
                sb.AppendLine("config " + c.Name.sText + " my=" + c.bMyWorkspace);
            foreach (ZwWorkSpaceInfo ws in file.m_WorkSpaceInfo)
                sb.AppendLine("workspace " + ws.UID + " " + ws.Name.sText + " default=" + ws.DefaultWorkspace
                    + " qat=" + string.Join(",", ws.qat.Select(q => q.ToolbarId))
                    + " tabs=" + string.Join(",", ws.ribbon.lstTab.Select(t => t.TabId + "(" + string.Join(",", t.lstPanel.Select(p => p.PanelId + ":" + p.PanelResizeOrder)) + ")")));
            foreach (ZwMacroGroup g in file.m_MenuGroup.MacroGroup)
                foreach (ZwMenuMacro m in g.Macros)
                    sb.AppendLine("macro " + m.UID + " " + m.Macro.Name.sText + " " + m.Macro.Command + " " + m.Macro.HelpString.sText + " " + m.Macro.CLICommand.sText + " " + m.Macro.sSmallImage);
            // For standard QAT items the shown id is the Id attribute of their element; any other
            // item shows its own Id.
            foreach (ZwQuickAccessToolbar q in file.m_QAT.qat)
                sb.AppendLine("qat " + q.UID + " " + q.Name.sText + " " + string.Join(",", q.Items.Select(i => i is ZwQuickAccessToolbarStandardItem2 ? ((ZwQuickAccessToolbarStandardItem2)i).element.Attrs["Id"] : i.Id)));
            foreach (ZwRibbonTabSource t in file.m_Tabs)
                sb.AppendLine("tab " + t.UID + " " + t.Name.sText + " " + string.Join(",", t.pPanels.Select(p => p.PanelId)));
            foreach (ZwRibbonPanelSource p in file.m_Panels)
                sb.AppendLine("panel " + p.UID + " " + p.Name.sText + " row1=" + Elements(p.Row1) + " row2=" + string.Join(";", p.Row2.Select(Elements)));
            foreach (ZwRibbonTabSelector s in file.m_ContTabs)
                sb.AppendLine("context " + s.Rule + " " + s.Tabs);
            return sb.ToString();
        }

        /// <summary>
        /// Writes one ribbon element recursively as CtrName:UID, then "=CmdName" if the element has
        /// a command, then its sub-elements in brackets separated by spaces. For example, a row
        /// without UID holding ROW_0001, which holds BTN_0001 running Line, gives
        /// "RibbonRow:[RibbonRow:ROW_0001[RibbonCommandButton:BTN_0001=Line]]".
        /// </summary>
        private static string Elements(ZwRibbonElement e)
        {
            // An element without a UID attribute shows nothing after the colon, as with the outer
            // RibbonRow of each panel row.
            string uid = e.Attrs.ContainsKey("UID") ? e.Attrs["UID"].ToString() : "";
            return e.CtrName + ":" + uid + (e.CmdName.Length > 0 ? "=" + e.CmdName : "")
                + (e.SubElements.Count > 0 ? "[" + string.Join(" ", e.SubElements.Select(Elements)) + "]" : "");
        }

        [Fact]
        public void LoadReadsWorkspacesMacrosQatTabsPanelsAndContextTabs()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CopySample("Sample.cuix", "LoadSample")));

            // The Circle macro has no CLI command, which leaves two spaces before its image name.
            // An empty Row2 yields a bare "row2=".
            Assert.Equal(
                "config Drafting my=False\r\nconfig Classic my=True\r\n" +
                "workspace WS_0001 Drafting default=true qat=QAT_0001 tabs=TAB_HOME(PNL_DRAW:0,PNL_MODIFY:1)\r\n" +
                "workspace WS_0002 Classic default=false qat=QAT_0001 tabs=\r\n" +
                "macro ID_Line Line ^C^C_line Creates straight line segments LINE RCDATA_16_LINE\r\n" +
                "macro ID_Circle Circle ^C^C_circle Creates a circle  RCDATA_16_CIRCLE\r\n" +
                "qat QAT_0001 Quick Access Toolbar 1 ID_QTUndo,ID_QTRedo,AcRibbonSeparator,ID_Line\r\n" +
                "tab TAB_HOME Home PNL_DRAW,PNL_MODIFY\r\n" +
                "tab RibbonConTab_TableCell Table Cell PNL_MODIFY\r\n" +
                "panel PNL_DRAW Draw row1=RibbonRow:[RibbonRow:ROW_0001[RibbonCommandButton:BTN_0001=Line RibbonCommandButton:BTN_0002=Circle] RibbonRow:ROW_0005[RibbonCommandButton:BTN_0005=Circle]] row2=RibbonRow:[RibbonRow:ROW_0002[RibbonCommandButton:BTN_0003=Line]]\r\n" +
                "panel PNL_MODIFY Modify row1=RibbonRow:[RibbonRow:ROW_0003[RibbonRowPanel:RRP_0001[RibbonRow:ROW_0004[RibbonCommandButton:BTN_0004=Circle]] RibbonSeparator:SEP_0001 RibbonDataBoundDropDown:DDB_0001]] row2=\r\n" +
                "context AcTableCellSelected RibbonConTab_TableCell\r\n",
                Describe(file).Replace(Environment.NewLine, "\r\n"));
        }

        [Fact]
        public void SavedFileLoadsWithTheSameContent()
        {
            // Loading and saving go through the ICUIFile interface; the file is cast back to
            // ZwCUIFile only for Describe.
            ICUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CopySample("Sample.cuix", "SaveSample")));
            // A second copy is made only to get a fresh folder. Saved.cuix goes there, so saving
            // never writes over the file that was loaded.
            string saved = Path.Combine(Path.GetDirectoryName(CopySample("Sample.cuix", "Unused")), "Saved.cuix");

            Assert.True(file.Save(saved));

            ZaldeLixCUIFile reloaded = new ZaldeLixCUIFile();
            Assert.True(reloaded.Load(saved));
            // Content is compared through Describe, not byte for byte.
            Assert.Equal(Describe((ZwCUIFile)file), Describe(reloaded));
        }

        [Fact]
        public void LoadOfAMissingOrInvalidFileFails()
        {
            string dir = Path.GetDirectoryName(CopySample("Sample.cuix", "Unused"));
            string bad = Path.Combine(dir, "Bad.cuix");
            // Plain text, so the file is not an archive.
            File.WriteAllText(bad, "not an archive");

            // the file's folder is taken from its last backslash, as on Windows
            Assert.False(new ZwAutoCADCUIFile().Load(Path.Combine(dir, "Missing.cuix").Replace('/', '\\')));
            // This test loads through ZwAutoCADCUIFile rather than ZaldeLixCUIFile.
            Assert.False(new ZwAutoCADCUIFile().Load(bad.Replace('/', '\\')));
        }

        [Fact]
        public void NewEmptyFileLoads()
        {
            // The folder is passed with a trailing separator.
            string dir = Path.GetDirectoryName(CopySample("Sample.cuix", "Unused")) + Path.DirectorySeparatorChar;

            // The "as" cast yields null if the created file is not a ZwCUIFile, and the NotNull
            // assertion catches that.
            ZwCUIFile file = ZwCUIFile.CreateNewCUIFile(dir) as ZwCUIFile;

            Assert.NotNull(file);
            Assert.True(file.m_bIsTempFile);
            Assert.True(File.Exists(file.FullFileName));
            // A new file holds the ZALDELIX menu group with exactly one macro group, ACADMacros,
            // and no workspaces, tabs or panels.
            Assert.Equal("ZALDELIX", file.m_MenuGroup.Name);
            Assert.Equal("ACADMacros", file.m_MenuGroup.MacroGroup.Single().Name);
            Assert.Empty(file.m_WorkSpaceInfo);
            Assert.Empty(file.m_Tabs);
            Assert.Empty(file.m_Panels);
        }
    }
}
