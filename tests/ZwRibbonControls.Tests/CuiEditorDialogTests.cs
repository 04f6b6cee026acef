/*
 * Drives the CUI editor dialogs without a user. Each test shows a form modeless, finds its
 * controls by name, sets their values and calls PerformClick, or raises the canvas's protected
 * mouse handlers through reflection. The load and workspace tests work on copies of sample .cuix
 * files and then check the ZwCUIMainTree or a reloaded ZaldeLixCUIFile. The save-as test uses
 * RecordingRibbon to see which names reach the ribbon. The image editor test draws on a 16x16
 * image and reads the saved bitmap back from the file's temporary folder.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GarreBex;
using Xunit;
using ZwRibbonBase;
using ZwRibbonControls.CUIControls;
using ZwRibbonControls.CUIControls.ZwFrmWorkspace;

namespace ZwRibbonControls.Tests
{
    // The CUI editor's WinForms dialogs, shown modeless and driven through their controls (no click awaited).
    public class CuiEditorDialogTests
    {
        // A copy of a sample of GarreBex.Tests/Data under a name of its own: a loaded CUI file unzips to %TEMP%\<name>.
        private static string CopySample(string sample, string name)
        {
            // Each copy sits in its own GUID folder, and the distinct names keep each test's
            // unpacked files apart.
            string dir = Path.Combine(Path.GetTempPath(), "ZwRibbonControlsTests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string path = Path.Combine(dir, name + Path.GetExtension(sample));
            // Samples are read from the Data folder next to the test assembly.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", sample), path);
            return path;
        }

        private static T Find<T>(Form form, string name) where T : Control
        {
            // The search includes nested controls; a name with no match throws
            // IndexOutOfRangeException on the empty result.
            return (T)form.Controls.Find(name, true)[0];
        }

        private static void Mouse(Control control, string onEvent, int x, int y)
        {
            // OnMouseDown and the related handlers are protected on Control, so reflection raises
            // them with a left-button, single-click event at client point (x, y).
            typeof(Control).GetMethod(onEvent, BindingFlags.Instance | BindingFlags.NonPublic)
                .Invoke(control, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });
        }

        private class RecordingRibbon : IRibbonUI
        {
            public List<string> Names = new List<string> { "Drafting" };
            public List<string> SavedAs = new List<string>();
            /// <summary>
            /// Names match ignoring case, so "drafting" counts as the existing Drafting.
            /// </summary>
            public bool IsWSNameExist(string sWSName) { return Names.Any(n => string.Compare(n, sWSName, true) == 0); }
            public void CurrentWSSaveAs(string sWsName) { SavedAs.Add(sWsName); }
        }

        [Fact]
        public void CuiLoadLoadsThenUnloadsAPartialFile()
        {
            ZwCUIMainTree tree = new ZwCUIMainTree();
            Assert.True(tree.AddCUIFile(CopySample("Sample.cuix", "LoadMainSample")));
            string part = CopySample("Express.cuix", "LoadPartSample");
            using (ZwFrmCuiLoad form = new ZwFrmCuiLoad())
            {
                form.MainTree = tree;
                form.Show();
                ListView files = Find<ListView>(form, "lvFiles");
                Assert.Equal(0, files.Items.Count);

                Find<TextBox>(form, "txtFile").Text = part;
                Find<Button>(form, "btnLoad").PerformClick();
                // A partial file is keyed by its file name without the extension.
                Assert.Equal(new[] { "LoadPartSample" }, tree.PartCUIFiles.Select(f => f.Key.ToString()));
                Assert.Equal("EXPRESS " + part + " Partial", string.Join(" ", files.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(i => i.Text)));

                files.Items[0].Selected = true;
                Find<Button>(form, "btnUnload").PerformClick();
                Assert.Empty(tree.PartCUIFiles);
                Assert.Equal(0, files.Items.Count);
                // Unloading removes only the partial file; the main file stays loaded.
                Assert.Equal(1, tree.CUIFiles.Count);
            }
        }

        [Fact]
        public void WorkspaceSettingsHideAWorkspaceAndSaveIntoTheFile()
        {
            string path = CopySample("Sample.cuix", "WSSettingSample");
            ZwCUIMainTree tree = new ZwCUIMainTree();
            Assert.True(tree.AddCUIFile(path));
            using (ZwFrmWSSetting form = new ZwFrmWSSetting())
            {
                form.InitMainTree(tree);
                form.Show();
                // Unchecking item 1 hides the second workspace, and index 0 becomes My Workspace.
                Find<CheckedListBox>(form, "lstWorkspace").SetItemChecked(1, false);
                Find<ComboBox>(form, "cmbMyWorkspace").SelectedIndex = 0;
                Find<Button>(form, "btnOK").PerformClick();
                Assert.Equal(DialogResult.OK, form.DialogResult);
                // SaveWSSeting writes the choices into the .cuix, which the reload below checks.
                form.SaveWSSeting();
            }
            ZaldeLixCUIFile reloaded = new ZaldeLixCUIFile();
            Assert.True(reloaded.Load(path));
            Assert.Equal(new[] { "Drafting True True", "Classic False False" },
                reloaded.m_WorkSpaceConfig.Select(c => c.Name.sText + " " + c.bDisplay + " " + c.bMyWorkspace));
        }

        [Fact]
        public void WorkspaceSaveAsRefusesAnEmptyNameAndSavesOverAnExistingOne()
        {
            RecordingRibbon ribbon = new RecordingRibbon();
            using (ZwFrmWSSaveas form = new ZwFrmWSSaveas())
            {
                form.Ribbon = ribbon;
                form.Show();
                // For a blank name, nothing reaches the ribbon, the refusal label gets text and
                // DialogResult stays None, so the dialog remains open.
                Find<TextBox>(form, "txtName").Text = "  ";
                Find<Button>(form, "btnSave").PerformClick();
                Assert.Empty(ribbon.SavedAs);
                Assert.NotEqual("", Find<Label>(form, "lblRefused").Text);
                Assert.Equal(DialogResult.None, form.DialogResult);
                // the ribbon's CurrentWSSaveAs copies the current workspace over one of that name
                Find<TextBox>(form, "txtName").Text = " drafting ";
                Find<Button>(form, "btnSave").PerformClick();
                // The name is trimmed, but its case is kept, before CurrentWSSaveAs.
                Assert.Equal(new[] { "drafting" }, ribbon.SavedAs);
                Assert.Equal(DialogResult.OK, form.DialogResult);
            }
        }

        [Fact]
        public void ImageEditorDrawsAPixelAndALineAndSavesIntoTheFilesImages()
        {
            ZaldeLixCUIFile file = new ZaldeLixCUIFile();
            Assert.True(file.Load(CopySample("Sample.cuix", "ImageEditorSample")));
            using (ZwFrmImageEditor editor = new ZwFrmImageEditor())
            {
                editor.CUIFile = file;
                editor.Show();
                Panel canvas = Find<Panel>(editor, "pnlCanvas");
                // the pencil: a click in cell (3,4)
                Mouse(canvas, "OnMouseDown", 35, 45);
                Mouse(canvas, "OnMouseUp", 35, 45);
                // a line across row 10
                Find<RadioButton>(editor, "rbLine").Checked = true;
                // A drag from x 15 to x 145 at y 105 covers cells 1 to 14 of row 10.
                Mouse(canvas, "OnMouseDown", 15, 105);
                Mouse(canvas, "OnMouseMove", 80, 105);
                Mouse(canvas, "OnMouseUp", 145, 105);
                int black = Color.Black.ToArgb();
                Assert.Equal(black, editor.Image.GetPixel(3, 4).ToArgb());
                for (int x = 1; x <= 14; x++)
                    Assert.Equal(black, editor.Image.GetPixel(x, 10).ToArgb());
                // The neighbouring cells stay transparent (ARGB 0), so only the intended pixels
                // were set.
                Assert.Equal(0, editor.Image.GetPixel(3, 9).ToArgb());
                Assert.Equal(0, editor.Image.GetPixel(8, 4).ToArgb());

                Find<TextBox>(editor, "txtName").Text = "MyIcon";
                Find<Button>(editor, "btnSave").PerformClick();
                Assert.Equal("MyIcon", editor.CustomImage);
            }
            // the image is one of the file's images (its temp folder, zipped into the .cuix on save)
            using (Bitmap image = new Bitmap(Path.Combine(Path.GetTempPath(), file.MenuFileName, "MyIcon.bmp")))
            {
                // The saved bitmap keeps the 16x16 button size and the pencil pixel.
                Assert.Equal(new Size(16, 16), image.Size);
                Assert.Equal(Color.Black.ToArgb(), image.GetPixel(3, 4).ToArgb());
            }
        }
    }
}
