/*
 * Exercises the customisation tree that ZwRootNode builds over a loaded ZaldeLixCUIFile, and
 * ZwCUIMainTree across several files. After each tree edit (remove, insert, clone, swap, insert
 * at) the tests check that the model objects under the nodes changed in step. Each test loads its
 * own copy of Sample.cuix under a distinct name and walks down with Child and GetSubNode. It then
 * edits a node and compares the file's lists, or a node's data, with that node's children. The
 * workspace tests read which workspace is current from the bMyWorkspace flags and check that a
 * switch is written back to disk.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GarreBex;
using Xunit;
using ZwRibbonBase;

namespace GarreBex.Tests
{
    // The customisation tree and the workspaces over Data/Sample.cuix (+ Data/Express.cuix as partial and enterprise file).
    public class TreeAndWorkspaceTests
    {
        /// <summary>
        /// Returns the first sub-node of type T. First throws InvalidOperationException if there is
        /// none, so a missing node fails the test at that point.
        /// </summary>
        private static T Child<T>(INode node) where T : INode
        {
            return node.GetSubNode().OfType<T>().First();
        }

        [Fact]
        public void TreeEditsKeepTheModelInStep()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CuiFileTests.CopySample("Sample.cuix", "TreeSample")));
            ZwRootNode root = new ZwRootNode(file);
            ZwRibbonNode ribbon = Child<ZwRibbonNode>(root);
            ZwTabRootNode tabRoot = Child<ZwTabRootNode>(ribbon);
            ZwGroupRootNode panelRoot = Child<ZwGroupRootNode>(ribbon);
            // The first two tabs are kept apart because tableCell later serves as the anchor for
            // putting home back.
            ZwRibbonTabNode home = (ZwRibbonTabNode)tabRoot.GetSubNode()[0];
            ZwRibbonTabNode tableCell = (ZwRibbonTabNode)tabRoot.GetSubNode()[1];
            // The panel nodes of a tab render their data as the panel names.
            Assert.Equal(new[] { "Draw", "Modify" }, home.GetSubNode().Select(n => n.GetData().ToString()));

            // a panel taken off a tab leaves the tab's panel references
            home.ReMove(home.GetSubNode()[0]);
            // Only the reference inside the tab goes. The Draw panel itself stays in the file,
            // which is why it is still the first entry under panelRoot further down.
            Assert.Equal(new[] { "PNL_MODIFY" }, ((ZwRibbonTabSource)home.GetData()).pPanels.Select(p => p.PanelId));

            // a tab removed leaves the file and every workspace; inserted again it comes back in place
            tabRoot.ReMove(home);
            // The file's tab list loses TAB_HOME, and the first workspace's ribbon tab list is
            // left empty.
            Assert.Equal(new[] { "RibbonConTab_TableCell" }, file.m_Tabs.Select(t => t.UID));
            Assert.Empty(file.m_WorkSpaceInfo[0].ribbon.lstTab);
            // Insert puts home before tableCell, so the file order TAB_HOME,
            // RibbonConTab_TableCell comes back. The same node object returns at index 0, not a
            // copy.
            tabRoot.Insert(home, tableCell);
            Assert.Equal(new[] { "TAB_HOME", "RibbonConTab_TableCell" }, file.m_Tabs.Select(t => t.UID));
            Assert.Same(home, tabRoot.GetSubNode()[0]);

            // a cloned panel is a copy of its own: renaming it leaves the original
            ZwRibbonGroupNode draw = (ZwRibbonGroupNode)panelRoot.GetSubNode()[0];
            // A panel clone gets the name "Copy of " plus the original's name and its own row
            // elements. It is attached under the same panelRoot.
            INode copy = draw.Clone();
            ZwRibbonPanelSource copied = (ZwRibbonPanelSource)copy.GetData();
            ZwRibbonPanelSource original = (ZwRibbonPanelSource)draw.GetData();
            Assert.Equal("Copy of Draw", copied.Name.sText);
            Assert.Equal("Draw", original.Name.sText);
            Assert.NotSame(original.Row1.SubElements[0], copied.Row1.SubElements[0]);
            Assert.Same(panelRoot, copy.ParentNode());

            // a panel removed from the panel list leaves the file
            panelRoot.ReMove(draw);
            // Only PNL_MODIFY is expected, so neither the removed Draw panel nor the clone made
            // above is in m_Panels at this point.
            Assert.Equal(new[] { "PNL_MODIFY" }, file.m_Panels.Select(p => p.UID));
        }

        [Fact]
        public void CurrentWorkspaceOfAFileIsItsMyWorkspace()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CuiFileTests.CopySample("Sample.cuix", "WSSample")));

            // After Load, the current workspace is Classic, the one whose config entry is flagged.
            Assert.Equal("Classic", file.GetCurrentWS().Name.sText);

            // The first workspace info is Drafting. SetCurrent moves the bMyWorkspace flag to its
            // config entry and clears it on the other.
            ZwCUIWorkSpace drafting = new ZwCUIWorkSpace(file.m_WorkSpaceInfo[0]);
            drafting.SetCurrent();
            Assert.True(drafting.IsCurrent());
            Assert.Equal(new[] { true, false }, file.m_WorkSpaceConfig.Select(c => c.bMyWorkspace));
            Assert.Equal("Drafting", file.GetCurrentWS().Name.sText);
        }

        [Fact]
        public void MainTreeHoldsMainPartialAndEnterpriseFiles()
        {
            string main = CuiFileTests.CopySample("Sample.cuix", "MainTreeSample");
            ZwCUIMainTree tree = new ZwCUIMainTree();
            Assert.True(tree.AddCUIFile(main));
            Assert.True(tree.AddPartFile(CuiFileTests.CopySample("Express.cuix", "PartExpress")));
            Assert.True(tree.AddEnterpriseFile(CuiFileTests.CopySample("Express.cuix", "EnterpriseExpress")));

            // CUIFiles counts the main, partial and enterprise files together.
            Assert.Equal(3, tree.CUIFiles.Count);
            // Partial files are keyed by file, and each key's ToString gives the copy's name.
            Assert.Equal(new[] { "PartExpress" }, tree.PartCUIFiles.Select(f => f.Key.ToString()));
            Assert.Equal("EnterpriseExpress", tree.EnterpriseCuiFile.ToString());
            // Without an argument, GetWS gives the main file's workspaces. Given the enterprise
            // file, it gives that file's own single workspace.
            Assert.Equal(new[] { "Drafting", "Classic" }, tree.GetWS().Select(w => w.ToString()));
            Assert.Equal(new[] { "Express" }, tree.GetWS(tree.EnterpriseCuiFile).Select(w => w.ToString()));
            Assert.Equal(new[] { "Drafting", "Classic" }, tree.GetWSConfig().Select(c => c.ToString()));
            Assert.Equal("Classic", tree.GetCurrentWS().ToString());

            // switching the workspace makes it current and saves every loaded file
            foreach (ICUIWorkSpace ws in tree.GetWS())
                tree.GetTreeNode(ws);
            // The tree nodes for every workspace are fetched before the switch. SetCurrentWS takes
            // a workspace UID, and the next check shows WS_0001 is Drafting.
            tree.SetCurrentWS("WS_0001");
            Assert.Equal("Drafting", tree.GetCurrentWS().ToString());
            // A fresh load from disk shows that the switch was saved, not only changed in memory.
            ZaldeLixCUIFile reloaded = new ZaldeLixCUIFile();
            Assert.True(reloaded.Load(main));
            Assert.Equal(new[] { true, false }, reloaded.m_WorkSpaceConfig.Select(c => c.bMyWorkspace));
        }

        [Fact]
        public void CopiedTabPanelAndSubRowJoinTheirTabAndSubPanel()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CuiFileTests.CopySample("Sample.cuix", "CloneSample")));
            ZwRibbonNode ribbon = Child<ZwRibbonNode>(new ZwRootNode(file));

            // a panel of a tab copied: the tab refers to the panel once more, under a reference of its own
            ZwRibbonTabNode home = (ZwRibbonTabNode)Child<ZwTabRootNode>(ribbon).GetSubNode()[0];
            // Cloning a panel node under a tab shares the panel data. It appends a third panel
            // reference to the tab with a UID of its own.
            ZwTabGroupNode draw = (ZwTabGroupNode)home.GetSubNode()[0];
            INode copy = draw.Clone();
            Assert.Same(draw.GetData(), copy.GetData());
            ZwRibbonTabSource tab = (ZwRibbonTabSource)home.GetData();
            Assert.Equal(new[] { "PNL_DRAW", "PNL_MODIFY", "PNL_DRAW" }, tab.pPanels.Select(p => p.PanelId));
            Assert.NotEqual(tab.pPanels[0].UID, tab.pPanels[2].UID);

            // a row of a sub-panel copied: a new row under the same sub-panel, with copies of its buttons
            ZwRibbonGroupNode modify = (ZwRibbonGroupNode)Child<ZwGroupRootNode>(ribbon).GetSubNode()[1];
            // The sub-panel sits in the first row of the Modify panel, the second panel under
            // panelRoot.
            ZwSubPanelNode subPanel = Child<ZwSubPanelNode>(Child<ZwGroupRowNode>(modify));
            ZwSubRowNode row = (ZwSubRowNode)subPanel.GetSubNode()[0];
            // The row copy is attached under the same sub-panel. Its button copies keep the
            // original UID, here BTN_0004.
            INode rowCopy = row.Clone();
            Assert.Same(subPanel, rowCopy.ParentNode());
            ZwRibbonElement copied = (ZwRibbonElement)((ZwRibbonRowNodeData)rowCopy.GetData()).data;
            ZwRibbonElement original = (ZwRibbonElement)((ZwRibbonRowNodeData)row.GetData()).data;
            Assert.NotSame(original, copied);
            Assert.Equal(new[] { "BTN_0004" }, copied.SubElements.Select(e => e.Attrs["UID"].ToString()));
            // The copied row's child nodes wrap exactly the copied elements, in the same order.
            Assert.Equal(copied.SubElements, rowCopy.GetSubNode().Select(n => n.GetData()));
        }

        [Fact]
        public void ButtonsSwappedInARowMoveAndAreNotCopied()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CuiFileTests.CopySample("Sample.cuix", "SwapSample")));
            ZwRibbonGroupNode draw = (ZwRibbonGroupNode)Child<ZwGroupRootNode>(Child<ZwRibbonNode>(new ZwRootNode(file))).GetSubNode()[0];
            ZwGroupRowNode row = Child<ZwGroupRowNode>(draw);

            // Swapping the second and first nodes must reorder the row's SubElements too. The same
            // element objects move; none are copied.
            row.ExChangeNode(row.GetSubNode()[1], row.GetSubNode()[0]);

            ZwRibbonElement data = (ZwRibbonElement)((ZwRibbonRowNodeData)row.GetData()).data;
            Assert.Equal(new[] { "BTN_0002", "BTN_0001" }, data.SubElements.Select(e => e.Attrs["UID"].ToString()));
            // Comparing node data with SubElements by equality checks that both lists hold the
            // same objects in the same order.
            Assert.Equal(data.SubElements, row.GetSubNode().Select(n => n.GetData()));
        }

        [Fact]
        public void ButtonInsertedIntoARowJoinsTheRowAndItsData()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CuiFileTests.CopySample("Sample.cuix", "InsertSample")));
            ZwRibbonGroupNode draw = (ZwRibbonGroupNode)Child<ZwGroupRootNode>(Child<ZwRibbonNode>(new ZwRootNode(file))).GetSubNode()[0];
            ZwGroupRowNode row = Child<ZwGroupRowNode>(draw);
            ZwMenuItemNode button = new ZwMenuItemNode(file);
            // A new button node starts with a fresh element of type RibbonCommandButton. It is not
            // yet in any row.
            button.SetData(new ZwRibbonElement(true) { CtrName = "RibbonCommandButton" });

            // Inserting at 0 sets the parent and level and puts the element first in the row's
            // data as well.
            row.InsertAt(0, button);

            Assert.Same(row, button.ParentNode());
            Assert.Equal(row.GetLevel() + 1, button.GetLevel());
            Assert.Same(button.GetData(), ((ZwRibbonElement)((ZwRibbonRowNodeData)row.GetData()).data).SubElements[0]);
        }

        [Fact]
        public void RowsRemovedFromAPanelLeaveItsOtherRows()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CuiFileTests.CopySample("Sample.cuix", "RowRemoveSample")));
            ZwRibbonGroupNode draw = (ZwRibbonGroupNode)Child<ZwGroupRootNode>(Child<ZwRibbonNode>(new ZwRootNode(file))).GetSubNode()[0];
            // The rows are captured in a list before any removal. rows[2] still names the third
            // row as loaded, whereas indexing GetSubNode again after the first removal would be
            // off by one.
            List<ZwGroupRowNode> rows = draw.GetSubNode().OfType<ZwGroupRowNode>().ToList();

            // the first row of the first section, then the row after the break
            draw.ReMove(rows[0]);
            draw.ReMove(rows[2]);

            ZwRibbonPanelSource panel = (ZwRibbonPanelSource)draw.GetData();
            // Row1 keeps only ROW_0005, and Row2, the part after the break, ends up empty.
            Assert.Equal(new[] { "ROW_0005" }, panel.Row1.SubElements.Select(e => e.Attrs["UID"].ToString()));
            Assert.Empty(panel.Row2);
        }

        [Fact]
        public void ItemRemovedFromACopiedQuickAccessToolbarLeavesIt()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CuiFileTests.CopySample("Sample.cuix", "QatCopySample")));
            ZwQATNode qat = (ZwQATNode)Child<ZwQATRootNode>(new ZwRootNode(file)).GetSubNode()[0];

            // The item is removed from the clone only. The count of 3 afterwards, with node data
            // matching the Items list, shows the copy has its own list.
            INode copy = qat.Clone();
            copy.ReMove(copy.GetSubNode()[0]);

            Assert.Equal(3, ((ZwQuickAccessToolbar)copy.GetData()).Items.Count);
            Assert.Equal(((ZwQuickAccessToolbar)copy.GetData()).Items, copy.GetSubNode().Select(n => n.GetData()));
        }
    }
}
